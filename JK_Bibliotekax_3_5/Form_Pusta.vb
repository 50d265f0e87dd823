''' <summary>
''' The base form of the programs: a status bar at the bottom, the options button and the
''' program's own parameters (DGV_Par_Dodatkowe) that the options list after the library's.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    ''' <summary>
    ''' Entries are String() {name, default value}.
    ''' </summary>
    Public DGV_Par_Dodatkowe As New ArrayList
    Public WithEvents _Form_Opcje As New Button With {.Name = "_Form_Opcje", .Text = "Opcje", .Size = New Size(75, 23)}
    Public JK_Status_Bar As New Panel With {.Name = "JK_Status_Bar", .Dock = DockStyle.Bottom, .Height = 22, .Visible = False}
    Public TS_Lewy As New StatusStrip With {.Name = "TS_Lewy", .Dock = DockStyle.Fill, .SizingGrip = False}
    Public TSL_Status As New ToolStripStatusLabel With {.Name = "TSL_Status", .Spring = True}

    Public Sub New()
        TS_Lewy.Items.Add(TSL_Status)
        JK_Status_Bar.Controls.Add(TS_Lewy)
        Controls.Add(JK_Status_Bar)
        Controls.Add(_Form_Opcje)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        _Form_Opcje.BringToFront()
        MyBase.OnLoad(e)
    End Sub

    Private Sub _Form_Opcje_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _Form_Opcje.Click
        Using _Opcje As New Form_Opcje(Me)
            _Opcje.ShowDialog(Me)
        End Using
    End Sub
End Class
