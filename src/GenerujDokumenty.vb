' Builds one ERP document from the rows in _wczytane_dane and saves it through the CDN COM
' objects. Generuj_Dokumenty drives the sequence: automatic login, then a session, then a new
' document for a fixed placeholder contractor. Dodaj_Pozycje_Faktury then adds one position per
' row, the document is saved only if positions exist, and the user is logged out. Rows come in
' fixed-column table layouts or as XML key/value pairs, picked by Form1's radio buttons. The
' session, document and current product are shared module fields, so these calls only work in that
' order.
Imports CDNBase
Imports CDNHlmn
Imports CDNTwrb1
Imports CDNHeal
Imports JK_Bibliotekax_4

Module GenerujDokumenty
    Public _Application As CDNBase.Application
    Public _Login As ILogin
    ''' <summary>
    ''' Created in Generuj_Dokumenty after login and used by Dodaj_Pozycje_Faktury and Zapis_Sesji;
    ''' the document and its positions live in this session until Save.
    ''' </summary>
    Public _Sesja As AdoSession
    Private Faktury As DokumentyHaMag
    Private Faktura As IDokumentHaMag
    Private Kontrahenci As CDNBase.ICollection
    Private Kontrahent As CDNHeal.IKontrahent
    Private Towary As CDNTwrb1.Towary
    Private Towar As CDNTwrb1.Towar
    Private FormyPlatnosci As CDNBase.ICollection
    Public Magazyny As CDNHlmn.Magazyny
    Public _Magazyn_ID As Integer = 1
    Private _Magazyn As String = ""
    Private Magazyn_Zrodlowy As IMagazyn
    Private Magazyn_Docelowy As IMagazyn

    ''' <summary>
    ''' One ArrayList per source row. For the table layouts it holds column values by index; for the
    ''' XML order it holds String() pairs of {key, value} read by Odszukaj_Wartosc.
    ''' </summary>
    Public _wczytane_dane As New ArrayList
    Public _DataTable As New DataTable

    Public _Kontrahent As Integer
    ''' <summary>
    ''' Each order string is "quantityIndex,priceIndex", e.g. "9,10" makes a position take Ilosc
    ''' from column 9 and CenaT from column 10. The XLS string serves the Derform layout.
    ''' </summary>
    Public Kolejnosc_kolumn_dla_XLS, Kolejnosc_kolumn_dla_Patio As String
    Public UwagiDokumentuXLS As String = ""
    Public Kolejnosc_kolumn_dla_Patio2 As String
    Public Kolejnosc_kolumn_dla_Astra As String
    ''' <summary>
    ''' Reset at the start of Generuj_Dokumenty and set only when an exception escapes it, so
    ''' callers can read it after the run.
    ''' </summary>
    Public GenerujDokumenty_BLAD As Boolean = False

    ''' <summary>
    ''' Returns True only when Login ran without throwing and HASPErrorDesc is blank; every failure
    ''' is reported to the status form instead of being thrown.
    ''' </summary>
    Function LogowanieAutomatyczne() As Boolean
        Dim _Zwrocic As Boolean = False
        Module_Form_Status.Form_Status_Dodaj_Opis("Rozpoczynam logowanie do Optimy...")

        Try
            Dim _User As String = Rejestr_Odczytaj("Nakladka_Operator")
            ' The stored password passes through JK_Kr before use; the raw registry value is not
            ' sent to Login.
            Dim _Pass As String = JK_Kr(Rejestr_Odczytaj("Nakladka_Haslo"))
            ' The registry holds the database name with its "CDN_" prefix, e.g. "CDN_Firma", while
            ' Login receives "Firma".
            Dim _Baza As String = Replace(Rejestr_Odczytaj("Serwer_Baza_Akronim"), "CDN_", "")

            _Application = New ApplicationClass
            Rejestr_Odczytaj_Sciezka_Optima()
            ' The working directory is pointed at the installation folder before LockApp and
            ' Login, which run relative to it.
            Environment.CurrentDirectory = Rejestr_Odczytaj_Sciezka_Optima()

            My.Computer.FileSystem.CurrentDirectory = Rejestr_Odczytaj_Sciezka_Optima()

            _Application.LockApp(513, 5000)
            ' LockApp here is paired with UnlockApp in Wylogowanie, so every successful path must
            ' end with logout.
            _Login = _Application.Login(_User, _Pass, _Baza)

            ' A non-blank HASPErrorDesc counts as failure even though Login returned; the text is
            ' shown with the same #C prefix used for the other errors.
            If _Application.HASPErrorDesc.Trim <> "" Then
                Form_Status_Dodaj_Opis("#C" & _Application.HASPErrorDesc.Trim)
            Else
                _Zwrocic = True
                Module_Form_Status.Form_Status_Dodaj_Opis("Logowanie do Optimy poprawne.")
            End If
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CBłąd logowania do Optimy! " & vbNewLine & ex.Message)
        End Try

        Return _Zwrocic
    End Function

    ''' <summary>
    ''' Commits everything added to _Sesja, including the document and its positions. A failure is
    ''' shown in a message box and not rethrown, so Generuj_Dokumenty still reports the document as
    ''' saved.
    ''' </summary>
    Sub Zapis_Sesji()
        LOG_Zapisz_do_LOGu("Zapisuję do bazy...")

        Try
            _Sesja.Save()
        Catch ex As Exception
            JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Blad, JK_Funkcje_Graficzne._Ikona.Blad, "Uwaga", ex.Message)
        End Try

        LOG_Zapisz_do_LOGu("Zapisano do bazy.")
    End Sub
    ''' <summary>
    ''' Drops the login, releases the lock taken in LogowanieAutomatyczne and clears _Application.
    ''' Called even after a failed login, so its caller wraps it in a Try.
    ''' </summary>
    Sub Wylogowanie()
        LOG_Zapisz_do_LOGu("Wylogowanie z Opt!my...")

        _Login = Nothing
        _Application.UnlockApp()
        _Application = Nothing

        LOG_Zapisz_do_LOGu("Wylogowano z Opt!my.")
    End Sub

    ''' <summary>
    ''' Maps a source unit to a unit name known to the ERP. It first checks the ERP's own unit
    ''' groups, then the local mapping table, then asks the user and remembers the answer. Every
    ''' path returns a non-empty upper-case name, with "SZT" as the fallback.
    ''' </summary>
    Private Function sprawdz_JM(par As String) As String
        ' Apostrophes are doubled so the value stays a single SQL string literal; the same is done
        ' in the other queries built here.
        Dim _Tabela As DataTable = Tabela_Select("Gru_Nazwa", "CDN.Grupy", "(Gru_Typ = 32) and (Gru_Nazwa = '" & par.Replace("'", "''") & "')")
        If _Tabela.Rows.Count = 0 Then
            ' Local mapping from source units to ERP units, filled by earlier answers to the
            ' dialog below.
            Dim _Tablica_SQL As DataTable = Tabela_Select("*", "JK_Import_RO3", "RO3_JM = '" & par.Replace("'", "''") & "'")
            If _Tablica_SQL.Rows.Count <> 0 Then
                Return _Tablica_SQL.Rows(0)("RO3_JM_OPT").ToString.Trim.ToUpper
            Else
                ' The dialog is pre-filled with SZT, so accepting it unchanged stores a SZT
                ' mapping for this unit.
                Dim _Form As New JK_Form_Wprowadz
                _Form.Label.Text = "Podaj jednostkę z Optimy dla jednostki: " & par
                _Form.TextBox.Text = "SZT"
                _Form.Width = _Form.Label.Width + 50
                _Form.Height = _Form.Height + 25
                _Form.TopMost = True
                _Form.Refresh()

                If _Form.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' A blank or cancelled answer returns SZT without storing anything, so the
                    ' user is asked again for this unit next time.
                    If _Form.TextBox.Text.Trim = "" Then
                        Module_Form_Status.Form_Status_Dodaj_Opis("#P jednostką będzie SZT")
                        Return "SZT"
                    Else
                        ' The mapping is stored trimmed and upper-cased, so later imports of the
                        ' same unit skip the dialog.
                        Tabela_Insert("JK_Import_RO3", "RO3_JM, RO3_JM_OPT", "'" & par.Trim.ToUpper.Replace("'", "''") & "','" & _Form.TextBox.Text.Trim.ToUpper.Replace("'", "''") & "'", "RO3_ID", "RO3_ID", False, 0)
                        Return _Form.TextBox.Text.Trim.ToUpper
                    End If
                Else
                    Module_Form_Status.Form_Status_Dodaj_Opis("#P jednostką będzie SZT")
                    Return "SZT"
                End If
            End If
        Else
            Return par.Trim.ToUpper
        End If
    End Function

    ''' <summary>
    ''' Linear search over {key, value} pairs; returns the value of the first matching key, or an
    ''' empty string when the key is absent.
    ''' </summary>
    Private Function Odszukaj_Wartosc(_Par As Object, _CoSzukac As String) As String
        Dim wartosc As String = ""

        For Each element As String() In _Par
            If element(0) = _CoSzukac Then
                wartosc = element(1)
                Exit For
            End If
        Next

        Return wartosc
    End Function

    ''' <summary>
    ''' Adds one position to Faktura for each row of _wczytane_dane and needs _Sesja and Faktura to
    ''' exist. Rows whose product cannot be found or created, or whose position fails, are reported
    ''' and skipped, and the loop continues.
    ''' </summary>
    Sub Dodaj_Pozycje_Faktury()
        Form_Status_Dodaj_Opis("Dodaję pozycje dokumentu...")
        Dim indeks As Integer = 0
        ' The Derform, Patio, Patio 2 and Astra layouts each have their own branch below. The final
        ' Else branches handle the key/value format of the XML order.
        Dim _Czy_Derform As Boolean = Form1.RadioButton_Derform.Checked

        For Each element As ArrayList In _wczytane_dane

            Dim _Wartosc_Kolumny_1c As String = ""
            Dim _Szukaj As Boolean
            indeks = indeks + 1


            ' In the demo build the sixth row ends the loop, so at most five rows are processed.
            If Module_JK_Licencja._Czy_Wersja_Demo = True Then
                If indeks > 5 Then
                    Form_Status_Dodaj_Opis("#CWersja DEMO zapisuje tylko 5 pozycji dokumentu!")
                    Exit For
                End If
            End If

            If _Czy_Derform Then
                ' The all-# format turns a numeric cell into plain digits with no decimal part or
                ' exponent, e.g. 5.901234123457E+12 becomes "5901234123457". Line breaks and tabs
                ' are then stripped so the value can be used as a code.
                _Wartosc_Kolumny_1c = Format(element(8), "################").Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, "")

            ElseIf Form1.RadioButton_Patio.Checked Or Form1.RadioButton_Astra.Checked Then
                _Wartosc_Kolumny_1c = element(2).ToString.Replace("'", "").Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, "")

            ElseIf Form1.RadioButton_Patio2.Checked Then
                _Wartosc_Kolumny_1c = element(2).ToString.Replace("'", "").Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, "")

            Else
                ' XML rows identify the product by the ZaE_TwrEAN value; a missing key gives an
                ' empty string.
                _Wartosc_Kolumny_1c = Odszukaj_Wartosc(element, "ZaE_TwrEAN").Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, "")
            End If

            Form_Status_Dodaj_Opis("     szukam towar (" & indeks & "): " & _Wartosc_Kolumny_1c)
            Form1.TSL_Status.Text = "szukam towar (" & indeks & "): " & _Wartosc_Kolumny_1c
            _Szukaj = False

            If _Czy_Derform Then
                ' Dots become commas before the implicit number conversion, so "2.5" is read as
                ' 2,5 under a comma-decimal culture. Only a quantity above zero lets the row go
                ' on. This check uses a fixed column per layout, while the quantity written to the
                ' position comes from the configured order string.
                _Szukaj = Replace(element(9), ".", ",") > 0
            ElseIf Form1.RadioButton_Patio.Checked Then
                _Szukaj = Replace(element(12), ".", ",") > 0
            ElseIf Form1.RadioButton_Patio2.Checked Then
                _Szukaj = Replace(element(11), ".", ",") > 0
            ElseIf Form1.RadioButton_Astra.Checked Then
                _Szukaj = Replace(element(8), ".", ",") > 0
            Else
                _Szukaj = Replace(Odszukaj_Wartosc(element, "ZaE_Ilosc"), ".", ",") > 0
            End If


            ' A row without a quantity has no product looked up, so it adds no position.
            Dim _Dodac_pozycje As Boolean = _Szukaj
            If _Szukaj = True Then
                Try
                    ' Lookups cascade: product code, then main EAN, then the extra-EAN table, then
                    ' catalogue number, and finally a new product. Each step is reached only when
                    ' the previous Item call throws.
                    Towar = _Sesja.CreateObject("CDN.Towary").Item("Twr_KOD = '" & _Wartosc_Kolumny_1c.Replace("'", "''") & "'")
                Catch x As Exception
                    Try
                        Towar = _Sesja.CreateObject("CDN.Towary").Item("Twr_EAN = '" & _Wartosc_Kolumny_1c.Replace("'", "''") & "'")
                    Catch x2 As Exception
                        ' Products can carry extra EANs in CDN.TwrEan; a hit gives the product ID,
                        ' which is then loaded directly.
                        Dim _DataTable As DataTable = Tabela_Select("TwE_TwrID", "CDN.TwrEan", "TwE_EAN = '" & _Wartosc_Kolumny_1c.Replace("'", "''") & "'")
                        If _DataTable.Rows.Count > 0 Then
                            Towar = _Sesja.CreateObject("CDN.Towary").Item("Twr_TwrID = " & _DataTable.Rows(0)("TwE_TwrID"))
                        Else
                            Try
                                ' Table layouts search the catalogue number with column 2, while
                                ' XML rows use ZaE_TwrKod.
                                If _Czy_Derform Or Form1.RadioButton_Patio.Checked Or Form1.RadioButton_Astra.Checked Then
                                    Towar = _Sesja.CreateObject("CDN.Towary").Item("Twr_NumerKat = '" & element(2).ToString.Replace("'", "") & "'")
                                ElseIf Form1.RadioButton_Patio2.Checked Then
                                    Towar = _Sesja.CreateObject("CDN.Towary").Item("Twr_NumerKat = '" & element(2).ToString.Replace("'", "") & "'")
                                Else
                                    Towar = _Sesja.CreateObject("CDN.Towary").Item("Twr_NumerKat = '" & Odszukaj_Wartosc(element, "ZaE_TwrKod").Replace("'", "''") & "'")
                                End If

                            Catch y As Exception
                                Try
                                    Module_Form_Status.Form_Status_Dodaj_Opis("#P     nie znalazłem towaru: " & _Wartosc_Kolumny_1c & "   zakładam nowy...")

                                    ' The new product is created and saved in its own session, so
                                    ' it exists before the document is saved. Only its ID is used
                                    ' later by the position in _Sesja.
                                    Dim Sesja As ISession = _Login.CreateSession
                                    Towary = Sesja.CreateObject("CDN.Towary")
                                    Towar = Towary.AddNew

                                    If _Czy_Derform Or Form1.RadioButton_Patio.Checked Or Form1.RadioButton_Astra.Checked Then
                                        Towar.Stawka = 23
                                        Towar.Flaga = 2
                                        Towar.StawkaZak = 23
                                        Towar.Flaga = 2
                                        Towar.Kod = _Wartosc_Kolumny_1c
                                        Towar.Nazwa = element(3)
                                        Towar.EAN = _Wartosc_Kolumny_1c
                                        Towar.JM = sprawdz_JM("szt")
                                        ' Patio and Astra take the supplier code from column 1,
                                        ' while Derform takes it from column 2.
                                        Towar.KodDostawcy = IIf(Form1.RadioButton_Patio.Checked Or Form1.RadioButton_Astra.Checked, element(1).ToString.Replace("'", ""), element(2).ToString.Replace("'", ""))
                                    ElseIf Form1.RadioButton_Patio2.Checked Then
                                        Towar.Stawka = 23
                                        Towar.Flaga = 2
                                        Towar.StawkaZak = 23
                                        Towar.Flaga = 2
                                        Towar.Kod = _Wartosc_Kolumny_1c
                                        Towar.Nazwa = element(3)
                                        Towar.EAN = _Wartosc_Kolumny_1c
                                        Towar.JM = sprawdz_JM("szt")
                                    Else
                                        ' XML rows carry their own VAT rate, converted with the
                                        ' same dot-to-comma rule; the table layouts use a fixed
                                        ' 23.
                                        Towar.Stawka = CDbl(Odszukaj_Wartosc(element, "ZaE_StawkaPod").Replace(".", ","))
                                        Towar.Flaga = 2
                                        Towar.StawkaZak = CDbl(Odszukaj_Wartosc(element, "ZaE_StawkaPod").Replace(".", ","))
                                        Towar.Flaga = 2
                                        Towar.Kod = _Wartosc_Kolumny_1c
                                        Towar.Nazwa = Odszukaj_Wartosc(element, "ZaE_TwrNazwa")
                                        Towar.EAN = _Wartosc_Kolumny_1c
                                        Towar.JM = sprawdz_JM(Odszukaj_Wartosc(element, "ZaE_JmZ"))
                                        Towar.KodDostawcy = Odszukaj_Wartosc(element, "ZaE_TwrKod")
                                    End If

                                    Sesja.Save()

                                    JK_Redukuj_Pamiec()

                                    Form1.TSL_Status.Text = "dodałem towar: " & _Wartosc_Kolumny_1c
                                    Form_Status_Dodaj_Opis("     dodałem towar: " & _Wartosc_Kolumny_1c)
                                Catch z As Exception
                                    ' When product creation fails the row gets no position, and
                                    ' Towar may still hold the previous row's product, which is
                                    ' why this flag rather than Towar decides.
                                    _Dodac_pozycje = False
                                    Module_Form_Status.Form_Status_Dodaj_Opis("#C     błąd dodawania towaru: " & _Wartosc_Kolumny_1c & " - " & z.Message)
                                End Try
                            End Try
                        End If
                    End Try
                End Try
            End If

            ' _Dodac_pozycje is true only when the quantity check passed and a product was found
            ' or created.
            If _Dodac_pozycje = True Then
                Try

                    Dim Pozycje As CDNBase.ICollection = Faktura.Elementy
                    Dim Pozycja As IElementHaMag

                    Pozycja = Pozycje.AddNew(Nothing)

                    Pozycja.TowarID = Towar.ID

                    If _Czy_Derform Then
                        ' The order string yields a column index as text, e.g. "9,10" gives "9",
                        ' which the indexer converts to element 9.
                        Pozycja.Ilosc = Replace(element(Kolejnosc_kolumn_dla_XLS.Split(",")(0)), ".", ",")
                        Pozycja.CenaT = Replace(element(Kolejnosc_kolumn_dla_XLS.Split(",")(1)), ".", ",")
                    ElseIf Form1.RadioButton_Patio.Checked Then
                        Pozycja.Ilosc = Replace(element(Kolejnosc_kolumn_dla_Patio.Split(",")(0)), ".", ",")
                        Pozycja.CenaT = Replace(element(Kolejnosc_kolumn_dla_Patio.Split(",")(1)), ".", ",")
                    ElseIf Form1.RadioButton_Patio2.Checked Then
                        Pozycja.Ilosc = Replace(element(Kolejnosc_kolumn_dla_Patio2.Split(",")(0)), ".", ",")
                        Pozycja.CenaT = Replace(element(Kolejnosc_kolumn_dla_Patio2.Split(",")(1)), ".", ",")
                    ElseIf Form1.RadioButton_Astra.Checked Then
                        Pozycja.Ilosc = Replace(element(Kolejnosc_kolumn_dla_Astra.Split(",")(0)), ".", ",")
                        Pozycja.CenaT = Replace(element(Kolejnosc_kolumn_dla_Astra.Split(",")(1)), ".", ",")
                    Else
                        ' XML rows take the quantity from ZaE_Ilosc and the price from
                        ' ZaE_CenaUzgodniona.
                        Pozycja.Ilosc = Replace(Odszukaj_Wartosc(element, "ZaE_Ilosc"), ".", ",")
                        Pozycja.CenaT = Replace(Odszukaj_Wartosc(element, "ZaE_CenaUzgodniona"), ".", ",")
                    End If

                    Form_Status_Dodaj_Opis("Dodano pozycje - " & Pozycja.TowarKod & "  ilość: " & Pozycja.Ilosc & "  cena: " & Pozycja.CenaT)
                    Form1.TSL_Status.Text = "Dodano pozycje - " & Pozycja.TowarKod & "  ilość: " & Pozycja.Ilosc & "  cena: " & Pozycja.CenaT
                Catch X As Exception
                    ' A failed position is only reported; the document keeps the positions already
                    ' added and the loop moves to the next row.
                    Module_Form_Status.Form_Status_Dodaj_Opis("#C     błąd dodawania pozycji: " & _Wartosc_Kolumny_1c & " - " & X.Message)
                End Try
            End If
        Next
        Form_Status_Dodaj_Opis("Dodałem pozycje dokumentu.")
    End Sub

    ''' <summary>
    ''' Entry point for one import run. Any exception escaping login, document setup, the position
    ''' loop or the save sets GenerujDokumenty_BLAD and shows the inner exception's message when one
    ''' exists. Logout always runs afterwards.
    ''' </summary>
    Sub Generuj_Dokumenty()
        GenerujDokumenty_BLAD = False

        Try
            If LogowanieAutomatyczne() Then
                _Sesja = _Login.CreateSession()

                ' The collections are created in _Sesja, so the new document is saved with the
                ' same Save as its positions.
                Faktury = _Sesja.CreateObject("CDN.DokumentyHaMag", Nothing)
                Kontrahenci = _Sesja.CreateObject("CDN.Kontrahenci", Nothing)

                Faktura = Faktury.AddNew()

                Form_Status_Dodaj_Opis("Zakładam dokument... ")
                Faktura.Rodzaj = 308000
                Faktura.TypDokumentu = 308
                Faktura.Bufor = 1

                ' In the Majewski layout the document remark is the loaded file's label text; the
                ' other layouts use UwagiDokumentuXLS filled elsewhere.
                If Form1.RadioButton_Majewski.Checked Then
                    Faktura.Uwagi = Form1.Label_WczytanyPlik.Text
                Else
                    Faktura.Uwagi = UwagiDokumentuXLS
                End If

                ' Every document goes to the contractor with code !NIEOKREŚLONY!; if that record
                ' is missing, Item throws and the whole run is reported as an error.
                Kontrahent = Kontrahenci.Item("Knt_Kod = '!NIEOKREŚLONY!'")


                Faktura.Podmiot = Kontrahent
                Dodaj_Pozycje_Faktury()

                ' A document with no positions is never saved; its session is simply dropped at
                ' logout.
                If Faktura.Elementy.Count > 0 Then
                    Zapis_Sesji()


                    JK_Redukuj_Pamiec()

                    Form_Status_Dodaj_Opis("#ZZapisano dokument " & Faktura.NumerPelny)
                End If
            End If

        Catch x As Exception
            GenerujDokumenty_BLAD = True
            If IsNothing(x.InnerException) = False Then
                Form_Status_Dodaj_Opis("#CBłąd: " & x.InnerException.Message)
            Else
                Form_Status_Dodaj_Opis("#CBłąd: " & x.Message)
            End If
        End Try

        ' Logout runs even when login failed; the empty Catch keeps its errors, such as a missing
        ' application object, from reaching the caller.
        Try
            Wylogowanie()
        Catch ex As Exception

        End Try

    End Sub

End Module
