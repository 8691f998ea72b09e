' Stand-in for the download servers that the code reaches over HTTPS (downloads.example,
' software.example, the update page of www.agenziaentrate.gov.it) and for the licence server.
' Serves on 127.0.0.1:443 the files of a folder: one subfolder per host name, the URL's path below
' it; anything else is 404. It never serves the licence list, so the licence check always refuses.
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

Module ServerDownload
    Const ListaLicenze As String = "ok_geomappa/login.txt"

    Sub Servi(Cartella As String, Certificato As String)
        Dim Cert As New X509Certificate2(Certificato, "")
        Dim Ascolto As New TcpListener(IPAddress.Loopback, 443)
        Ascolto.Start()
        Do
            Dim Cliente As TcpClient = Ascolto.AcceptTcpClient()
            Dim Lavoro As New Thread(Sub() Rispondi(Cliente, Cartella, Cert))
            Lavoro.IsBackground = True
            Lavoro.Start()
        Loop
    End Sub

    Private Sub Rispondi(Cliente As TcpClient, Cartella As String, Cert As X509Certificate2)
        Try
            Using Flusso As New SslStream(Cliente.GetStream())
                Flusso.AuthenticateAsServer(Cert, False, System.Security.Authentication.SslProtocols.Tls12, False)
                Dim Lettore As New StreamReader(Flusso, Text.Encoding.ASCII)
                Dim Richiesta As String() = Lettore.ReadLine().Split(" "c)
                Dim Host As String = ""
                Dim Riga As String = Lettore.ReadLine()
                Do While Riga <> ""
                    If Riga.StartsWith("Host:", StringComparison.OrdinalIgnoreCase) Then Host = Riga.Substring(5).Trim().Split(":"c)(0).ToLowerInvariant()
                    Riga = Lettore.ReadLine()
                Loop
                Dim Percorso As String = Uri.UnescapeDataString(Richiesta(1).Split("?"c)(0)).TrimStart("/"c)
                Dim Nome As String = Path.Combine(Cartella, Host, Percorso)
                Dim Corpo As Byte() = Nothing
                If Host <> "" AndAlso Not Percorso.Contains("..") AndAlso LCase(Percorso) <> ListaLicenze AndAlso File.Exists(Nome) Then Corpo = File.ReadAllBytes(Nome)
                Dim Testa As String = If(Corpo Is Nothing, "HTTP/1.1 404 Not Found", "HTTP/1.1 200 OK") & vbCrLf &
                    "Content-Length: " & If(Corpo Is Nothing, 0, Corpo.Length) & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
                Dim BytesTesta As Byte() = Text.Encoding.ASCII.GetBytes(Testa)
                Flusso.Write(BytesTesta, 0, BytesTesta.Length)
                If Corpo IsNot Nothing AndAlso Richiesta(0) <> "HEAD" Then Flusso.Write(Corpo, 0, Corpo.Length)
                Flusso.Flush()
            End Using
            Cliente.Close()
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub
End Module
