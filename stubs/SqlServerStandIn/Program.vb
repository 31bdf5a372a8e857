' Stand-in for Microsoft SQL Server, for running the SQL Manager where no SQL Server can be had.
' It accepts SqlClient's TDS connections on the loopback address and port that standin.conf names,
' encrypts them with the certificate that start-sqlserver.sh made, and runs each batch in
' PostgreSQL with the login's own user, password and database.

Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates

Module Program

    Public Settings As New Dictionary(Of String, String)
    Public Certificate As X509Certificate2

    Sub Main(args As String())
        For Each line As String In File.ReadAllLines(args(0))
            Dim pos As Integer = line.IndexOf("="c)
            If pos > 0 AndAlso Not line.StartsWith("#") Then Settings(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
        Next
        Dim stateDir As String = Settings("STATE_DIR")
        Certificate = X509Certificate2.CreateFromPemFile(Path.Combine(stateDir, "server.crt"), Path.Combine(stateDir, "server.key"))
        ' SslStream on Linux needs a key it can export; a PFX round trip gives it one.
        Certificate = X509CertificateLoader.LoadPkcs12(Certificate.Export(X509ContentType.Pfx), Nothing)

        Dim listener As New TcpListener(IPAddress.Parse(Settings("LISTEN_ADDRESS")), CInt(Settings("LISTEN_PORT")))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on " & listener.LocalEndpoint.ToString())
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client)
            Dim worker As New Threading.Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

End Module
