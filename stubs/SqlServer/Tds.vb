' Part of the SQL Server stand-in (see Program.vb): one client connection, TDS 7.4 packets in
' and tokens out.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports Microsoft.Data.Sqlite

Class Polaczenie
    Private ReadOnly klient As TcpClient
    Private ReadOnly strumien As NetworkStream
    Private rozmiarPakietu As Integer = 4096
    Private baza As SqliteConnection

    Sub New(k As TcpClient)
        klient = k
        strumien = k.GetStream()
    End Sub

    Sub Obsluz()
        Try
            Do
                Dim typ As Byte
                Dim dane As Byte() = Czytaj(typ)
                If dane Is Nothing Then Exit Do
                ' Other packet types, among them an attention (type 6) that cancels a request, are
                ' read and dropped with no answer, where SQL Server acknowledges an attention with
                ' a DONE.
                Select Case typ
                    Case &H12 ' PRELOGIN: VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
                        Wyslij({0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, &HFF, 16, 0, 3, &HE8, 0, 0, 2, 0, 0, 0, 0, 0, 0})
                    Case &H10
                        Zaloguj(dane)
                    Case 1 ' SQL batch after ALL_HEADERS
                        Dim poczatek As Integer = BitConverter.ToInt32(dane, 0)
                        Wyslij(TSql.Wykonaj(baza, Encoding.Unicode.GetString(dane, poczatek, dane.Length - poczatek), New Dictionary(Of String, Object), False))
                    Case 3
                        Rpc(dane)
                End Select
            Loop
        Catch ex As Exception
            If Not TypeOf ex Is IOException Then Console.WriteLine(ex)
        Finally
            baza?.Dispose()
            klient.Close()
        End Try
    End Sub

    Private Function Czytaj(ByRef typ As Byte) As Byte()
        Dim wynik As New MemoryStream
        Do
            Dim naglowek As Byte() = CzytajBajty(8)
            If naglowek Is Nothing Then Return Nothing
            typ = naglowek(0)
            Dim tresc As Byte() = CzytajBajty((CInt(naglowek(2)) << 8 Or naglowek(3)) - 8)
            If tresc Is Nothing Then Return Nothing
            wynik.Write(tresc, 0, tresc.Length)
            If (naglowek(1) And 1) = 1 Then Return wynik.ToArray()
        Loop
    End Function

    Private Function CzytajBajty(ile As Integer) As Byte()
        Dim b(ile - 1) As Byte
        Dim jest As Integer = 0
        While jest < ile
            Dim n As Integer = strumien.Read(b, jest, ile - jest)
            If n = 0 Then Return Nothing
            jest += n
        End While
        Return b
    End Function

    Private Sub Wyslij(dane As Byte())
        Dim pozycja As Integer = 0, numer As Integer = 1
        Do
            Dim ile As Integer = Math.Min(rozmiarPakietu - 8, dane.Length - pozycja)
            Dim ostatni As Boolean = pozycja + ile = dane.Length
            Dim pakiet(ile + 7) As Byte
            pakiet(0) = 4
            pakiet(1) = If(ostatni, 1, 0)
            pakiet(2) = (ile + 8) >> 8
            pakiet(3) = (ile + 8) And 255
            pakiet(6) = numer And 255
            Array.Copy(dane, pozycja, pakiet, 8, ile)
            strumien.Write(pakiet, 0, pakiet.Length)
            pozycja += ile
            numer += 1
            If ostatni Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' LOGIN7: any user and password; the database is the Initial Catalog.
    ''' </summary>
    Private Sub Zaloguj(dane As Byte())
        rozmiarPakietu = BitConverter.ToInt32(dane, 8)
        Dim nazwa As String = Encoding.Unicode.GetString(dane, BitConverter.ToUInt16(dane, 68), 2 * BitConverter.ToUInt16(dane, 70))
        Dim w As New Wyjscie
        Try
            baza = TSql.Otworz(nazwa)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            w.Blad(4060, "Cannot open database """ & nazwa & """ requested by the login. The login failed. " & ex.Message)
            w.Zakoncz(&HFD, 2, 0, 0)
            Wyslij(w.Bajty)
            Return
        End Try
        w.Srodowisko(1, nazwa)
        ' The collation is only announced: SQLite compares text with = case-sensitively by
        ' default, so equality here is not case-insensitive as in SQL Server with this collation.
        w.Srodowisko(7, Wyjscie.Sortowanie)
        Dim potwierdzenie As New Wyjscie
        potwierdzenie.Write(CByte(1))
        potwierdzenie.Write(New Byte() {&H74, 0, 0, 4})
        potwierdzenie.Tekst("Microsoft SQL Server", False)
        potwierdzenie.Write(New Byte() {16, 0, 3, &HE8})
        w.Token(&HAD, potwierdzenie)
        w.Srodowisko(4, rozmiarPakietu.ToString)
        w.Zakoncz(&HFD, 0, 0, 0)
        Wyslij(w.Bajty)
    End Sub

    ''' <summary>
    ''' RPC sp_executesql: the statement, the declarations (skipped) and the parameters.
    ''' </summary>
    Private Sub Rpc(dane As Byte())
        ' The procedure named in the request is never looked at: whatever the client called, the
        ' first parameter is run as the statement and the second skipped, as for sp_executesql.
        Dim p As Integer = BitConverter.ToInt32(dane, 0)
        Dim dlugosc As Integer = BitConverter.ToUInt16(dane, p)
        p += If(dlugosc = &HFFFF, 4, 2 + 2 * dlugosc) + 2
        Dim sql As String = "", parametry As New Dictionary(Of String, Object), numer As Integer = 0
        While p < dane.Length
            Dim nazwa As String = Encoding.Unicode.GetString(dane, p + 1, 2 * dane(p))
            p += 2 + 2 * dane(p)
            Dim wartosc As Object = CzytajWartosc(dane, p)
            If numer = 0 Then sql = wartosc
            If numer > 1 Then parametry(nazwa) = wartosc
            numer += 1
        End While
        Wyslij(TSql.Wykonaj(baza, sql, parametry, True))
    End Sub

    ''' <summary>
    ''' A parameter's TYPE_INFO and value: nvarchar, intn, fltn and datetimen.
    ''' </summary>
    Private Shared Function CzytajWartosc(d As Byte(), ByRef p As Integer) As Object
        Dim typ As Byte = d(p)
        If typ = &HE7 Then
            Dim dl As Integer = BitConverter.ToUInt16(d, p + 8)
            p += 10
            If dl = &HFFFF Then Return DBNull.Value
            p += dl
            Return Encoding.Unicode.GetString(d, p - dl, dl)
        End If
        Dim ile As Integer = d(p + 2)
        p += 3
        Dim w As Object = DBNull.Value
        If ile > 0 Then
            Select Case typ
                Case &H26 : w = If(ile = 4, CLng(BitConverter.ToInt32(d, p)), BitConverter.ToInt64(d, p))
                Case &H6D : w = BitConverter.ToDouble(d, p)
                Case &H6F : w = TSql.Data(New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(d, p)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(d, p + 4) * 10 / 3)))
                ' The exception is caught in Obsluz, which closes the connection, where SQL Server
                ' accepts these types.
                Case Else : Throw New NotSupportedException("Typ parametru " & typ)
            End Select
        End If
        p += ile
        Return w
    End Function
End Class

''' <summary>
''' The tokens of a response.
''' </summary>
Class Wyjscie
    Inherits BinaryWriter
    ' Latin1_General_CI_AS
    Public Shared ReadOnly Sortowanie As Byte() = {9, 4, &HD0, 0, &H34}

    Sub New()
        MyBase.New(New MemoryStream)
    End Sub

    Function Bajty() As Byte()
        Return CType(BaseStream, MemoryStream).ToArray()
    End Function

    ''' <summary>
    ''' B_VARCHAR, or US_VARCHAR when dlugi.
    ''' </summary>
    Sub Tekst(s As String, dlugi As Boolean)
        If dlugi Then Write(CUShort(s.Length)) Else Write(CByte(s.Length))
        Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Sub Token(typ As Byte, tresc As Wyjscie)
        Write(typ)
        Write(CUShort(tresc.Bajty.Length))
        Write(tresc.Bajty)
    End Sub

    ''' <summary>
    ''' ENVCHANGE with a text (database, packet size) or bytes (collation); no old value.
    ''' </summary>
    Sub Srodowisko(typ As Byte, nowa As Object)
        Dim b As Byte() = If(TypeOf nowa Is String, Encoding.Unicode.GetBytes(CStr(nowa)), nowa)
        Write(CByte(&HE3))
        Write(CUShort(b.Length + 3))
        Write(typ)
        Write(CByte(If(TypeOf nowa Is String, b.Length \ 2, b.Length)))
        Write(b)
        Write(CByte(0))
    End Sub

    ''' <summary>
    ''' DONE, DONEPROC or DONEINPROC with the status (1 more, 2 error, &amp;H10 count), the command and the row count.
    ''' </summary>
    Sub Zakoncz(token As Byte, status As Integer, polecenie As Integer, ile As Long)
        Write(token)
        Write(CUShort(status))
        Write(CUShort(polecenie))
        Write(ile)
    End Sub

    Sub Blad(numer As Integer, komunikat As String)
        Dim b As New Wyjscie
        b.Write(numer)
        b.Write(CByte(1))
        b.Write(CByte(16))
        b.Tekst(komunikat, True)
        b.Tekst("SQLSERVER", False)
        b.Tekst("", False)
        b.Write(1)
        Token(&HAA, b)
    End Sub

    ''' <summary>
    ''' COLMETADATA and ROWs. A column's type follows its values: int or bigint for integers,
    ''' float for numbers, datetime for texts that are all dates, otherwise nvarchar.
    ''' </summary>
    Sub Wynik(nazwy As String(), wiersze As List(Of Object()))
        Dim typy(nazwy.Length - 1) As Byte, rozmiary(nazwy.Length - 1) As Integer
        Write(CByte(&H81))
        Write(CUShort(nazwy.Length))
        For k As Integer = 0 To nazwy.Length - 1
            Dim kolumna As Integer = k
            Dim wartosci = wiersze.Select(Function(r) r(kolumna)).Where(Function(v) Not TypeOf v Is DBNull).ToList()
            If wartosci.Count > 0 AndAlso wartosci.All(Function(v) TypeOf v Is Long) Then
                ' Types follow the rows returned, not the declared columns: a column with no rows
                ' or only nulls goes out as nvarchar, and the same column can be int in one result
                ' and bigint or float in another.
                typy(k) = &H26 : rozmiary(k) = If(wartosci.All(Function(v) v >= Integer.MinValue And v <= Integer.MaxValue), 4, 8)
            ElseIf wartosci.Count > 0 AndAlso wartosci.All(Function(v) TypeOf v Is Long Or TypeOf v Is Double) Then
                typy(k) = &H6D : rozmiary(k) = 8
            ElseIf wartosci.Count > 0 AndAlso wartosci.All(Function(v) TypeOf v Is String AndAlso TSql.JestData(v)) Then
                typy(k) = &H6F : rozmiary(k) = 8
            Else
                typy(k) = &HE7 : rozmiary(k) = 8000
            End If
            Write(0)
            Write(CUShort(1))
            Write(typy(k))
            If typy(k) = &HE7 Then Write(CUShort(rozmiary(k))) : Write(Sortowanie) Else Write(CByte(rozmiary(k)))
            Tekst(nazwy(k), False)
        Next
        For Each wiersz As Object() In wiersze
            Write(CByte(&HD1))
            For k As Integer = 0 To nazwy.Length - 1
                Dim v As Object = wiersz(k)
                If TypeOf v Is DBNull And typy(k) <> &HE7 Then
                    Write(CByte(0))
                ElseIf TypeOf v Is DBNull Then
                    Write(UShort.MaxValue)
                ElseIf typy(k) = &H26 Then
                    Write(CByte(rozmiary(k)))
                    If rozmiary(k) = 4 Then Write(CInt(v)) Else Write(CLng(v))
                ElseIf typy(k) = &H6D Then
                    Write(CByte(8)) : Write(CDbl(v))
                ElseIf typy(k) = &H6F Then
                    Dim d As Date = Date.Parse(v, Globalization.CultureInfo.InvariantCulture)
                    Write(CByte(8)) : Write(CInt((d.Date - New Date(1900, 1, 1)).TotalDays)) : Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 3 / 10)))
                Else
                    Dim b As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                    Write(CUShort(b.Length))
                    Write(b)
                End If
            Next
        Next
    End Sub
End Class
