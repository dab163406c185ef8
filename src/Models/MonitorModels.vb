' Defines the data that flows from one site check into the saved history. TamperCheckResult holds
' the hash comparison for the page head, the body and the external scripts. SiteCheckResult
' bundles that comparison with the HTTP and SSL results for one site. MonitorHistoryEntry flattens
' either a check result or a manual baseline approval into display strings for the log. Properties
' marked JsonIgnore are computed from stored fields, so Newtonsoft.Json skips them and they are
' rebuilt from those fields after loading.
Imports Newtonsoft.Json

Namespace Models
    ''' <summary>
    ''' 改ざんチェック結果を保持する。
    ''' </summary>
    Public Class TamperCheckResult
        ''' <summary>
        ''' Defaults to NotChecked, so an unfilled result reports the not-checked label and
        ''' IsTampered is False.
        ''' </summary>
        Public Property Status As TamperStatus = TamperStatus.NotChecked
        Public Property HeadChanged As Boolean
        Public Property BodyChanged As Boolean
        Public Property ExternalScriptsChanged As Boolean
        Public Property CurrentHeadHash As String = String.Empty
        Public Property CurrentBodyHash As String = String.Empty
        Public Property CurrentExternalScriptsHash As String = String.Empty
        ''' <summary>
        ''' The lists start empty rather than Nothing, so callers can enumerate or add to them
        ''' without null checks.
        ''' </summary>
        Public Property CurrentExternalScripts As List(Of String) = New List(Of String)()
        Public Property AddedExternalScripts As List(Of String) = New List(Of String)()
        Public Property RemovedExternalScripts As List(Of String) = New List(Of String)()
        Public Property CurrentHeadPreview As String = String.Empty
        Public Property CurrentBodyPreview As String = String.Empty
        Public Property PageTitle As String = String.Empty
        Public Property Summary As String = String.Empty

        <JsonIgnore>
        Public ReadOnly Property IsTampered As Boolean
            Get
                Return Status = TamperStatus.Tampered
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property HasSnapshot As Boolean
            Get
                ' True only when all three hashes are non-empty; a partial capture, such as a body
                ' hash with no script hash, counts as no snapshot.
                Return Not String.IsNullOrEmpty(CurrentHeadHash) AndAlso
                       Not String.IsNullOrEmpty(CurrentBodyHash) AndAlso
                       Not String.IsNullOrEmpty(CurrentExternalScriptsHash)
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property StatusLabel As String
            Get
                ' NotChecked and any unlisted status fall through to the last label. The Tampered
                ' text is matched exactly by MonitorHistoryEntry.OverallStatusLabel, so editing it
                ' here changes how history rows are labelled.
                Select Case Status
                    Case TamperStatus.Normal
                        Return "正常"
                    Case TamperStatus.BaselineInitialized
                        Return "初回基準作成"
                    Case TamperStatus.Tampered
                        Return "改ざん検知！"
                    Case TamperStatus.Skipped
                        Return "比較対象外"
                    Case Else
                        Return "未チェック"
                End Select
            End Get
        End Property
    End Class

    ''' <summary>
    ''' サイト単位の総合チェック結果を保持する。
    ''' </summary>
    Public Class SiteCheckResult
        Public Property SiteId As String = String.Empty
        Public Property SiteName As String = String.Empty
        Public Property RequestedUrl As String = String.Empty
        Public Property FinalUrl As String = String.Empty
        ''' <summary>
        ''' Set to local time when the object is constructed, not when the check finishes, unless
        ''' the caller overwrites it.
        ''' </summary>
        Public Property CheckedAt As DateTime = DateTime.Now
        Public Property HttpStatusCode As Integer
        Public Property HttpCategory As HttpStatusCategory = HttpStatusCategory.NotChecked
        Public Property HttpStatusText As String = String.Empty
        Public Property ResponseTimeMs As Integer
        Public Property HttpErrorMessage As String = String.Empty
        ''' <summary>
        ''' Sub-results are non-null by default, but FromCheckResult still guards against their
        ''' being set to Nothing.
        ''' </summary>
        Public Property SslResult As SslInspectionResult = New SslInspectionResult()
        Public Property TamperResult As TamperCheckResult = New TamperCheckResult()
        Public Property OverallStatus As OverallHealthStatus = OverallHealthStatus.Unchecked
        Public Property SummaryMessage As String = String.Empty
        Public Property IsBaselineAutoInitialized As Boolean
        Public Property IsTamperAnalysisFailed As Boolean

        Public ReadOnly Property HttpDisplay As String
            Get
                Select Case HttpCategory
                    ' Categories that carry a real HTTP code show that code, with the reason text
                    ' when present. For example, 404 with "Not Found" gives "404 Not Found", while
                    ' 503 with blank text gives "503".
                    Case HttpStatusCategory.Ok,
                        HttpStatusCategory.Redirect,
                        HttpStatusCategory.ClientError,
                        HttpStatusCategory.ServerError
                        If String.IsNullOrWhiteSpace(HttpStatusText) Then
                            Return HttpStatusCode.ToString()
                        End If

                        Return $"{HttpStatusCode} {HttpStatusText}"

                    Case HttpStatusCategory.Timeout
                        Return "タイムアウト"

                    Case HttpStatusCategory.NetworkError
                        Return "接続エラー"

                    ' NotChecked and any other category display "-", which ResponseTimeDisplay
                    ' treats as no data.
                    Case Else
                        Return "-"
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Redirect is not an error here; only 4xx, 5xx, timeouts and network failures count.
        ''' </summary>
        Public ReadOnly Property IsHttpError As Boolean
            Get
                Return HttpCategory = HttpStatusCategory.ClientError OrElse
                       HttpCategory = HttpStatusCategory.ServerError OrElse
                       HttpCategory = HttpStatusCategory.Timeout OrElse
                       HttpCategory = HttpStatusCategory.NetworkError
            End Get
        End Property
    End Class

    Public Class MonitorHistoryEntry
        Public Property CheckedAt As DateTime = DateTime.Now
        Public Property SiteId As String = String.Empty
        Public Property SiteName As String = String.Empty
        Public Property Url As String = String.Empty
        ''' <summary>
        ''' FromCheckResult and CreateApprovalEntry both replace this default with their own event
        ''' text.
        ''' </summary>
        Public Property EventType As String = "手動チェック"
        Public Property OverallStatus As OverallHealthStatus = OverallHealthStatus.Unchecked
        Public Property HttpStatusDisplay As String = "-"
        Public Property ResponseTimeMs As Integer
        Public Property SslDaysRemainingDisplay As String = "-"
        Public Property SslNotAfterDisplay As String = "-"
        Public Property TamperStatusDisplay As String = "-"
        Public Property DetailMessage As String = String.Empty

        <JsonIgnore>
        Public ReadOnly Property CheckedAtDisplay As String
            Get
                Return CheckedAt.ToString("yyyy-MM-dd HH:mm:ss")
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property OverallStatusLabel As String
            Get
                Select Case OverallStatus
                    Case OverallHealthStatus.Healthy
                        Return "正常"
                    Case OverallHealthStatus.Warning
                        Return "警告"
                    Case OverallHealthStatus.Critical
                        ' A Critical entry is split by its stored tamper text. Only an ordinal
                        ' match with the Tampered label, including the full-width exclamation
                        ' mark, shows as tamper detection; any other Critical cause shows the
                        ' generic abnormal label.
                        If String.Equals(TamperStatusDisplay, "改ざん検知！", StringComparison.Ordinal) Then
                            Return "改ざん検知"
                        End If

                        Return "異常"
                    Case Else
                        Return "記録"
                End Select
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property ResponseTimeDisplay As String
            Get
                ' Shows "-" only when there is no time and no HTTP display. For example, 0 ms with
                ' "-" gives "-", but 0 ms with the timeout text gives "0 ms". A value of 1234
                ' gives "1,234 ms" under a culture that uses a comma as the group separator.
                If ResponseTimeMs <= 0 AndAlso String.Equals(HttpStatusDisplay, "-", StringComparison.Ordinal) Then
                    Return "-"
                End If

                Return $"{ResponseTimeMs:N0} ms"
            End Get
        End Property

        ''' <summary>
        ''' Copies display strings rather than the sub-result objects, so the entry keeps the labels
        ''' as they read at the time of the check.
        ''' </summary>
        Public Shared Function FromCheckResult(result As SiteCheckResult, eventType As String) As MonitorHistoryEntry
            ' Missing SSL or tamper results fall back to "-", so an entry is still recorded.
            Dim sslDays As String = If(result.SslResult IsNot Nothing, result.SslResult.DaysRemainingDisplay, "-")
            Dim sslNotAfter As String = If(result.SslResult IsNot Nothing, result.SslResult.NotAfterDisplay, "-")
            Dim tamperLabel As String = If(result.TamperResult IsNot Nothing, result.TamperResult.StatusLabel, "-")

            ' Url takes RequestedUrl, not FinalUrl, so a redirect target is not stored in the
            ' history.
            Return New MonitorHistoryEntry() With {
                .CheckedAt = result.CheckedAt,
                .SiteId = result.SiteId,
                .SiteName = result.SiteName,
                .Url = result.RequestedUrl,
                .EventType = eventType,
                .OverallStatus = result.OverallStatus,
                .HttpStatusDisplay = result.HttpDisplay,
                .ResponseTimeMs = result.ResponseTimeMs,
                .SslDaysRemainingDisplay = sslDays,
                .SslNotAfterDisplay = sslNotAfter,
                .TamperStatusDisplay = tamperLabel,
                .DetailMessage = result.SummaryMessage
            }
        End Function

        ''' <summary>
        ''' Records an approval from the site's last known state, with CheckedAt set to now; it
        ''' makes no new measurement. Because the tamper text is fixed to the normal label,
        ''' OverallStatusLabel never shows tamper detection for this entry, even if the copied
        ''' OverallStatus is Critical.
        ''' </summary>
        Public Shared Function CreateApprovalEntry(site As MonitoredSite) As MonitorHistoryEntry
            Return New MonitorHistoryEntry() With {
                .CheckedAt = DateTime.Now,
                .SiteId = site.Id,
                .SiteName = site.SiteName,
                .Url = site.Url,
                .EventType = "ベースライン承認",
                .OverallStatus = site.OverallStatus,
                .HttpStatusDisplay = site.HttpDisplay,
                .ResponseTimeMs = site.LastResponseTimeMs,
                .SslDaysRemainingDisplay = site.SslDaysRemainingDisplay,
                .SslNotAfterDisplay = site.SslNotAfterDisplay,
                .TamperStatusDisplay = "正常",
                .DetailMessage = "ユーザー操作により現在のHTML状態を正常なベースラインとして承認しました。"
            }
        End Function
    End Class
End Namespace
