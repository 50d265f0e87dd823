' Stand-in for Microsoft SQL Server, which can't be had here. It speaks the part of TDS 7.4 that
' the program's SqlClient uses, answers SQL Browser requests on UDP 1434 (so host\instance
' finds it), keeps each database as a SQLite file in the data folder (created on first use from
' <database>.sql beside this program) and hands the T-SQL, rewritten by TSql.vb, to SQLite.
' Settings: --port (1433) and --dane (the data folder, ./dane).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Program
    Public Port As Integer = 1433
    Public Dane As String = "dane"

    Sub Main(args As String())
        For i As Integer = 0 To args.Length - 2
            If args(i) = "--port" Then Port = CInt(args(i + 1))
            If args(i) = "--dane" Then Dane = args(i + 1)
        Next
        Directory.CreateDirectory(Dane)
        Dim browser As New Threading.Thread(AddressOf Przegladarka) With {.IsBackground = True}
        browser.Start()
        Dim nasluch As New TcpListener(IPAddress.IPv6Any, Port)
        nasluch.Server.DualMode = True
        nasluch.Start()
        Console.WriteLine("SQL Server (stand-in): port " & Port & ", dane " & Path.GetFullPath(Dane))
        Do
            Dim klient As TcpClient = nasluch.AcceptTcpClient()
            Dim watek As New Threading.Thread(Sub() Call New Polaczenie(klient).Obsluz()) With {.IsBackground = True}
            watek.Start()
        Loop
    End Sub

    ''' <summary>
    ''' SQL Browser: every instance name is answered with this server's TCP port.
    ''' </summary>
    Sub Przegladarka()
        Dim udp As New UdpClient(AddressFamily.InterNetworkV6)
        udp.Client.DualMode = True
        udp.Client.Bind(New IPEndPoint(IPAddress.IPv6Any, 1434))
        Do
            Dim nadawca As IPEndPoint = Nothing
            Dim zapytanie As Byte() = udp.Receive(nadawca)
            If zapytanie.Length > 0 AndAlso (zapytanie(0) = 3 OrElse zapytanie(0) = 4) Then
                Dim instancja As String = If(zapytanie(0) = 4, Encoding.ASCII.GetString(zapytanie, 1, zapytanie.Length - 1).TrimEnd(ChrW(0)), "MSSQLSERVER")
                Dim opis As Byte() = Encoding.ASCII.GetBytes("ServerName;" & Dns.GetHostName() & ";InstanceName;" & instancja & ";IsClustered;No;Version;16.0.1000.6;tcp;" & Port & ";;")
                Dim odpowiedz As Byte() = {5, CByte(opis.Length And 255), CByte(opis.Length >> 8)}
                odpowiedz = odpowiedz.Concat(opis).ToArray()
                udp.Send(odpowiedz, odpowiedz.Length, nadawca)
            End If
        Loop
    End Sub
End Module
