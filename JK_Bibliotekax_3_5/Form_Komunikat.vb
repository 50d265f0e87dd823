''' <summary>
''' A message with a coloured background, an icon and up to two buttons that close it.
''' </summary>
Public Class Form_Komunikat
    Inherits Form

    Public Sub New(ByVal _Kolor As Color, ByVal _Obraz As Icon, ByVal _Tytul As String, ByVal _Tekst As String, ByVal _Przyciski As Button())
        Text = _Tytul
        BackColor = _Kolor
        Size = New Size(560, 280)
        StartPosition = FormStartPosition.CenterScreen
        Dim _Dol As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        _Dol.Controls.AddRange(_Przyciski)
        Controls.Add(New Label With {.Name = "Label_Tekst", .Dock = DockStyle.Fill, .Text = _Tekst.Replace("|", vbCrLf)})
        Controls.Add(New PictureBox With {.Dock = DockStyle.Left, .Width = 48, .Image = _Obraz.ToBitmap, .SizeMode = PictureBoxSizeMode.CenterImage})
        Controls.Add(_Dol)
    End Sub
End Class

Public Module Form_Komunikat_Module
    Public Enum _Tlo
        Czerwone
        Czerwony
        Zielony
    End Enum

    Public Enum _Ikona
        Bład
        Informacja
        Zatrzymany
    End Enum

    Public Enum _Button_Ikona
        OK
        Brak
        Zakoncz_Wyjscie
        Cancel_Anulowanie
    End Enum

    ''' <summary>
    ''' Shows a message; "|" in the text is a line break. A button whose icon is Brak is left out,
    ''' an empty button text takes the icon's own. Modal when _Modalny is True.
    ''' </summary>
    Public Sub JK_Komunikat(ByVal _Kolor As _Tlo, ByVal _Obraz As _Ikona, ByVal _Tytul As String, ByVal _Tekst As String, ByVal _Tekst1 As String, ByVal _Ikona1 As _Button_Ikona, ByVal _Tekst2 As String, ByVal _Ikona2 As _Button_Ikona, ByVal _Modalny As Boolean)
        Dim _Przyciski As New List(Of Button)
        For Each _Przycisk As Object() In {New Object() {_Tekst1, _Ikona1}, New Object() {_Tekst2, _Ikona2}}
            If _Przycisk(1) <> _Button_Ikona.Brak Then
                Dim _Opis As String = New String() {"OK", "", "Zakończ", "Anuluj"}(_Przycisk(1))
                _Przyciski.Add(New Button With {.Text = IIf(_Przycisk(0) = "", _Opis, _Przycisk(0)), .DialogResult = IIf(_Przycisk(1) = _Button_Ikona.Cancel_Anulowanie, DialogResult.Cancel, DialogResult.OK)})
                AddHandler _Przyciski.Last.Click, Sub(sender As Object, e As EventArgs) CType(sender, Button).FindForm.Close()
            End If
        Next
        Dim _Form As New Form_Komunikat(IIf(_Kolor = _Tlo.Zielony, Color.PaleGreen, Color.LightCoral), IIf(_Obraz = _Ikona.Informacja, SystemIcons.Information, IIf(_Obraz = _Ikona.Bład, SystemIcons.Error, SystemIcons.Hand)), _Tytul, _Tekst, _Przyciski.ToArray)
        If _Modalny Then
            _Form.ShowDialog()
            _Form.Dispose()
        Else
            _Form.Show()
        End If
    End Sub
End Module
