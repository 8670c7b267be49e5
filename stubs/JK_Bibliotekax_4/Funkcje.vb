' Replacement of the author's library JK_Bibliotekax_4 (not to be had here): the functions that
' JK_Import_RO3 calls. The database is reached through MySqlConnector.
Imports Microsoft.Win32
Imports MySqlConnector

Public Module JK_Funkcje
    Public _Wspolpraca_Z_Optima As Boolean = False
    Public _Sprawdzac_Wersje As Boolean = True
    Public _Bledy_Do_Logu As Boolean = False
    Public _Bledy_Do_Statusu As Boolean = False
    Public _Polaczenie As MySqlConnection

    ''' <summary>
    ''' Opens the connection named by the settings Serwer_Nazwa ("host" or "host,port"),
    ''' Serwer_Baza_Akronim, Serwer_Uzytkownik and Serwer_Haslo (stored through JK_Kr).
    ''' The form's Tag tells whether it opened. _Moduly names the licence modules the program uses.
    ''' </summary>
    Public Sub Ustal_Connection(_Forma As Form, _Moduly As String)
        Try
            Dim _Serwer() As String = Rejestr_Odczytaj("Serwer_Nazwa").Split(","c)
            Dim _Opis As New MySqlConnectionStringBuilder With {.Server = _Serwer(0), .Database = Rejestr_Odczytaj("Serwer_Baza_Akronim"),
                .UserID = Rejestr_Odczytaj("Serwer_Uzytkownik"), .Password = JK_Kr(Rejestr_Odczytaj("Serwer_Haslo"))}
            If _Serwer.Length > 1 Then _Opis.Port = CUInt(_Serwer(1))
            _Polaczenie = New MySqlConnection(_Opis.ConnectionString)
            _Polaczenie.Open()
            _Forma.Tag = True
        Catch ex As Exception
            _Forma.Tag = False
            JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Blad, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd połączenia", "Nie można połączyć się z bazą danych.||" & ex.Message)
        End Try
    End Sub

    Private Sub Zglos_Blad(_Polecenie As String, ex As Exception)
        If _Bledy_Do_Statusu Then Form_Status_Dodaj_Opis("#C" & ex.Message & " [" & _Polecenie & "]")
        If _Bledy_Do_Logu Then LOG_Zapisz_do_LOGu(ex.Message & " [" & _Polecenie & "]")
    End Sub

    Public Function Tabela_Select(_Kolumny As String, _Tabela As String, _Warunek As String) As DataTable
        Dim _Wynik As New DataTable
        Dim _SQL As String = "SELECT " & _Kolumny & " FROM " & _Tabela & IIf(_Warunek = "", "", " WHERE " & _Warunek)
        Try
            Using _Adapter As New MySqlDataAdapter(_SQL, _Polaczenie)
                _Adapter.Fill(_Wynik)
            End Using
        Catch ex As Exception
            Zglos_Blad(_SQL, ex)
        End Try
        Return _Wynik
    End Function

    Public Function Tabela_WykonajPolecenie(_SQL As String) As Boolean
        Try
            Call New MySqlCommand(_SQL, _Polaczenie).ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Zglos_Blad(_SQL, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row and returns its _Kolumna_Zwrot. Without _Identity the new row's _Kolumna_ID
    ''' is MAX + 1, counted from _Start when the table is empty.
    ''' </summary>
    Public Function Tabela_Insert(_Tabela As String, _Kolumny As String, _Wartosci As String, _Kolumna_ID As String, _Kolumna_Zwrot As String, _Identity As Boolean, _Start As Integer) As Object
        Dim _SQL As String = "SELECT COALESCE(MAX(" & _Kolumna_ID & "), " & _Start & ") + 1 FROM " & _Tabela
        Try
            Dim _ID As Object = Nothing
            If Not _Identity Then
                _ID = New MySqlCommand(_SQL, _Polaczenie).ExecuteScalar
                _Kolumny = _Kolumna_ID & ", " & _Kolumny
                _Wartosci = _ID & ", " & _Wartosci
            End If
            _SQL = "INSERT INTO " & _Tabela & " (" & _Kolumny & ") VALUES (" & _Wartosci & ")"
            Dim _Polecenie As New MySqlCommand(_SQL, _Polaczenie)
            _Polecenie.ExecuteNonQuery()
            If _Identity Then _ID = _Polecenie.LastInsertedId
            Return Tabela_Select(_Kolumna_Zwrot, _Tabela, _Kolumna_ID & " = " & _ID).Rows(0)(0)
        Catch ex As Exception
            Zglos_Blad(_SQL, ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>Reversible cipher for stored passwords: JK_Kr(JK_Kr(x)) = x.</summary>
    Public Function JK_Kr(_Tekst As String) As String
        Dim _Wynik As New System.Text.StringBuilder
        For Each _Znak As Char In _Tekst
            Dim k As Integer = AscW(_Znak)
            ' Printable ASCII is mirrored within 32..126; lower-case letters map to lower-case letters.
            _Wynik.Append(If(k >= 32 And k <= 126, ChrW(32 + (155 - (k - 32)) Mod 95), _Znak))
        Next
        Return _Wynik.ToString
    End Function

    Public Function JK_LastChar(_Tekst As String, _Znak As String) As String
        Return IIf(_Tekst.EndsWith(_Znak), _Tekst, _Tekst & _Znak)
    End Function

    Public Function JK_Null(_Wartosc As Object, _Domyslna As Object) As Object
        Return IIf(IsDBNull(_Wartosc) Or _Wartosc Is Nothing, _Domyslna, _Wartosc)
    End Function

    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>Empty: a place for a breakpoint in the callers' Catch blocks.</summary>
    Public Sub oo()
    End Sub
End Module

Public Module JK_Rejestry
    ' The program's settings and parameters, under the current user's registry key of the program.
    Friend ReadOnly _Klucz As String = "Software\JK\" & Application.ProductName
    Public MyApp_Par_Dodatkowe As New JK_Parametry

    Public Sub Rejestr_Zapisz(_Nazwa As String, _Wartosc As String)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(_Klucz)
            k.SetValue(_Nazwa, _Wartosc)
        End Using
    End Sub

    Public Function Rejestr_Odczytaj(_Nazwa As String) As String
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(_Klucz)
            Return CStr(k.GetValue(_Nazwa, ""))
        End Using
    End Function

    ''' <summary>The ERP's folder, setting Optima_Sciezka.</summary>
    Public Function Rejestr_Odczytaj_Sciezka_Optima() As String
        Return Rejestr_Odczytaj("Optima_Sciezka")
    End Function
