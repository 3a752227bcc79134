' Stand-in for two web services that can't be had here: the vendor's
' (cp.softphone-vendor.example/sphone.aspx: p=1 balance, p=2 new account, p=4 account page,
' p=5 update check, and its website) and the SMS provider's (sms.voip-provider.example/sphone.aspx,
' p=3). It serves both on 127.0.0.1, port 80 and port 443 with the certificate that setup.sh
' makes and keeps in /usr/local/share/evrovik, and reads each request's "l" with the program's
' own DecryptStr. Accounts (number=password=balance) are kept in accounts.txt and sent messages
' in outbox.txt, in the data folder (--data, the current folder by default); --newest sets the
' newest version (2.04).
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Runtime.Remoting.Metadata.W3cXsd2001
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

''' <summary>
''' Main reads --data and --newest only as pairs, seeds the data folder's accounts.txt from the copy
''' beside the program, and starts one foreground thread per loopback listener, which keeps the
''' process running after Main returns. Each accepted connection is served on the thread pool,
''' behind TLS for the second listener; Serve takes the path from the request line, skips the
''' headers without reading a body, and answers once. Answer runs under one lock, so parallel
''' requests don't interleave file reads and appends; it decrypts "l" with DecryptStr, splits it on
''' "=" into fields and replies according to p.
''' </summary>
Module VendorWeb
    Private DataFolder As String = Directory.GetCurrentDirectory()
    Private Newest As String = "2.04"
    Private Certificate As X509Certificate2
    Private ReadOnly Lock As New Object

    Sub Main(ByVal args As String())
        Dim http As Integer = 80, https As Integer = 443
        For i As Integer = 0 To args.Length - 2
            If args(i) = "--data" Then DataFolder = args(i + 1)
            If args(i) = "--newest" Then Newest = args(i + 1)
        Next
        Directory.CreateDirectory(DataFolder)
        If Not File.Exists(AccountsFile) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "accounts.txt"), AccountsFile)
        Certificate = New X509Certificate2("/usr/local/share/evrovik/web.pfx", "")
        Dim listeners As TcpListener() = {New TcpListener(IPAddress.Loopback, http), New TcpListener(IPAddress.Loopback, https)}
        For Each l As TcpListener In listeners
            l.Start()
            Dim listener As TcpListener = l
            Dim t As New Thread(Sub() Accept(listener, listener Is listeners(1)))
            t.Start()
        Next
        Console.WriteLine("Serving on 127.0.0.1 ports " & http & " and " & https & ", newest version " & Newest)
    End Sub

    Private ReadOnly Property AccountsFile As String
        Get
            Return Path.Combine(DataFolder, "accounts.txt")
        End Get
    End Property

    Private Sub Accept(ByVal listener As TcpListener, ByVal secure As Boolean)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(Sub(state) Serve(client, secure))
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient, ByVal secure As Boolean)
        Try
            Using client
                Dim stream As Stream = client.GetStream()
                If secure Then
                    Dim ssl As New SslStream(stream)
                    ssl.AuthenticateAsServer(Certificate)
                    stream = ssl
                End If
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim target As String = reader.ReadLine().Split(" "c)(1)
                Do While reader.ReadLine() <> ""
                Loop
                Dim body As String
                SyncLock Lock
                    body = Answer(target)
                End SyncLock
                Dim data As Byte() = Encoding.UTF8.GetBytes(body)
                Dim head As String = "HTTP/1.1 200 OK" & vbCrLf & "Content-Type: " & If(body.StartsWith("<"), "text/html", "text/plain") & "; charset=utf-8" & vbCrLf &
                                     "Content-Length: " & data.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
                stream.Write(Encoding.ASCII.GetBytes(head), 0, head.Length)
                stream.Write(data, 0, data.Length)
                stream.Flush()
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

    Private Function Query(ByVal target As String) As Dictionary(Of String, String)
        Dim q As New Dictionary(Of String, String)
        If target.Contains("?") Then
            For Each pair As String In target.Substring(target.IndexOf("?"c) + 1).Split("&"c)
                Dim eq As Integer = pair.IndexOf("="c)
                If eq > 0 Then q(pair.Substring(0, eq)) = Uri.UnescapeDataString(pair.Substring(eq + 1))
            Next
        End If
        Return q
    End Function

    ''' <summary>The account's line, number=password=balance, or Nothing.</summary>
    Private Function Account(ByVal number As String, ByVal password As String) As String()
        For Each line As String In File.ReadAllLines(AccountsFile)
            Dim a As String() = line.Split("="c)
            If a.Length = 3 AndAlso a(0) = number And a(1) = password Then Return a
        Next
        Return Nothing
    End Function

    Public Function Answer(ByVal target As String) As String
        Dim q As Dictionary(Of String, String) = Query(target)
        If Not target.StartsWith("/sphone.aspx") Or Not q.ContainsKey("p") Then
            Return "<html><body><h1>SIP-System</h1><p>Программный телефон: звонки через Интернет и SMS.</p></body></html>"
        End If
        Dim f As String() = DecryptStr(If(q.ContainsKey("l"), q("l"), "")).Split("="c)
        Select Case q("p")
            Case "1"
                Dim a As String() = Account(f(0), If(f.Length > 1, f(1), ""))
                Return If(a Is Nothing, "ERROR", a(2))
            Case "2"
                If Not Text.RegularExpressions.Regex.IsMatch(f(0), "^[a-zA-Z0-9_]{1,15}$") Then Return "ERROR"
                Dim number As Long = File.ReadAllLines(AccountsFile).Select(Function(l) CLng(l.Split("="c)(0))).DefaultIfEmpty(1000).Max() + 1
                File.AppendAllText(AccountsFile, number & "=" & f(0) & "=0.00" & vbLf)
                Return CStr(number)
            Case "3"
                If f.Length <> 5 OrElse Account(f(0), f(1)) Is Nothing Then Return "ERROR 401"
                If Not q.ContainsKey("t") Or Not Text.RegularExpressions.Regex.IsMatch(f(3), "^[0-9]{9,16}$") Or (f(4) <> "yes" And f(4) <> "no") Then Return "ERROR 400"
                Dim message As String = q("t")
                ' The reverse of the program's SMSDialog.ConvertToUTF16.
                If f(4) = "yes" Then message = Encoding.BigEndianUnicode.GetString(SoapHexBinary.Parse(message).Value)
                File.AppendAllText(Path.Combine(DataFolder, "outbox.txt"), DateTime.Now.ToString("s", CultureInfo.InvariantCulture) & vbTab & f(0) & vbTab & f(2) & vbTab & f(3) & vbTab & message & vbLf, Encoding.UTF8)
                Return "SUCCESS 200"
            Case "4"
                Dim a As String() = Account(f(0), If(f.Length > 1, f(1), ""))
                If a Is Nothing Then Return "<html><body><p>ERROR</p></body></html>"
                Return "<html><body><h1>Счет " & a(0) & "</h1><p>Баланс: $" & a(2) & "</p><p><a href=""" & If(f.Length > 2, f(2), "") & """>SIP-System</a></p></body></html>"
            Case "5"
                Return If(f.Length > 1 AndAlso f(1) = Newest, "NO_UPDATE", "http://softphone-vendor.example/download/EvroVik-" & Newest & ".exe")
        End Select
        Return "ERROR"
    End Function
End Module
