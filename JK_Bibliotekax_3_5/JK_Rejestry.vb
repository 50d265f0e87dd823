Imports Microsoft.Win32

''' <summary>
''' Program parameters kept in the registry, one value a parameter, under Software\JK\ and the
''' product name of the running program.
''' </summary>
Public Module JK_Rejestry
    ''' <summary>
    ''' True: HKEY_CURRENT_USER, False: HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public JK_Rejestry_CurrentUser As Boolean = True

    Private Function Klucz() As RegistryKey
        Return IIf(JK_Rejestry_CurrentUser, Registry.CurrentUser, Registry.LocalMachine).CreateSubKey("Software\JK\" & Application.ProductName)
    End Function

    ''' <summary>
    ''' Gives "" for a parameter that is not stored. With _Szyfrowany the stored text is decrypted by JK_Kr.
    ''' </summary>
    Public Function Rejestr_Odczytaj(ByVal _Nazwa As String, Optional ByVal _Szyfrowany As Boolean = False) As String
        Using _Klucz As RegistryKey = Klucz()
            Dim _Wartosc As String = _Klucz.GetValue(_Nazwa, "").ToString
            Return If(_Szyfrowany, JK_Kr(_Wartosc, False, ""), _Wartosc)
        End Using
    End Function

    ''' <summary>
    ''' With _Szyfrowany the value is stored encrypted by JK_Kr.
    ''' </summary>
    Public Sub Rejestr_Zapisz(ByVal _Nazwa As String, ByVal _Wartosc As String, ByVal _Szyfrowany As Boolean)
        Using _Klucz As RegistryKey = Klucz()
            _Klucz.SetValue(_Nazwa, If(_Szyfrowany, JK_Kr(_Wartosc, True, ""), _Wartosc))
        End Using
    End Sub

    ''' <summary>
    ''' Optima's folder, as set in the options (Sciezka_Optima).
    ''' </summary>
    Public Function Rejestr_Odczytaj_Sciezka_Optima() As String
        Return Rejestr_Odczytaj("Sciezka_Optima")
    End Function
End Module
