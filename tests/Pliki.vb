' The order files and workbooks that the tests import, written small in the temporary folder.
Imports System.IO.Compression

''' <summary>
''' Builds the input files that Wczytaj loads, so each test describes its data in a few lines.
''' </summary>
Public Module Pliki
    ''' <summary>
    ''' The names are fixed, so each call overwrites the file of the same kind written by the
    ''' previous call.
    ''' </summary>
    Private Function Sciezka(_Nazwa As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath, "jk_test_" & _Nazwa)
    End Function

    ''' <summary>An XML order file with one Zamowienie per position "EAN|quantity|price|unit".</summary>
    Public Function Zamowienia(ParamArray _Pozycje() As String) As String
        ' For example, "123|2|10.5|szt" gives code KAT-123, EAN 123, name "Towar 123", quantity 2,
        ' price 10.5, VAT 23 and unit szt. The values go into the XML as written.
        Dim _Plik = Sciezka("zamowienie.xml")
        IO.File.WriteAllText(_Plik, "<?xml version=""1.0"" encoding=""utf-8""?><Zamowienia>" & String.Concat(_Pozycje.Select(Function(p)
            Dim v = p.Split("|"c)
            Return "<Zamowienie><ZaE_TwrKod>KAT-" & v(0) & "</ZaE_TwrKod><ZaE_TwrEAN>" & v(0) & "</ZaE_TwrEAN><ZaE_TwrNazwa>Towar " & v(0) &
                "</ZaE_TwrNazwa><ZaE_Ilosc>" & v(1) & "</ZaE_Ilosc><ZaE_CenaUzgodniona>" & v(2) & "</ZaE_CenaUzgodniona><ZaE_StawkaPod>23</ZaE_StawkaPod><ZaE_JmZ>" & v(3) & "</ZaE_JmZ></Zamowienie>"
        End Function)) & "</Zamowienia>")
        Return _Plik
    End Function

    ''' <summary>n empty rows of 16 cells; row I of the program's DataTable is row I here, row 0 being the header.</summary>
    Public Function Pusty(n As Integer) As Object()()
        ' Each row is its own array, so Ustaw on one row leaves the others untouched. Cells left
        ' as Nothing become empty cells in Zeszyt.
        Return Enumerable.Range(0, n).Select(Function(i) New Object(15) {}).ToArray
    End Function

    ''' <summary>
    ''' Pairs of column index and value. For example, Ustaw(r, 0, "123", 3, 2.5) sets r(0) = "123"
    ''' and r(3) = 2.5.
    ''' </summary>
    Public Sub Ustaw(_Wiersz As Object(), ParamArray _Kolumna_Wartosc() As Object)
        For i = 0 To _Kolumna_Wartosc.Length - 1 Step 2
            _Wiersz(_Kolumna_Wartosc(i)) = _Kolumna_Wartosc(i + 1)
        Next
    End Sub

    ''' <summary>An .xlsx workbook of the sheets given as name, rows, name, rows...</summary>
    Public Function Zeszyt(ParamArray _Arkusze() As Object) As String
        Dim _Plik = Sciezka("zeszyt.xlsx")
        Const ns = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Const rel = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        Dim _Lista = "", _Relacje = ""
        ' Disposing the archive writes its central directory and closes the file stream. The file
        ' is complete only after End Using.
        Using z As New ZipArchive(IO.File.Create(_Plik), ZipArchiveMode.Create)
            Dim Wpis = Sub(_Nazwa As String, _Tresc As String)
                           Using s As New IO.StreamWriter(z.CreateEntry(_Nazwa).Open)
                               s.Write(_Tresc)
                           End Using
                       End Sub
            ' Sheet i takes its name from index 2i-2 and its rows from index 2i-1. Integer
            ' division drops a trailing name that has no rows. So Zeszyt("A", a, "B", b) writes
            ' s1.xml for A (r1) and s2.xml for B (r2).
            For i = 1 To _Arkusze.Length \ 2
                _Lista &= "<sheet name=""" & _Arkusze(2 * i - 2) & """ sheetId=""" & i & """ r:id=""r" & i & """/>"
                _Relacje &= "<Relationship Id=""r" & i & """ Type=""" & rel & "/worksheet"" Target=""worksheets/s" & i & ".xml""/>"
                ' Cells carry no references, so their order places them. Strings are written
                ' inline. Other values go through CDbl in the invariant culture, so 2.5 is written
                ' as "2.5" whatever the machine's culture.
                Wpis("xl/worksheets/s" & i & ".xml", "<worksheet xmlns=""" & ns & """><sheetData>" & String.Concat(CType(_Arkusze(2 * i - 1), Object()()).Select(
                    Function(w) "<row>" & String.Concat(w.Select(Function(v) If(v Is Nothing, "<c/>", If(TypeOf v Is String, "<c t=""inlineStr""><is><t>" & v & "</t></is></c>",
                        "<c><v>" & CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture) & "</v></c>")))) & "</row>")) & "</sheetData></worksheet>")
            Next
            ' workbook.xml lists the sheets in argument order, and the relationships file points
            ' each r:id at its worksheet part.
            Wpis("xl/workbook.xml", "<workbook xmlns=""" & ns & """ xmlns:r=""" & rel & """><sheets>" & _Lista & "</sheets></workbook>")
            Wpis("xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" & _Relacje & "</Relationships>")
        End Using
        Return _Plik
    End Function
End Module
