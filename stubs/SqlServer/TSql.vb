' Part of the SQL Server stand-in (see Program.vb): the databases and the T-SQL that the project
' sends, rewritten for SQLite.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Module TSql
    Private ReadOnly Tworzenie As New Object
    Private Const Bez As RegexOptions = RegexOptions.IgnoreCase

    ''' <summary>
    ''' Opens the database's SQLite file, created from &lt;database&gt;.sql on first use; a database
    ''' with neither throws.
    ''' </summary>
    Function Otworz(nazwa As String) As SqliteConnection
        Dim plik As String = Path.Combine(Dane, nazwa & ".db")
        Dim skrypt As String = Path.Combine(AppContext.BaseDirectory, nazwa & ".sql")
        SyncLock Tworzenie
            Dim nowa As Boolean = Not File.Exists(plik)
            If nowa AndAlso Not File.Exists(skrypt) Then Throw New Exception("Nie ma bazy " & nazwa & ".")
            Dim baza As New SqliteConnection("Data Source=" & plik)
            baza.Open()
            baza.CreateFunction("getdate", Function() Data(Now))
            Using polecenie As SqliteCommand = baza.CreateCommand()
                polecenie.CommandText = "CREATE TEMP VIEW IF NOT EXISTS sysobjects AS SELECT name, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' END AS type FROM main.sqlite_master"
                polecenie.ExecuteNonQuery()
            End Using
            Try
                If nowa Then Partia(baza, File.ReadAllText(skrypt), New Dictionary(Of String, Object), New Wyjscie, False)
            Catch
                baza.Dispose()
                SqliteConnection.ClearAllPools()
                File.Delete(plik)
                Throw
            End Try
            Return baza
        End SyncLock
    End Function

    ''' <summary>
    ''' Runs a batch (rpc: the statement of sp_executesql) and gives its tokens; a failing
    ''' statement ends it with an error token.
    ''' </summary>
    Function Wykonaj(baza As SqliteConnection, sql As String, parametry As Dictionary(Of String, Object), rpc As Boolean) As Byte()
        Dim w As New Wyjscie
        Dim status As Integer = 0
        Try
            Partia(baza, sql, parametry, w, rpc)
        Catch ex As Exception
            ' Every failure goes out as error 50000 with SQLite's own message, where SQL Server
            ' gives each error its own number and text; the first failing statement also drops the
            ' rest of the batch, where SQL Server goes on after many statement errors.
            w.Blad(50000, ex.Message)
            status = 2
        End Try
        If rpc Then
            w.Write(CByte(&H79))
            w.Write(0)
        End If
        w.Zakoncz(If(rpc, &HFE, &HFD), status, 0, 0)
        Return w.Bajty
    End Function

    Private Sub Partia(baza As SqliteConnection, sql As String, parametry As Dictionary(Of String, Object), w As Wyjscie, rpc As Boolean)
        Dim literaly As New List(Of String)
        ' String literals are set aside, so that the rewriting sees code only; a date literal
        ' means midnight, as the dates stored here carry their time.
        Dim tekst As String = Regex.Replace(sql, "'(?:[^']|'')*'", Function(m)
                                                                     literaly.Add(If(Regex.IsMatch(m.Value, "^'\d{4}-\d\d-\d\d'$"), m.Value.Insert(11, " 00:00:00"), m.Value))
                                                                     Return ChrW(1) & (literaly.Count - 1) & ChrW(2)
                                                                 End Function)
        tekst = Regex.Replace(tekst, "\bN(?=\x01)", "")
        tekst = Regex.Replace(tekst, "(\x02)\s*\+", "$1 ||")
        tekst = Regex.Replace(tekst, "\+\s*(?=\x01)", "|| ")
        tekst = Regex.Replace(tekst, "\bcdn\.", "", Bez)
        ' The seed and increment are dropped, so keys count from 1 by 1 whatever identity was
        ' declared, unlike SQL Server.
        tekst = Regex.Replace(tekst, "\bint\s+identity\s*\(\s*\d+\s*,\s*\d+\s*\)", "INTEGER PRIMARY KEY AUTOINCREMENT", Bez)
        tekst = Regex.Replace(tekst, "\(\s*max\s*\)", "", Bez)
        ' The style argument is ignored and SQLite's datetime reads only ISO-like text, so a text
        ' SQL Server would convert by its style gives null here.
        tekst = Regex.Replace(tekst, "\bconvert\s*\(\s*datetime\s*,\s*([^,()]+?)\s*(,\s*\d+\s*)?\)", "datetime($1)", Bez)
        tekst = Regex.Replace(tekst, "\bdateadd\s*\(\s*day\s*,\s*([^,]+?)\s*,\s*(datetime\([^()]*\)|[^,()]+?)\s*\)", "datetime($2, ($1) || ' days')", Bez)
        Instrukcje(baza, tekst, literaly, parametry, w, rpc)
    End Sub

    ''' <summary>
    ''' IF [NOT] EXISTS (query) BEGIN … END, or statements separated by semicolons.
    ''' </summary>
    Private Sub Instrukcje(baza As SqliteConnection, tekst As String, literaly As List(Of String), parametry As Dictionary(Of String, Object), w As Wyjscie, rpc As Boolean)
        Dim jesli As Match = Regex.Match(tekst, "^\s*if\s+(not\s+)?exists\s*\(", Bez)
        If jesli.Success Then
            Dim koniec As Integer = jesli.Index + jesli.Length, glebokosc As Integer = 1
            While glebokosc > 0
                glebokosc += If(tekst(koniec) = "("c, 1, If(tekst(koniec) = ")"c, -1, 0))
                koniec += 1
            End While
            Dim zapytanie As String = tekst.Substring(jesli.Index + jesli.Length, koniec - 1 - jesli.Index - jesli.Length)
            ' Only an IF that opens the batch is understood, with no ELSE, and statements after
            ' the last END are never run, unlike T-SQL.
            Dim cialo As Match = Regex.Match(tekst.Substring(koniec), "^\s*begin\b(.*)\bend\b", Bez Or RegexOptions.Singleline)
            Dim jest As New List(Of Object())
            Polecenie(baza, "SELECT EXISTS(" & Przywroc(zapytanie, literaly) & ")", parametry, jest)
            If (jest(0)(0) = 1) Xor jesli.Groups(1).Success Then Instrukcje(baza, cialo.Groups(1).Value, literaly, parametry, w, rpc)
            Return
        End If
        For Each instrukcja As String In tekst.Split(";"c).Where(Function(s) s.Trim <> "")
            Dim limit As String = ""
            instrukcja = Regex.Replace(instrukcja, "^(\s*select\s+)top\s*\(?\s*(\d+)\s*\)?", Function(m)
                                                                                              limit = " LIMIT " & m.Groups(2).Value
                                                                                              Return m.Groups(1).Value
                                                                                          End Function, Bez)
            Dim wiersze As New List(Of Object())
            Dim nazwy As String() = Polecenie(baza, Przywroc(instrukcja, literaly) & limit, parametry, wiersze)
            If nazwy.Length > 0 Then w.Wynik(nazwy, wiersze)
            w.Zakoncz(If(rpc, &HFF, &HFD), &H11, If(nazwy.Length > 0, &HC1, &HC5), If(nazwy.Length > 0, wiersze.Count, wiersze(0)(0)))
        Next
    End Sub

    ''' <summary>
    ''' Runs one statement. A query gives its column names and rows; any other statement no
    ''' names and one row holding the number of rows it changed.
    ''' </summary>
    Private Function Polecenie(baza As SqliteConnection, sql As String, parametry As Dictionary(Of String, Object), wiersze As List(Of Object())) As String()
        Using p As SqliteCommand = baza.CreateCommand()
            p.CommandText = sql
            For Each para In parametry
                p.Parameters.AddWithValue(para.Key, para.Value)
            Next
            Using r As SqliteDataReader = p.ExecuteReader()
                Dim nazwy As String() = Enumerable.Range(0, r.FieldCount).Select(Function(i) r.GetName(i)).ToArray()
                While nazwy.Length > 0 AndAlso r.Read()
                    Dim wiersz(r.FieldCount - 1) As Object
                    r.GetValues(wiersz)
                    wiersze.Add(wiersz)
                End While
                If nazwy.Length = 0 Then wiersze.Add({CLng(Math.Max(0, r.RecordsAffected))})
                Return nazwy
            End Using
        End Using
    End Function

    Private Function Przywroc(tekst As String, literaly As List(Of String)) As String
        Return Regex.Replace(tekst, "\x01(\d+)\x02", Function(m) literaly(CInt(m.Groups(1).Value)))
    End Function

    ''' <summary>
    ''' Dates are stored as text, yyyy-MM-dd HH:mm:ss with milliseconds where there are any.
    ''' </summary>
    Function Data(d As Date) As String
        Return d.ToString(If(d.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), Globalization.CultureInfo.InvariantCulture)
    End Function

    Function JestData(v As String) As Boolean
        Return Regex.IsMatch(v, "^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d(\.\d+)?$")
    End Function
End Module
