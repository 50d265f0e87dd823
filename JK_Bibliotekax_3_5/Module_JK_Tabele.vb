''' <summary>
''' The connections to Optima's SQL Server: the company database (Serwer_Baza) and the
''' configuration database (Serwer_Konfiguracja), and the table functions on them. The twin of
''' the program's Module_JK_TabeleXL.
''' </summary>
Public Module Module_JK_Tabele
    Private Connection_Baza As SqlConnection
    Private Connection_Konfiguracja As SqlConnection

    Private Tabela_WykonajPolecenie_Baza_Command As SqlCommand
    Private Tabela_WykonajPolecenie_Konfiguracja_Command As SqlCommand

    Private _Serwer_SQL_CommandTimeout As String = "600"

    ''' <summary>
    ''' The library's own parameters with their defaults, which fit a server on this computer.
    ''' </summary>
    Friend Parametry_Biblioteki As String()() = {
        New String() {"Serwer_Komputer", "localhost"},
        New String() {"Serwer_Instancja", "optima"},
        New String() {"Serwer_Baza", "CDN_Firma"},
        New String() {"Serwer_Konfiguracja", "CDN_Firma"},
        New String() {"Serwer_Integrated_Security", "False"},
        New String() {"Serwer_User", "sa"},
        New String() {"Serwer_Haslo", ""},
        New String() {"Serwer_SQL_CommandTimeout", "600"},
        New String() {"Serwer_Baza_Akronim", "CDN_Firma"},
        New String() {"Nakladka_Operator", "ADMIN"},
        New String() {"Nakladka_Haslo", ""},
        New String() {"Sciezka_Optima", AppDomain.CurrentDomain.BaseDirectory}}

    ''' <summary>
    ''' Stores the default of every parameter not yet stored, then opens both connections. On a
    ''' failure the error is shown and, with _Popraw, the options open for a correction before one
    ''' more try. _Form.Tag is True when the connections are open, otherwise False.
    ''' </summary>
    Public Sub Ustal_Connection(ByVal _Form As Form_Pusta, ByVal _Popraw As Boolean)
        For Each _Parametr As String() In Parametry_Biblioteki.Concat(_Form.DGV_Par_Dodatkowe.Cast(Of String()))
            If Rejestr_Odczytaj(_Parametr(0)) = "" Then Rejestr_Zapisz(_Parametr(0), _Parametr(1), _Parametr(0) = "Nakladka_Haslo")
        Next
        _Form.Tag = Otworz_Polaczenia()
        If _Form.Tag = False And _Popraw Then
            Using _Opcje As New Form_Opcje(_Form)
                _Opcje.ShowDialog()
            End Using
            _Form.Tag = Otworz_Polaczenia()
        End If
    End Sub

    Private Function Otworz_Polaczenia() As Boolean
        Otworz_Polaczenia = False
        Try
            Dim _Serwer As String = Rejestr_Odczytaj("Serwer_Komputer") & IIf(Rejestr_Odczytaj("Serwer_Instancja").Trim = "", "", "\" & Rejestr_Odczytaj("Serwer_Instancja"))
            Dim _Logowanie As String = IIf(Rejestr_Odczytaj("Serwer_Integrated_Security").Trim.ToUpper = "TRUE", "Integrated Security=True", "user id=" & Rejestr_Odczytaj("Serwer_User") & ";password=" & Rejestr_Odczytaj("Serwer_Haslo"))
            _Serwer_SQL_CommandTimeout = Rejestr_Odczytaj("Serwer_SQL_CommandTimeout")

            Connection_Baza = New SqlConnection("Data Source=" & _Serwer & ";Initial Catalog=" & Rejestr_Odczytaj("Serwer_Baza") & ";" & _Logowanie)
            Connection_Baza.Open()
            Tabela_WykonajPolecenie_Baza_Command = New SqlCommand With {.Connection = Connection_Baza, .CommandTimeout = CInt(_Serwer_SQL_CommandTimeout), .CommandType = CommandType.Text}

            Connection_Konfiguracja = New SqlConnection("Data Source=" & _Serwer & ";Initial Catalog=" & Rejestr_Odczytaj("Serwer_Konfiguracja") & ";" & _Logowanie)
            Connection_Konfiguracja.Open()
            Tabela_WykonajPolecenie_Konfiguracja_Command = New SqlCommand With {.Connection = Connection_Konfiguracja, .CommandTimeout = CInt(_Serwer_SQL_CommandTimeout), .CommandType = CommandType.Text}

            Otworz_Polaczenia = True
        Catch ex As Exception
            JK_Komunikat(_Tlo.Czerwone, _Ikona.Informacja, "Połączenie z SQL", "Połączenie z serwerem SQL NIE powiodło się.||Ustal poprawne połączenie.||" & ex.Message, "", _Button_Ikona.Brak, "", _Button_Ikona.OK, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads a table; _Czy_Konfiguracja chooses the configuration database. A _Timeout above 0
    ''' replaces Serwer_SQL_CommandTimeout. Nothing on an error.
    ''' </summary>
    Public Function Tabela_Select(ByVal _select As String, ByVal _from As String, ByVal _filtr As String, ByVal _sortuj As String, ByVal _Czy_Konfiguracja As Boolean, ByVal _Timeout As Integer) As DataTable
        Tabela_Select = Nothing
        _Bledy_Ostatni_Komunikat = ""

        Dim Polecenie_SQL As String = "SELECT " & _select.Trim & " FROM " & _from.Trim & IIf(_filtr.Trim <> "", " WHERE " & _filtr.Trim, "").ToString & IIf(_sortuj.Trim <> "", " order by " & _sortuj.Trim, "").ToString
        Try
            Dim dta As New SqlDataAdapter(Polecenie_SQL, If(_Czy_Konfiguracja, Connection_Konfiguracja, Connection_Baza))
            dta.SelectCommand.CommandTimeout = IIf(_Timeout > 0, _Timeout, CInt(_Serwer_SQL_CommandTimeout))
            Dim dtb As New DataTable
            dta.Fill(dtb)
            Tabela_Select = dtb
        Catch ex As Exception
            Zglos_Blad(ex, Polecenie_SQL)
        End Try
    End Function

    ''' <summary>
    ''' Runs an SQL command and gives the number of rows it changed, -1 on an error.
    ''' </summary>
    Public Function Tabela_WykonajPolecenie(ByVal TekstPolecenia As String, ByVal _Czy_Konfiguracja As Boolean, ByVal _Timeout As Integer) As Integer
        Tabela_WykonajPolecenie = -1
        _Bledy_Ostatni_Komunikat = ""
        Try
            Dim _Command As SqlCommand = IIf(_Czy_Konfiguracja, Tabela_WykonajPolecenie_Konfiguracja_Command, Tabela_WykonajPolecenie_Baza_Command)
            _Command.CommandText = TekstPolecenia
            _Command.CommandTimeout = IIf(_Timeout > 0, _Timeout, CInt(_Serwer_SQL_CommandTimeout))
            Tabela_WykonajPolecenie = _Command.ExecuteNonQuery()
        Catch ex As Exception
            Zglos_Blad(ex, TekstPolecenia)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row (_Wartosci is the SQL list of its values) and gives the new row's
    ''' _Kolumna_ID, the last by _Sortuj; -1 on an error.
    ''' </summary>
    Public Function Tabela_Insert(ByVal _Tabela As String, ByVal _Kolumny As String, ByVal _Wartosci As String, ByVal _Kolumna_ID As String, ByVal _Sortuj As String, ByVal _Czy_Konfiguracja As Boolean, ByVal _Timeout As Integer) As Integer
        Tabela_Insert = -1
        If Tabela_WykonajPolecenie("INSERT INTO " & _Tabela & " (" & _Kolumny & ") VALUES (" & _Wartosci & ")", _Czy_Konfiguracja, _Timeout) > 0 Then
            Dim _DT As DataTable = Tabela_Select("TOP 1 " & _Kolumna_ID, _Tabela, "", _Sortuj & " DESC", _Czy_Konfiguracja, _Timeout)
            If _DT IsNot Nothing AndAlso _DT.Rows.Count > 0 Then Tabela_Insert = _DT.Rows(0).Item(0)
        End If
    End Function

    Private Sub Zglos_Blad(ByVal ex As Exception, ByVal _SQL As String)
        _Bledy_Ostatni_Komunikat = "#CBłąd! " & Komunikat_Podziel(ex.Message & "||" & _SQL, "|")
        If _Bledy_Do_Logu Then LOG_Zapisz_do_LOGu(_Bledy_Ostatni_Komunikat)
        If _Bledy_Do_Statusu Then Form_Status_Dodaj_Opis(_Bledy_Ostatni_Komunikat)
        If _Bledy_Do_Komunikatu Then
            JK_Komunikat(_Tlo.Czerwone, _Ikona.Bład, "Błąd", _Bledy_Ostatni_Komunikat, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True)
        End If
    End Sub
End Module
