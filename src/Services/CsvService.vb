' Reads a site list from a CSV file into new MonitoredSite objects and writes site status and
' history reports as CSV. Import runs ReadTextWithAutoEncoding to get text and ParseCsv to split
' it into rows of cells. Each row is then filtered through IsHeaderRow, LooksLikeUrlCell and
' IsExplicitHttpUrl, after which UrlNormalizer normalizes it and checks it for duplicates. Both
' exports build one header line plus one line per item, pass every cell through EscapeCsvCell, and
' write the whole text at once as UTF-8 with a BOM. The class keeps no instance state; its only
' shared field is a read-only keyword set.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports SiteHealthMonitor.Models

Namespace Services
	''' <summary>
	''' CSV の静的サイト読込と、検査結果 / 履歴の CSV エクスポートを担当する。
	''' </summary>
	Public Class CsvService
		''' <summary>
		''' 先頭行をヘッダとみなすための既知のキーワード。日本語と英語の両方を含む。
		''' </summary>
		Private Shared ReadOnly HeaderWords As New HashSet(Of String)(StringComparer.Ordinal) From {
			"url", "監視url", "サイトurl", "アドレス", "address", "website",
			"サイト名", "名称", "名前", "name", "site", "sitename",
			"メモ", "memo", "備考", "note", "notes",
			"除外正規表現"
		}

		''' <summary>
		''' Shift_JIS / UTF-8 / UTF-8 BOM を自動判定しながら CSV を読み込み、
		''' MonitoredSite の一覧を作る。既存サイトおよびファイル内で重複する URL はスキップする。
		'''
		''' フォーマット:
		'''   URL,サイト名,メモ,除外正規表現
		''' 最低限 1 列目に URL があればよい。以降の列はオプション。
		''' 先頭行は既知キーワードを含むか、URL らしい値を含まなければスキップ。
		''' 1 列目と 2 列目が入れ替わっている行は並べ替えて読む。
		''' </summary>
		Public Function ImportSitesFromCsv(filePath As String, existingSites As IEnumerable(Of MonitoredSite)) As CsvImportResult
			Dim importResult As New CsvImportResult()
			' The set starts with the keys of the existing sites, and each imported row adds its
			' own key. One set therefore catches both clashes with registered sites and repeats
			' inside the file, with case ignored.
			Dim existingKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
			If existingSites IsNot Nothing Then
				For Each site In existingSites
					existingKeys.Add(UrlNormalizer.BuildDuplicateKey(site.Url))
				Next
			End If

			' The whole file is decoded and split into rows before any filtering, so a quoted cell
			' that spans line breaks stays one cell.
			Dim rows = ParseCsv(ReadTextWithAutoEncoding(filePath))

			Dim isFirstRow As Boolean = True

			For Each cells In rows
				' Rows with no cells or only blank cells are ignored without touching any counter.
				If cells.Count = 0 Then Continue For
				If cells.All(Function(c) String.IsNullOrWhiteSpace(c)) Then Continue For

				Dim rawUrl As String = cells(0).Trim()

				' Only the first non-blank row is tested as a possible header. If it is a header
				' or has no URL-like cell anywhere, it is dropped silently and not counted as
				' invalid. Later rows are never treated as headers.
				If isFirstRow Then
					isFirstRow = False
					' ヘッダ行（日本語 / 英語キーワード含有、または URL らしい値がどこにもない行）は取り込み対象から外す。
					If IsHeaderRow(cells) Then Continue For
					If Not cells.Any(AddressOf LooksLikeUrlCell) Then Continue For
				End If

				' Missing trailing columns become empty strings, so a row holding only a URL is
				' valid.
				Dim siteName As String = If(cells.Count >= 2, cells(1).Trim(), String.Empty)
				Dim memo As String = If(cells.Count >= 3, cells(2).Trim(), String.Empty)
				Dim exclude As String = If(cells.Count >= 4, cells(3).Trim(), String.Empty)

				' 列の入れ替わりを救済する: 1 列目が URL らしくなく、2 列目が URL らしい場合に並べ替える
				If (Not IsExplicitHttpUrl(rawUrl) AndAlso IsExplicitHttpUrl(siteName)) OrElse (Not LooksLikeUrlCell(rawUrl) AndAlso LooksLikeUrlCell(siteName)) Then
					Dim swap As String = rawUrl
					rawUrl = siteName
					siteName = swap
				End If

				' 1 列目が URL とみなせないほど壊れている行、または正規化済みキー同士の重複行を弾く
				If Not LooksLikeUrlCell(rawUrl) Then
					' Counted as invalid when, even after the swap, the first cell fails the loose
					' URL test, e.g. "Example,Corp" or a cell containing spaces.
					importResult.SkippedInvalidCount += 1
					Continue For
				End If

				Dim normalized As Uri = Nothing
				Dim normError As String = String.Empty
				' Rows that pass the loose test can still fail normalization; those are counted as
				' invalid too, and the error text is discarded.
				If Not UrlNormalizer.TryNormalizeUrl(rawUrl, normalized, normError) Then
					importResult.SkippedInvalidCount += 1
					Continue For
				End If

				' The key comes from the normalized absolute URI, so two rows whose normalized
				' forms give the same key count as duplicates. The first occurrence is kept and
				' later ones are counted.
				Dim newKey As String = UrlNormalizer.BuildDuplicateKey(normalized.AbsoluteUri)
				If existingKeys.Contains(newKey) Then
					importResult.SkippedDuplicateCount += 1
					Continue For
				End If
				existingKeys.Add(newKey)

				' A blank name falls back to one suggested from the normalized URI; every imported
				' site starts enabled and stamped with local time.
				Dim site As New MonitoredSite() With {
					.Url = normalized.AbsoluteUri,
					.SiteName = If(String.IsNullOrWhiteSpace(siteName), UrlNormalizer.SuggestSiteName(normalized), siteName),
					.Memo = memo,
					.CustomExcludeRegex = exclude,
					.IsEnabled = True,
					.CreatedAt = DateTime.Now
				}
				importResult.ImportedSites.Add(site)
			Next
			Return importResult
		End Function

		''' <summary>サイトの最新状態を CSV に書き出す。</summary>
		Public Sub ExportSitesReportCsv(filePath As String, sites As IEnumerable(Of MonitoredSite))
			Dim csv As New StringBuilder()
			' Header cells go through the same escaping as data cells.
			csv.AppendLine(String.Join(",", {"監視有効", "総合状態", "サイト名", "監視URL", "最終到達URL", "HTTPステータス", "応答速度(ms)", "SSL状態", "SSL有効期限日", "SSL残日数", "SSL発行元", "改ざん検知状態", "改ざん検知詳細", "追加外部スクリプト", "最終チェック日時", "ベースライン承認日時", "概要", "メモ"}.Select(AddressOf EscapeCsvCell)))
			If sites IsNot Nothing Then
				For Each site In sites
					Dim issuer As String = If(site.LastSslResult IsNot Nothing, site.LastSslResult.Issuer, String.Empty)
					' SSL残日数は整数ベースにして、CSV側で日付計算ができるようにする
					Dim daysRemaining As String = If(site.LastSslResult IsNot Nothing AndAlso site.LastSslResult.DaysRemaining.HasValue, site.LastSslResult.DaysRemaining.Value.ToString(), site.SslDaysRemainingDisplay)
					Dim tamperSummary As String = If(site.LastTamperResult IsNot Nothing, site.LastTamperResult.Summary, String.Empty)
					' Added external scripts are joined into one cell with " | "; the cell is
					' empty when there is no tamper result or no list.
					Dim addedScripts As String = If(site.LastTamperResult IsNot Nothing AndAlso site.LastTamperResult.AddedExternalScripts IsNot Nothing,
						String.Join(" | ", site.LastTamperResult.AddedExternalScripts),
						String.Empty)
					' Cells must stay in the same order as the header above. Response time is left
					' blank for a site never checked, and SSL status reads 未チェック when there is no
					' SSL result.
					Dim row As String = String.Join(",", {
						If(site.IsEnabled, "有効", "無効"),
						site.OverallStatusLabel,
						site.SiteName,
						site.Url,
						site.LastFinalUrl,
						site.HttpDisplay,
						If(site.LastCheckedAt.HasValue, site.LastResponseTimeMs.ToString(), String.Empty),
						If(site.LastSslResult IsNot Nothing, site.LastSslResult.StatusLabel, "未チェック"),
						site.SslNotAfterDisplay,
						daysRemaining,
						issuer,
						site.TamperStatusDisplay,
						tamperSummary,
						addedScripts,
						site.LastCheckedAtDisplay,
						site.BaselineApprovedAtDisplay,
						site.LastSummaryMessage,
						site.Memo
					}.Select(AddressOf EscapeCsvCell))
					csv.AppendLine(row)
				Next
			End If
			' The file is overwritten in one write as UTF-8 with a BOM, which
			' ReadTextWithAutoEncoding strips when reading CSV back.
			File.WriteAllText(filePath, csv.ToString(), New UTF8Encoding(encoderShouldEmitUTF8Identifier:=True))
		End Sub

		''' <summary>
		''' 監視履歴を CSV に書き出す。検査結果だけでなく、重複登録スキップなどのログ行も含める。
		''' </summary>
		Public Sub ExportHistoryReportCsv(filePath As String, history As IEnumerable(Of MonitorHistoryEntry))
			Dim csv As New StringBuilder()
			csv.AppendLine(String.Join(",", {"チェック日時", "種別", "総合状態", "サイト名", "監視URL", "HTTPステータス", "応答速度(ms)", "SSL残日数", "SSL有効期限日", "改ざん検知状態", "詳細メッセージ"}.Select(AddressOf EscapeCsvCell)))
			If history IsNot Nothing Then
				For Each entry In history
					' Unlike the site report, response time is written for every entry, including
					' log-type rows.
					Dim row As String = String.Join(",", {
						entry.CheckedAtDisplay,
						entry.EventType,
						entry.OverallStatusLabel,
						entry.SiteName,
						entry.Url,
						entry.HttpStatusDisplay,
						entry.ResponseTimeMs.ToString(),
						entry.SslDaysRemainingDisplay,
						entry.SslNotAfterDisplay,
						entry.TamperStatusDisplay,
						entry.DetailMessage
					}.Select(AddressOf EscapeCsvCell))
					csv.AppendLine(row)
				Next
			End If
			File.WriteAllText(filePath, csv.ToString(), New UTF8Encoding(encoderShouldEmitUTF8Identifier:=True))
		End Sub

		' ===== 内部補助 =====

		''' <summary>http(s):// で始まるか</summary>
		Private Shared Function IsExplicitHttpUrl(value As String) As Boolean
			Dim trimmed As String = If(value, String.Empty).Trim()
			Return trimmed.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse trimmed.StartsWith("https://", StringComparison.OrdinalIgnoreCase)
		End Function

		''' <summary>
		''' URL 抽出時の軽量バリデーション。スキーム無し・ドメイン単独・localhost・IPv4 を許容する。
		''' これによりヘッダ行スキップ・行内の列入れ替わり判定・URL 検出が一致する。
		''' </summary>
		Private Shared Function LooksLikeUrlCell(value As String) As Boolean
			Dim trimmed As String = If(value, String.Empty).Trim()
			If trimmed.Length = 0 Then Return False
			If IsExplicitHttpUrl(trimmed) Then Return True
			' Any inner whitespace rules the cell out, so names such as "My Site" do not pass.
			If trimmed.Any(AddressOf Char.IsWhiteSpace) Then Return False

			' スラッシュ以降のパス部分は無視してドメイン先頭をドット区切りで検査する
			Dim domainPart As String = trimmed.Split("/"c)(0)
			' Only the part before the first slash is checked. "example.com/path" passes because
			' "example.com" has an inner dot, while ".com" or "example." fail; dotted IPv4
			' addresses pass here too.
			If domainPart.Contains(".") AndAlso Not domainPart.StartsWith(".", StringComparison.Ordinal) AndAlso Not domainPart.EndsWith(".", StringComparison.Ordinal) Then
				Return True
			End If

			' localhost / ポート付きの単語
			Dim hostCandidate As String = domainPart
			Dim hasPort As Boolean = False
			' Without a dot, a cell passes only as localhost, with or without a port, or as a
			' hostname with a numeric port. For example, "localhost" and "intranet:8080" pass,
			' while a bare "intranet" or "host:abc" fails.
			Dim portIndex As Integer = domainPart.IndexOf(":"c)
			If portIndex >= 0 Then
				Dim portPart As String = domainPart.Substring(portIndex + 1)
				If portPart.Length = 0 OrElse Not portPart.All(Function(c) c >= "0"c AndAlso c <= "9"c) Then Return False
				hostCandidate = domainPart.Substring(0, portIndex)
				hasPort = True
			End If
			' A host with a port must consist of ASCII letters, digits or hyphens, hold at least
			' one letter, and not start or end with a hyphen; so "8080:80" and "-web:80" fail.
			Return String.Equals(hostCandidate, "localhost", StringComparison.OrdinalIgnoreCase) OrElse (hasPort AndAlso hostCandidate.Length > 0 AndAlso hostCandidate.All(Function(c) (c >= "a"c AndAlso c <= "z"c) OrElse (c >= "A"c AndAlso c <= "Z"c) OrElse (c >= "0"c AndAlso c <= "9"c) OrElse c = "-"c) AndAlso hostCandidate.Any(Function(c) (c >= "a"c AndAlso c <= "z"c) OrElse (c >= "A"c AndAlso c <= "Z"c)) AndAlso Not hostCandidate.StartsWith("-", StringComparison.Ordinal) AndAlso Not hostCandidate.EndsWith("-", StringComparison.Ordinal))
		End Function

		''' <summary>先頭行がヘッダ行かどうか</summary>
		Private Shared Function IsHeaderRow(fields As List(Of String)) As Boolean
			' The caller only passes rows with at least one cell; cells are compared lower-cased
			' in invariant culture.
			Dim firstCell As String = fields(0).Trim().ToLowerInvariant()
			Dim secondCell As String = If(fields.Count >= 2, fields(1).Trim().ToLowerInvariant(), String.Empty)

			' 1 列目が URL 系のヘッダキーワードなら、2 列目が無くても確実にヘッダ。
			If firstCell = "url" OrElse firstCell = "監視url" OrElse firstCell = "サイトurl" OrElse firstCell = "アドレス" Then
				Return True
			End If
			' 1 列目がサイト名系 + 2 列目が URL 系のパターン（例: "サイト名,url"）
			If (firstCell = "サイト名" OrElse firstCell = "name" OrElse firstCell = "site") AndAlso
			   (secondCell = "url" OrElse secondCell = "監視url" OrElse secondCell = "サイトurl") Then
				Return True
			End If

			' URL らしき値を含まず、既知のヘッダキーワードを含む行をヘッダとみなす。
			If fields.Any(Function(f) IsExplicitHttpUrl(f) OrElse f.Trim().Contains(".")) Then Return False
			Return fields.Any(Function(f) HeaderWords.Contains(f.Trim().ToLowerInvariant()))
		End Function

		''' <summary>ファイルを読み込んで BOM 除去・Shift_JIS 自動判定する</summary>
		Private Shared Function ReadTextWithAutoEncoding(filePath As String) As String
			Dim bytes As Byte()
			' Sharing read, write and delete lets the file be read while another program still
			' holds it open.
			Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read Or FileShare.Write Or FileShare.Delete)
				Using ms As New MemoryStream()
					fs.CopyTo(ms)
					bytes = ms.ToArray()
				End Using
			End Using

			' UTF-8 BOM
			If bytes.Length >= 3 AndAlso bytes(0) = &HEF AndAlso bytes(1) = &HBB AndAlso bytes(2) = &HBF Then
				' The three BOM bytes are skipped before decoding.
				Return Encoding.UTF8.GetString(bytes, 3, bytes.Length - 3)
			End If

			' まず UTF-8 (BOM なし) でデコードを試し、失敗したら Shift_JIS にフォールバック
			Try
				' The strict decoder throws on invalid byte sequences, which is how non-UTF-8
				' input is detected.
				Return New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True).GetString(bytes)
			Catch
				Try
					' If this fallback decoder cannot be obtained or fails, a lenient UTF-8 decode
					' replaces bad bytes instead of throwing.
					Return Encoding.GetEncoding(932).GetString(bytes)
				Catch
					Return Encoding.UTF8.GetString(bytes)
				End Try
			End Try
		End Function

		''' <summary>RFC 4180 を最小限に満たす CSV パーサー</summary>
		Private Shared Function ParseCsv(text As String) As List(Of List(Of String))
			Dim result As New List(Of List(Of String))()
			' Null or empty text yields no rows.
			If String.IsNullOrEmpty(text) Then Return result

			Dim currentRow As New List(Of String)()
			Dim field As New StringBuilder()
			Dim inQuotes = False

			For i = 0 To text.Length - 1
				Dim ch As Char = text(i)
				' Inside quotes, commas and line breaks are kept literally; a doubled quote adds
				' one quote and skips the second, and a lone quote ends quoting. Outside quotes, a
				' quote only switches quoting on, so ab"c,d" reads as the single cell abc,d.
				If inQuotes Then
					If ch = """"c Then
						If i + 1 < text.Length AndAlso text(i + 1) = """"c Then
							field.Append(""""c)
							i += 1
						Else
							inQuotes = False
						End If
					Else
						field.Append(ch)
					End If
				ElseIf ch = """"c Then
					inQuotes = True
				ElseIf ch = ","c Then
					currentRow.Add(field.ToString())
					field.Clear()
				ElseIf ch = ControlChars.Cr Then
					' CR LF, a lone CR and a lone LF each end a row; an LF right after a CR is
					' consumed so it does not produce an empty row.
					If i + 1 < text.Length AndAlso text(i + 1) = ControlChars.Lf Then
						i += 1
					End If
					currentRow.Add(field.ToString())
					field.Clear()
					result.Add(currentRow)
					currentRow = New List(Of String)()
				ElseIf ch = ControlChars.Lf Then
					currentRow.Add(field.ToString())
					field.Clear()
					result.Add(currentRow)
					currentRow = New List(Of String)()
				Else
					field.Append(ch)
				End If
			Next
			' A last line without a trailing break is still added, while a file ending in a break
			' adds no extra empty row.
			If field.Length > 0 OrElse currentRow.Count > 0 Then
				currentRow.Add(field.ToString())
				result.Add(currentRow)
			End If
			Return result
		End Function

		''' <summary>
		''' Prefixes an apostrophe when a cell starts with =, +, @, tab, CR, LF, or a minus that is
		''' not part of a number, so spreadsheet apps show it as text. "-12.5" and a lone "-" stay
		''' unchanged, while "-abc" becomes "'-abc".
		''' </summary>
		Private Shared Function EscapeCsvCell(rawValue As String) As String
			Dim value As String = If(rawValue, String.Empty)
			If value.Length > 0 Then
				Dim firstChar = value(0)
				Dim parsed As Decimal
				' NumberStyles.Number accepts thousands separators, so "-1,234" counts as a
				' number: it gets no prefix but is quoted below because of its comma.
				Dim isNumberText As Boolean = (value = "-" OrElse Decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, parsed))
				' 式インジェクション対策 (CWE-1236)。ただし -12.5 などの負数を保護する
				If firstChar = "="c OrElse firstChar = "+"c OrElse firstChar = "@"c OrElse
				   firstChar = ControlChars.Tab OrElse firstChar = ControlChars.Cr OrElse firstChar = ControlChars.Lf OrElse
				   (firstChar = "-"c AndAlso Not isNumberText) Then
					value = "'" & value
				End If
			End If
			' Cells with a comma, quote or line break are wrapped in quotes with inner quotes
			' doubled, so a,"b" becomes "a,""b""".
			If value.Contains(",") OrElse value.Contains("""") OrElse value.Contains(ControlChars.Cr) OrElse value.Contains(ControlChars.Lf) Then
				Return """" & value.Replace("""", """""") & """"
			End If
			Return value
		End Function
	End Class
End Namespace
