Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

''' <summary>
''' An HTTP or HTTPS server on 127.0.0.1 (a free port) whose replies a test sets per path.
''' Unknown paths answer 404. Certificates for HTTPS are made with the openssl command line.
''' </summary>
Public NotInheritable Class LocalWebServer
    Implements IDisposable

    Private Class Reply
        Public Status As Integer
        Public ContentType As String
        Public Body As Byte()
        Public DelayMs As Integer
        Public Location As String
    End Class

    Private ReadOnly _listener As TcpListener
    Private ReadOnly _certificate As X509Certificate2
    Private ReadOnly _replies As New ConcurrentDictionary(Of String, Reply)(StringComparer.Ordinal)
    Private ReadOnly _stop As New CancellationTokenSource()

    Public ReadOnly Property Port As Integer
    ''' <summary>Base URL ending in "/", e.g. http://127.0.0.1:41234/.</summary>
    Public ReadOnly Property Url As String
    ''' <summary>Requests answered or being answered so far.</summary>
    Public ReadOnly Property RequestCount As Integer
        Get
            Return _requestCount
        End Get
    End Property
    Private _requestCount As Integer

    Private Sub New(certificate As X509Certificate2)
        _certificate = certificate
        _listener = New TcpListener(IPAddress.Loopback, 0)
        _listener.Start()
        Port = DirectCast(_listener.LocalEndpoint, IPEndPoint).Port
        Url = If(certificate Is Nothing, "http", "https") & "://127.0.0.1:" & Port & "/"
        Task.Run(AddressOf AcceptLoopAsync)
    End Sub

    Public Shared Function StartHttp() As LocalWebServer
        Return New LocalWebServer(Nothing)
    End Function

    ''' <summary>Serves TLS with a certificate from MakeCertificate.</summary>
    Public Shared Function StartHttps(certificate As X509Certificate2) As LocalWebServer
        Return New LocalWebServer(certificate)
    End Function

    ''' <summary>
    ''' Sets (or replaces) the reply for a path such as "/" or "/a.html"; the query is ignored. delayMs
    ''' holds the reply back (a slow server), location adds a Location header (a redirect), and a
    ''' contentType of Nothing sends no Content-Type. May be called again while the server runs.
    ''' </summary>
    Public Sub SetPage(path As String, body As String, Optional status As Integer = 200,
                       Optional contentType As String = "text/html; charset=utf-8", Optional delayMs As Integer = 0,
                       Optional location As String = Nothing)
        SetPageBytes(path, Encoding.UTF8.GetBytes(If(body, String.Empty)), status, contentType, delayMs, location)
    End Sub

    Public Sub SetPageBytes(path As String, body As Byte(), Optional status As Integer = 200,
                            Optional contentType As String = "text/html; charset=utf-8", Optional delayMs As Integer = 0,
                            Optional location As String = Nothing)
        _replies(path) = New Reply With {.Status = status, .ContentType = contentType, .Body = body, .DelayMs = delayMs, .Location = location}
    End Sub

    ''' <summary>A URL on 127.0.0.1 whose port had a listener a moment ago and has none now.</summary>
    Public Shared Function ClosedPortUrl() As String
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim freePort = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return "http://127.0.0.1:" & freePort & "/"
    End Function

    Private Async Function AcceptLoopAsync() As Task
        Do
            Dim client As TcpClient
            Try
                client = Await _listener.AcceptTcpClientAsync()
            Catch
                Return
            End Try
            Dim unused = Task.Run(Function() ServeAsync(client))
        Loop
    End Function

    Private Async Function ServeAsync(client As TcpClient) As Task
        Using client
            Try
                Dim stream As Stream = client.GetStream()
                If _certificate IsNot Nothing Then
                    Dim ssl As New SslStream(stream, False)
                    Await ssl.AuthenticateAsServerAsync(_certificate, False, SslProtocols.Tls12, False)
                    stream = ssl
                End If
                Using stream
                    Dim reader As New StreamReader(stream, Encoding.ASCII, False, 4096, True)
                    Dim requestLine = Await reader.ReadLineAsync()
                    If String.IsNullOrEmpty(requestLine) Then Return
                    Do
                        Dim header = Await reader.ReadLineAsync()
                        If String.IsNullOrEmpty(header) Then Exit Do
                    Loop
                    Interlocked.Increment(_requestCount)
                    Dim parts = requestLine.Split(" "c)
                    Dim path = If(parts.Length > 1, parts(1).Split("?"c)(0), "/")
                    Dim reply As Reply = Nothing
                    If Not _replies.TryGetValue(path, reply) Then
                        reply = New Reply With {.Status = 404, .ContentType = "text/plain", .Body = Encoding.ASCII.GetBytes("not found")}
                    End If
                    If reply.DelayMs > 0 Then Await Task.Delay(reply.DelayMs, _stop.Token)
                    Dim head As New StringBuilder()
                    head.Append("HTTP/1.1 ").Append(reply.Status).Append(" ").Append(CType(reply.Status, HttpStatusCode).ToString()).Append(vbCrLf)
                    If reply.ContentType IsNot Nothing Then head.Append("Content-Type: ").Append(reply.ContentType).Append(vbCrLf)
                    If reply.Location IsNot Nothing Then head.Append("Location: ").Append(reply.Location).Append(vbCrLf)
                    head.Append("Content-Length: ").Append(reply.Body.Length).Append(vbCrLf)
                    head.Append("Connection: close").Append(vbCrLf).Append(vbCrLf)
                    Dim headBytes = Encoding.ASCII.GetBytes(head.ToString())
                    Await stream.WriteAsync(headBytes, 0, headBytes.Length)
                    Await stream.WriteAsync(reply.Body, 0, reply.Body.Length)
                    Await stream.FlushAsync()
                End Using
            Catch
                ' A client that gives up (timeout, cancel, bad handshake) just ends its connection.
            End Try
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _stop.Cancel()
        _listener.Stop()
    End Sub

#Region "Certificates (openssl command line)"

    Private Shared ReadOnly CertLock As New Object()
    Private Shared _certDir As String
    Private Shared _serial As Integer

    ''' <summary>
    ''' A server certificate for 127.0.0.1 (SAN DNS:127.0.0.1 and IP:127.0.0.1, as Mono matches the
    ''' name against DNS entries), signed by this process's test CA or self-signed. The first one made
    ''' points XDG_CONFIG_HOME at a temp folder unless it is in one already (see TrustTestCa).
    ''' </summary>
    Public Shared Function MakeCertificate(notBefore As DateTime, notAfter As DateTime, Optional selfSigned As Boolean = False) As X509Certificate2
        SyncLock CertLock
            EnsureCertDir()
            _serial += 1
            Dim name = "leaf" & _serial
            Dim dates = " -startdate " & notBefore.ToUniversalTime().ToString("yyyyMMddHHmmss") & "Z -enddate " & notAfter.ToUniversalTime().ToString("yyyyMMddHHmmss") & "Z"
            RunOpenSsl("ca -batch -config ca.cnf -notext -in leaf.csr -out " & name & ".pem" & dates &
                       If(selfSigned, " -selfsign -keyfile leaf.key", " -cert ca.pem -keyfile ca.key"))
            RunOpenSsl("pkcs12 -export -inkey leaf.key -in " & name & ".pem -out " & name & ".pfx -passout pass:t -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1")
            Return New X509Certificate2(Path.Combine(_certDir, name & ".pfx"), "t")
        End SyncLock
    End Function

    ''' <summary>
    ''' Adds the test CA to Mono's per-user trusted roots (ApplicationData/.mono/new-certs/Trust),
    ''' only when that folder lies in the temp folder. Mono fixes that folder at its first TLS use in
    ''' the process; the first certificate made here points XDG_CONFIG_HOME at a temp folder if it is
    ''' not in one, so the answer is False only after TLS was used with the real folder, or not on Mono.
    ''' </summary>
    Public Shared Function TrustTestCa() As Boolean
        SyncLock CertLock
            EnsureCertDir()
            Dim asm As Assembly
            Try
                asm = Assembly.Load("Mono.Security, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756")
            Catch
                Return False
            End Try
            Dim manager = asm.GetType("Mono.Security.X509.X509StoreManager")
            Dim storePath = CStr(manager.GetProperty("NewCurrentUserPath", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
            If Not Path.GetFullPath(storePath).StartsWith(Path.GetTempPath(), StringComparison.Ordinal) Then Return False
            Dim store As Object = manager.GetProperty("NewCurrentUser").GetValue(Nothing).TrustedRoot
            Dim caRaw = New X509Certificate2(Path.Combine(_certDir, "ca.pem")).RawData
            store.Import(Activator.CreateInstance(asm.GetType("Mono.Security.X509.X509Certificate"), New Object() {caRaw}))
            Return True
        End SyncLock
    End Function

    Private Shared Sub EnsureCertDir()
        If _certDir IsNot Nothing Then Return
        Dim dir = Path.Combine(Path.GetTempPath(), "shm-certs-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim xdg = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        If String.IsNullOrEmpty(xdg) OrElse Not Path.GetFullPath(xdg).StartsWith(Path.GetTempPath(), StringComparison.Ordinal) Then
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(dir, "config"))
        End If
        Dim cleanUp As EventHandler = Sub()
                                          Try
                                              Directory.Delete(dir, True)
                                          Catch
                                          End Try
                                      End Sub
        AddHandler AppDomain.CurrentDomain.DomainUnload, cleanUp
        AddHandler AppDomain.CurrentDomain.ProcessExit, cleanUp
        File.WriteAllText(Path.Combine(dir, "index.txt"), "")
        File.WriteAllText(Path.Combine(dir, "serial"), "1000" & vbLf)
        File.WriteAllText(Path.Combine(dir, "ca.cnf"), String.Join(vbLf,
            "[ca]", "default_ca = tca", "[tca]", "database = index.txt", "new_certs_dir = .", "serial = serial",
            "default_md = sha256", "policy = pol", "x509_extensions = ext", "unique_subject = no",
            "[pol]", "commonName = supplied",
            "[ext]", "subjectAltName = DNS:127.0.0.1,IP:127.0.0.1", "basicConstraints = CA:FALSE", "extendedKeyUsage = serverAuth") & vbLf)
        _certDir = dir
        RunOpenSsl("req -x509 -newkey rsa:2048 -nodes -keyout ca.key -out ca.pem -days 3650 -subj ""/CN=SiteHealthMonitor Test CA""")
        RunOpenSsl("req -newkey rsa:2048 -nodes -keyout leaf.key -out leaf.csr -subj ""/CN=127.0.0.1""")
    End Sub

    Private Shared Sub RunOpenSsl(arguments As String)
        Dim info As New ProcessStartInfo("openssl", arguments) With {
            .WorkingDirectory = _certDir, .UseShellExecute = False,
            .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(info)
            Dim errTask = p.StandardError.ReadToEndAsync()
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("openssl " & arguments & " failed: " & errTask.Result)
        End Using
    End Sub

#End Region

End Class
