''' <summary>
''' The status window: every message of Form_Status_Dodaj_Opis, errors in red, warnings in orange.
''' </summary>
Public Class Form_Status
    Inherits Form

    Public RTB As New RichTextBox With {.Name = "RTB", .Dock = DockStyle.Fill, .ReadOnly = True}

    Public Sub New()
        Text = "Status"
        Size = New Size(600, 400)
        Controls.Add(RTB)
    End Sub
End Class

Public Module Module_Form_Status
    ''' <summary>
    ''' The last message, without its #C or #P prefix.
    ''' </summary>
    Public Form_Status_Ostatni_Komunikat As String = ""
    Private _Form_Status As Form_Status = Nothing

    ''' <summary>
    ''' Shows the message in the status window, opening it when it is closed. "#C" in front marks
    ''' an error, "#P" a warning; "|" is a line break.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(ByVal _Opis As String)
        Dim _Kolor As Color = Color.Black
        If _Opis.StartsWith("#C") Or _Opis.StartsWith("#P") Then
            _Kolor = IIf(_Opis.StartsWith("#C"), Color.Red, Color.DarkOrange)
            _Opis = _Opis.Substring(2)
        End If
        Form_Status_Ostatni_Komunikat = _Opis
        If _Form_Status Is Nothing OrElse _Form_Status.IsDisposed Then
            _Form_Status = New Form_Status
            _Form_Status.Show()
        End If
        _Form_Status.RTB.SelectionStart = _Form_Status.RTB.TextLength
        _Form_Status.RTB.SelectionColor = _Kolor
        _Form_Status.RTB.AppendText(_Opis.Replace("|", vbCrLf) & vbCrLf)
        _Form_Status.RTB.ScrollToCaret()
    End Sub
End Module
