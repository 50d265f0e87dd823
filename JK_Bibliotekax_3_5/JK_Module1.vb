''' <summary>
''' Flags shared by the library and the program.
''' </summary>
Public Module JK_Module1
    ''' <summary>
    ''' The last error of a Tabela_* function, "" after a call that succeeded.
    ''' </summary>
    Public _Bledy_Ostatni_Komunikat As String = ""
    ''' <summary>
    ''' Where an error of a Tabela_* function goes: the log file, the status window, a message box.
    ''' </summary>
    Public _Bledy_Do_Logu As Boolean = True
    Public _Bledy_Do_Statusu As Boolean = True
    Public _Bledy_Do_Komunikatu As Boolean = False

    ''' <summary>
    ''' Set from JK_Czy_Demo; _Licencja_Wersja names the licence in the window title.
    ''' </summary>
    Public _Czy_Wersja_Demo As Boolean = True
    Public _Licencja_Wersja As String = "DEMO"

    Public _Wspolpraca_Z_Optima As Boolean = False
    Public _Sprawdzac_Wersje As Boolean = False
    Public _Wymus_Pobranie_Licencji As Boolean = False
End Module
