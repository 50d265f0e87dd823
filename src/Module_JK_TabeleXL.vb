Imports System.Data.SqlClient
Imports JK_Bibliotekax_3_5.JK_Rejestry
Imports JK_Bibliotekax_3_5.Module_JK_Funkcje
Imports JK_Bibliotekax_3_5.JK_Module1
Imports JK_Bibliotekax_3_5.Form_Komunikat_Module
Imports JK_Bibliotekax_3_5.Module_LOG
Imports JK_Bibliotekax_3_5.Module_Form_Status

Public Module Module_JK_TabeleXL
    ''' <summary>
    ''' Two connections, one to the main database and one to the configuration database on the same
    ''' server. Ustal_ConnectionXL creates and opens both, and it must run before any query or
    ''' command in this module, because until then they are Nothing.
    ''' </summary>
    Private Connection_BazaXL As SqlClient.SqlConnection
    Private Connection_KonfiguracjaXL As SqlClient.SqlConnection

    ''' <summary>
    ''' There is one reusable command per connection. Tabela_WykonajPolecenieXL only replaces
    ''' CommandText, so the connection, timeout and command type set at connect time carry over to
    ''' every call.
    ''' </summary>
    Private Tabela_WykonajPolecenie_Baza_CommandXL As SqlClient.SqlCommand
    Private Tabela_WykonajPolecenie_Konfiguracja_CommandXL As SqlClient.SqlCommand

    Private _SerwerXL As String = ""
    Private _Serwer_BazaXL As String = ""
    Private _Serwer_KonfiguracjaXL As String = ""
    Private _Serwer_Integrated_SecurityXL As Boolean = False
    Private _Serwer_UserXL As String = ""
    Private _Serwer_HasloXL As String = ""
    ''' <summary>
    ''' Timeout in seconds, kept as text. Ustal_ConnectionXL overwrites it with the registry value
    ''' and converts it with CInt when the commands are built.
    ''' </summary>
    Private _Serwer_SQL_CommandTimeoutXL As String = "600"

    ''' <summary>
    ''' Odczyt z tabeli
    ''' </summary>
    Public Function Tabela_SelectXL(ByVal _select As String, ByVal _from As String, ByVal _filtr As String, ByVal _sortuj As String, ByVal _Czy_Konfiguracja As Boolean) As DataTable
        ' Stays Nothing when the query fails, so callers can tell a failure (Nothing) from an
        ' empty result (a table with no rows).
        Tabela_SelectXL = Nothing
        ' Cleared on entry, so after the call it holds only this call's error text, or is empty on
        ' success.
        _Bledy_Ostatni_Komunikat = ""

        ' Each part is trimmed, and WHERE and ORDER BY are added only when their argument is not
        ' blank. Example: "id", "T", "", "id" gives "SELECT id FROM T order by id".
        Dim Polecenie_SQL As String = "SELECT " & _select.Trim & " FROM " & _from.Trim & IIf(_filtr.Trim <> "", " WHERE " & _filtr.Trim, "").ToString & IIf(_sortuj.Trim <> "", " order by " & _sortuj.Trim, "").ToString
        Try
            ' The flag picks the configuration connection when True and the main database
            ' connection when False.
            If _Czy_Konfiguracja Then
                Dim dta As New SqlClient.SqlDataAdapter(Polecenie_SQL, Connection_KonfiguracjaXL)
                Dim dtb As New DataTable
                ' Fill runs on the connection that Ustal_ConnectionXL already opened and kept
                ' open.
                dta.Fill(dtb)
                Tabela_SelectXL = dtb
            Else
                Dim dta As New SqlClient.SqlDataAdapter(Polecenie_SQL, Connection_BazaXL)
                Dim dtb As New DataTable
                dta.Fill(dtb)
                Tabela_SelectXL = dtb
            End If
        Catch ex As Exception
            ' The exception text and the SQL are joined with "||" and passed to Komunikat_Podziel
            ' with "|" as the separator, so the failing statement is shown with the error.
            _Bledy_Ostatni_Komunikat = "#CBłąd! " & Komunikat_Podziel(ex.Message & "||" & Polecenie_SQL, "|")
            ' Each global flag is checked on its own, so the same text can go to the log, the
            ' status form and a dialog in any combination.
            If _Bledy_Do_Logu Then LOG_Zapisz_do_LOGu(_Bledy_Ostatni_Komunikat)
            If _Bledy_Do_Statusu Then Form_Status_Dodaj_Opis(_Bledy_Ostatni_Komunikat)
            If _Bledy_Do_Komunikatu Then
                JK_Komunikat(JK_Bibliotekax_3_5.Form_Komunikat_Module._Tlo.Czerwone, JK_Bibliotekax_3_5.Form_Komunikat_Module._Ikona.Bład, "Błąd", _Bledy_Ostatni_Komunikat, "", JK_Bibliotekax_3_5.Form_Komunikat_Module._Button_Ikona.OK, "", JK_Bibliotekax_3_5.Form_Komunikat_Module._Button_Ikona.Brak, True)
            End If
        End Try
    End Function

    ''' <summary>
    ''' To ma wykonywać różne strunkura SQL SET INSERT DELETE...
    ''' </summary>
    Public Function Tabela_WykonajPolecenieXL(ByVal TekstPolecenia As String, ByVal _Czy_Konfiguracja As Boolean) As Integer
        ' Returns -1 on failure, but ExecuteNonQuery also returns -1 for statements that change no
        ' rows, so callers should check _Bledy_Ostatni_Komunikat to detect errors.
        Tabela_WykonajPolecenieXL = -1
        _Bledy_Ostatni_Komunikat = ""
        Try
            If _Czy_Konfiguracja Then
                Tabela_WykonajPolecenie_Konfiguracja_CommandXL.CommandText = TekstPolecenia 'tekst polecenia SQL
                Tabela_WykonajPolecenieXL = Tabela_WykonajPolecenie_Konfiguracja_CommandXL.ExecuteNonQuery() 'Execute zwraca liczbę zrealizowanych poleceń
            Else
                Tabela_WykonajPolecenie_Baza_CommandXL.CommandText = TekstPolecenia 'tekst polecenia SQL
                Tabela_WykonajPolecenieXL = Tabela_WykonajPolecenie_Baza_CommandXL.ExecuteNonQuery() 'Execute zwraca liczbę zrealizowanych poleceń
            End If
        Catch ex As Exception
            _Bledy_Ostatni_Komunikat = "#CBłąd! " & Komunikat_Podziel(ex.Message & "||" & TekstPolecenia, "|")
            If _Bledy_Do_Logu Then LOG_Zapisz_do_LOGu(_Bledy_Ostatni_Komunikat)
            If _Bledy_Do_Statusu Then Form_Status_Dodaj_Opis(_Bledy_Ostatni_Komunikat)
            If _Bledy_Do_Komunikatu Then
                JK_Komunikat(JK_Bibliotekax_3_5.Form_Komunikat_Module._Tlo.Czerwone, JK_Bibliotekax_3_5.Form_Komunikat_Module._Ikona.Bład, "Błąd", _Bledy_Ostatni_Komunikat, "", JK_Bibliotekax_3_5.Form_Komunikat_Module._Button_Ikona.OK, "", JK_Bibliotekax_3_5.Form_Komunikat_Module._Button_Ikona.Brak, True)
            End If
        End Try
    End Function


    Public Function Ustal_ConnectionXL() As Boolean
        Ustal_ConnectionXL = False
        Try
            ' The server name is the computer name, plus "\instance" when the instance is not
            ' blank. Example: "PC1" and "SQLX" give "PC1\SQLX", and a blank instance gives "PC1".
            _SerwerXL = Rejestr_Odczytaj("Serwer_KomputerXL", False) & IIf(Rejestr_Odczytaj("Serwer_InstancjaXL", False).ToString.Trim = "", "", "\" & Rejestr_Odczytaj("Serwer_InstancjaXL", False))
            _Serwer_BazaXL = Rejestr_Odczytaj("Serwer_BazaXL", False)
            _Serwer_KonfiguracjaXL = Rejestr_Odczytaj("Serwer_KonfiguracjaXL", False)
            ' Only "TRUE" in any letter case, after trimming, turns on integrated security; any
            ' other value uses the user and password.
            _Serwer_Integrated_SecurityXL = IIf(Rejestr_Odczytaj("Serwer_Integrated_SecurityXL", False).ToString.Trim.ToUpper = "TRUE", True, False)
            _Serwer_UserXL = Rejestr_Odczytaj("Serwer_UserXL", False)
            _Serwer_HasloXL = Rejestr_Odczytaj("Serwer_HasloXL", False)
            ' A non-numeric value makes CInt throw below, which is caught and returns False.
            _Serwer_SQL_CommandTimeoutXL = Rejestr_Odczytaj("Serwer_SQL_CommandTimeout", False)

            ' Both connection strings differ only in Initial Catalog.
            Dim _ConnString As String = "Data Source=" & _SerwerXL & ";Initial Catalog=" & _Serwer_BazaXL & ";" & IIf(_Serwer_Integrated_SecurityXL, "Integrated Security=True", "user id=" & _Serwer_UserXL & ";password=" & _Serwer_HasloXL).ToString
            Connection_BazaXL = New SqlConnection(_ConnString)
            Connection_BazaXL.Open()
            Tabela_WykonajPolecenie_Baza_CommandXL = New SqlClient.SqlCommand
            Tabela_WykonajPolecenie_Baza_CommandXL.Connection = Connection_BazaXL
            Tabela_WykonajPolecenie_Baza_CommandXL.CommandTimeout = CInt(_Serwer_SQL_CommandTimeoutXL)
            Tabela_WykonajPolecenie_Baza_CommandXL.CommandType = CommandType.Text


            Dim _ConnKonf As String = "Data Source=" & _SerwerXL & ";Initial Catalog=" & _Serwer_KonfiguracjaXL & ";" & IIf(_Serwer_Integrated_SecurityXL, "Integrated Security=True", "user id=" & _Serwer_UserXL & ";password=" & _Serwer_HasloXL).ToString
            Connection_KonfiguracjaXL = New SqlConnection(_ConnKonf)
            Connection_KonfiguracjaXL.Open()
            Tabela_WykonajPolecenie_Konfiguracja_CommandXL = New SqlClient.SqlCommand
            Tabela_WykonajPolecenie_Konfiguracja_CommandXL.Connection = Connection_KonfiguracjaXL
            Tabela_WykonajPolecenie_Konfiguracja_CommandXL.CommandTimeout = CInt(_Serwer_SQL_CommandTimeoutXL)
            Tabela_WykonajPolecenie_Konfiguracja_CommandXL.CommandType = CommandType.Text

            ' Reached only after both connections are open and both commands are prepared.
            Ustal_ConnectionXL = True
        Catch ex As Exception
            ' This failure is always shown in a dialog, whatever the _Bledy flags say, and is not
            ' stored in _Bledy_Ostatni_Komunikat.
            Form_Komunikat_Module.JK_Komunikat(JK_Bibliotekax_3_5.Form_Komunikat_Module._Tlo.Czerwone, JK_Bibliotekax_3_5.Form_Komunikat_Module._Ikona.Informacja, "Połączenie z SQL XL", "Połączenie z serwerem SQL XL NIE powiodło się.||Ustal poprawne połączenie.||" & ex.Message, "", Form_Komunikat_Module._Button_Ikona.Brak, "", Form_Komunikat_Module._Button_Ikona.OK, True)
        End Try
    End Function
End Module
