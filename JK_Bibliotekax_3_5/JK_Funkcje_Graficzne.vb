Public Module JK_Funkcje_Graficzne
    ''' <summary>
    ''' Every button of the form, in containers too, shows its text in blue while the mouse is over it.
    ''' </summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(ByVal _Kontrolka As Control)
        For Each _C As Control In _Kontrolka.Controls
            If TypeOf _C Is Button Then
                AddHandler _C.MouseEnter, Sub(sender As Object, e As EventArgs) CType(sender, Control).ForeColor = Color.Blue
                AddHandler _C.MouseLeave, Sub(sender As Object, e As EventArgs) CType(sender, Control).ForeColor = SystemColors.ControlText
            End If
            JK_Dodaj_Handler_MouseEnter_Leave(_C)
        Next
    End Sub
End Module
