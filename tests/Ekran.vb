' Drives Form1 as a user does, on one UI thread, against the stand-in database (stubs/db/start.sh),
' and answers its modal dialogs.
Imports JK_Bibliotekax_4

''' <summary>
''' Drives Form1 from a test thread. Every action is marshalled onto one UI thread, and a timer on
''' that thread answers the modal dialogs that the action opens.
''' </summary>
Public Module Ekran
    ''' <summary>Answers for the next file dialogs and input boxes; when none is left, they are cancelled.</summary>
    Public Odpowiedzi As New Queue(Of String)
    ''' <summary>The title and text of each modal dialog shown.</summary>
    Public Komunikaty As New List(Of String)
    ''' <summary>
    ''' A control created on the UI thread. Invoke on it runs actions on that thread. It stays
    ''' Nothing until the first Na_Ekranie call.
    ''' </summary>
    Private _Kontrolka As Control
    ''' <summary>
    ''' A WinForms timer ticks on the thread that created it and needs a message loop there. It is
    ''' therefore created inside the UI thread, just before Application.Run.
    ''' </summary>
    Private WithEvents _Zegar As Timer
    Private _Forma As JK_Import_RO3.Form1

    ''' <summary>
    ''' Invoke blocks until the action ends. If the action opens a modal dialog, Invoke returns only
    ''' after _Zegar's ticks have closed it, and ticks keep arriving because the dialog runs its own
    ''' message loop.
    ''' </summary>
    Public Sub Na_Ekranie(_Akcja As Action)
        If _Kontrolka Is Nothing Then
            ' The test thread waits on this event so it cannot call Invoke before _Kontrolka
            ' exists and has a handle.
            Dim _Gotowe As New Threading.ManualResetEvent(False)
            Dim _Watek As New Threading.Thread(Sub()
                                                   _Kontrolka = New Control
                                                   _Kontrolka.CreateControl()
                                                   _Zegar = New Timer With {.Interval = 200, .Enabled = True}
                                                   _Gotowe.Set()
                                                   Application.Run()
                                               End Sub) With {.IsBackground = True}
            _Watek.SetApartmentState(Threading.ApartmentState.STA)
            _Watek.Start()
            _Gotowe.WaitOne()
        End If
        _Kontrolka.Invoke(_Akcja)
    End Sub

    ''' <summary>
    ''' Runs every 200 ms. Forms that are not modal, or that have no AcceptButton, are left alone.
    ''' The forms are copied with ToArray first, because clicking a button closes its form and
    ''' changes OpenForms.
    ''' </summary>
    Private Sub Odpowiedz() Handles _Zegar.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            If Not f.Modal OrElse f.AcceptButton Is Nothing Then Continue For
            Dim _Kontrolki = Wszystkie(f)
            Komunikaty.Add(f.Text & ": " & String.Join(" ", _Kontrolki.OfType(Of Label).Select(Function(l) l.Text)))
            ' AndAlso binds tighter than OrElse. So the field is the first TextBox, or the first
            ' ComboBox whose text can be typed.
            Dim _Pole = _Kontrolki.FirstOrDefault(Function(c) TypeOf c Is TextBox OrElse TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown)
            ' A dialog without a field is only acknowledged. A dialog with a field takes the next
            ' queued answer, and is cancelled when the queue is empty.
            If _Pole Is Nothing Then
                f.AcceptButton.PerformClick()
            ElseIf Odpowiedzi.Count = 0 Then
                f.CancelButton.PerformClick()
            Else
                _Pole.Text = Odpowiedzi.Dequeue
                f.AcceptButton.PerformClick()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first: each control comes before its own children, so labels and fields are found
    ''' however deeply they are nested.
    ''' </summary>
    Private Function Wszystkie(c As Control) As List(Of Control)
        Dim _Lista As New List(Of Control)
        For Each d As Control In c.Controls
            _Lista.Add(d)
            _Lista.AddRange(Wszystkie(d))
        Next
        Return _Lista
    End Function

    ''' <summary>
    ''' The program's main form, the default instance that GenerujDokumenty reads. The first call
    ''' writes the settings for the stand-ins, drops JK_Import_RO3 and the parameters, then creates
    ''' and shows the form as the program does.
    ''' </summary>
    Public Function Program() As JK_Import_RO3.Form1
        ' Only the first call prepares the environment and the form. Later calls return the cached
        ' form.
        If _Forma Is Nothing Then
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\JK\" & Application.ProductName, False)
            ' These are name/value pairs. The port comes from JK_DB_PORT, or 3317 when that is
            ' unset. The passwords are stored through JK_Kr because Ustal_Connection passes the
            ' stored value through JK_Kr again.
            Dim _Ustawienia = {"Serwer_Nazwa", "127.0.0.1," & If(Environment.GetEnvironmentVariable("JK_DB_PORT"), "3317"),
                "Serwer_Baza_Akronim", "CDN_Firma", "Serwer_Uzytkownik", "jk", "Serwer_Haslo", JK_Kr("optima"),
                "Nakladka_Operator", "ADMIN", "Nakladka_Haslo", JK_Kr("admin"), "Optima_Sciezka", IO.Path.GetTempPath,
                "Folder plików LOG eksportu", IO.Path.GetTempPath}
            For i = 0 To _Ustawienia.Length - 1 Step 2
                JK_Rejestry.Rejestr_Zapisz(_Ustawienia(i), _Ustawienia(i + 1))
            Next
            ' The throwaway form only receives the Tag that tells whether the connection opened.
            ' This connection is the one that Tabela_* and Wartosc then use.
            Ustal_Connection(New Form, "")
            Tabela_WykonajPolecenie("DROP TABLE IF EXISTS JK_Import_RO3")
            Tabela_WykonajPolecenie("DELETE FROM CDN.Towary WHERE Twr_Kod LIKE 'NOWY%'")
            Na_Ekranie(Sub()
                           ' The form is created inside Na_Ekranie so that it belongs to the UI
                           ' thread the timer runs on.
                           _Forma = JK_Import_RO3.My.MyProject.Forms.Form1
                           _Forma.Show()
                       End Sub)
        End If
        Return _Forma
    End Function

    ''' <summary>
    ''' Answers are queued before the click, so they are waiting by the time the click's dialogs
    ''' open.
    ''' </summary>
    Public Sub Kliknij(_Przycisk As Button, ParamArray _Odpowiedzi() As String)
        Array.ForEach(_Odpowiedzi, AddressOf Odpowiedzi.Enqueue)
        Na_Ekranie(Sub() _Przycisk.PerformClick())
    End Sub

    Public Sub Wczytaj(_Uklad As RadioButton, _Plik As String)
        Na_Ekranie(Sub() _Uklad.Checked = True)
        Kliknij(Program.Button_Wczytaj, _Plik)
    End Sub

    ''' <summary>Clicks Button_Zapisz; gives the positions of the documents it saved.</summary>
    Public Function Generuj() As DataTable
        ' This is the highest document ID before the click, or 0 on an empty table. For example,
        ' with 5 here and documents 6 and 7 saved by the click, the filter "DoN_DokID > 5" returns
        ' only their positions.
        Dim _Ostatni = Tabela_Select("COALESCE(MAX(DoN_DokID), 0)", "CDN.DokHaMag", "").Rows(0)(0)
        ' The status window is cleared on the UI thread that owns it, so Status() afterwards shows
        ' only this run's lines.
        If _Form_Status IsNot Nothing Then Na_Ekranie(AddressOf _Form_Status.RichTextBox_Opis.Clear)
        Kliknij(Program.Button_Zapisz)
        Return Tabela_Select("DoN_Uwagi, DoN_TypDokumentu, DoN_Bufor, Knt_Kod, Twr_Kod, Twr_JM, DoE_Ilosc, DoE_CenaT",
            "CDN.DokHaMag JOIN CDN.Kontrahenci ON Knt_KntID = DoN_PodmiotID JOIN CDN.DokHaMagElem ON DoE_DokID = DoN_DokID JOIN CDN.Towary ON Twr_TwrID = DoE_TowarID",
            "DoN_DokID > " & _Ostatni & " ORDER BY DoE_ElemID")
    End Function

    ''' <summary>Each position as "code quantity price", e.g. "KRZ-01 2,5 10,5".</summary>
    Public Function Pozycje(_Tabela As DataTable) As String()
        ' CDbl values are formatted in the current culture, which decides the decimal separator.
        Return _Tabela.Rows.Cast(Of DataRow).Select(Function(w) $"{w("Twr_Kod")} {CDbl(w("DoE_Ilosc"))} {CDbl(w("DoE_CenaT"))}").ToArray
    End Function

    ''' <summary>
    ''' Throws NullReferenceException while nothing has been written to the status window, because
    ''' _Form_Status is still Nothing.
    ''' </summary>
    Public Function Status() As String
        Return _Form_Status.RichTextBox_Opis.Text
    End Function
End Module
