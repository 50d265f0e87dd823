' Stand-in for Optima's COM objects (Optima, the host program, can't be had here and is not
' rebuilt). Each object does its plain work on the company's database through SQL Server:
' the server is the setting OPTIMA_SQL_SERWER (environment, default localhost\optima, user sa),
' the company database is CDN_ and the company's name. Sign-in is not checked, and the HASP
' licence server always refuses.
Imports System.Reflection

Namespace CDNBase
    Public Class Application
        Public Sub LockApp(ByVal _Tryb As Integer, ByVal _Czas As Integer)
        End Sub

        Public Sub UnlockApp()
        End Sub

        ''' <summary>
        ''' HASP is Optima's licence server; it always refuses here.
        ''' </summary>
        Public ReadOnly Property HASPErrorDesc As String
            Get
                Return "Brak licencji HASP: serwer licencji odmówił jej przydzielenia."
            End Get
        End Property

        ''' <summary>
        ''' Opens the company's database; a company without one throws.
        ''' </summary>
        Public Function Login(ByVal _Operator As String, ByVal _Haslo As String, ByVal _Firma As String) As ILogin
            Dim _Serwer As String = If(Environment.GetEnvironmentVariable("OPTIMA_SQL_SERWER"), "localhost\optima")
            Dim _Logowanie As New Logowanie With {.Polaczenie = "Data Source=" & _Serwer & ";Initial Catalog=CDN_" & _Firma & ";user id=sa;password="}
            Using _Test As New SqlConnection(_Logowanie.Polaczenie)
                _Test.Open()
            End Using
            Return _Logowanie
        End Function
    End Class

    Public Interface ILogin
        Function CreateSession() As AdoSession
    End Interface

    Friend Class Logowanie
        Implements ILogin
        Friend Polaczenie As String

        Public Function CreateSession() As AdoSession Implements ILogin.CreateSession
            Return New AdoSession With {.Polaczenie = Polaczenie}
        End Function
    End Class

    ''' <summary>
    ''' Objects added in a session are written by its Save.
    ''' </summary>
    Public Class AdoSession
        Friend Polaczenie As String
        Friend Nowe As New List(Of Rekord)

        Public Function CreateObject(ByVal _ProgId As String) As Object
            Return New Kolekcja With {.Sesja = Me, .ProgId = _ProgId}
        End Function

        Public Sub Save()
            Using _Polaczenie As New SqlConnection(Polaczenie)
                _Polaczenie.Open()
                For Each _Rekord As Rekord In Nowe
                    _Rekord.Zapisz(_Polaczenie)
                Next
            End Using
            Nowe.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' One of Optima's collections: its table and the class of its objects.
    ''' </summary>
    Public Class Kolekcja
        Friend Sesja As AdoSession
        Friend ProgId As String
        Private Shared Tabele As New Dictionary(Of String, Object()) From {
            {"CDN.Kontrahenci", {"cdn.Kontrahenci", GetType(CDNHeal.Kontrahent)}},
            {"CDN.RejestryVat", {"cdn.VatNag", GetType(CDNRVAT.VATClass)}},
            {"CDN.FormyPlatnosci", {"cdn.FormyPlatnosci", GetType(Rekord)}},
            {"CDN.Waluty", {"cdn.Waluty", GetType(CDNHeal.Waluta)}},
            {"CDN.TypyKursowWalut", {"cdn.WalKursy", GetType(Rekord)}},
            {"CDN.Kategorie", {"cdn.Kategorie", GetType(CDNHeal.Kategoria)}}}

        Public Function AddNew() As Object
            Dim _Rekord As Rekord = Activator.CreateInstance(Tabele(ProgId)(1))
            _Rekord.Sesja = Sesja
            Sesja.Nowe.Add(_Rekord)
            Return _Rekord
        End Function

        ''' <summary>
        ''' The first object that the SQL condition _Filtr finds; throws when there is none.
        ''' </summary>
        Public Function Item(ByVal _Filtr As String) As Object
            Dim _DT As New DataTable
            Using _Polaczenie As New SqlConnection(Sesja.Polaczenie), _Adapter As New SqlDataAdapter("SELECT * FROM " & Tabele(ProgId)(0) & " WHERE " & _Filtr, _Polaczenie)
                _Adapter.Fill(_DT)
            End Using
            If _DT.Rows.Count = 0 Then Throw New Exception("Nie znaleziono obiektu " & ProgId & " dla warunku: " & _Filtr)
            Dim _Rekord As Rekord = Activator.CreateInstance(Tabele(ProgId)(1))
            _Rekord.Sesja = Sesja
            _Rekord.Wczytaj(_DT.Rows(0))
            Return _Rekord
        End Function
    End Class

    ''' <summary>
    ''' An object of Optima's database; ID is the first column of its table.
    ''' </summary>
    Public Class Rekord
        Public ID As Integer
        Friend Sesja As AdoSession

        Friend Overridable Sub Wczytaj(ByVal _Wiersz As DataRow)
            ID = _Wiersz(0)
        End Sub

        Friend Overridable Sub Zapisz(ByVal _Polaczenie As SqlConnection)
        End Sub

        ''' <summary>
        ''' Inserts the object's settable properties as columns _Prefiks + name (an object by its
        ''' ID, an unset date as NULL) with the extra column and value pairs, and gives the new ID.
        ''' </summary>
        Friend Shared Function Wstaw(ByVal _Polaczenie As SqlConnection, ByVal _Tabela As String, ByVal _Kolumna_ID As String, ByVal _Prefiks As String, ByVal _Obiekt As Object, ByVal ParamArray _Dodatkowe() As Object) As Integer
            Dim _Polecenie As New SqlCommand("", _Polaczenie)
            Dim _Kolumny As New List(Of String)
            For Each _Wlasciwosc As PropertyInfo In _Obiekt.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                If _Wlasciwosc.CanWrite Then _Kolumny.Add(_Prefiks & _Wlasciwosc.Name) : _Polecenie.Parameters.AddWithValue("@p" & _Kolumny.Count, Wartosc(_Wlasciwosc.GetValue(_Obiekt)))
            Next
            For i As Integer = 0 To _Dodatkowe.Length - 1 Step 2
                _Kolumny.Add(_Dodatkowe(i)) : _Polecenie.Parameters.AddWithValue("@p" & _Kolumny.Count, Wartosc(_Dodatkowe(i + 1)))
            Next
            _Polecenie.CommandText = "INSERT INTO " & _Tabela & " (" & String.Join(", ", _Kolumny) & ") VALUES (" & String.Join(", ", _Polecenie.Parameters.Cast(Of SqlParameter).Select(Function(p) p.ParameterName)) & ")"
            _Polecenie.ExecuteNonQuery()
            _Polecenie = New SqlCommand("SELECT MAX(" & _Kolumna_ID & ") FROM " & _Tabela, _Polaczenie)
            Return _Polecenie.ExecuteScalar()
        End Function

        Private Shared Function Wartosc(ByVal _Wartosc As Object) As Object
            If TypeOf _Wartosc Is Rekord Then Return CType(_Wartosc, Rekord).ID
            If _Wartosc Is Nothing OrElse (TypeOf _Wartosc Is Date AndAlso _Wartosc = Date.MinValue) Then Return DBNull.Value
            Return _Wartosc
        End Function
    End Class
End Namespace
