' Static helpers that turn free-form URL input into a canonical absolute http or https Uri and
' derive values from it. TryNormalizeUrl does the core work: it adds a default scheme, validates
' the result, and strips the fragment, an empty path and the default port. BuildDuplicateKey
' reuses it to produce a lower-cased comparison key. SuggestSiteName and ToAsciiHost work on a
' host or Uri that has already been parsed.
Imports System.Globalization

Namespace Services
''' <summary>
''' URL入力値の正規化・検証を行うユーティリティ
''' </summary>
Public NotInheritable Class UrlNormalizer

    Private Sub New()
    End Sub

    ''' <summary>
    ''' ユーザー入力を http(s) 付き絶対URLへ正規化
    ''' </summary>
    Public Shared Function TryNormalizeUrl(rawInput As String, ByRef normalizedUri As Uri, ByRef errorMessage As String) As Boolean
        normalizedUri = Nothing
        errorMessage = String.Empty

        If String.IsNullOrWhiteSpace(rawInput) Then
            errorMessage = "URLを入力してください。"
            Return False
        End If

        Dim working = rawInput.Trim()

        If Not working.Contains("://") Then
            working = "https://" + working
        End If

        Dim candidate As Uri = Nothing
        If Not Uri.TryCreate(working, UriKind.Absolute, candidate) Then
            errorMessage = "URLの形式が正しくありません。例: https://example.com/"
            Return False
        End If

        If Not String.Equals(candidate.Scheme, Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) _
            AndAlso Not String.Equals(candidate.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) Then
            errorMessage = "監視対象URLは http:// または https:// で指定してください。"
            Return False
        End If

        If String.IsNullOrWhiteSpace(candidate.Host) Then
            errorMessage = "ホスト名が含まれていません。正しいURLを入力してください。"
            Return False
        End If

        Try
            Dim builder As New UriBuilder(candidate)
            builder.Fragment = String.Empty
            If String.IsNullOrEmpty(builder.Path) Then
                builder.Path = "/"
            End If
            If String.Equals(builder.Scheme, Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) AndAlso builder.Port = 80 Then
                builder.Port = -1
            ElseIf String.Equals(builder.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) AndAlso builder.Port = 443 Then
                builder.Port = -1
            End If
            normalizedUri = builder.Uri
            Return True
        Catch ex As Exception
            errorMessage = "URLの解析に失敗しました: " + ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' IDN（国際化ドメイン名）のPunycodeに対応したホスト文字列を返却
    ''' </summary>
    Public Shared Function ToAsciiHost(host As String) As String
        If String.IsNullOrWhiteSpace(host) Then Return String.Empty
        Try
            Dim idn As New IdnMapping()
            Return idn.GetAscii(host.Trim())
        Catch
            ' When IdnMapping rejects the name, the trimmed input is returned unchanged instead of
            ' an error.
            Return host.Trim()
        End Try
    End Function

    ''' <summary>
    ''' サイト名のデフォルト提案値を生成
    ''' </summary>
    Public Shared Function SuggestSiteName(uri As Uri) As String
        If uri Is Nothing Then Return String.Empty
        If String.IsNullOrEmpty(uri.AbsolutePath) OrElse String.Equals(uri.AbsolutePath, "/", StringComparison.Ordinal) Then
            Return uri.Host
        End If
        ' Trailing slashes are dropped, so host "a.com" with path "/news/" suggests "a.com/news".
        ' The query string is not included.
        Return uri.Host + uri.AbsolutePath.TrimEnd("/"c)
    End Function

    ''' <summary>
    ''' 重複判定に用いる正規化キー文字列
    ''' </summary>
    Public Shared Function BuildDuplicateKey(url As String) As String
        Dim normalized As Uri = Nothing
        Dim dummy = String.Empty
        If TryNormalizeUrl(url, normalized, dummy) AndAlso normalized IsNot Nothing Then
            Return normalized.AbsoluteUri.TrimEnd("/"c).ToLowerInvariant()
        End If
        ' Input that cannot be parsed still gets a key, built from the raw text with the same
        ' trimming and lower-casing, so repeats of the same entry still match. A Nothing url gives
        ' an empty key.
        Return If(url, String.Empty).Trim().TrimEnd("/"c).ToLowerInvariant()
    End Function
End Class
End Namespace
