' Replacement of the author's library JK_Bibliotekax_4 (not to be had here): its forms and dialogs.

''' <summary>The base form: a status strip with TSL_Status, and the options panel _Form_Opcje.</summary>
Public Class Form_Pusta
    Inherits Form
    Public StatusStrip_Status As New StatusStrip
    Public TSL_Status As New ToolStripStatusLabel
    Public _Form_Opcje As New Panel With {.Visible = False}

    Sub New()
        StatusStrip_Status.Items.Add(TSL_Status)
        Controls.Add(_Form_Opcje)
        Controls.Add(StatusStrip_Status)
    End Sub
End Class

''' <summary>The "please wait" window.</summary>
Public Class JK_Progress
    Inherits Form

    Sub New()
        FormBorderStyle = FormBorderStyle.FixedSingle
        ControlBox = False
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.Manual
        ClientSize = New Size(220, 50)
        Controls.Add(New Label With {.Text = "Proszę czekać...", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub
End Class

''' <summary>Modal input box.</summary>
Public Class JK_Form_Wprowadz
    Inherits Form
    Public Label As New Label With {.AutoSize = True, .Location = New Point(12, 12)}
    Public TextBox As New TextBox With {.Location = New Point(12, 36), .Width = 216, .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
    Public Button_OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(12, 66)}
    Public Button_Anuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel, .Location = New Point(96, 66)}

    Sub New()
        Text = "Wprowadź"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(240, 100)
        AcceptButton = Button_OK
        CancelButton = Button_Anuluj
        Controls.AddRange({Label, TextBox, Button_OK, Button_Anuluj})
    End Sub
End Class

''' <summary>The status window that Form_Status_Dodaj_Opis writes to.</summary>
Public Class Form_Status
    Inherits Form
    Public RichTextBox_Opis As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}

    Sub New()
        Text = "Status"
        ClientSize = New Size(520, 320)
        Controls.Add(RichTextBox_Opis)
    End Sub
End Class

Public Module JK_Funkcje_Graficzne
    Public Enum _Tlo
        JK_Bialy
        JK_Zielony
        Blad
    End Enum
    Public Enum _Ikona
        JK_Error
        JK_Info
        Blad = JK_Error
    End Enum
    Public Enum _Button_Ikona
        JK_OK
        JK_Brak
    End Enum

    ''' <summary>
    ''' Modal message box; "|" in the text breaks the line. The second button is taken for the
    ''' callers' sake.
    ''' </summary>
    Public Function JK_Komunikat(_Tlo_ As _Tlo, _Ikona_ As _Ikona, _Tytul As String, _Tekst As String,
            Optional _Przycisk1 As String = "", Optional _Ikona1 As _Button_Ikona = _Button_Ikona.JK_OK,
            Optional _Przycisk2 As String = "", Optional _Ikona2 As _Button_Ikona = _Button_Ikona.JK_Brak,
            Optional _Na_Wierzchu As Boolean = True) As DialogResult
        Using f As New Form With {.Text = _Tytul, .TopMost = _Na_Wierzchu, .FormBorderStyle = FormBorderStyle.FixedDialog,
                .StartPosition = FormStartPosition.CenterScreen, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
                .BackColor = If(_Tlo_ = _Tlo.JK_Zielony, Color.Honeydew, If(_Tlo_ = _Tlo.Blad, Color.MistyRose, Color.White))}
            Dim _Obraz As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(32, 32),
                .Image = If(_Ikona_ = _Ikona.JK_Info, SystemIcons.Information, SystemIcons.Error).ToBitmap}
            Dim _Opis As New Label With {.Text = _Tekst.Replace("|", vbCrLf), .AutoSize = True, .MaximumSize = New Size(480, 0), .Location = New Point(56, 12)}
            Dim _OK As New Button With {.Text = If(_Przycisk1 = "", "OK", _Przycisk1), .DialogResult = DialogResult.OK}
            f.Controls.AddRange({_Obraz, _Opis, _OK})
            _OK.Location = New Point(56, Math.Max(_Opis.Bottom, _Obraz.Bottom) + 12)
            f.AcceptButton = _OK
            Return f.ShowDialog()
        End Using
    End Function

    Public Sub JK_Progres_Pokaz_Center_Form(_Forma As Form, _Progres As JK_Progress)
        _Progres.Location = New Point(_Forma.Left + (_Forma.Width - _Progres.Width) \ 2, _Forma.Top + (_Forma.Height - _Progres.Height) \ 2)
        _Progres.Show()
        _Progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(_Progres As JK_Progress)
        _Progres.Hide()
    End Sub

    ''' <summary>Highlights each button of the form while the mouse is over it.</summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(_Forma As Control)
        For Each c As Control In _Forma.Controls
            If TypeOf c Is Button Then
                AddHandler c.MouseEnter, Sub(s, e) s.BackColor = Color.LightSkyBlue
                AddHandler c.MouseLeave, Sub(s, e) s.UseVisualStyleBackColor = True
            End If
            JK_Dodaj_Handler_MouseEnter_Leave(c)
        Next
    End Sub
End Module
