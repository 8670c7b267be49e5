' One test a job of the program, each run as a user runs it (see Ekran.vb).
Imports JK_Bibliotekax_4
Imports JK_Import_RO3

''' <summary>
''' Each test opens the program with Program() and drives its controls as a user would, then checks
''' the loaded rows, the messages in Komunikaty and the text from Status().
''' </summary>
Public Class Testy
    <Fact>
    Public Sub Start_laczy_zaklada_tabele_i_czyta_parametry()
        Dim f = Program()
        Assert.True(f.Tag)
        ' Querying sys.objects by OBJECT_ID returns one row only if the dbo.JK_Import_RO3 table
        ' exists after start-up.
        Assert.Equal(1, Tabela_Select("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_Import_RO3]')").Rows.Count)
        Assert.StartsWith("Import RO 3 [<demo> ver.", f.Text)
        ' Each column-order parameter is a quantity,price pair that the layout tests below match:
        ' PATIO reads quantity from 12 and price from 11, PATIO 2 from 11 and 10, Astra from 8 and
        ' 5, and Derform (XLS) from 9 and 10.
        Assert.Equal({"9,10", "12,11", "11,10", "8,5"}, {Kolejnosc_kolumn_dla_XLS, Kolejnosc_kolumn_dla_Patio, Kolejnosc_kolumn_dla_Patio2, Kolejnosc_kolumn_dla_Astra})
        ' A parameter that is set keeps its value.
        Assert.Equal(IO.Path.GetTempPath, JK_Rejestry.Rejestr_Odczytaj("Folder plików LOG eksportu"))
    End Sub

    <Fact>
    Public Sub XML_wczytuje_zamowienia_a_odrzuca_inny_plik()
        Dim f = Program()
        Wczytaj(f.RadioButton_Majewski, Zamowienia("KRZ-01|2|10|szt", "STO-02|1|5|szt"))
        Assert.Equal(2, _wczytane_dane.Count)
        ' A loaded row is a list of name/value pairs, so the second pair of the second row holds
        ' the code from the second order line.
        Assert.Equal({"ZaE_TwrEAN", "STO-02"}, _wczytane_dane(1)(1))
        Assert.True(f.Button_Zapisz.Enabled)

        ' The file has an .xml extension but no XML, so it fails on its content; Zapisz goes back
        ' to disabled even though the previous load enabled it.
        Dim _Plik = IO.Path.Combine(IO.Path.GetTempPath, "jk_test_nie_xml.xml")
        IO.File.WriteAllText(_Plik, "to nie jest XML")
        Wczytaj(f.RadioButton_Majewski, _Plik)
        Assert.Contains("Sprawdź czy jest wybrany prawidłowy Typ pliku do importu!", Komunikaty.Last)
        Assert.False(f.Button_Zapisz.Enabled)
    End Sub

    <Fact>
    Public Sub Generuj_z_XML_znajduje_zaklada_towary_i_pamieta_jednostke()
        Dim f = Program()
        ' Each line is code|quantity|price|unit; the EAN is matched to STO-02, while NOWY-1 and
        ' NOWY-2 are goods that get created.
        Dim _Plik = Zamowienia("KRZ-01|2.5|10.5|szt", "5909990000021|1|300|szt", "NOWY-1|3|12.5|kpl", "NOWY-2|4|1|SzT")
        Wczytaj(f.RadioButton_Majewski, _Plik)
        Komunikaty.Clear()
        ' The queued answer serves the one prompt, for the unknown unit kpl; "SzT" needs no prompt
        ' and becomes SZT.
        Odpowiedzi.Enqueue("opak")
        Dim d = Generuj()
        ' Decimal points from the XML come out with commas, so 2.5 appears as "2,5" and 10.5 as
        ' "10,5".
        Assert.Equal({"KRZ-01 2,5 10,5", "STO-02 1 300", "NOWY-1 3 12,5", "NOWY-2 4 1"}, Pozycje(d))
        Assert.Equal({"SZT", "SZT", "OPAK", "SZT"}, d.Rows.Cast(Of DataRow).Select(Function(w) w("Twr_JM")))
        Assert.Equal({_Plik, 308, 1, "!NIEOKREŚLONY!"}, {d.Rows(0)("DoN_Uwagi"), d.Rows(0)("DoN_TypDokumentu"), d.Rows(0)("DoN_Bufor"), d.Rows(0)("Knt_Kod")})
        Assert.Single(Komunikaty, Function(k) k.Contains("dla jednostki: kpl"))
        ' The answer is stored upper-cased under KPL, and the second half of the test relies on
        ' that.
        Assert.Equal("OPAK", Tabela_Select("RO3_JM_OPT", "JK_Import_RO3", "RO3_JM = 'KPL'").Rows(0)(0))
        Assert.Contains("Zapisano dokument RO/", Status())

        ' The stored unit is taken without asking; the demo version stops after five positions.
        ' A position that can't be filled in is reported.
        Wczytaj(f.RadioButton_Majewski, Zamowienia("NOWY-3|1|2|kpl", "KRZ-01|1|1|szt", "KRZ-01|1|brak|szt", "KRZ-01|1|1|szt", "KRZ-01|1|1|szt", "STO-02|1|1|szt"))
        Komunikaty.Clear()
        d = Generuj()
        ' Of six lines, the one with price "brak" is reported as failed and the demo limit message
        ' still appears, leaving five rows.
        Assert.Equal(5, d.Rows.Count)
        Assert.Equal("OPAK", d.Rows(0)("Twr_JM"))
        ' No prompt this time, because the stored KPL mapping supplies OPAK for NOWY-3.
        Assert.Empty(Komunikaty)
        Assert.Contains("Wersja DEMO zapisuje tylko 5 pozycji dokumentu!", Status())
        Assert.Contains("błąd dodawania pozycji: KRZ-01", Status())
    End Sub

    <Fact>
    Public Sub Odmowa_logowania_nic_nie_zapisuje_i_wylogowuje()
        Dim f = Program()
        Wczytaj(f.RadioButton_Majewski, Zamowienia("KRZ-01|1|1|szt"))
        ' The wrong password is stored encoded with JK_Kr, and Finally restores "admin" so that
        ' later tests can still log in.
        JK_Rejestry.Rejestr_Zapisz("Nakladka_Haslo", JK_Kr("zle"))
        Try
            Assert.Equal(0, Generuj().Rows.Count)
        Finally
            JK_Rejestry.Rejestr_Zapisz("Nakladka_Haslo", JK_Kr("admin"))
        End Try
        Assert.Contains("Błąd logowania do Optimy!", Status())
        ' A refused login leaves no Optima application object behind.
        Assert.Null(GenerujDokumenty._Application)
    End Sub

    <Fact>
    Public Sub Zeszyt_pokazuje_swoje_arkusze()
        Dim f = Program()
        Wczytaj(f.RadioButton_Patio, Zeszyt("Zamowienie", Pusty(2), "Inne", Pusty(2)))
        ' The combo box lists rows whose TABLE_NAME carries a trailing $, one for each sheet in
        ' order.
        Assert.Equal({"Zamowienie$", "Inne$"}, f.ComboBox_Arkusz.Items.Cast(Of DataRowView).Select(Function(r) r("TABLE_NAME")))
        Assert.True(f.GroupBox_XLS.Enabled And f.Button_WczytajArkusz.Enabled)
    End Sub

    ''' <summary>
    ''' Loads a one-sheet workbook in the given layout, requires exactly two records from the sheet
    ''' and returns the generated document, so each caller's rows must read as two records.
    ''' </summary>
    Private Function Z_Arkusza(_Uklad As RadioButton, _Wiersze As Object()()) As DataTable
        Wczytaj(_Uklad, Zeszyt("Arkusz", _Wiersze))
        Kliknij(Program.Button_WczytajArkusz)
        Assert.Equal("Informacja: Wczytano rekordów: 2", Komunikaty.Last)
        Return Generuj()
    End Function

    <Fact>
    Public Sub Derform_czyta_i_generuje()
        ' Ustaw takes column/value pairs, so row 13 gets 1 in column 0, the EAN in 8, the quantity
        ' in 9 and the price in 10.
        Dim w = Pusty(19)
        Ustaw(w(9), 3, "Uwagi Derform")
        Ustaw(w(13), 0, 1, 8, 5901234560011, 9, 2.5, 10, 10.5)
        Ustaw(w(14), 8, 5901234560028, 9, 1, 10, 5) ' no F1: not an order row
        Ustaw(w(15), 0, 2, 2, "KAT-PAR-03", 8, 1234, 9, 1, 10, 99) ' found by catalogue number
        Ustaw(w(18), 0, 3, 8, 5901234560011, 9, 7, 10, 1) ' past the demo rows
        Dim d = Z_Arkusza(Program.RadioButton_Derform, w)
        ' The EAN row gives KRZ-01, and the catalogue-number row gives PAR-03 with its own price
        ' of 99.
        Assert.Equal({"KRZ-01 2,5 10,5", "PAR-03 1 99"}, Pozycje(d))
        Assert.Equal("Uwagi Derform", d.Rows(0)("DoN_Uwagi"))

        ' A sheet without a note; a row without a quantity adds no position.
        w = Pusty(15)
        Ustaw(w(13), 0, 1, 8, 5901234560011, 9, 1, 10, 1)
        Ustaw(w(14), 0, 2, 8, 5901234560028, 9, 0, 10, 5)
        d = Z_Arkusza(Program.RadioButton_Derform, w)
        Assert.Equal({"KRZ-01 1 1"}, Pozycje(d))
        ' With no note in the sheet, DoN_Uwagi is an empty string rather than null.
        Assert.Equal("", d.Rows(0)("DoN_Uwagi"))
    End Sub

    ''' <summary>
    ''' Each case gives the layout label, the note row and column, the first data row and the
    ''' quantity and price columns.
    ''' </summary>
    <Theory>
    <InlineData("PATIO", 3, 3, 13, 12, 11)>
    <InlineData("PATIO 2", 3, 3, 13, 11, 10)>
    <InlineData("Astra", 8, 2, 11, 8, 5)>
    Public Sub Uklad_czyta_i_generuje(_Uklad As String, _Wiersz_Uwag As Integer, _Kolumna_Uwag As Integer, _Pierwszy As Integer, _Ilosc As Integer, _Cena As Integer)
        Dim w = Pusty(19)
        Ustaw(w(_Wiersz_Uwag), _Kolumna_Uwag, "Uwagi " & _Uklad)
        Ustaw(w(_Pierwszy), 2, "KRZ-01", _Ilosc, 2.5, _Cena, 10.5)
        Ustaw(w(_Pierwszy + 1), 2, "STO-02", _Ilosc, 0, _Cena, 5) ' no quantity
        Ustaw(w(17), 2, "PAR-03", _Ilosc, 1, _Cena, 99) ' the last demo row
        Ustaw(w(18), 2, "KRZ-01", _Ilosc, 7, _Cena, 1) ' past the demo rows
        ' Single fails unless exactly one radio button in GroupBox3 carries the case's label.
        Dim d = Z_Arkusza(Program.GroupBox3.Controls.OfType(Of RadioButton).Single(Function(r) r.Text = _Uklad), w)
        Assert.Equal({"KRZ-01 2,5 10,5", "PAR-03 1 99"}, Pozycje(d))
        Assert.Equal("Uwagi " & _Uklad, d.Rows(0)("DoN_Uwagi"))
    End Sub

    <Fact>
    Public Sub Arkusz_krotszy_niz_12_wierszy_jest_odrzucany()
        Wczytaj(Program.RadioButton_Patio, Zeszyt("Arkusz", Pusty(12)))
        Kliknij(Program.Button_WczytajArkusz)
        Assert.Contains("Sprawdź czy jest wybrany prawidłowy Typ i Format pliku do importu!", Komunikaty.Last)
        ' A rejected sheet leaves Zapisz disabled, so nothing can be saved from it.
        Assert.False(Program.Button_Zapisz.Enabled)
    End Sub
End Class
