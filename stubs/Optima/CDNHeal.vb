' Stand-in for Optima's COM objects of CDNHeal: contractors, currencies and categories
' (see CDNBase.vb).
Imports CDNBase

Namespace CDNHeal
    ''' <summary>
    ''' A contractor of cdn.Kontrahenci; Akronim is Knt_Kod.
    ''' </summary>
    Public Class Kontrahent
        Inherits Rekord
        Public Property Akronim As String = ""
        Public Property NipE As String = ""
        Public Property Finalny As Integer
        Public Property Nazwa1 As String = ""
        Public Property Nazwa2 As String = ""
        Public Property Nazwa3 As String = ""
        Public ReadOnly Property Adres As New Adres
        Public ReadOnly Property NumerNIP As New NumerNIP

        Friend Overrides Sub Wczytaj(ByVal _Wiersz As DataRow)
            MyBase.Wczytaj(_Wiersz)
            Akronim = _Wiersz("Knt_Kod") : NipE = _Wiersz("Knt_Nip") : Finalny = _Wiersz("Knt_Finalny")
            Nazwa1 = _Wiersz("Knt_Nazwa1") : Nazwa2 = _Wiersz("Knt_Nazwa2") : Nazwa3 = _Wiersz("Knt_Nazwa3")
            Adres.Ulica = _Wiersz("Knt_Ulica") : Adres.KodPocztowyZKreska = _Wiersz("Knt_KodPocztowy") : Adres.Miasto = _Wiersz("Knt_Miasto") : Adres.Kraj = _Wiersz("Knt_Kraj")
        End Sub

        Friend Overrides Sub Zapisz(ByVal _Polaczenie As SqlConnection)
            ID = Wstaw(_Polaczenie, "cdn.Kontrahenci", "Knt_KntId", "Knt_", New With {.Kod = Akronim, .Nip = NipE, .Finalny = Finalny, .Nazwa1 = Nazwa1, .Nazwa2 = Nazwa2, .Nazwa3 = Nazwa3,
                .Ulica = Adres.Ulica, .KodPocztowy = Adres.KodPocztowyZKreska, .Miasto = Adres.Miasto, .Kraj = Adres.Kraj})
        End Sub
    End Class

    Public Class Adres
        Public Property Ulica As String = ""
        Public Property KodPocztowyZKreska As String = ""
        Public Property Miasto As String = ""
        Public Property Kraj As String = ""
    End Class

    Public Class NumerNIP
        ''' <summary>
        ''' 0 for a number that fails the Polish NIP check digit, 1 for one that passes. A number
        ''' with a foreign _Prefiks is not checked.
        ''' </summary>
        Public Function SprawdzNIP(ByVal _Prefiks As String, ByVal _Nip As String) As Integer
            If _Prefiks <> "" And _Prefiks <> "PL" Then Return 1
            Dim _Cyfry As String = New String(_Nip.Where(Function(c) Char.IsDigit(c)).ToArray)
            If _Cyfry.Length <> 10 Then Return 0
            Dim _Suma As Integer = 0
            For i As Integer = 0 To 8
                _Suma += Val(_Cyfry(i)) * {6, 5, 7, 2, 3, 4, 5, 6, 7}(i)
            Next
            Return IIf(_Suma Mod 11 = Val(_Cyfry(9)), 1, 0)
        End Function
    End Class

    Public Class Waluta
        Inherits Rekord
    End Class

    Public Class Kategoria
        Inherits Rekord
    End Class
End Namespace
