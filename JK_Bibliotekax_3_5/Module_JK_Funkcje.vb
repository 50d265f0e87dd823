''' <summary>
''' Small helpers used across the programs.
''' </summary>
Public Module Module_JK_Funkcje
    ''' <summary>
    ''' Reversible encryption of a text: _Szyfruj True encrypts, False decrypts what True gave.
    ''' An empty _Klucz takes the library's own key.
    ''' </summary>
    Public Function JK_Kr(ByVal _Tekst As String, ByVal _Szyfruj As Boolean, ByVal _Klucz As String) As String
        Dim _K() As Byte = Text.Encoding.UTF8.GetBytes(IIf(_Klucz = "", "JK_Bibliotekax_3_5", _Klucz))
        Dim _B() As Byte = If(_Szyfruj, Text.Encoding.UTF8.GetBytes(_Tekst), Convert.FromBase64String(_Tekst))
        For i As Integer = 0 To _B.Length - 1
            _B(i) = _B(i) Xor _K(i Mod _K.Length)
        Next
        Return If(_Szyfruj, Convert.ToBase64String(_B), Text.Encoding.UTF8.GetString(_B))
    End Function

    ''' <summary>
    ''' The text ending with _Znak, added when it is missing.
    ''' </summary>
    Public Function JK_LastChar(ByVal _Tekst As String, ByVal _Znak As String) As String
        Return IIf(_Tekst.EndsWith(_Znak), _Tekst, _Tekst & _Znak)
    End Function

    ''' <summary>
    ''' _Domyslna for Nothing or DBNull, otherwise the value itself.
    ''' </summary>
    Public Function JK_Null(ByVal _Wartosc As Object, ByVal _Domyslna As Object) As Object
        Return IIf(_Wartosc Is Nothing OrElse IsDBNull(_Wartosc), _Domyslna, _Wartosc)
    End Function

    Public Function JK_MIN(ByVal _A As Object, ByVal _B As Object) As Object
        Return IIf(_A < _B, _A, _B)
    End Function

    ''' <summary>
    ''' The licence check of the programs. No licence can be had here, so every program runs as
    ''' DEMO.
    ''' </summary>
    Public Function JK_Czy_Demo() As Boolean
        _Licencja_Wersja = "DEMO"
        Return True
    End Function

    ''' <summary>
    ''' Breaks lines longer than 100 characters at spaces; the lines are joined by _Separator.
    ''' </summary>
    Public Function Komunikat_Podziel(ByVal _Tekst As String, ByVal _Separator As String) As String
        Dim _Linie As New List(Of String)
        For Each _Linia As String In _Tekst.Replace(vbCrLf, _Separator).Split(New String() {_Separator}, StringSplitOptions.None)
            Do While _Linia.Length > 100 AndAlso _Linia.LastIndexOf(" "c, 100) > 0
                _Linie.Add(_Linia.Substring(0, _Linia.LastIndexOf(" "c, 100)))
                _Linia = _Linia.Substring(_Linia.LastIndexOf(" "c, 100) + 1)
            Loop
            _Linie.Add(_Linia)
        Next
        Return String.Join(_Separator, _Linie)
    End Function
End Module