End Module

Public Class JK_Parametry
    ''' <summary>Registers a parameter of the program: its default is written when the setting is absent.</summary>
    Public Sub AddNew(_Nazwa As String, _Domyslna As String, _Opis As String)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(_Klucz)
            If k.GetValue(_Nazwa) Is Nothing Then k.SetValue(_Nazwa, _Domyslna)
        End Using
    End Sub
End Class

''' <summary>There is no licence server here: this stand-in always answers demo.</summary>
Public Module Module_JK_Licencja
    Public ReadOnly Property _Czy_Wersja_Demo As Boolean = True
    Public ReadOnly Property _Licencja_Wersja As String = "<demo>"
End Module

Public Module Module_Form_Status
    Public _Form_Status As Form_Status

    ''' <summary>Adds a line to the status window; #C (error), #P (warning) or #Z (success) in front picks its colour.</summary>
    Public Sub Form_Status_Dodaj_Opis(_Tekst As String)
        If _Form_Status Is Nothing OrElse _Form_Status.IsDisposed Then _Form_Status = New Form_Status
        If Not _Form_Status.Visible Then _Form_Status.Show()
        Dim _Kolor As Color = Color.Black
        Select Case Left(_Tekst, 2)
            Case "#C" : _Kolor = Color.Red
            Case "#P" : _Kolor = Color.DarkOrange
            Case "#Z" : _Kolor = Color.Green
        End Select
        If _Kolor <> Color.Black Then _Tekst = Mid(_Tekst, 3)
        With _Form_Status.RichTextBox_Opis
            .SelectionStart = .TextLength
            .SelectionColor = _Kolor
            .AppendText(_Tekst & vbCrLf)
        End With
        _Form_Status.Refresh()
    End Sub

    ''' <summary>Appends a dated line to the day's log in the folder of the parameter "Folder plików LOG eksportu".</summary>
    Public Sub LOG_Zapisz_do_LOGu(_Tekst As String)
        Try
            IO.File.AppendAllText(JK_LastChar(Rejestr_Odczytaj("Folder plików LOG eksportu"), "\") & "LOG_" & Format(Now, "yyyyMMdd") & ".txt", Now & " " & _Tekst & vbCrLf)
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CNie można zapisać LOGu: " & ex.Message)
        End Try
    End Sub
End Module
