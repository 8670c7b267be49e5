' Imports order data into a SQL Server database from either an XML file or one sheet of a
' spreadsheet read through OLE DB. The constructor registers extra settings, sets up the
' connection and makes sure the import table exists; Form1_Load then reads the column-order
' settings back under the same labels. For spreadsheets the steps run in order: choose a file to
' list its sheets, read one sheet into _DataTable and filter its rows into _wczytane_dane, then
' save. XML files fill _wczytane_dane in one step, and saving hands over to Generuj_Dokumenty. The
' shared excelConnection is opened by the file step and disposed by the sheet step.
Imports System.Data.OleDb
Imports System.ComponentModel
Imports JK_Bibliotekax_4

Public Class Form1

    ''' <summary>
    ''' Settings are registered here, before Form1_Load reads them by label, so the labels in both
    ''' places must match exactly. Each column-order default is a "quantity,price" pair of column
    ''' numbers, for example "9,10".
    ''' </summary>
    Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyApp_Par_Dodatkowe.AddNew("Folder plików LOG eksportu", "c:\", "")
        MyApp_Par_Dodatkowe.AddNew("Kolejność kolumn dla XLS (ilosć, cena)", "9,10", "")
        MyApp_Par_Dodatkowe.AddNew("Kolejność kolumn dla Patio (ilosć, cena)", "12,11", "")
        MyApp_Par_Dodatkowe.AddNew("Kolejność kolumn dla Patio2 (ilosć, cena)", "11,10", "")
        MyApp_Par_Dodatkowe.AddNew("Kolejność kolumn dla Astra (ilosć, cena)", "8,5", "")
        TSL_Status.Visible = True
        JK_Dodaj_Handler_MouseEnter_Leave(Me)
        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = False
        _Bledy_Do_Logu = True
        _Bledy_Do_Statusu = True
        ' The connection is set up before Sprawdz_Tabele because that check queries the database.
        ' When Me.Tag compares equal to False afterwards, End stops the whole program before the
        ' form is shown.
        Ustal_Connection(Me, "KB;KP")
        Sprawdz_Tabele()
        If Me.Tag = False Then End

    End Sub
    ''' <summary>
    ''' Opened by Wczytaj_plik_XLS and closed and disposed by Button_WczytajArkusz_Click after one
    ''' sheet read, so every sheet read needs a fresh file selection.
    ''' </summary>
    Public excelConnection As OleDbConnection
    Public connectionString As String
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress
    ''' <summary>
    ''' Set from _Czy_Wersja_Demo in Form1_Load. While True, the sheet filters keep only rows up to
    ''' I = 17, so at most 5 records are read (7 for the layout that starts at I = 11).
    ''' </summary>
    Public demo As Boolean = True


    ''' <summary>
    ''' Looks in sys.objects for a user table (type U) named dbo.JK_Import_RO3. Only when no row
    ''' comes back is sql.txt from the application folder read whole and run as one command, so
    ''' later starts skip this step.
    ''' </summary>
    Sub Sprawdz_Tabele()
        Dim Dtx As DataTable = Tabela_Select("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_Import_RO3]') AND type in (N'U')")
        If Dtx.Rows.Count = 0 Then
            Dim srr As New IO.StreamReader(JK_LastChar(My.Application.Info.DirectoryPath, "\") & "sql.txt")
            Dim linia1 As String = srr.ReadToEnd
            srr.Close()
            Tabela_WykonajPolecenie(linia1)
        End If
    End Sub

    ''' <summary>
    ''' The first radio button picks XML and every other choice goes through the spreadsheet path.
    ''' For spreadsheets a True result only means the sheet list was loaded: the save button becomes
    ''' enabled while _wczytane_dane is still the empty list made in Wczytaj_plik_XLS.
    ''' </summary>
    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click
        Dim wynik As Boolean = False
        If RadioButton_Majewski.Checked Then
            wynik = Wczytaj_plik_XML()
        Else
            wynik = Wczytaj_plik_XLS()
        End If
        If wynik Then
            Button_Zapisz.Enabled = True
        Else
            Button_Zapisz.Enabled = False
            Label_WczytanyPlik.Text = "Wybierz plik do importu."
        End If
    End Sub

    ''' <summary>
    ''' Errors that escape generation are shown. The button is disabled either way, so the same data
    ''' needs reloading before another import.
    ''' </summary>
    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        Try
            Generuj_Dokumenty()
        Catch ex As Exception
            JK_Komunikat(JK_Funkcje_Graficzne._Tlo.JK_Bialy, JK_Funkcje_Graficzne._Ikona.JK_Error, "Błąd", ex.Message)
        End Try
        Button_Zapisz.Enabled = False

    End Sub

    ''' <summary>
    ''' Returns True once the file is open and its sheet names fill ComboBox_Arkusz. No rows are
    ''' read here, because that happens in Button_WczytajArkusz_Click.
    ''' </summary>
    Private Function Wczytaj_plik_XLS() As Boolean
        Wczytaj_plik_XLS = False
        Try
            _wczytane_dane = New ArrayList
            Button_Zapisz.Enabled = False
            OpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
            OpenFileDialog1.FileName = "*.xlsx"
            OpenFileDialog1.ShowDialog()
            Me.Refresh()
            ' On cancel the dialog keeps the preset name "*.xlsx", so the name is checked against
            ' both wildcard presets.
            If OpenFileDialog1.FileName <> "*.xls" And OpenFileDialog1.FileName <> "*.xlsx" Then
                Label_WczytanyPlik.Text = OpenFileDialog1.FileName

                JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

                Try
                    connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & OpenFileDialog1.FileName & ";Extended Properties='Excel 12.0;HDR=YES';"
                    ' Any connection left from an earlier file is closed before it is replaced.
                    If excelConnection IsNot Nothing Then excelConnection.Close()
                    excelConnection = New OleDbConnection(connectionString)
                    excelConnection.Open()
                Catch ex As Exception
                    JK_Progres_Ukryj(JK_Progres)
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.JK_Bialy, JK_Funkcje_Graficzne._Ikona.JK_Error, "Błąd", ex.Message)
                End Try

                ' If opening failed above, this call throws and the outer handler shows the
                ' message about checking the file type.
                Dim data As DataTable = excelConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

                ComboBox_Arkusz.DataSource = data
                ComboBox_Arkusz.DisplayMember = "TABLE_NAME"
                ComboBox_Arkusz.SelectedIndex = 0
                ComboBox_Arkusz.Enabled = True
                GroupBox_XLS.Enabled = True
                Wczytaj_plik_XLS = True
                Button_WczytajArkusz.Enabled = True
                JK_Progres_Ukryj(JK_Progres)
            End If
        Catch ex As Exception
            GroupBox_XLS.Enabled = False
            JK_Progres_Ukryj(JK_Progres)
            JK_Komunikat(JK_Funkcje_Graficzne._Tlo.JK_Bialy, JK_Funkcje_Graficzne._Ikona.JK_Error, "Błąd", "Sprawdź czy jest wybrany prawidłowy Typ pliku do importu!|||" & ex.Message)
        End Try
    End Function

    Private Function Wczytaj_plik_XML() As Boolean
        Wczytaj_plik_XML = False
        ' A new local dialog shadows the form's OpenFileDialog1, so the name starts at "*.xml"
        ' every time and matching it means the user cancelled.
        Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
        OpenFileDialog1.Filter = "Plik XML|*.xml"
        OpenFileDialog1.FileName = "*.xml"
        OpenFileDialog1.ShowDialog()
        Me.Refresh()
        If OpenFileDialog1.FileName <> "*.xml" Then
            Label_WczytanyPlik.Text = OpenFileDialog1.FileName

            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

            Try
                _wczytane_dane = New ArrayList

                Dim doc As New Xml.XmlDocument
                doc.XmlResolver = Nothing
                Try
                    ' LoadXml parses its argument as XML text, so a file path makes it throw and
                    ' the handler then loads the file from that path.
                    doc.LoadXml(OpenFileDialog1.FileName)
                Catch ex As Exception
                    doc.Load(OpenFileDialog1.FileName)
                End Try

                ' Nodes other than the declaration are cast to XmlElement. Each child element
                ' named Zamowienie becomes one record: a list of {name, text} pairs built from its
                ' own child elements.
                For Each w In doc.ChildNodes
                    If Not TypeOf w Is Xml.XmlDeclaration Then
                        Dim k As Xml.XmlElement = w
                        For Each j As Xml.XmlElement In k.ChildNodes
                            If j.Name = "Zamowienie" Then
                                Dim tablica As New ArrayList
                                For Each t As Xml.XmlElement In j.ChildNodes
                                    tablica.Add({t.Name, t.InnerText})
                                Next
                                _wczytane_dane.Add(tablica)
                            End If
                        Next
                    End If
                Next
                Wczytaj_plik_XML = True
            Catch ex As Exception
                JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.JK_Bialy, JK_Funkcje_Graficzne._Ikona.JK_Error, "Błąd", "Sprawdź czy jest wybrany prawidłowy Typ pliku do importu!|||" & ex.Message)
            End Try
            JK_Progres_Ukryj(JK_Progres)
        End If

        JK_Redukuj_Pamiec()
    End Function

    Private Sub Button_WczytajArkusz_Click(sender As Object, e As EventArgs) Handles Button_WczytajArkusz.Click
        _DataTable = New DataTable
        Dim sqlQuery As String = ""
        Try
            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            sqlQuery = "SELECT  * FROM [" & ComboBox_Arkusz.Text.Trim & "] "
            Dim command As New OleDb.OleDbCommand(sqlQuery, excelConnection)
            Dim dataAdapter As New OleDb.OleDbDataAdapter(command)
            dataAdapter.Fill(_DataTable)

            dataAdapter.Dispose()
            command.Dispose()
            ' The connection is disposed after one read. Choosing another sheet needs the file
            ' opened again, which is why the sheet button is disabled after every read.
            excelConnection.Close()
            excelConnection.Dispose()
            ' Fewer than 12 rows means the sheet cannot reach the data rows, which start at I = 13
            ' (I = 11 for the layout that starts earlier). Both buttons are then disabled.
            If _DataTable.Rows.Count < 12 Then
                Button_Zapisz.Enabled = False
                Button_WczytajArkusz.Enabled = False
                JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.JK_Bialy, JK_Funkcje_Graficzne._Ikona.JK_Error, "Błąd", "Sprawdź czy jest wybrany prawidłowy Typ i Format pliku do importu!")
            Else
                _wczytane_dane = New ArrayList
                For I = 1 To _DataTable.Rows.Count
                    Dim row As DataRow = _DataTable.Rows.Item(I - 1)
                    If RadioButton_Patio.Checked Then
                        Try
                            If I = 3 Then
                                ' The text in column 3 of the third row becomes the document
                                ' remarks. The other layouts take it from row 8, column 2 or row
                                ' 9, column 3.
                                UwagiDokumentuXLS = JK_Null(row.Item(3), "")
                            End If
                            ' The cell is compared with 0 as a number, so a text value is parsed
                            ' with the current culture. Dots become commas first: "2.5" becomes
                            ' "2,5", which parses as 2.5 where the comma is the decimal separator.
                            ' Rows with zero, empty or negative values are skipped.
                            If Replace(JK_Null(row.Item(12), 0), ".", ",") > 0 Then
                                If I > 12 And IIf(demo = True, I <= 17, True) Then
                                    If Not IsDBNull(row("F13")) Then
                                        Dim tablica As New ArrayList
                                        ' Only the first 16 columns are copied. A sheet with fewer
                                        ' columns throws here, so that row is skipped through the
                                        ' handler below.
                                        For k = 0 To 15
                                            Dim column As DataColumn = _DataTable.Columns.Item(k)
                                            tablica.Add(row.Item(column.ColumnName))
                                        Next
                                        _wczytane_dane.Add(tablica)
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            ' A failure in one row is handled here and the loop goes on with the
                            ' next row, so bad rows are dropped without stopping the whole read.
                            oo()
                        End Try
                    ElseIf RadioButton_Patio2.Checked Then
                        Try
                            If I = 3 Then
                                UwagiDokumentuXLS = JK_Null(row.Item(3), "")
                            End If
                            If Replace(JK_Null(row.Item(11), 0), ".", ",") > 0 Then
                                If I > 12 And IIf(demo = True, I <= 17, True) Then
                                    If Not IsDBNull(row("F12")) Then
                                        Dim tablica As New ArrayList
                                        For k = 0 To 15
                                            Dim column As DataColumn = _DataTable.Columns.Item(k)
                                            tablica.Add(row.Item(column.ColumnName))
                                        Next
                                        _wczytane_dane.Add(tablica)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            oo()
                        End Try
                    ElseIf RadioButton_Astra.Checked Then
                        Try
                            If I = 8 Then
                                UwagiDokumentuXLS = JK_Null(row.Item(2), "")
                            End If
                            ' The row-range test comes before the value test here, the reverse of
                            ' the two layouts above. Every column of the row is copied.
                            If I >= 11 And IIf(demo = True, I <= 17, True) Then
                                If Replace(JK_Null(row.Item(8), 0), ".", ",") > 0 Then
                                    If Not IsDBNull(row.Item(8)) Then
                                        Dim tablica As New ArrayList
                                        For k = 0 To _DataTable.Columns.Count - 1
                                            Dim column As DataColumn = _DataTable.Columns.Item(k)
                                            tablica.Add(row.Item(column.ColumnName))
                                        Next
                                        _wczytane_dane.Add(tablica)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            oo()
                        End Try
                    Else
                        If I = 9 Then
                            UwagiDokumentuXLS = JK_Null(row.Item(3), "")
                        End If
                        If I > 12 And IIf(demo = True, I <= 17, True) Then
                            ' A row is kept only when the column named F1 is not null, and all of
                            ' its columns are copied. This branch has no per-row handler, so an
                            ' error here stops the whole loop and goes to the outer handler.
                            If Not IsDBNull(row("F1")) Then
                                Dim tablica As New ArrayList
                                For Each c As DataColumn In _DataTable.Columns
                                    tablica.Add(row.Item(c.ColumnName))
                                Next
                                _wczytane_dane.Add(tablica)
                            End If
                        End If
                    End If
                Next
                Button_Zapisz.Enabled = True
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.JK_Zielony, JK_Funkcje_Graficzne._Ikona.JK_Info, "Informacja", "Wczytano rekordów: " & _wczytane_dane.Count, "", JK_Funkcje_Graficzne._Button_Ikona.JK_OK, "", JK_Funkcje_Graficzne._Button_Ikona.JK_Brak, False)
                Button_WczytajArkusz.Enabled = False
            End If
            JK_Progres_Ukryj(JK_Progres)
        Catch ex As Exception
            JK_Progres_Ukryj(JK_Progres)
            ' The message includes the query, which shows the sheet name that was used.
            JK_Komunikat(JK_Funkcje_Graficzne._Tlo.JK_Bialy, JK_Funkcje_Graficzne._Ikona.JK_Error, "Błąd", "Zapytanie SQL:|" & sqlQuery & "||" & ex.Message)
        End Try
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        demo = _Czy_Wersja_Demo
        ' Writes a value built from the current time under the Parametry2 key each time the form
        ' loads.
        JK_Rejestry.Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345)))
        Me.Text = "Import RO 3 [" & _Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"
        Me.TSL_Status.Text = ""

        ' Each value is the trimmed "quantity,price" column pair for one layout, read with the
        ' same label it was registered under in the constructor.
        Kolejnosc_kolumn_dla_XLS = JK_Rejestry.Rejestr_Odczytaj("Kolejność kolumn dla XLS (ilosć, cena)").ToString.Trim()
        Kolejnosc_kolumn_dla_Patio = JK_Rejestry.Rejestr_Odczytaj("Kolejność kolumn dla Patio (ilosć, cena)").ToString.Trim()
        Kolejnosc_kolumn_dla_Patio2 = JK_Rejestry.Rejestr_Odczytaj("Kolejność kolumn dla Patio2 (ilosć, cena)").ToString.Trim()
        Kolejnosc_kolumn_dla_Astra = JK_Rejestry.Rejestr_Odczytaj("Kolejność kolumn dla Astra (ilosć, cena)").ToString.Trim()
    End Sub
End Class
