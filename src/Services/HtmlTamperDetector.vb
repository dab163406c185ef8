' Reduces an HTML page to a few normalized, hashed signals and compares them with an approved
' baseline to detect tampering. AnalyzeHtml parses the page once and extracts the title, a sorted
' list of absolute external script URLs, a normalized head text and a normalized body text. Each
' signal passes through the user's exclusion patterns and whitespace collapsing, and is then
' hashed with SHA-256. CompareWithBaseline compares those hashes with the site's stored ones,
' diffs the script lists as sets and builds a status and summary. The helpers are stateless apart
' from compiled regexes, so identical input with identical options always produces identical
' hashes.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports HtmlAgilityPack
Imports SiteHealthMonitor.Models

Namespace Services
''' <summary>
''' HTML改ざん検知サービス。
''' ホワイトリスト方式（承認済みベースラインとの差分検出）により改ざんを検知する。
''' </summary>
Public Class HtmlTamperDetector

    ''' <summary>
    ''' Cap for the head and body previews; TruncateText appends "..." to longer text, so a preview
    ''' can be up to 603 characters.
    ''' </summary>
    Private Const PreviewMaxLength As Integer = 600
    ''' <summary>
    ''' Passed to the parser as its limit on nested child nodes.
    ''' </summary>
    Private Const MaxNestedChildNodes As Integer = 1000

    Private Shared ReadOnly WhitespaceRegex As New Regex("\s+", RegexOptions.Compiled)

    ''' <summary>
    ''' Unanchored and case-insensitive, so any meta key that merely contains one of these words
    ''' matches, such as "csp-nonce".
    ''' </summary>
    Private Shared ReadOnly DynamicMetaNameRegex As New Regex(
        "(csrf|xsrf|_token|authenticity_token|nonce|requestverificationtoken|__requestverificationtoken|viewstate)",
        RegexOptions.IgnoreCase Or RegexOptions.Compiled)

    ''' <summary>
    ''' Used by DynamicInlineTokenRegex and by every custom exclude pattern; overrunning it raises
    ''' RegexMatchTimeoutException, which both callers catch.
    ''' </summary>
    Private Shared ReadOnly RegexTimeout As TimeSpan = TimeSpan.FromSeconds(2)

    ''' <summary>
    ''' Group 1 keeps the optionally quoted key, the ":" or "=" and the opening quote, and group 2
    ''' keeps the closing quote. Only the 8–128 character value between them is replaced, so csrf:
    ''' "abcdef123456" becomes csrf: "&lt;TOKEN&gt;". A 5-character value is left unchanged.
    ''' </summary>
    Private Shared ReadOnly DynamicInlineTokenRegex As New Regex(
        "(""?(?:csrf|xsrf|_token|nonce|authenticity_token)""?\s*[:=]\s*[""'])[^""']{8,128}([""'])",
        RegexOptions.IgnoreCase Or RegexOptions.Compiled,
        RegexTimeout)

    ''' <summary>
    ''' Cheap substring prefilter that runs before the regex; "authenticity_token" still passes
    ''' because it contains "_token".
    ''' </summary>
    Private Shared ReadOnly DynamicInlineTokenKeywords As String() = New String() {
        "csrf", "xsrf", "_token", "nonce"
    }

    ''' <summary>
    ''' HTML文字列を保存せず、抽出済みシグナルのみを `HtmlSnapshot` として返す。
    ''' </summary>
    ''' <param name="htmlContent">HTML本文。</param>
    ''' <param name="pageUri">相対scriptをURL解決するための基準URI。</param>
    ''' <param name="ignoreDynamicTokens">動的トークンを正規化時に除外する場合はTrue。</param>
    ''' <param name="customExcludeRegex">除外パターン（1行1正規表現）。</param>
    Public Function AnalyzeHtml(htmlContent As String, pageUri As Uri, ignoreDynamicTokens As Boolean, customExcludeRegex As String) As HtmlSnapshot
        Dim snap As New HtmlSnapshot()
        Dim vDoc As New HtmlDocument() With {
            .OptionFixNestedTags = True,
            .OptionMaxNestedChildNodes = MaxNestedChildNodes
        }
        ' A null body is parsed as an empty document, so every signal still gets a hash.
        vDoc.LoadHtml(If(htmlContent, String.Empty))

        ' A title inside head is preferred, and any title anywhere is the fallback.
        Dim titleNode = vDoc.DocumentNode.SelectSingleNode("//head/title")
        If titleNode Is Nothing Then titleNode = vDoc.DocumentNode.SelectSingleNode("//title")
        If titleNode IsNot Nothing Then
            snap.PageTitle = NormalizeWhitespace(HtmlEntity.DeEntitize(titleNode.InnerText))
        End If

        ' Exclusions are applied after URL resolution, so patterns must match the absolute form.
        ' The list is sorted, so the hash ignores the order of scripts in the page.
        Dim vScripts = ExtractExternalScripts(vDoc, pageUri)
        vScripts = ApplyCustomExcludeRegexToScripts(vScripts, customExcludeRegex)
        snap.ExternalScripts = vScripts
        snap.ExternalScriptsHash = ComputeSha256Hex(String.Join(vbLf, vScripts))

        ' Exclusion runs before whitespace collapsing, so the spaces left where matches were
        ' removed do not affect the hash. The preview is cut from the exact text that was hashed.
        Dim vHeadText = BuildNormalizedHeadText(vDoc, ignoreDynamicTokens)
        vHeadText = ApplyCustomExcludeRegex(vHeadText, customExcludeRegex)
        vHeadText = NormalizeWhitespace(vHeadText)
        snap.HeadHash = ComputeSha256Hex(vHeadText)
        snap.HeadTextPreview = TruncateText(vHeadText, PreviewMaxLength)

        Dim vBodyText = BuildNormalizedBodyText(vDoc, ignoreDynamicTokens)
        vBodyText = ApplyCustomExcludeRegex(vBodyText, customExcludeRegex)
        vBodyText = NormalizeWhitespace(vBodyText)
        snap.BodyHash = ComputeSha256Hex(vBodyText)
        snap.BodyTextPreview = TruncateText(vBodyText, PreviewMaxLength)

        Return snap
    End Function

    ''' <summary>
    ''' 承認済みベースラインと現在のスナップショットを比較し、改ざん状態を判定する。
    ''' 承認ベースラインが未設定の場合は、初回巡回のサイレント基準作成として
    ''' BaselineInitialized を返す（呼び出し側で baseline フィールドを上書きする）。
    ''' </summary>
    Public Function CompareWithBaseline(site As MonitoredSite, currentSnapshot As HtmlSnapshot, ByRef isAutoInitialized As Boolean) As TamperCheckResult
        ' Reset first, so the caller only sees True on the baseline-creation path.
        isAutoInitialized = False

        ' The current values are copied into every result, whatever its status, so the caller can
        ' store them as a new baseline.
        Dim result As New TamperCheckResult() With {
            .CurrentHeadHash = currentSnapshot.HeadHash,
            .CurrentBodyHash = currentSnapshot.BodyHash,
            .CurrentExternalScriptsHash = currentSnapshot.ExternalScriptsHash,
            .CurrentExternalScripts = New List(Of String)(currentSnapshot.ExternalScripts),
            .CurrentHeadPreview = currentSnapshot.HeadTextPreview,
            .CurrentBodyPreview = currentSnapshot.BodyTextPreview,
            .PageTitle = currentSnapshot.PageTitle
        }

        ' A missing site is handled like a missing baseline: no comparison runs and the snapshot
        ' becomes the baseline.
        If site Is Nothing OrElse Not site.HasBaseline Then
            isAutoInitialized = True
            result.Status = TamperStatus.BaselineInitialized
            result.Summary = $"初回チェックのため基準（ベースライン）を自動作成しました（外部script: {currentSnapshot.ExternalScripts.Count}件）。次回以降から改ざんを比較します。"
            Return result
        End If

        ' ComputeSha256Hex emits lowercase hex; the case-insensitive compare also accepts stored
        ' hashes written in uppercase.
        result.HeadChanged = Not String.Equals(site.BaselineHeadHash, currentSnapshot.HeadHash, StringComparison.OrdinalIgnoreCase)
        result.BodyChanged = Not String.Equals(site.BaselineBodyHash, currentSnapshot.BodyHash, StringComparison.OrdinalIgnoreCase)
        result.ExternalScriptsChanged = Not String.Equals(site.BaselineExternalScriptsHash, currentSnapshot.ExternalScriptsHash, StringComparison.OrdinalIgnoreCase)

        ' A null stored list counts as empty, so every current script is reported as added.
        Dim vBaselineSet As New HashSet(Of String)(If(site.BaselineExternalScripts, New List(Of String)()), StringComparer.Ordinal)
        Dim vCurrentSet As New HashSet(Of String)(currentSnapshot.ExternalScripts, StringComparer.Ordinal)
        For Each src In currentSnapshot.ExternalScripts
            If Not vBaselineSet.Contains(src) Then result.AddedExternalScripts.Add(src)
        Next
        For Each src In If(site.BaselineExternalScripts, New List(Of String)())
            If Not vCurrentSet.Contains(src) Then result.RemovedExternalScripts.Add(src)
        Next

        ' Normal is returned only when all three hashes match; the added and removed lists are
        ' filled before this check either way.
        If Not result.HeadChanged AndAlso Not result.BodyChanged AndAlso Not result.ExternalScriptsChanged Then
            result.Status = TamperStatus.Normal
            result.Summary = "変更なし（承認済みベースラインと完全一致）"
            Return result
        End If

        result.Status = TamperStatus.Tampered
        Dim vReasons As New List(Of String)()
        If result.ExternalScriptsChanged Then
            ' The change flag comes from the hash while the counts come from the set diff. The
            ' final Else covers a hash difference with no set difference, for example when the
            ' stored list and the stored hash disagree.
            If result.AddedExternalScripts.Count > 0 AndAlso result.RemovedExternalScripts.Count > 0 Then
                vReasons.Add($"外部script変更（追加+{result.AddedExternalScripts.Count}件 / 削除-{result.RemovedExternalScripts.Count}件）")
            ElseIf result.AddedExternalScripts.Count > 0 Then
                vReasons.Add($"不審な外部script追加（+{result.AddedExternalScripts.Count}件）")
            ElseIf result.RemovedExternalScripts.Count > 0 Then
                vReasons.Add($"外部script削除（-{result.RemovedExternalScripts.Count}件）")
            Else
                vReasons.Add("外部script一覧変更")
            End If
        End If
        If result.HeadChanged Then vReasons.Add("<head>構成変更")
        If result.BodyChanged Then vReasons.Add("<body>本文変更")
        ' Reasons always appear in the order scripts, head, body, joined by " / ".
        result.Summary = "改ざん・変更を検知: " & String.Join(" / ", vReasons)

        Return result
    End Function

    ''' <summary>
    ''' 文書内に出現する外部scriptをソート済み一覧で返す（相対パスは絶対URL解決）。
    ''' </summary>
    Private Shared Function ExtractExternalScripts(doc As HtmlDocument, pageUri As Uri) As List(Of String)
        ' An ordinal set removes duplicates, so a script included twice is counted once.
        Dim vSet As New HashSet(Of String)(StringComparer.Ordinal)
        ' SelectNodes returns Nothing when there is no match, hence the check.
        Dim vScriptNodes = doc.DocumentNode.SelectNodes("//script[@src]")
        If vScriptNodes IsNot Nothing Then
            For Each node In vScriptNodes
                Dim src = node.GetAttributeValue("src", String.Empty)
                If String.IsNullOrWhiteSpace(src) Then Continue For
                ' Entities are decoded first, so "&amp;" in a query string becomes "&" before
                ' resolution.
                Dim vVal = HtmlEntity.DeEntitize(src).Trim()
                Dim vNormalized = vVal
                If pageUri IsNot Nothing Then
                    Dim vAbs As Uri = Nothing
                    If Uri.TryCreate(pageUri, vVal, vAbs) Then
                        vNormalized = vAbs.AbsoluteUri
                    End If
                End If
                vSet.Add(vNormalized)
            Next
        End If
        Dim vList = vSet.ToList()
        ' Ordinal sorting keeps the joined string, and therefore the hash, stable across runs.
        vList.Sort(StringComparer.Ordinal)
        Return vList
    End Function

    ''' <summary>
    ''' <head>要素のdescendantsを走査し、タグ種別ごとに必要な属性のみを正規化して連結した文字列を返す。
    ''' </summary>
    Private Shared Function BuildNormalizedHeadText(doc As HtmlDocument, ignoreDynamicTokens As Boolean) As String
        Dim headNode = doc.DocumentNode.SelectSingleNode("//head")
        If headNode Is Nothing Then Return String.Empty

        Dim sb As New StringBuilder()
        ' Descendants are visited in document order, so reordering head elements changes the hash.
        For Each node In headNode.Descendants()
            If node.NodeType = HtmlNodeType.Text Then Continue For
            ' Comments and other non-element nodes are skipped, so they never affect the head
            ' hash.
            If node.NodeType <> HtmlNodeType.Element Then Continue For

            Select Case node.Name.ToLowerInvariant()
                Case "title"
                    sb.Append("title:").Append(NormalizeWhitespace(HtmlEntity.DeEntitize(node.InnerText))).Append(vbLf)
                Case "meta"
                    Dim vName = node.GetAttributeValue("name", String.Empty).Trim()
                    Dim vProperty = node.GetAttributeValue("property", String.Empty).Trim()
                    Dim vHttpEquiv = node.GetAttributeValue("http-equiv", String.Empty).Trim()
                    Dim vCharset = node.GetAttributeValue("charset", String.Empty).Trim()
                    Dim vContent = HtmlEntity.DeEntitize(node.GetAttributeValue("content", String.Empty)).Trim()
                    ' Key priority is name, then property, then http-equiv.
                    Dim vKeyName = If(Not String.IsNullOrEmpty(vName), vName, If(Not String.IsNullOrEmpty(vProperty), vProperty, vHttpEquiv))
                    ' When dynamic tokens are ignored, a matching meta is dropped completely,
                    ' including its content.
                    If ignoreDynamicTokens AndAlso Not String.IsNullOrEmpty(vKeyName) AndAlso DynamicMetaNameRegex.IsMatch(vKeyName) Then Continue For
                    ' A charset meta records only the lowercased charset, so "UTF-8" and "utf-8"
                    ' hash the same.
                    If Not String.IsNullOrEmpty(vCharset) Then
                        sb.Append("meta:charset=").Append(vCharset.ToLowerInvariant()).Append(vbLf)
                    ElseIf String.IsNullOrEmpty(vKeyName) AndAlso String.IsNullOrEmpty(vContent) Then
                        Continue For
                    Else
                        sb.Append("meta:").Append(vKeyName.ToLowerInvariant()).Append("=").Append(NormalizeWhitespace(vContent)).Append(vbLf)
                    End If
                Case "link"
                    ' rel is lowercased but href keeps its case, so a change in href case changes
                    ' the hash.
                    Dim vRel = node.GetAttributeValue("rel", String.Empty).Trim().ToLowerInvariant()
                    Dim vHref = HtmlEntity.DeEntitize(node.GetAttributeValue("href", String.Empty)).Trim()
                    If String.IsNullOrEmpty(vRel) AndAlso String.IsNullOrEmpty(vHref) Then Continue For
                    sb.Append("link:").Append(vRel).Append("=").Append(vHref).Append(vbLf)
                Case "base"
                    Dim vHref = HtmlEntity.DeEntitize(node.GetAttributeValue("href", String.Empty)).Trim()
                    sb.Append("base:").Append(vHref).Append(vbLf)
                Case "script"
                    ' Head script src values are recorded as written, not resolved, in addition to
                    ' the ExternalScripts list.
                    Dim vSrc = HtmlEntity.DeEntitize(node.GetAttributeValue("src", String.Empty)).Trim()
                    If Not String.IsNullOrEmpty(vSrc) Then
                        sb.Append("head-script-src:").Append(vSrc).Append(vbLf)
                    Else
                        ' Whitespace is collapsed before token stripping, so the regex sees single
                        ' spaces around ":" and "=".
                        Dim vInline = NormalizeWhitespace(node.InnerText)
                        If ignoreDynamicTokens Then vInline = StripDynamicInlineTokens(vInline)
                        If Not String.IsNullOrEmpty(vInline) Then
                            sb.Append("head-script-inline:").Append(vInline).Append(vbLf)
                        End If
                    End If
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds the body signal: the visible text with comments, scripts, style and noscript removed,
    ''' followed by structural tokens for iframe sources, form actions and inline scripts.
    ''' </summary>
    Private Shared Function BuildNormalizedBodyText(doc As HtmlDocument, ignoreDynamicTokens As Boolean) As String
        Dim bodyNode = doc.DocumentNode.SelectSingleNode("//body")
        If bodyNode Is Nothing Then bodyNode = doc.DocumentNode
        If bodyNode Is Nothing Then Return String.Empty

        ' Removals below act on a deep copy, so the parsed document itself is left unchanged.
        Dim clonedBody = bodyNode.CloneNode(True)
        ' Comments are stripped before any text is read from the copy.
        Dim vCommentNodes = clonedBody.SelectNodes(".//comment()")
        If vCommentNodes IsNot Nothing Then
            ' ToList takes a snapshot, so removing nodes does not change the collection being
            ' iterated.
            For Each commentNode In vCommentNodes.ToList()
                commentNode.Remove()
            Next
        End If

        Dim vStructuralTokens As New List(Of String)()

        ' iframe src and form action values are recorded as written, without URL resolution,
        ' because they are not visible text.
        Dim vIframeNodes = clonedBody.SelectNodes(".//iframe[@src]")
        If vIframeNodes IsNot Nothing Then
            For Each node In vIframeNodes
                Dim vSrc = HtmlEntity.DeEntitize(node.GetAttributeValue("src", String.Empty)).Trim()
                If Not String.IsNullOrEmpty(vSrc) Then vStructuralTokens.Add("iframe:" & vSrc)
            Next
        End If

        Dim vFormNodes = clonedBody.SelectNodes(".//form[@action]")
        If vFormNodes IsNot Nothing Then
            For Each node In vFormNodes
                Dim vAction = HtmlEntity.DeEntitize(node.GetAttributeValue("action", String.Empty)).Trim()
                If Not String.IsNullOrEmpty(vAction) Then vStructuralTokens.Add("form-action:" & vAction)
            Next
        End If

        ' Every script is removed so its code does not reach InnerText. Only inline scripts
        ' produce tokens, because external ones are tracked by ExternalScripts.
        Dim vScriptNodes = clonedBody.SelectNodes(".//script")
        If vScriptNodes IsNot Nothing Then
            For Each node In vScriptNodes.ToList()
                Dim vSrc = node.GetAttributeValue("src", String.Empty).Trim()
                If String.IsNullOrEmpty(vSrc) Then
                    Dim vInline = NormalizeWhitespace(node.InnerText)
                    If ignoreDynamicTokens Then vInline = StripDynamicInlineTokens(vInline)
                    If Not String.IsNullOrEmpty(vInline) Then vStructuralTokens.Add("inline-script:" & vInline)
                End If
                node.Remove()
            Next
        End If

        ' Style and noscript content is discarded without any token.
        Dim vStyleNoscriptNodes = clonedBody.SelectNodes(".//style|.//noscript")
        If vStyleNoscriptNodes IsNot Nothing Then
            For Each node In vStyleNoscriptNodes.ToList()
                node.Remove()
            Next
        End If

        ' Entities are decoded after the text is extracted, then whitespace is collapsed.
        Dim vText = NormalizeWhitespace(HtmlEntity.DeEntitize(clonedBody.InnerText))

        If vStructuralTokens.Count = 0 Then Return vText
        ' Tokens follow the text in a fixed group order: iframes, forms, inline scripts.
        ' AnalyzeHtml's later whitespace collapsing turns these line feeds into spaces.
        Return vText & vbLf & String.Join(vbLf, vStructuralTokens)
    End Function

    ''' <summary>
    ''' 動的トークンinline scriptの値部分をプレースホルダに置換する。キーワード未含有は素通し、Regexタイムアウトは失敗セーフで素通し。
    ''' </summary>
    Private Shared Function StripDynamicInlineTokens(scriptText As String) As String
        If String.IsNullOrEmpty(scriptText) Then Return String.Empty
        ' Without any keyword the regex is skipped entirely.
        If Not DynamicInlineTokenKeywords.Any(Function(k) scriptText.IndexOf(k, StringComparison.OrdinalIgnoreCase) >= 0) Then
            Return scriptText
        End If
        Try
            Return DynamicInlineTokenRegex.Replace(scriptText, "$1<TOKEN>$2")
        Catch ex As RegexMatchTimeoutException
            ' On timeout the unstripped text is returned, so a changed token in that script will
            ' change the hash.
            Return scriptText
        End Try
    End Function

    Private Shared Function ApplyCustomExcludeRegexToScripts(scripts As List(Of String), patternText As String) As List(Of String)
        If scripts Is Nothing OrElse scripts.Count = 0 OrElse String.IsNullOrWhiteSpace(patternText) Then
            ' A null list comes back as an empty list rather than Nothing.
            Return If(scripts, New List(Of String)())
        End If

        Dim vSet As New HashSet(Of String)(StringComparer.Ordinal)
        For Each src In scripts
            Dim vFiltered = ApplyCustomExcludeRegex(src, patternText)
            vFiltered = NormalizeWhitespace(vFiltered)
            vSet.Add(If(String.IsNullOrEmpty(vFiltered), src, vFiltered))
        Next
        Dim vList = vSet.ToList()
        vList.Sort(StringComparer.Ordinal)
        Return vList
    End Function

    ''' <summary>
    ''' Patterns are one per line, and CRLF is treated as LF. Each line is trimmed, and blank lines
    ''' and lines starting with "#" are skipped. Patterns run in order, case-insensitively, each on
    ''' the previous result, and every match becomes one space. An invalid pattern or a timeout is
    ''' swallowed, and the text produced by the earlier patterns is kept.
    ''' </summary>
    Private Shared Function ApplyCustomExcludeRegex(input As String, patternText As String) As String
        If String.IsNullOrEmpty(input) OrElse String.IsNullOrWhiteSpace(patternText) Then Return input
        Dim vResult = input
        Dim vLines = patternText.Replace(vbCrLf, vbLf).Split(New Char() {vbLf.Chars(0)}, StringSplitOptions.RemoveEmptyEntries)
        For Each rawLine In vLines
            Dim vPattern = rawLine.Trim()
            If String.IsNullOrEmpty(vPattern) OrElse vPattern.StartsWith("#", StringComparison.Ordinal) Then Continue For
            Try
                vResult = Regex.Replace(vResult, vPattern, " ", RegexOptions.IgnoreCase, RegexTimeout)
            Catch
            End Try
        Next
        Return vResult
    End Function

    Private Shared Function NormalizeWhitespace(input As String) As String
        If String.IsNullOrEmpty(input) Then Return String.Empty
        ' Any run of whitespace, including line feeds, becomes a single space, and the ends are
        ' trimmed.
        Return WhitespaceRegex.Replace(input, " ").Trim()
    End Function

    Private Shared Function TruncateText(input As String, maxLength As Integer) As String
        If String.IsNullOrEmpty(input) Then Return String.Empty
        If input.Length <= maxLength Then Return input
        ' Cuts at a UTF-16 code unit, so a surrogate pair at the boundary can be split.
        Return input.Substring(0, maxLength) & "..."
    End Function

    ''' <summary>
    ''' Returns 64 lowercase hex characters; Nothing is hashed as an empty string.
    ''' </summary>
    Public Shared Function ComputeSha256Hex(content As String) As String
        ' The text is encoded as UTF-8, so the hash depends on characters, not on the page's
        ' original encoding.
        Dim vBytes = Encoding.UTF8.GetBytes(If(content, String.Empty))
        Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            Dim vHash = sha.ComputeHash(vBytes)
            Dim vSb As New StringBuilder(vHash.Length * 2)
            For Each b As Byte In vHash
                vSb.Append(b.ToString("x2"))
            Next
            Return vSb.ToString()
        End Using
    End Function

End Class
End Namespace
