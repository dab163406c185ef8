' Collects a monitored site's URL, name, enabled flag, memo and exclusion regex lines, prefilled
' from an existing site when editing. On OK, btnOk_Click checks in a fixed order: URL
' normalization, then the caller-supplied duplicate check, then a compile of each regex line. Any
' failure shows a warning, focuses the offending field and leaves the dialog open. Only when every
' check passes are the Result properties and IsUrlChanged assigned and DialogResult set to OK, so
' callers should read them only after OK. The icon loaded in the constructor is owned by the form
' and disposed when it closes.
Imports System.Text.RegularExpressions
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

''' <summary>
''' サイト編集/追加用ダイアログ
''' </summary>
Partial Public Class SiteEditDialog
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Receives the normalized absolute URL and returns True for a duplicate; when it is Nothing,
    ''' as with the parameterless constructor, duplicate checking is skipped.
    ''' </summary>
    Private ReadOnly _isDuplicateUrlChecker As Func(Of String, Boolean)
    ''' <summary>
    ''' Stays empty in add mode, which keeps IsUrlChanged False for new sites.
    ''' </summary>
    Private ReadOnly _editingOriginalUrl As String
    Private _dialogIcon As Icon

    ''' <summary>
    ''' These keep their defaults until OK is accepted, so a cancelled dialog leaves them untouched.
    ''' </summary>
    Public Property ResultSiteName As String = String.Empty
    Public Property ResultUrl As String = String.Empty
    Public Property ResultEnabled As Boolean = True
    Public Property ResultMemo As String = String.Empty
    Public Property ResultCustomExcludeRegex As String = String.Empty
    Public Property IsUrlChanged As Boolean

    Public Sub New()
        ' Opens the dialog in add mode with no duplicate checking.
        Me.New(Nothing, Nothing)
    End Sub

    Public Sub New(existingSite As MonitoredSite, isDuplicateUrlChecker As Func(Of String, Boolean))
        InitializeComponent()
        ' When no icon can be loaded, the form keeps its default icon and the close handler has
        ' nothing to dispose.
        _dialogIcon = AppIconLoader.LoadApplicationIcon()
        If _dialogIcon IsNot Nothing Then
            Me.Icon = _dialogIcon
        End If
        _isDuplicateUrlChecker = isDuplicateUrlChecker

        If existingSite IsNot Nothing Then
            Me.Text = "監視対象サイトの編集"
            lblDialogTitle.Text = "監視対象サイトの編集"
            ' The URL is stored exactly as saved; it is later compared through BuildDuplicateKey,
            ' so a difference in formatting alone does not count as a change.
            _editingOriginalUrl = existingSite.Url
            txtUrl.Text = existingSite.Url
            txtSiteName.Text = existingSite.SiteName
            chkEnabled.Checked = existingSite.IsEnabled
            txtMemo.Text = existingSite.Memo
            txtExcludeRegex.Text = existingSite.CustomExcludeRegex
        Else
            Me.Text = "監視対象サイトの追加"
            lblDialogTitle.Text = "監視対象サイトの追加"
            _editingOriginalUrl = String.Empty
            chkEnabled.Checked = True
        End If

        ApplySvgIcons()
        ConfigureToolTips()
        ' Sizing runs again in OnLoad and OnShown, because scaling can change button sizes after
        ' construction.
        AdjustButtonSizesForDpi()
    End Sub

    ''' <summary>
    ''' ダイアログ内ボタンに SVG アイコンを設定（ico 非依存）。
    ''' </summary>
    Private Sub ApplySvgIcons()
        btnOk.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.SaveCheck)
        btnOk.ImageOptions.SvgImageSize = New Size(16, 16)
        btnOk.ImageOptions.SvgImageColorizationMode =
            SvgImageColorizationMode.Default
        btnOk.ImageOptions.ImageToTextAlignment =
            DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        btnOk.ImageOptions.ImageToTextIndent = 6

        btnCancel.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.CancelClose)
        btnCancel.ImageOptions.SvgImageSize = New Size(16, 16)
        btnCancel.ImageOptions.SvgImageColorizationMode =
            SvgImageColorizationMode.Default
        btnCancel.ImageOptions.ImageToTextAlignment =
            DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        btnCancel.ImageOptions.ImageToTextIndent = 6
    End Sub

    ''' <summary>
    ''' DevExpress ToolTipController で SuperTip 付きの解説ツールチップを設定。
    ''' </summary>
    Private Sub ConfigureToolTips()
        SetButtonSuperTip(btnOk,
                         "監視サイトを保存",
                         "入力されたURL・サイト名・除外パターンを確認し、監視一覧へ保存します。" &
                         Environment.NewLine &
                         "※編集時にURLを変更した場合、これまでの改ざん検知の比較基準は自動リセットされます。" &
                         Environment.NewLine &
                         "※除外パターンを変更した場合は、保存後に比較基準をリセットするか確認します。")

        SetButtonSuperTip(btnCancel,
                         "入力をキャンセル",
                         "変更内容を保存せずにダイアログを閉じます。")
    End Sub

    Private Sub SetButtonSuperTip(button As DevExpress.XtraEditors.SimpleButton,
                                 title As String,
                                 description As String)
        Dim superTip As New DevExpress.Utils.SuperToolTip()
        superTip.Items.AddTitle(title)
        superTip.Items.Add(description)
        button.SuperTip = superTip
        button.ToolTipController = toolTipControllerDialog
    End Sub

    ''' <summary>
    ''' 文字列に応じてボタン幅を拡張し、現在の DPI で自動スケーリングされるようにする。
    ''' </summary>
    Private Sub AdjustButtonSizesForDpi()
        FormLocationHelper.EnsureButtonsFitText(Me,
            {btnOk, btnCancel})

        ' パネル高さもボタンに合わせて拡張
        Dim minPanelHeight As Integer = btnOk.Height + btnOk.Margin.Vertical +
                                        pnlButtons.Padding.Vertical + 6
        ' Math.Max only grows the panel. For example, a 30 px button with a vertical margin of 6
        ' and padding of 10 gives 30+6+10+6 = 52, so a 40 px panel becomes 52.
        pnlButtons.Height = Math.Max(pnlButtons.Height, minPanelHeight)
    End Sub

    ''' <summary>
    ''' ロード直後に 96 DPI を基準に計算されたレイアウトを現在の DPI で再計算。
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        AdjustButtonSizesForDpi()
        ' Positioning runs after the resize so that the owner-relative placement uses the final
        ' form size.
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        AdjustButtonSizesForDpi()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If _dialogIcon IsNot Nothing Then
            ' The form drops its reference before the icon is disposed, so it never
            ' holds a disposed icon.
            Me.Icon = Nothing
            _dialogIcon.Dispose()
            _dialogIcon = Nothing
        End If
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim normalizedUri As Uri = Nothing
        Dim errorMessage As String = String.Empty
        ' The OrElse also rejects a True result that yields no Uri; in both cases errorMessage
        ' from TryNormalizeUrl is what the user sees.
        If Not UrlNormalizer.TryNormalizeUrl(txtUrl.Text, normalizedUri, errorMessage) OrElse normalizedUri Is Nothing Then
            XtraMessageBox.Show(Me, errorMessage, "URL入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtUrl.Focus()
            Return
        End If

        ' AbsoluteUri is the single form used both for the duplicate check and for ResultUrl.
        Dim normalizedUrl = normalizedUri.AbsoluteUri
        If _isDuplicateUrlChecker IsNot Nothing AndAlso _isDuplicateUrlChecker(normalizedUrl) Then
            XtraMessageBox.Show(Me, "同じURLがすでに監視一覧へ登録されています。", "重複エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtUrl.Focus()
            Return
        End If

        ' 除外行ごとに正規表現コンパイル検証
        Dim regexError As String = ValidateExcludeRegexLines(txtExcludeRegex.Text)
        If Not String.IsNullOrEmpty(regexError) Then
            XtraMessageBox.Show(Me, regexError, "正規表現エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtExcludeRegex.Focus()
            Return
        End If

        Dim siteName = txtSiteName.Text.Trim()
        If String.IsNullOrEmpty(siteName) Then
            ' A blank name falls back to one derived from the normalized URI rather than from the
            ' raw input.
            siteName = UrlNormalizer.SuggestSiteName(normalizedUri)
        End If

        ResultUrl = normalizedUrl
        ResultSiteName = siteName
        ResultEnabled = chkEnabled.Checked
        ResultMemo = txtMemo.Text.Trim()
        ' Only the outer whitespace of the whole block is trimmed; inner lines, including # memo
        ' lines, are kept as typed.
        ResultCustomExcludeRegex = txtExcludeRegex.Text.Trim()

        ' 編集時に URL が変わった場合はフラグを立てる
        IsUrlChanged = Not String.IsNullOrEmpty(_editingOriginalUrl) AndAlso
                       Not String.Equals(
                             UrlNormalizer.BuildDuplicateKey(_editingOriginalUrl),
                             UrlNormalizer.BuildDuplicateKey(normalizedUrl),
                             StringComparison.OrdinalIgnoreCase)

        ' Setting DialogResult before Close lets a ShowDialog caller receive OK.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' 各行の正規表現をコンパイル検証する。
    ''' 先頭 # の行はメモ行として除外し検証対象から外す。
    ''' 構文エラーがあればエラーメッセージを返す（問題なければ空文字列）。
    ''' </summary>
    Private Shared Function ValidateExcludeRegexLines(rawText As String) As String
        If String.IsNullOrWhiteSpace(rawText) Then Return String.Empty

        ' CRLF is collapsed to LF first so that a single split yields one entry per visible line.
        ' Because blank and # lines stay in the array, i+1 matches the line number the user sees.
        Dim lines = rawText.Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
        For i As Integer = 0 To lines.Length - 1
            Dim line = lines(i).Trim()
            If String.IsNullOrEmpty(line) Then Continue For
            If line.StartsWith("#", StringComparison.Ordinal) Then Continue For
            Try
                GC.KeepAlive(New Regex(line, RegexOptions.IgnoreCase))
            Catch ex As Exception
                ' The first bad line ends validation, so any later errors surface only after this
                ' one is corrected.
                Return $"除外正規表現の {i + 1} 行目に構文エラーがあります。{Environment.NewLine}{ex.Message}"
            End Try
        Next
        Return String.Empty
    End Function
End Class
