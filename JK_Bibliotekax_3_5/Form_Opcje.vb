''' <summary>
''' The parameter list: the library's own parameters, then the form's DGV_Par_Dodatkowe, each
''' with its stored value. Zapisz writes them all to the registry.
''' </summary>
Public Class Form_Opcje
    Inherits Form

    ''' <summary>
    ''' AllowUserToAddRows is False, so the grid has no blank new row and Zapisz's loop meets only
    ''' parameter rows.
    ''' </summary>
    Private DGV As New DataGridView With {.Name = "DGV", .Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private WithEvents Button_Zapisz As New Button With {.Name = "Button_Zapisz", .Text = "Zapisz", .Dock = DockStyle.Bottom}

    Public Sub New(ByVal _Form As Form_Pusta)
        Text = "Opcje"
        Size = New Size(700, 600)
        StartPosition = FormStartPosition.CenterParent
        DGV.Columns.Add("Parametr", "Parametr")
        DGV.Columns.Add("Wartosc", "Wartość")
        DGV.Columns("Parametr").ReadOnly = True
        For Each _Parametr As String() In Parametry_Biblioteki
            ' Nakladka_Haslo alone is read decrypted, so the grid shows its plain text; Zapisz
            ' encrypts it again by the same name test.
            DGV.Rows.Add(_Parametr(0), Rejestr_Odczytaj(_Parametr(0), _Parametr(0) = "Nakladka_Haslo"))
        Next
        ' Each entry is cast to String(); only its name is used here, not the default at index 1.
        For Each _Parametr As String() In _Form.DGV_Par_Dodatkowe
            DGV.Rows.Add(_Parametr(0), Rejestr_Odczytaj(_Parametr(0)))
        Next
        Controls.Add(DGV)
        Controls.Add(Button_Zapisz)
    End Sub

    Private Sub Button_Zapisz_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Zapisz.Click
        ' Commits a cell still being edited; without it the last typed value would not be saved.
        DGV.EndEdit()
        For Each _Wiersz As DataGridViewRow In DGV.Rows
            ' An emptied cell stores "", which Ustal_Connection treats as unset and overwrites
            ' with the default.
            Rejestr_Zapisz(_Wiersz.Cells(0).Value, JK_Null(_Wiersz.Cells(1).Value, "").ToString, _Wiersz.Cells(0).Value = "Nakladka_Haslo")
        Next
        ' Closes the dialog with OK.
        DialogResult = DialogResult.OK
    End Sub
End Class
