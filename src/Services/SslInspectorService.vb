' Checks the TLS certificate that an HTTPS endpoint presents and turns it into a status, expiry
' dates and readable error text. InspectAsync screens out null and non-HTTPS URIs, then calls
' InspectInternalAsync, retrying once with TLS 1.2 pinned when the first attempt reports
' ConnectionFailed. InspectInternalAsync connects, runs the handshake with a callback that records
' the certificate, policy errors and translated chain messages, and passes them to
' PopulateCertificateDetails to pick a status. Caller cancellation propagates as
' OperationCanceledException, while the internal timeout becomes a ConnectionFailed result.
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates

Imports SiteHealthMonitor.Models

Namespace Services
    ''' <summary>
    ''' HTTPS サイトの SSL/TLS 証明書を検査し、有効期限や検証エラーを返却するサービス。
    ''' </summary>
    Public Class SslInspectorService
        ''' <summary>
        ''' 対象 URI の証明書を検査する。
        ''' </summary>
        Public Async Function InspectAsync(targetUri As Uri, warningDays As Integer, timeoutSeconds As Integer, cancellationToken As Threading.CancellationToken) As Task(Of SslInspectionResult)
            Dim result As New SslInspectionResult()

            ' A null URI is reported as a ConnectionFailed result rather than an exception, so the
            ' caller still receives a result object.
            If targetUri Is Nothing Then
                result.Status = SslStatus.ConnectionFailed
                result.ErrorMessage = "URLが無効です。"
                Return result
            End If

            ' Any scheme other than https gets NotApplicable with only host and port filled in,
            ' and no network connection is made.
            If Not String.Equals(targetUri.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) Then
                result.Status = SslStatus.NotApplicable
                result.HostName = targetUri.Host
                result.Port = targetUri.Port
                Return result
            End If

            ' The ASCII host is used for the connection and as the handshake target host, while
            ' the original Host text is kept for display in the result.
            Dim asciiHost As String = UrlNormalizer.ToAsciiHost(targetUri.Host)
            ' A Uri reports -1 when it has no port, so any non-positive value falls back to 443.
            Dim port As Integer = If(targetUri.Port > 0, targetUri.Port, 443)
            result.HostName = targetUri.Host
            result.Port = port

            ' OS 既定のプロトコルで接続を試み、失敗した場合のみ TLS 1.2 にフォールバック
            Dim firstAttempt = Await InspectInternalAsync(asciiHost, targetUri.Host, port,
                SslProtocols.None, warningDays, timeoutSeconds, cancellationToken) _
                .ConfigureAwait(False)
            ' Only ConnectionFailed triggers the retry; Expired, CertificateError and other
            ' outcomes of a completed handshake are final. The retry is skipped once the caller
            ' has cancelled.
            If firstAttempt.Status = SslStatus.ConnectionFailed AndAlso Not cancellationToken.IsCancellationRequested Then
                Dim fallback = Await InspectInternalAsync(asciiHost, targetUri.Host, port,
                    SslProtocols.Tls12, warningDays, timeoutSeconds, cancellationToken) _
                    .ConfigureAwait(False)
                ' When the TLS 1.2 retry also fails, the first attempt's result and its error
                ' message are returned, not the retry's.
                If fallback.Status <> SslStatus.ConnectionFailed Then
                    Return fallback
                End If
            End If
            Return firstAttempt
        End Function

        Private Async Function InspectInternalAsync(asciiHost As String, displayHost As String, port As Integer,
                                                     protocols As System.Security.Authentication.SslProtocols,
                                                     warningDays As Integer, timeoutSeconds As Integer,
                                                     cancellationToken As Threading.CancellationToken) As Task(Of SslInspectionResult)
            Dim result As New SslInspectionResult() With {.HostName = displayHost, .Port = port}
            ' These three locals are captured by the validation lambda, written during the
            ' handshake, and read after it completes.
            Dim remoteCert As X509Certificate2 = Nothing
            Dim policyErrors As SslPolicyErrors = System.Net.Security.SslPolicyErrors.None
            Dim chainMessages As New List(Of String)()

            Using timeoutCts As System.Threading.CancellationTokenSource = Threading.CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                ' The linked source fires on caller cancellation or on the timeout, which has a
                ' floor of 3 seconds; for example, timeoutSeconds 1 gives 3 seconds and 10 gives
                ' 10.
                timeoutCts.CancelAfter(TimeSpan.FromSeconds(Math.Max(3, timeoutSeconds)))

                Using client As New TcpClient()
                    ' ConnectAsync takes no token here, so closing the client when the linked
                    ' token fires is what aborts a pending connect or handshake; that abort can
                    ' surface as ObjectDisposedException or another exception, both handled below.
                    Using timeoutCts.Token.Register(Sub()
                                                        Try
                                                            client.Close()
                                                        Catch
                                                        End Try
                                                    End Sub)
                        Try
                            Await client.ConnectAsync(asciiHost, port).ConfigureAwait(False)
                            ' Catches a timeout that fired just as the connect completed, before
                            ' the handshake starts.
                            timeoutCts.Token.ThrowIfCancellationRequested()

                            Dim validationCallback As RemoteCertificateValidationCallback =
                                Function(sender, cert, chain, sslErrors)
                                    policyErrors = sslErrors
                                    If cert IsNot Nothing Then
                                        remoteCert = New X509Certificate2(cert)
                                    End If
                                    ' Each non-NoError chain status is translated; blank
                                    ' translations are dropped and duplicates skipped, so each
                                    ' message appears once, in first-seen order.
                                    If chain IsNot Nothing AndAlso chain.ChainStatus IsNot Nothing Then
                                        For Each chainStatus In chain.ChainStatus
                                            If chainStatus.Status <> X509ChainStatusFlags.NoError Then
                                                Dim message As String = TranslateChainStatus(chainStatus)
                                                If Not String.IsNullOrWhiteSpace(message) AndAlso Not chainMessages.Contains(message) Then
                                                    chainMessages.Add(message)
                                                End If
                                            End If
                                        Next
                                    End If
                                    Return True
                                End Function

                            Using networkStream As NetworkStream = client.GetStream()
                                Using stream As New SslStream(networkStream, False, validationCallback)
                                    ' SslProtocols.None lets the OS choose the protocol, and the
                                    ' fallback passes Tls12; no client certificates are sent and
                                    ' revocation checking is off.
                                    Await stream.AuthenticateAsClientAsync(asciiHost, Nothing, protocols, False).ConfigureAwait(False)

                                    ' Covers a handshake in which the callback did not capture a
                                    ' certificate.
                                    If remoteCert Is Nothing AndAlso stream.RemoteCertificate IsNot Nothing Then
                                        remoteCert = New X509Certificate2(stream.RemoteCertificate)
                                    End If
                                End Using
                            End Using

                            If remoteCert Is Nothing Then
                                result.Status = SslStatus.ConnectionFailed
                                result.ErrorMessage = "サーバーからSSL証明書を取得できませんでした。"
                                Return result
                            End If

                            ' Details must be read here, because the Finally block disposes
                            ' remoteCert; the result keeps only strings, dates and numbers taken
                            ' from it.
                            PopulateCertificateDetails(result, remoteCert, policyErrors, chainMessages, warningDays)
                        Catch ex As OperationCanceledException
                            ' A caller cancellation is rethrown; otherwise the cancellation came
                            ' from the internal timeout and becomes a failed result.
                            If cancellationToken.IsCancellationRequested Then
                                Throw
                            End If
                            result.Status = SslStatus.ConnectionFailed
                            result.ErrorMessage = $"SSL証明書の取得がタイムアウトしました（{timeoutSeconds}秒）。"
                        Catch ex As ObjectDisposedException
                            ' The timeout callback closing the client can surface as
                            ' ObjectDisposedException, so it is reported as a timeout unless the
                            ' caller cancelled.
                            If cancellationToken.IsCancellationRequested Then
                                Throw New OperationCanceledException(cancellationToken)
                            End If
                            result.Status = SslStatus.ConnectionFailed
                            result.ErrorMessage = $"SSL証明書の取得がタイムアウトしました（{timeoutSeconds}秒）。"
                        Catch ex As Exception
                            If cancellationToken.IsCancellationRequested Then
                                Throw New OperationCanceledException(cancellationToken)
                            End If
                            result.Status = SslStatus.ConnectionFailed
                            ' If the timeout token has fired, the exception is treated as caused
                            ' by the forced close; any other failure is formatted by the helper.
                            If timeoutCts.IsCancellationRequested Then
                                result.ErrorMessage = $"SSL証明書の取得がタイムアウトしました（{timeoutSeconds}秒）。"
                            Else
                                result.ErrorMessage = UserFriendlyErrorHelper.FormatNetworkError(ex, True)
                            End If
                        Finally
                            ' Runs on every path, including early returns and rethrows.
                            If remoteCert IsNot Nothing Then
                                remoteCert.Dispose()
                            End If
                        End Try
                    End Using
                End Using
            End Using

            Return result
        End Function

        Private Shared Sub PopulateCertificateDetails(result As SslInspectionResult, cert As X509Certificate2, policyErrors As SslPolicyErrors, chainMessages As List(Of String), warningDays As Integer)
            Dim notBeforeLocal As DateTime = cert.NotBefore.ToLocalTime()
            Dim notAfterLocal As DateTime = cert.NotAfter.ToLocalTime()
            ' Remaining days are floored in UTC; for example, expiry 36 hours ahead gives 1.5,
            ' which becomes 1, and 12 hours past gives -0.5, which becomes -1 and so Expired.
            Dim remainingDays As Integer = CInt(Math.Floor((cert.NotAfter.ToUniversalTime() - DateTime.UtcNow).TotalDays))

            result.NotBefore = notBeforeLocal
            result.NotAfter = notAfterLocal
            result.DaysRemaining = remainingDays
            result.Subject = ExtractCommonNameOrFull(cert.Subject)
            result.Issuer = ExtractCommonNameOrFull(cert.Issuer)
            result.Thumbprint = If(cert.Thumbprint, String.Empty)

            ' Messages follow a fixed order of missing certificate, name mismatch, then chain
            ' errors, and are joined with " / "; chain errors use the translated messages when any
            ' exist, else generic text.
            Dim policyMessages As New List(Of String)()
            If (policyErrors And System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) <> 0 Then
                policyMessages.Add("証明書が提示されませんでした")
            End If
            If (policyErrors And System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) <> 0 Then
                policyMessages.Add("証明書のドメイン名が一致しません")
            End If
            If (policyErrors And System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) <> 0 Then
                If chainMessages.Count > 0 Then
                    policyMessages.AddRange(chainMessages)
                Else
                    policyMessages.Add("証明書チェーンの検証に失敗しました")
                End If
            End If
            result.PolicyErrorSummary = String.Join(" / ", policyMessages)

            ' Precedence is Expired, then CertificateError, then ExpiringSoon, then Valid. An
            ' expired certificate that also has chain errors is reported as Expired, with the
            ' errors still kept in PolicyErrorSummary.
            If remainingDays < 0 Then
                result.Status = SslStatus.Expired
                result.ErrorMessage = $"SSL証明書の有効期限が切れています（期限: {notAfterLocal:yyyy-MM-dd}）。"
                Return
            End If

            If policyErrors <> SslPolicyErrors.None Then
                result.Status = SslStatus.CertificateError
                result.ErrorMessage = If(String.IsNullOrWhiteSpace(result.PolicyErrorSummary), "SSL証明書の検証エラーが検出されました。", result.PolicyErrorSummary)
                Return
            End If

            ' The boundary is inclusive: with warningDays 30, exactly 30 days left gives
            ' ExpiringSoon and 31 gives Valid, and 0 days left (under 24 hours) is ExpiringSoon.
            If remainingDays <= warningDays Then
                result.Status = SslStatus.ExpiringSoon
                result.ErrorMessage = $"SSL証明書の有効期限まで残り {remainingDays} 日です（期限: {notAfterLocal:yyyy-MM-dd}）。"
                Return
            End If

            result.Status = SslStatus.Valid
            result.ErrorMessage = String.Empty
        End Sub

        ''' <summary>
        ''' Returns the first comma-separated segment starting with CN=, trimmed; for example,
        ''' "CN=example.com, O=Org" gives "example.com". Without a CN segment the whole trimmed name
        ''' is returned, and blank input gives an empty string.
        ''' </summary>
        Private Shared Function ExtractCommonNameOrFull(distinguishedName As String) As String
            If String.IsNullOrWhiteSpace(distinguishedName) Then
                Return String.Empty
            End If

            Dim segments = distinguishedName.Split(","c)
            For Each segment In segments
                Dim trimmed = segment.Trim()
                If trimmed.StartsWith("CN=", StringComparison.OrdinalIgnoreCase) Then
                    Return trimmed.Substring(3).Trim()
                End If
            Next

            Return distinguishedName.Trim()
        End Function

        Private Shared Function TranslateChainStatus(status As X509ChainStatus) As String
            ' Known flags map to fixed text. Revocation-unknown and offline-revocation return
            ' empty so the caller drops them, and other flags use StatusInformation, or the flag
            ' name when that is blank.
            Select Case status.Status
                Case X509ChainStatusFlags.NotTimeValid
                    Return "有効期限外"
                Case X509ChainStatusFlags.Revoked
                    Return "失効済み証明書"
                Case X509ChainStatusFlags.UntrustedRoot
                    Return "信頼されないルート証明書（自己署名等）"
                Case X509ChainStatusFlags.PartialChain
                    Return "中間証明書が不足（不完全なチェーン）"
                Case X509ChainStatusFlags.NotSignatureValid
                    Return "証明書署名が不正"
                Case X509ChainStatusFlags.RevocationStatusUnknown,
                     X509ChainStatusFlags.OfflineRevocation
                    Return String.Empty
                Case Else
                    Dim info As String = If(status.StatusInformation, String.Empty).Trim()
                    Return If(String.IsNullOrWhiteSpace(info), status.Status.ToString(), info)
            End Select
        End Function
    End Class
End Namespace
