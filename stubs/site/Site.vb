'Stand-in for the web site the program signs in and looks for updates at (www.belmevan.com).
'Not the real site: a plain HTTP server on 127.0.0.1 that the program reaches through http_proxy.
'Usage: mono site.exe PORT ACCOUNTS_FILE NEWEST_VERSION DOWNLOAD_FILE
'  apps/register.php?uid=..&pwd=..  makes an account (FAIL when the name is taken or empty)
'  apps/login2.php?uid=..&pwd=..    FAIL unless name and password match an account, else a token of the account
'  apps/update.php?v=N              TRUE when N is lower than NEWEST_VERSION, else FALSE
'  apps/download.php                the bytes of DOWNLOAD_FILE
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Module Site
    Private accountsFile As String
    Private newestVersion As Integer
    Private downloadFile As String
    Private ReadOnly accountsLock As New Object

    Sub Main(ByVal args() As String)
        If args.Length < 4 Then
            Console.Error.WriteLine("usage: site.exe PORT ACCOUNTS_FILE NEWEST_VERSION DOWNLOAD_FILE")
            Environment.Exit(2)
        End If
        accountsFile = args(1)
        newestVersion = Integer.Parse(args(2))
        downloadFile = args(3)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("site stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(Sub() Serve(client))
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                'request line: GET http://host/apps/page.php?query HTTP/1.1 (through a proxy) or GET /apps/page.php?query HTTP/1.1
                Dim requestLine As String = reader.ReadLine()
                If requestLine Is Nothing Then Return
                Dim target As String = requestLine.Split(" "c)(1)
                Do While reader.ReadLine() <> ""
                Loop
                Dim uri As New Uri(New Uri("http://localhost/"), target)
                Dim query As New Dictionary(Of String, String)
                For Each pair As String In uri.Query.TrimStart("?"c).Split("&"c)
                    Dim kv() As String = pair.Split(New Char() {"="c}, 2)
                    If kv.Length = 2 Then query(kv(0)) = Uri.UnescapeDataString(kv(1))
                Next
                Dim status As String = "200 OK"
                Dim body() As Byte
                Select Case uri.AbsolutePath
                    Case "/apps/register.php"
                        body = Encoding.ASCII.GetBytes(Register(Arg(query, "uid"), Arg(query, "pwd")))
                    Case "/apps/login2.php"
                        body = Encoding.ASCII.GetBytes(Login(Arg(query, "uid"), Arg(query, "pwd")))
                    Case "/apps/update.php"
                        Dim v As Integer
                        body = Encoding.ASCII.GetBytes(If(Integer.TryParse(Arg(query, "v"), v) AndAlso v < newestVersion, "TRUE", "FALSE"))
                    Case "/apps/download.php"
                        body = File.ReadAllBytes(downloadFile)
                    Case Else
                        status = "404 Not Found"
                        body = Encoding.ASCII.GetBytes("not found")
                End Select
                Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & _
                                                             "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

    Private Function Arg(ByVal query As Dictionary(Of String, String), ByVal name As String) As String
        Return If(query.ContainsKey(name), query(name), "")
    End Function

    Private Function Sha(ByVal text As String) As String
        Using sha256 As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha256.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "").ToLower()
        End Using
    End Function

    'accounts file: one line a account, name TAB sha256 of the password
    Private Function Accounts() As Dictionary(Of String, String)
        Dim ret As New Dictionary(Of String, String)
        If File.Exists(accountsFile) Then
            For Each line As String In File.ReadAllLines(accountsFile)
                Dim parts() As String = line.Split(ControlChars.Tab)
                If parts.Length = 2 Then ret(parts(0)) = parts(1)
            Next
        End If
        Return ret
    End Function

    Private Function Register(ByVal uid As String, ByVal pwd As String) As String
        SyncLock accountsLock
            If uid = "" Or pwd = "" Or Accounts().ContainsKey(uid) Then Return "FAIL"
            File.AppendAllText(accountsFile, uid & ControlChars.Tab & Sha(pwd) & vbLf)
            Return "OK"
        End SyncLock
    End Function

    Private Function Login(ByVal uid As String, ByVal pwd As String) As String
        SyncLock accountsLock
            Dim known As Dictionary(Of String, String) = Accounts()
            If Not known.ContainsKey(uid) OrElse known(uid) <> Sha(pwd) Then Return "FAIL"
            'the token: a hash of the account, the same at every sign-in
            Return Sha(uid & ":" & known(uid)).Substring(0, 32)
        End SyncLock
    End Function
End Module
