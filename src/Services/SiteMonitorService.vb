' Checks a list of monitored sites: for each one it fetches the URL over HTTP, inspects the TLS
' certificate, and compares the page HTML against a stored baseline, then EvaluateOverallStatus
' merges these partial outcomes into one status and summary. CheckAllAsync starts one thread-pool
' task per site, gates them with a SemaphoreSlim sized to the configured concurrency, gathers
' results under a lock, and reports progress after each site and once at the end. CheckSingleAsync
' assigns SslResult and TamperResult on every path that returns a result, because
' EvaluateOverallStatus reads both. Body reads are capped at 5 MB and bounded by a deadline.
' Caller cancellation propagates as OperationCanceledException, while timeouts and other failures
' become recorded results.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports SiteHealthMonitor.Models

Namespace Services
    ''' <summary>
    ''' サイトチェック処理の統括サービス（HTTP生存確認、SSL検査、トップページHTML取得と改ざん検知を実施）
    ''' 【多数URL対応】同時実行数を制御しながら並列処理を行う（非同期処理、段階的UI反映、タイムアウト・異常継続処理）
    ''' </summary>
    Public Class SiteMonitorService
        ''' <summary>
        ''' User-Agentヘッダに設定するアプリアクセス名
        ''' </summary>
        Private Const UserAgentString As String = "WELDALIA-SiteHealthMonitor/1.0 (+https://www.vendor.example/)"

        ''' <summary>
        ''' HTML本文の最大読み込みバイト数（メモリ保護・改ざん検知用途ではトップページ先頭部分で十分）
        ''' </summary>
        Private Const MaxHtmlBytesToRead As Integer = 5 * 1024 * 1024

        ''' <summary>
        ''' SSL検査サービス
        ''' </summary>
        Private ReadOnly _sslInspector As SslInspectorService

        ''' <summary>
        ''' 改ざん検知サービス
        ''' </summary>
        Private ReadOnly _tamperDetector As HtmlTamperDetector

        ''' <summary>
        ''' HTML本文先頭付近からcharset指定を拾うための正規表現（デコードフォールバック用）
        ''' </summary>
        Private Shared ReadOnly MetaCharsetRegex As New Regex(
            "<meta[^>]+charset\s*=\s*[""']?\s*([a-zA-Z0-9\-_]+)",
            RegexOptions.IgnoreCase Or RegexOptions.Compiled)

        ''' <summary>
        ''' Delegates to the two-argument constructor with freshly created inspection and tamper
        ''' services.
        ''' </summary>
        Public Sub New()
            Me.New(New SslInspectorService(), New HtmlTamperDetector())
        End Sub

        Public Sub New(sslInspector As SslInspectorService, tamperDetector As HtmlTamperDetector)
            ' Nothing arguments are replaced with new instances, so both fields are non-Nothing
            ' once construction finishes.
            _sslInspector = If(sslInspector, New SslInspectorService())
            _tamperDetector = If(tamperDetector, New HtmlTamperDetector())
        End Sub

        ''' <summary>
        ''' HTTPステータスコードを分類する
        ''' </summary>
        Private Shared Function ClassifyHttpStatus(statusCode As Integer) As HttpStatusCategory
            ' Each range is inclusive. For example, 302 maps to Redirect and 404 maps to
            ' ClientError, while any code outside 200–599 (such as 100 or 600) falls through to
            ' NetworkError.
            If statusCode >= 200 AndAlso statusCode <= 299 Then
                Return HttpStatusCategory.Ok
            ElseIf statusCode >= 300 AndAlso statusCode <= 399 Then
                Return HttpStatusCategory.Redirect
            ElseIf statusCode >= 400 AndAlso statusCode <= 499 Then
                Return HttpStatusCategory.ClientError
            ElseIf statusCode >= 500 AndAlso statusCode <= 599 Then
                Return HttpStatusCategory.ServerError
            End If
            Return HttpStatusCategory.NetworkError
        End Function

        ''' <summary>
        ''' チェック結果から総合ステータスとサマリ文言を評価する
        ''' </summary>
        Private Shared Sub EvaluateOverallStatus(result As SiteCheckResult)
            ' Messages are collected in a fixed order (tamper, then HTTP, then SSL), so the joined
            ' summary always lists them in that order, whatever their severity.
            Dim issues As New List(Of String)()

            Dim isHttpError As Boolean = result.IsHttpError
            Dim isHttpRedirect As Boolean = (result.HttpCategory = HttpStatusCategory.Redirect)
            Dim isSslCritical As Boolean = (result.SslResult IsNot Nothing AndAlso result.SslResult.IsCritical)
            Dim isSslWarning As Boolean = (result.SslResult IsNot Nothing AndAlso result.SslResult.IsWarning)
            Dim isTamperDetected As Boolean = (result.TamperResult IsNot Nothing AndAlso result.TamperResult.IsTampered)
            ' TamperResult must be non-Nothing here because its Summary is added to the issue list
            ' below.
            Dim isTamperFailed As Boolean = result.IsTamperAnalysisFailed AndAlso result.TamperResult IsNot Nothing

            ' A detected tamper takes priority over an analysis failure, so at most one tamper
            ' message is added.
            If isTamperDetected Then
                issues.Add(result.TamperResult.Summary)
            ElseIf isTamperFailed Then
                issues.Add(result.TamperResult.Summary)
            End If

            If isHttpError Then
                ' Uses the specific HttpErrorMessage when one was set; otherwise it builds a
                ' generic line from HttpDisplay.
                issues.Add(If(String.IsNullOrWhiteSpace(result.HttpErrorMessage),
                              $"HTTP異常: {result.HttpDisplay}",
                              result.HttpErrorMessage))
            ElseIf isHttpRedirect Then
                issues.Add($"HTTPリダイレクト: {result.HttpDisplay}")
            End If

            If isSslCritical Then
                ' A critical SSL result shows its error message when present, and otherwise falls
                ' back to the remaining-days text.
                issues.Add($"SSL異常: {If(String.IsNullOrWhiteSpace(result.SslResult.ErrorMessage), result.SslResult.DaysRemainingDisplay, result.SslResult.ErrorMessage)}")
            ElseIf isSslWarning Then
                issues.Add($"SSL期限警告: {result.SslResult.DaysRemainingDisplay}")
            End If

            ' 改ざん検出 / HTTPエラー / SSL異常 → 重大
            If isTamperDetected OrElse isHttpError OrElse isSslCritical Then
                ' Critical wins over Warning regardless of the other flags. For example, an SSL
                ' expiry warning together with a 200 response whose HTML was tampered yields
                ' Critical, while an SSL warning plus a redirect yields Warning.
                result.OverallStatus = OverallHealthStatus.Critical
            ElseIf isSslWarning OrElse isHttpRedirect OrElse isTamperFailed Then
                result.OverallStatus = OverallHealthStatus.Warning
            ElseIf result.HttpCategory = HttpStatusCategory.Ok Then
                ' Healthy is reached only when HTTP was Ok and none of the critical or warning
                ' flags above is set. Any other category with no flagged problem ends as
                ' Unchecked.
                result.OverallStatus = OverallHealthStatus.Healthy
            Else
                result.OverallStatus = OverallHealthStatus.Unchecked
            End If

            If issues.Count > 0 Then
                ' When there is more than one problem, the messages are joined with " / ", e.g.
                ' "tamper summary / SSL warning".
                result.SummaryMessage = String.Join(" / ", issues)
            ElseIf result.IsBaselineAutoInitialized Then
                ' 初回通過時は改ざん検知用の基準を自動登録した旨を案内する
                result.SummaryMessage = "正常（初回チェック：改ざん検知用の基準を自動登録しました）"
            Else
                ' The N0 format adds group separators with no decimals, so a response time of 1234
                ' ms is shown as "1,234" in cultures that use a comma.
                result.SummaryMessage = $"正常（応答 {result.ResponseTimeMs:N0} ms / SSL {result.SslResult.DaysRemainingDisplay}）"
            End If
        End Sub

        ''' <summary>
        ''' 予期しない例外が各チェック処理から漏れた場合に、当該サイトを異常として記録したエラー結果を生成する
        ''' （一括チェック全体を止めないための安全網）
        ''' </summary>
        Private Shared Function CreateUnexpectedErrorResult(site As MonitoredSite, ex As Exception) As SiteCheckResult
            ' Builds the result the same way CheckSingleAsync does for a failed request. It uses
            ' the innermost exception message so the shown text names the underlying cause rather
            ' than a wrapper.
            Dim result As New SiteCheckResult() With {
                .SiteId = site.Id,
                .SiteName = site.SiteName,
                .RequestedUrl = site.Url,
                .FinalUrl = site.Url,
                .CheckedAt = DateTime.Now,
                .HttpCategory = HttpStatusCategory.NetworkError,
                .HttpErrorMessage = "チェック処理中に予期しないエラーが発生しました: " & UserFriendlyErrorHelper.ExtractInnermostMessage(ex)
            }
            ' Placeholder SSL and tamper results are filled in so that EvaluateOverallStatus never
            ' meets Nothing for these members.
            result.SslResult = New SslInspectionResult() With {
                .Status = SslStatus.NotChecked
            }
            result.TamperResult = New TamperCheckResult() With {
                .Status = TamperStatus.Skipped,
                .Summary = "チェック処理エラーのため改ざん比較をスキップしました。"
            }
            EvaluateOverallStatus(result)
            Return result
        End Function

        ''' <summary>
        ''' HTML本文バイト列を適切なエンコーディングで文字列にデコードする（日本語ページ向け）
        ''' </summary>
        Private Shared Function DecodeHtmlBytes(bytes As Byte(), headerCharset As String) As String
            ' Decoding falls through in order: the header charset, then the meta charset, then
            ' strict UTF-8, then code page 932, then lenient UTF-8. An empty or Nothing body
            ' yields an empty string.
            If bytes Is Nothing OrElse bytes.Length = 0 Then
                Return String.Empty
            End If

            ' 1. HTTPヘッダーのcharsetを最優先
            Dim headerEncoding As Encoding = TryResolveEncoding(headerCharset)
            If headerEncoding IsNot Nothing Then
                Return headerEncoding.GetString(bytes)
            End If

            ' 2. 本文先頭4KBをASCII相当で走査し、metaタグのcharsetを拾う
            Dim previewLength As Integer = Math.Min(bytes.Length, 4096)
            ' Decoding as ASCII turns non-ASCII bytes into '?'. That is harmless here, since
            ' charset names and meta markup are themselves ASCII.
            Dim preview As String = Encoding.ASCII.GetString(bytes, 0, previewLength)
            ' The regex captures the token after "charset=". For example, both <meta
            ' charset="utf-8"> and a content attribute with "text/html; charset=Shift_JIS" produce
            ' a captured group 1.
            Dim match As Match = MetaCharsetRegex.Match(preview)
            If match.Success Then
                Dim metaEncoding As Encoding = TryResolveEncoding(match.Groups(1).Value)
                If metaEncoding IsNot Nothing Then
                    Return metaEncoding.GetString(bytes)
                End If
            End If

            ' 3. UTF-8（不正なバイト列は例外）
            Try
                ' With throwOnInvalidBytes set to True, bytes that are not valid UTF-8 raise an
                ' exception instead of being replaced, which is what lets the Shift_JIS fallback
                ' run.
                Return New UTF8Encoding(False, True).GetString(bytes)
            Catch
                ' 4. Shift_JIS（コードページ932）
                Try
                    ' If code page 932 cannot be obtained or used, the inner catch falls back to
                    ' lenient UTF-8, which substitutes replacement characters rather than
                    ' throwing.
                    Return Encoding.GetEncoding(932).GetString(bytes)
                Catch
                    ' 5. 最終手段：UTF-8（代替文字で復号）
                    Return Encoding.UTF8.GetString(bytes)
                End Try
            End Try
        End Function

        ''' <summary>
        ''' charset名をEncodingに解決する（失敗時Nothing）
        ''' </summary>
        Private Shared Function TryResolveEncoding(charsetName As String) As Encoding
            If String.IsNullOrWhiteSpace(charsetName) Then
                Return Nothing
            End If
            ' Quotes are trimmed after whitespace, so a header value of  "UTF-8"  with both spaces
            ' and quotes still resolves.
            Dim normalized As String = charsetName.Trim().Trim(""""c, "'"c)
            ' Common non-standard aliases are mapped to registered names first. For example,
            ' "SJIS" and "x-sjis" both become "shift_jis", and "utf8" becomes "utf-8".
            If String.Equals(normalized, "utf8", StringComparison.OrdinalIgnoreCase) Then
                normalized = "utf-8"
            ElseIf String.Equals(normalized, "sjis", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(normalized, "shift-jis", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(normalized, "shift_jis", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(normalized, "x-sjis", StringComparison.OrdinalIgnoreCase) Then
                normalized = "shift_jis"
            End If
            Try
                ' Unknown names make GetEncoding throw; returning Nothing tells DecodeHtmlBytes to
                ' try its next source.
                Return Encoding.GetEncoding(normalized)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' HTTPコンテンツを上限バイト数まで読み込む（巨大ページ対策）
        ''' </summary>
        Private Shared Async Function ReadContentBytesWithLimitAsync(content As HttpContent, maxBytes As Integer, timeoutSeconds As Integer, cancellationToken As CancellationToken) As Task(Of Byte())
            ' The deadline is computed when the body read starts and is at least 3 seconds. A
            ' timeoutSeconds of 0 still allows 3 seconds, while 30 allows 30 seconds on top of the
            ' time already spent receiving headers.
            Dim deadlineUtc As DateTime = DateTime.UtcNow.AddSeconds(Math.Max(3, timeoutSeconds))
            Using stream As Stream = Await content.ReadAsStreamAsync().ConfigureAwait(False)
                Using ms As New MemoryStream()
                    ' A 16,384-byte buffer is reused for every read, and each chunk is copied into
                    ' the MemoryStream.
                    Dim buffer(16383) As Byte
                    Dim totalRead As Integer = 0

                    ' 【応答タイムアウト対策】読み込みループ全体に期限を設け、1回あたりの読み込みにも残り時間で
                    ' タイムアウトをかける。本文受信に時間のかかる応答（遅いサーバー・長い応答段階）で
                    ' チェック全体が長時間止まる現象（画面の反応なし＝止まったように見える）を防ぐため、
                    ' 期限を超えた場合はOperationCanceledException（応答タイムアウト）として打ち切る。
                    While totalRead < maxBytes
                        ' The last request is shortened so the total never goes past maxBytes. For
                        ' example, with 5,242,000 bytes already read and a 5,242,880 limit, only
                        ' 880 bytes are requested, and the rest of the body is not read.
                        Dim bytesToRead As Integer = Math.Min(buffer.Length, maxBytes - totalRead)
                        Dim bytesRead As Integer = Await ReadWithDeadlineAsync(stream, buffer, bytesToRead, deadlineUtc, cancellationToken).ConfigureAwait(False)
                        ' A zero-byte read means the stream has ended, so the bytes collected so
                        ' far are returned.
                        If bytesRead <= 0 Then
                            Exit While
                        End If
                        ms.Write(buffer, 0, bytesRead)
                        totalRead += bytesRead
                    End While

                    Return ms.ToArray()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' ストリームを1回読み込む。呼び出し元が設定した期限（deadlineUtc）を超えた場合、
        ''' または呼び出し元のキャンセル要求があった場合にOperationCanceledException（応答タイムアウト）を投げる。
        ''' </summary>
        Private Shared Async Function ReadWithDeadlineAsync(stream As Stream, buffer As Byte(), count As Integer, deadlineUtc As DateTime, cancellationToken As CancellationToken) As Task(Of Integer)
            ' The remaining time is recomputed on each call, so every read in the loop shares a
            ' single overall deadline.
            Dim remaining As TimeSpan = deadlineUtc - DateTime.UtcNow
            ' 呼び出し元のキャンセル要求は期限に関係なく即座に反映する
            If Not (remaining > TimeSpan.Zero) Then
                ' Checking the caller's token first makes an explicit stop surface with that
                ' token, rather than as the generic timeout message.
                cancellationToken.ThrowIfCancellationRequested()
                Throw New OperationCanceledException("応答本文の受信がタイムアウトしました。")
            End If

            ' 読み込みと期限までの待機のうち、先に完了した方で判定する
            Dim readTask As Task(Of Integer) = stream.ReadAsync(buffer, 0, count, cancellationToken)
            ' The linked source lets the delay end either when the caller cancels or when this
            ' method cancels it after the read finishes.
            Using timeoutCts As CancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                ' If the caller cancels, the delay completes as cancelled, so control reaches the
                ' expiry path below, which rethrows the caller's cancellation.
                Dim completed As Task = Await Task.WhenAny(readTask, Task.Delay(remaining, timeoutCts.Token)).ConfigureAwait(False)
                If completed Is readTask Then
                    ' Cancelling the source releases the still-pending delay timer once the read
                    ' has won the race.
                    timeoutCts.Cancel()
                    ' Awaiting the completed read rethrows any I/O failure from the stream.
                    Return Await readTask.ConfigureAwait(False)
                End If
            End Using

            ' 期限切れ：残タスクの例外を未観測にならないよう受け取り役を設定してから中断
            readTask.ContinueWith(Sub(t)
                                      ' Reading Exception marks a later fault of the abandoned
                                      ' read as observed, so it is not reported as an unobserved
                                      ' task exception.
                                      Dim unused As AggregateException = t.Exception
                                  End Sub, TaskContinuationOptions.OnlyOnFaulted)
            cancellationToken.ThrowIfCancellationRequested()
            Throw New OperationCanceledException("応答本文の受信がタイムアウトしました。")
        End Function

        ''' <summary>
        ''' サイト一覧を並列数制限しつつチェックし、進捗を通知しながら途中結果を返す
        ''' </summary>
        ''' <param name="sites">対象サイト一覧</param>
        ''' <param name="settings">監視設定</param>
        ''' <param name="progress">進捗通知先（UIスレッド上で受け取れる形を想定）</param>
        ''' <param name="cancellationToken">中止要求用トークン</param>
        ''' <returns>チェック結果一覧（中止時は完了済み分のみ）</returns>
        Public Async Function CheckAllAsync(sites As IList(Of MonitoredSite), settings As MonitorSettings, progress As IProgress(Of MonitorProgressInfo), cancellationToken As CancellationToken) As Task(Of List(Of SiteCheckResult))
            ' Results are added as sites finish, so their order follows completion order rather
            ' than the order of the input list.
            Dim results As New List(Of SiteCheckResult)()
            If sites Is Nothing OrElse sites.Count = 0 Then
                Return results
            End If

            Dim cfg = If(settings, New MonitorSettings())
            ' Normalize runs before MaxConcurrency sizes the semaphore below.
            cfg.Normalize()

            Dim totalCount As Integer = sites.Count
            Dim completedCount As Integer = 0
            Dim resultLock As New Object()

            ' The initial count equals the maximum count, so at most MaxConcurrency site checks
            ' hold a slot at the same time.
            Using semaphore As New SemaphoreSlim(cfg.MaxConcurrency, cfg.MaxConcurrency)
                Dim tasks As New List(Of Task)()
                For Each site As MonitoredSite In sites
                    ' A per-iteration local gives each lambda its own site reference.
                    Dim currentSite As MonitoredSite = site
                    ' Every site's task is created up front; tasks beyond the concurrency limit
                    ' wait asynchronously on the semaphore instead of holding threads.
                    Dim siteTask = Task.Run(
                        Async Function()
                            Dim acquired As Boolean = False
                            Try
                                ' If the token is cancelled while waiting, WaitAsync throws before
                                ' acquired is set, so the Finally block does not release a slot
                                ' that was never taken.
                                Await semaphore.WaitAsync(cancellationToken).ConfigureAwait(False)
                                acquired = True
                                ' This catches a cancellation that arrives just as the slot is
                                ' granted, so no new check starts.
                                cancellationToken.ThrowIfCancellationRequested()

                                Dim result As SiteCheckResult
                                Try
                                    ' The filter catches every exception except an
                                    ' OperationCanceledException raised while the caller's token
                                    ' is cancelled. A cancellation from an internal timeout
                                    ' therefore becomes an error result instead of ending the
                                    ' task.
                                    result = Await CheckSingleAsync(currentSite, cfg, cancellationToken).ConfigureAwait(False)
                                Catch ex As Exception When Not (TypeOf ex Is OperationCanceledException) OrElse Not cancellationToken.IsCancellationRequested
                                    ' 【安全網】1サイトが予期せぬ例外で全体チェックを止めないように保護
                                    ' （中止要求による例外は結果を記録せずそのまま送出する）
                                    result = CreateUnexpectedErrorResult(currentSite, ex)
                                End Try

                                ' Interlocked.Increment gives each finished site its own count,
                                ' e.g. 3 of 10, even when sites finish simultaneously.
                                Dim completed As Integer = Threading.Interlocked.Increment(completedCount)
                                ' List(Of T) is not thread-safe, and many tasks add to it
                                ' concurrently.
                                SyncLock resultLock
                                    results.Add(result)
                                End SyncLock

                                ' Report is called from pool threads. The progress implementation
                                ' decides which thread actually handles the message.
                                progress?.Report(New MonitorProgressInfo() With {
                                    .TotalCount = totalCount,
                                    .CompletedCount = completed,
                                    .CurrentSiteName = currentSite.SiteName,
                                    .CurrentUrl = currentSite.Url,
                                    .LatestResult = result,
                                    .StatusMessage = $"チェック中 ({completed}/{totalCount}): {currentSite.SiteName}"
                                })
                            Catch ex As OperationCanceledException
                                ' キャンセル時はこのサイトの処理を記録せず、速やかに終了
                            Finally
                                If acquired Then
                                    ' Releasing in Finally frees the slot even when cancellation
                                    ' or an error ends this site's task early.
                                    semaphore.Release()
                                End If
                            End Try
                        End Function)
                    tasks.Add(siteTask)
                Next

                ' Cancelled sites end their task normally through the catch above, so cancellation
                ' does not fault WhenAll.
                Await Task.WhenAll(tasks).ConfigureAwait(False)
            End Using

            If progress IsNot Nothing Then
                ' This is read after all tasks finish, so the final message reflects whether a
                ' stop was requested during the run.
                Dim wasCancelled As Boolean = cancellationToken.IsCancellationRequested
                progress.Report(New MonitorProgressInfo() With {
                    .TotalCount = totalCount,
                    .CompletedCount = completedCount,
                    .IsCompleted = True,
                    .IsCancelled = wasCancelled,
                    .StatusMessage = If(wasCancelled,
                                        $"チェックを中止しました（{completedCount}/{totalCount}件完了）",
                                        $"チェック完了（{completedCount}/{totalCount}件）")
                })
            End If

            ' When the run is cancelled, the list holds only the sites that finished before the
            ' stop.
            Return results
        End Function

        ''' <summary>
        ''' 単一サイトのHTTP生存確認・SSL検査・HTML改ざん検知を実行する
        ''' </summary>
        ''' <param name="site">対象サイト</param>
        ''' <param name="settings">監視設定</param>
        ''' <param name="cancellationToken">中止要求用トークン</param>
        ''' <returns>チェック結果</returns>
        Public Async Function CheckSingleAsync(site As MonitoredSite, settings As MonitorSettings, cancellationToken As CancellationToken) As Task(Of SiteCheckResult)
            ' FinalUrl starts as the requested URL and is replaced only when the response reports
            ' a request URI.
            Dim result As New SiteCheckResult() With {
                .SiteId = site.Id,
                .SiteName = site.SiteName,
                .RequestedUrl = site.Url,
                .FinalUrl = site.Url,
                .CheckedAt = DateTime.Now
            }

            Dim targetUri As Uri = Nothing
            Dim normalizeError As String = String.Empty
            ' An unparseable URL short-circuits here with no network access, recording a
            ' NetworkError and placeholder SSL and tamper results.
            If Not UrlNormalizer.TryNormalizeUrl(site.Url, targetUri, normalizeError) OrElse targetUri Is Nothing Then
                result.HttpCategory = HttpStatusCategory.NetworkError
                result.HttpErrorMessage = "URL不正: " & normalizeError
                result.SslResult = New SslInspectionResult() With {.Status = SslStatus.NotChecked}
                result.TamperResult = New TamperCheckResult() With {
                    .Status = TamperStatus.Skipped,
                    .Summary = "URL不正のためスキップ"
                }
                EvaluateOverallStatus(result)
                Return result
            End If

            ' === HTTP生存確認 ===
            Dim html As String = Nothing
            Dim isHtmlCheckTargetFlag As Boolean = False
            ' finalUri stays as the normalized target unless the response reveals a different URI
            ' after redirects.
            Dim finalUri As Uri = targetUri

            ' The stopwatch is stopped when headers arrive, so ResponseTimeMs excludes the time
            ' spent downloading the body.
            Dim stopwatch As Stopwatch = Stopwatch.StartNew()
            ' A new handler per check means no connections or cookies are shared between sites. Up
            ' to 10 redirects are followed automatically, and gzip and deflate bodies are
            ' decompressed.
            Using handler As New HttpClientHandler() With {
                .AllowAutoRedirect = True,
                .MaxAutomaticRedirections = 10,
                .AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate,
                .UseCookies = False
            }
                Using client As New HttpClient(handler)
                    ' When HttpClient.Timeout expires, it surfaces as an
                    ' OperationCanceledException while the caller's token is not cancelled. The
                    ' catch below records that case as Timeout.
                    client.Timeout = TimeSpan.FromSeconds(settings.TimeoutSeconds)
                    ' TryAddWithoutValidation adds the headers without HttpClient's header-format
                    ' validation.
                    client.DefaultRequestHeaders.TryAddWithoutValidation("User-Agent", UserAgentString)
                    client.DefaultRequestHeaders.TryAddWithoutValidation("Accept", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8")
                    client.DefaultRequestHeaders.TryAddWithoutValidation("Accept-Language", "ja,en-US;q=0.7,en;q=0.3")
                    ' The no-cache headers ask intermediaries for a fresh copy, so tamper
                    ' comparison sees the live page.
                    client.DefaultRequestHeaders.TryAddWithoutValidation("Cache-Control", "no-cache")
                    client.DefaultRequestHeaders.TryAddWithoutValidation("Pragma", "no-cache")

                    Try
                        Using request As New HttpRequestMessage(HttpMethod.Get, targetUri)
                            ' ResponseHeadersRead returns as soon as headers arrive; the body is
                            ' then read separately under its own size and time limits.
                            Using response As HttpResponseMessage = Await client.SendAsync(request, HttpCompletionOption.ResponseHeadersRead, cancellationToken).ConfigureAwait(False)
                                stopwatch.Stop()
                                ' The Math.Min cap keeps the conversion from Long to Integer from
                                ' overflowing.
                                result.ResponseTimeMs = CInt(Math.Min(Int32.MaxValue, stopwatch.ElapsedMilliseconds))

                                ' After automatic redirects, RequestMessage.RequestUri holds the
                                ' URI of the final hop, which is later used for the SSL check and
                                ' for HTML analysis.
                                If response.RequestMessage IsNot Nothing AndAlso response.RequestMessage.RequestUri IsNot Nothing Then
                                    finalUri = response.RequestMessage.RequestUri
                                    result.FinalUrl = finalUri.AbsoluteUri
                                End If

                                Dim statusCode As Integer = CInt(response.StatusCode)
                                result.HttpStatusCode = statusCode
                                ' For status codes the enum does not name, ToString returns the
                                ' number as text.
                                result.HttpStatusText = response.StatusCode.ToString()
                                result.HttpCategory = ClassifyHttpStatus(statusCode)

                                If result.HttpCategory = HttpStatusCategory.Ok Then
                                    ' === テキスト系コンテンツのみHTML解析対象 ===
                                    Dim mediaType As String = String.Empty
                                    If response.Content IsNot Nothing AndAlso
                                       response.Content.Headers IsNot Nothing AndAlso
                                       response.Content.Headers.ContentType IsNot Nothing Then
                                        mediaType = If(response.Content.Headers.ContentType.MediaType, String.Empty)
                                    End If

                                    ' A missing media type is treated as HTML. For example,
                                    ' "text/html" and "application/xhtml+xml" qualify, while
                                    ' "image/png" and "application/json" do not.
                                    isHtmlCheckTargetFlag = String.IsNullOrEmpty(mediaType) OrElse
                                                            mediaType.IndexOf("html", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                                                            Not mediaType.IndexOf("xhtml", StringComparison.OrdinalIgnoreCase) < 0

                                    If isHtmlCheckTargetFlag AndAlso response.Content IsNot Nothing Then
                                        Dim bytes As Byte() = Await ReadContentBytesWithLimitAsync(response.Content, MaxHtmlBytesToRead, settings.TimeoutSeconds, cancellationToken).ConfigureAwait(False)
                                        ' CharSet can be Nothing; TryResolveEncoding then returns
                                        ' Nothing and decoding moves on to the meta tag.
                                        Dim headerCharset As String = If(response.Content.Headers.ContentType IsNot Nothing, response.Content.Headers.ContentType.CharSet, String.Empty)
                                        html = DecodeHtmlBytes(bytes, headerCharset)
                                    End If
                                ElseIf result.HttpCategory = HttpStatusCategory.ClientError OrElse result.HttpCategory = HttpStatusCategory.ServerError Then
                                    ' Only 4xx and 5xx responses get a message here. A 3xx
                                    ' response keeps no message and is reported as a redirect by
                                    ' EvaluateOverallStatus.
                                    result.HttpErrorMessage = $"HTTPエラー応答（{statusCode} {result.HttpStatusText}）"
                                End If
                            End Using
                        End Using
                    Catch ex As OperationCanceledException
                        stopwatch.Stop()
                        ' 外部からキャンセル要求されている場合はそのまま呼び出し元へ伝える。
                        ' （タイムアウト等のキャンセルはIsCancellationRequestedがFalseのままなので、タイムアウト扱いとして処理する）
                        If cancellationToken.IsCancellationRequested Then
                            ' Rethrowing a caller's cancellation lets CheckAllAsync drop this site
                            ' without recording a result.
                            Throw
                        End If
                        ' 指定時間を超えるとタイムアウトとして扱う
                        result.ResponseTimeMs = CInt(Math.Min(Int32.MaxValue, stopwatch.ElapsedMilliseconds))
                        ' Both the HttpClient timeout and the body-read deadline from
                        ' ReadWithDeadlineAsync end up here.
                        result.HttpCategory = HttpStatusCategory.Timeout
                        result.HttpErrorMessage = $"応答タイムアウト（{settings.TimeoutSeconds}秒超過）"
                    Catch ex As HttpRequestException
                        stopwatch.Stop()
                        result.ResponseTimeMs = CInt(Math.Min(Int32.MaxValue, stopwatch.ElapsedMilliseconds))
                        result.HttpCategory = HttpStatusCategory.NetworkError
                        ' Connection failures such as DNS or TLS handshake errors are turned into
                        ' readable text by the helper.
                        result.HttpErrorMessage = UserFriendlyErrorHelper.FormatNetworkError(ex, False)
                    Catch ex As Exception
                        stopwatch.Stop()
                        result.ResponseTimeMs = CInt(Math.Min(Int32.MaxValue, stopwatch.ElapsedMilliseconds))
                        result.HttpCategory = HttpStatusCategory.NetworkError
                        ' Any other failure during the request or body read, such as a decoding
                        ' error, is also recorded as NetworkError, so the SSL and tamper steps
                        ' still run.
                        result.HttpErrorMessage = UserFriendlyErrorHelper.FormatNetworkError(ex, False)
                    End Try
                End Using
            End Using

            ' Cancellation is checked between stages so a stop request does not start the SSL
            ' inspection.
            cancellationToken.ThrowIfCancellationRequested()

            ' === SSL検査（HTTPS対象のみ） ===
            Dim sslUri As Uri = If(String.Equals(finalUri.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase),
                                   finalUri, targetUri)
            ' The SSL check runs even when HTTP failed, so certificate problems are reported
            ' alongside HTTP errors.
            result.SslResult = Await _sslInspector.InspectAsync(sslUri, settings.SslWarningDays, settings.TimeoutSeconds, cancellationToken).ConfigureAwait(False)

            cancellationToken.ThrowIfCancellationRequested()

            ' === HTML改ざん検知（基準未登録は自動初回生成） ===
            If result.HttpCategory = HttpStatusCategory.Ok AndAlso isHtmlCheckTargetFlag AndAlso html IsNot Nothing Then
                Try
                    ' The final URI is passed so the analysis relates to the page that was
                    ' actually served after redirects.
                    Dim snapshot As HtmlSnapshot = _tamperDetector.AnalyzeHtml(html, finalUri, settings.IgnoreDynamicTokens, site.CustomExcludeRegex)
                    Dim baselineCreated As Boolean = False
                    ' When the site has no baseline yet, baselineCreated comes back True; the
                    ' summary then reports automatic registration instead of normal figures.
                    result.TamperResult = _tamperDetector.CompareWithBaseline(site, snapshot, baselineCreated)
                    result.IsBaselineAutoInitialized = baselineCreated
                Catch ex As Exception
                    ' 【データ整合性】HTML解析に失敗した場合は改ざん比較ができない旨を明確化する
                    result.IsTamperAnalysisFailed = True
                    result.TamperResult = New TamperCheckResult() With {
                        .Status = TamperStatus.Skipped,
                        .Summary = "HTMLを解析できなかったため改ざん比較ができませんでした" &
                               "（閉じタグの不足などでページの構造が崩れている可能性があります）。" &
                               "ページの内容を確認してください。"
                    }
                End Try
            Else
                ' The skip reason distinguishes a failed HTTP fetch from a successful response
                ' whose content was not checked as HTML.
                result.TamperResult = New TamperCheckResult() With {
                    .Status = TamperStatus.Skipped,
                    .Summary = If(result.HttpCategory <> HttpStatusCategory.Ok,
                                  "HTTP取得失敗のため改ざん比較をスキップしました。",
                                  "HTML以外のコンテンツのため改ざん比較対象外です。")
                }
            End If

            ' Every path that reaches this line has set SslResult and TamperResult, which
            ' EvaluateOverallStatus reads.
            EvaluateOverallStatus(result)
            Return result
        End Function
    End Class
End Namespace
