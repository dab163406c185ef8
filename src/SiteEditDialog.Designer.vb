<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SiteEditDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlHeader = New DevExpress.XtraEditors.PanelControl()
        Me.lblDialogTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlBody = New DevExpress.XtraEditors.PanelControl()
        Me.tblFormFields = New System.Windows.Forms.TableLayoutPanel()
        Me.lblUrl = New DevExpress.XtraEditors.LabelControl()
        Me.txtUrl = New DevExpress.XtraEditors.TextEdit()
        Me.tblNameAndEnable = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSiteName = New DevExpress.XtraEditors.LabelControl()
        Me.txtSiteName = New DevExpress.XtraEditors.TextEdit()
        Me.chkEnabled = New DevExpress.XtraEditors.CheckEdit()
        Me.lblMemo = New DevExpress.XtraEditors.LabelControl()
        Me.txtMemo = New DevExpress.XtraEditors.TextEdit()
        Me.lblExcludeRegex = New DevExpress.XtraEditors.LabelControl()
        Me.lblExcludeHint = New DevExpress.XtraEditors.LabelControl()
        Me.txtExcludeRegex = New DevExpress.XtraEditors.MemoEdit()
        Me.pnlButtons = New DevExpress.XtraEditors.PanelControl()
        Me.flpButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.toolTipControllerDialog = New DevExpress.Utils.ToolTipController(Me.components)
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        Me.tblFormFields.SuspendLayout()
        CType(Me.txtUrl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblNameAndEnable.SuspendLayout()
        CType(Me.txtSiteName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkEnabled.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtExcludeRegex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlButtons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        Me.flpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolTipControllerDialog
        '
        Me.toolTipControllerDialog.AutoPopDelay = 12000
        Me.toolTipControllerDialog.InitialDelay = 250
        Me.toolTipControllerDialog.ReshowDelay = 100
        Me.toolTipControllerDialog.ShowBeak = True
        Me.toolTipControllerDialog.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip
        '
        'pnlHeader
        '
        Me.pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeader.Controls.Add(Me.lblDialogTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(16, 12, 16, 6)
        Me.pnlHeader.Size = New System.Drawing.Size(640, 44)
        Me.pnlHeader.TabIndex = 0
        '
        'lblDialogTitle
        '
        Me.lblDialogTitle.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblDialogTitle.Appearance.Options.UseFont = True
        Me.lblDialogTitle.AutoEllipsis = True
        Me.lblDialogTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblDialogTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDialogTitle.Name = "lblDialogTitle"
        Me.lblDialogTitle.Text = "監視対象サイトの登録・編集"
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlBody.Controls.Add(Me.tblFormFields)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 44)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Padding = New System.Windows.Forms.Padding(16, 8, 16, 10)
        Me.pnlBody.Size = New System.Drawing.Size(640, 382)
        Me.pnlBody.TabIndex = 1
        '
        'tblFormFields
        '
        Me.tblFormFields.ColumnCount = 1
        Me.tblFormFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblFormFields.Controls.Add(Me.lblUrl, 0, 0)
        Me.tblFormFields.Controls.Add(Me.txtUrl, 0, 1)
        Me.tblFormFields.Controls.Add(Me.tblNameAndEnable, 0, 2)
        Me.tblFormFields.Controls.Add(Me.lblMemo, 0, 3)
        Me.tblFormFields.Controls.Add(Me.txtMemo, 0, 4)
        Me.tblFormFields.Controls.Add(Me.lblExcludeRegex, 0, 5)
        Me.tblFormFields.Controls.Add(Me.lblExcludeHint, 0, 6)
        Me.tblFormFields.Controls.Add(Me.txtExcludeRegex, 0, 7)
        Me.tblFormFields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblFormFields.Name = "tblFormFields"
        Me.tblFormFields.RowCount = 8
        Me.tblFormFields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblFormFields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblFormFields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblFormFields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblFormFields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblFormFields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblFormFields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblFormFields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblFormFields.TabIndex = 0
        '
        'lblUrl
        '
        Me.lblUrl.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblUrl.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblUrl.Appearance.Options.UseFont = True
        Me.lblUrl.Appearance.Options.UseForeColor = True
        Me.lblUrl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblUrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblUrl.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.lblUrl.Name = "lblUrl"
        Me.lblUrl.Text = "監視対象URL（必須）："
        '
        'txtUrl
        '
        Me.txtUrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtUrl.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.txtUrl.Name = "txtUrl"
        Me.txtUrl.Properties.NullValuePrompt = "https://example.com/"
        Me.txtUrl.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtUrl.TabIndex = 0
        '
        'tblNameAndEnable
        '
        Me.tblNameAndEnable.AutoSize = True
        Me.tblNameAndEnable.ColumnCount = 2
        Me.tblNameAndEnable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 58.0!))
        Me.tblNameAndEnable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 42.0!))
        Me.tblNameAndEnable.Controls.Add(Me.lblSiteName, 0, 0)
        Me.tblNameAndEnable.Controls.Add(Me.txtSiteName, 0, 1)
        Me.tblNameAndEnable.Controls.Add(Me.chkEnabled, 1, 1)
        Me.tblNameAndEnable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblNameAndEnable.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.tblNameAndEnable.Name = "tblNameAndEnable"
        Me.tblNameAndEnable.RowCount = 2
        Me.tblNameAndEnable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNameAndEnable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNameAndEnable.SetColumnSpan(Me.lblSiteName, 2)
        Me.tblNameAndEnable.TabIndex = 1
        '
        'lblSiteName
        '
        Me.lblSiteName.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSiteName.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblSiteName.Appearance.Options.UseFont = True
        Me.lblSiteName.Appearance.Options.UseForeColor = True
        Me.lblSiteName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblSiteName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSiteName.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.lblSiteName.Name = "lblSiteName"
        Me.lblSiteName.Text = "サイト名（省略時はホスト名を自動設定）："
        '
        'txtSiteName
        '
        Me.txtSiteName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSiteName.Margin = New System.Windows.Forms.Padding(0, 0, 12, 0)
        Me.txtSiteName.Name = "txtSiteName"
        Me.txtSiteName.Properties.NullValuePrompt = "例：自社コーポレートサイト"
        Me.txtSiteName.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtSiteName.TabIndex = 0
        '
        'chkEnabled
        '
        Me.chkEnabled.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkEnabled.EditValue = True
        Me.chkEnabled.Margin = New System.Windows.Forms.Padding(0)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Properties.Caption = "定期・一括監視を有効にする"
        Me.chkEnabled.TabIndex = 1
        '
        'lblMemo
        '
        Me.lblMemo.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblMemo.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblMemo.Appearance.Options.UseFont = True
        Me.lblMemo.Appearance.Options.UseForeColor = True
        Me.lblMemo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMemo.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.lblMemo.Name = "lblMemo"
        Me.lblMemo.Text = "管理メモ（任意）："
        '
        'txtMemo
        '
        Me.txtMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMemo.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.Properties.NullValuePrompt = "例：エックスサーバー契約 / SSL自動更新対象"
        Me.txtMemo.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtMemo.TabIndex = 2
        '
        'lblExcludeRegex
        '
        Me.lblExcludeRegex.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblExcludeRegex.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblExcludeRegex.Appearance.Options.UseFont = True
        Me.lblExcludeRegex.Appearance.Options.UseForeColor = True
        Me.lblExcludeRegex.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblExcludeRegex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblExcludeRegex.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.lblExcludeRegex.Name = "lblExcludeRegex"
        Me.lblExcludeRegex.Text = "改ざん検知から除外する文字列パターン（任意・1行1パターン / 正規表現可）："
        '
        'lblExcludeHint
        '
        Me.lblExcludeHint.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.lblExcludeHint.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblExcludeHint.Appearance.Options.UseFont = True
        Me.lblExcludeHint.Appearance.Options.UseForeColor = True
        Me.lblExcludeHint.Appearance.Options.UseTextOptions = True
        Me.lblExcludeHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.lblExcludeHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblExcludeHint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblExcludeHint.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.lblExcludeHint.Name = "lblExcludeHint"
        Me.lblExcludeHint.Text = "※現在時刻やアクセスカウンタ、更新日時など、アクセスごとに毎回変化する部分がある場合のみ指定してください（先頭 # でメモ行）。"
        '
        'txtExcludeRegex
        '
        Me.txtExcludeRegex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtExcludeRegex.Margin = New System.Windows.Forms.Padding(0)
        Me.txtExcludeRegex.Name = "txtExcludeRegex"
        Me.txtExcludeRegex.Properties.NullValuePrompt = "例：現在時刻：\d{2}:\d{2}"
        Me.txtExcludeRegex.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtExcludeRegex.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtExcludeRegex.TabIndex = 3
        '
        'pnlButtons
        '
        Me.pnlButtons.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlButtons.Controls.Add(Me.flpButtons)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 426)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Padding = New System.Windows.Forms.Padding(12, 8, 16, 12)
        Me.pnlButtons.Size = New System.Drawing.Size(640, 56)
        Me.pnlButtons.TabIndex = 2
        '
        'flpButtons
        '
        Me.flpButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpButtons.Name = "flpButtons"
        Me.flpButtons.WrapContents = False
        Me.flpButtons.Controls.Add(Me.btnCancel)
        Me.flpButtons.Controls.Add(Me.btnOk)
        '
        'btnOk
        '
        Me.btnOk.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.btnOk.Appearance.Options.UseFont = True
        Me.btnOk.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(120, 34)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "保存する"
        Me.btnOk.ToolTipController = Me.toolTipControllerDialog
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(8, 2, 0, 2)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(108, 34)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.ToolTipController = Me.toolTipControllerDialog
        '
        'SiteEditDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(640, 482)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(580, 440)
        Me.Name = "SiteEditDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "監視対象サイトの登録・編集"
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        Me.tblFormFields.ResumeLayout(False)
        CType(Me.txtUrl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblNameAndEnable.ResumeLayout(False)
        CType(Me.txtSiteName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtExcludeRegex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlButtons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.flpButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblDialogTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblFormFields As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblUrl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtUrl As DevExpress.XtraEditors.TextEdit
    Friend WithEvents tblNameAndEnable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblSiteName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtSiteName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents chkEnabled As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents lblMemo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtMemo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblExcludeRegex As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblExcludeHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtExcludeRegex As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents pnlButtons As DevExpress.XtraEditors.PanelControl
    Friend WithEvents flpButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents toolTipControllerDialog As DevExpress.Utils.ToolTipController

End Class
