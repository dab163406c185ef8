' Carries one site's SSL/TLS inspection outcome: the raw certificate fields are stored and
' serialized, while the JsonIgnore properties derive severity flags and Japanese display strings
' from Status on every read. MonitoredSite reads IsCritical and IsWarning to set its overall
' status, and DaysRemainingDisplay for its summary text.
Imports Newtonsoft.Json

Namespace Models
    ''' <summary>SSL/TLS検査の単一サイトに関する結果。</summary>
    Public Class SslInspectionResult
        Public Property Status As SslStatus = SslStatus.NotChecked
        Public Property HostName As String = String.Empty
        ''' <summary>
        ''' Defaults to 443, the standard HTTPS port.
        ''' </summary>
        Public Property Port As Integer = 443
        Public Property NotBefore As Date?
        Public Property NotAfter As Date?
        ''' <summary>
        ''' Nullable because an inspection may record no certificate; the display strings then fall
        ''' back to status-only text.
        ''' </summary>
        Public Property DaysRemaining As Integer?
        Public Property Subject As String = String.Empty
        Public Property Issuer As String = String.Empty
        Public Property Thumbprint As String = String.Empty
        Public Property PolicyErrorSummary As String = String.Empty
        Public Property ErrorMessage As String = String.Empty

        ''' <summary>緊急度が高い状態 (重大アラートに寄与) かどうか。</summary>
        <JsonIgnore>
        Public ReadOnly Property IsCritical As Boolean
            Get
                ' Expired, certificate errors and connection failures are critical and
                ' ExpiringSoon is only a warning; Valid, NotApplicable and NotChecked are neither,
                ' so they add nothing to the overall status.
                Return Status = SslStatus.Expired OrElse
                       Status = SslStatus.CertificateError OrElse
                       Status = SslStatus.ConnectionFailed
            End Get
        End Property

        ''' <summary>警告レベル。</summary>
        <JsonIgnore>
        Public ReadOnly Property IsWarning As Boolean
            Get
                Return Status = SslStatus.ExpiringSoon
            End Get
        End Property

        ''' <summary>ステータスを日本語表示用に変換。</summary>
        <JsonIgnore>
        Public ReadOnly Property StatusLabel As String
            Get
                Select Case Status
                    Case SslStatus.Valid : Return "正常"
                    Case SslStatus.ExpiringSoon : Return "期限警告"
                    Case SslStatus.Expired : Return "期限切れ"
                    Case SslStatus.CertificateError : Return "証明書エラー"
                    Case SslStatus.ConnectionFailed : Return "SSL接続失敗"
                    Case SslStatus.NotApplicable : Return "対象外 (HTTP)"
                    Case Else : Return "未チェック"
                End Select
            End Get
        End Property

        ''' <summary>DaysRemaining の人読みやすい文字列表現。</summary>
        <JsonIgnore>
        Public ReadOnly Property DaysRemainingDisplay As String
            Get
                Select Case Status
                    Case SslStatus.NotApplicable : Return "対象外 (HTTP)"
                    Case SslStatus.NotChecked : Return "-"
                    Case SslStatus.ConnectionFailed : Return "SSL接続失敗"
                    ' Each certificate state appends the day count when known, e.g. Valid with 45
                    ' days shows "残り 45 日" and without a count shows "正常"; NotChecked and unknown
                    ' statuses both show a dash.
                    Case SslStatus.Expired : Return If(DaysRemaining.HasValue, $"期限切れ ({DaysRemaining.Value} 日)", "期限切れ")
                    Case SslStatus.CertificateError : Return If(DaysRemaining.HasValue, $"証明書エラー (残 {DaysRemaining.Value} 日)", "証明書エラー")
                    Case SslStatus.ExpiringSoon : Return If(DaysRemaining.HasValue, $"残り {DaysRemaining.Value} 日 (警告)", "期限警告")
                    Case SslStatus.Valid : Return If(DaysRemaining.HasValue, $"残り {DaysRemaining.Value} 日", "正常")
                    Case Else : Return "-"
                End Select
            End Get
        End Property

        ''' <summary>証明書の有効期限 (yyyy-MM-dd) 表示用。</summary>
        <JsonIgnore>
        Public ReadOnly Property NotAfterDisplay As String
            Get
                ' Shows the date only, with no time, unlike MonitoredSite's timestamp displays.
                If NotAfter.HasValue Then
                    Return NotAfter.Value.ToString("yyyy-MM-dd")
                End If
                Return "-"
            End Get
        End Property
    End Class
End Namespace
