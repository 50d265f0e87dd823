' Stand-in for Optima's COM objects of CDNRVAT: VAT registers (see CDNBase.vb). A register is
' saved to cdn.VatNag (columns VaN_ and the property's name) and its elements to cdn.VatTab
' (columns VaT_ and the property's name).
Imports CDNBase
Imports CDNHeal

Namespace CDNRVAT
    Public Class VATClass
        Inherits Rekord
        Public Property JPK_FA As Integer
        Public Property Dokument As String = ""
        Public Property Typ As Integer
        Public Property Rejestr As String = ""
        Public Property Podmiot As Kontrahent
        Public Property NipE As String = ""
        Public Property FormaPlatnosci As Rekord
        Public Property Termin As Date
        Public Property DataZap As Date
        Public Property DataOpe As Date
        Public Property DataWys As Date
        Public Property Export As Integer
        Public Property Waluta As Waluta
        Public Property WalutaDoVAT As Waluta
        Public Property TypKursuWaluty As Rekord
        Public Property TypKursuWalutyDoVAT As Rekord
        Public Property DataKur As Date
        Public Property KursL As Double = 1
        Public Property Kategoria As Kategoria
        Public Property KategoriaOpis As String = ""
        Public Property KursDoKsiegowania As Integer
        Public Property Korekta As Integer
        Public Property KorektaDo As String = ""
        Public ReadOnly Property Elementy As New VATElementy

        ''' <summary>
        ''' Recalculates the elements' system amounts by the rate KursL.
        ''' </summary>
        Public Sub PrzeliczPoZmianieWaluty(ByVal _Pole As String)
            For Each _Element As VATElement In Elementy.Lista
                _Element.NettoSys = Math.Round(_Element.Netto * KursL, 2)
                _Element.VATSys = Math.Round(_Element.VAT * KursL, 2)
            Next
        End Sub

        ''' <summary>
        ''' The comma-separated VaN_VaNID of the saved registers with this document number and
        ''' contractor, "" when there is none.
        ''' </summary>
        Public Function SprawdzDuplikatVATEx(ByVal _Tryb As Integer) As String
            Dim _DT As New DataTable
            Using _Polaczenie As New SqlConnection(Sesja.Polaczenie), _Adapter As New SqlDataAdapter("SELECT VaN_VaNID FROM cdn.VatNag WHERE VaN_Dokument = @Dokument AND VaN_Podmiot = @Podmiot", _Polaczenie)
                _Adapter.SelectCommand.Parameters.AddWithValue("@Dokument", Dokument)
                _Adapter.SelectCommand.Parameters.AddWithValue("@Podmiot", If(Podmiot Is Nothing, 0, Podmiot.ID))
                _Adapter.Fill(_DT)
            End Using
            Return String.Join(",", _DT.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
        End Function

        Friend Overrides Sub Zapisz(ByVal _Polaczenie As SqlConnection)
            Dim _Lp As Integer = New SqlCommand("SELECT COALESCE(MAX(VaN_Lp), 0) + 1 FROM cdn.VatNag", _Polaczenie).ExecuteScalar()
            ID = Wstaw(_Polaczenie, "cdn.VatNag", "VaN_VaNID", "VaN_", Me, "VaN_Lp", _Lp)
            For Each _Element As VATElement In Elementy.Lista
                Wstaw(_Polaczenie, "cdn.VatTab", "VaT_VaTID", "VaT_", _Element, "VaT_VaNID", ID)
            Next
        End Sub
    End Class

    Public Class VATElementy
        Friend Lista As New List(Of VATElement)

        Public Function AddNew() As VATElement
            Lista.Add(New VATElement)
            Return Lista.Last
        End Function
    End Class

    Public Class VATElement
        Public Property Kategoria As Kategoria
        Public Property Kategoria2 As Kategoria
        Public Property Stawka As Double
        Public Property Flaga As Integer = 2
        Public Property Odliczenia As Integer
        Public Property RodzajZakupu As Integer
        Public Property Netto As Double
        Public Property VAT As Double
        Public Property NettoSys As Double
        Public Property NettoSysDoVAT As Double
        Public Property VATSys As Double
        Public Property VATSysDoVAT As Double
    End Class
End Namespace
