<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutDialog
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
        Me.lblAppFormalName = New DevExpress.XtraEditors.LabelControl()
        Me.pnlBody = New DevExpress.XtraEditors.PanelControl()
        Me.pnlCard = New DevExpress.XtraEditors.PanelControl()
        Me.tblInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.lblVersion = New DevExpress.XtraEditors.LabelControl()
        Me.lblDescription = New DevExpress.XtraEditors.LabelControl()
        Me.lblProvider = New DevExpress.XtraEditors.LabelControl()
        Me.lnkLatestVersion = New System.Windows.Forms.LinkLabel()
        Me.lnkOfficialSite = New System.Windows.Forms.LinkLabel()
        Me.lblCopyright = New DevExpress.XtraEditors.LabelControl()
        Me.pnlFooter = New DevExpress.XtraEditors.PanelControl()
        Me.flpButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        CType(Me.pnlCard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCard.SuspendLayout()
        Me.tblInfo.SuspendLayout()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.flpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeader.Controls.Add(Me.lblAppFormalName)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(16, 12, 16, 6)
        Me.pnlHeader.Size = New System.Drawing.Size(540, 56)
        Me.pnlHeader.TabIndex = 0
        '
        'lblAppFormalName
        '
        Me.lblAppFormalName.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.lblAppFormalName.Appearance.Options.UseFont = True
        Me.lblAppFormalName.Appearance.Options.UseTextOptions = True
        Me.lblAppFormalName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAppFormalName.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.lblAppFormalName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblAppFormalName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAppFormalName.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.lblAppFormalName.ImageOptions.SvgImageSize = New System.Drawing.Size(28, 28)
        Me.lblAppFormalName.Name = "lblAppFormalName"
        Me.lblAppFormalName.Text = "自社サイト死活・SSL・改ざん監視モニター by WELDALIA"
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlBody.Controls.Add(Me.pnlCard)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 56)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Padding = New System.Windows.Forms.Padding(16, 8, 16, 10)
        Me.pnlBody.Size = New System.Drawing.Size(540, 230)
        Me.pnlBody.TabIndex = 1
        '
        'pnlCard
        '
        Me.pnlCard.Controls.Add(Me.tblInfo)
        Me.pnlCard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCard.Name = "pnlCard"
        Me.pnlCard.Padding = New System.Windows.Forms.Padding(16, 14, 16, 12)
        Me.pnlCard.TabIndex = 0
        '
        'tblInfo
        '
        Me.tblInfo.BackColor = System.Drawing.Color.Transparent
        Me.tblInfo.ColumnCount = 1
        Me.tblInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblInfo.Controls.Add(Me.lblVersion, 0, 0)
        Me.tblInfo.Controls.Add(Me.lblDescription, 0, 1)
        Me.tblInfo.Controls.Add(Me.lblProvider, 0, 2)
        Me.tblInfo.Controls.Add(Me.lnkLatestVersion, 0, 3)
        Me.tblInfo.Controls.Add(Me.lnkOfficialSite, 0, 4)
        Me.tblInfo.Controls.Add(Me.lblCopyright, 0, 5)
        Me.tblInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblInfo.Name = "tblInfo"
        Me.tblInfo.RowCount = 6
        Me.tblInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'lblVersion
        '
        Me.lblVersion.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.lblVersion.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblVersion.Appearance.Options.UseFont = True
        Me.lblVersion.Appearance.Options.UseForeColor = True
        Me.lblVersion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblVersion.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Text = "バージョン 1.0.0"
        '
        'lblDescription
        '
        Me.lblDescription.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lblDescription.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.lblDescription.Appearance.Options.UseFont = True
        Me.lblDescription.Appearance.Options.UseForeColor = True
        Me.lblDescription.Appearance.Options.UseTextOptions = True
        Me.lblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDescription.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Text = "自社サイトのHTTP死活・応答速度・SSL証明書有効期限・HTML改ざんを一括監視するWindows向けツールです。"
        '
        'lblProvider
        '
        Me.lblProvider.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lblProvider.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.lblProvider.Appearance.Options.UseFont = True
        Me.lblProvider.Appearance.Options.UseForeColor = True
        Me.lblProvider.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblProvider.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProvider.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.lblProvider.Name = "lblProvider"
        Me.lblProvider.Text = "提供：HP作成ソフト WELDALIA"
        '
        'lnkLatestVersion
        '
        Me.lnkLatestVersion.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(78, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.lnkLatestVersion.AutoSize = True
        Me.lnkLatestVersion.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lnkLatestVersion.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.lnkLatestVersion.LinkColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(91, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.lnkLatestVersion.Margin = New System.Windows.Forms.Padding(0, 2, 0, 4)
        Me.lnkLatestVersion.Name = "lnkLatestVersion"
        Me.lnkLatestVersion.TabStop = True
        Me.lnkLatestVersion.Text = "最新版を確認：https://weldalia-web.example/freesoft/"
        Me.lnkLatestVersion.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(91, Byte), Integer), CType(CType(158, Byte), Integer))
        '
        'lnkOfficialSite
        '
        Me.lnkOfficialSite.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(78, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.lnkOfficialSite.AutoSize = True
        Me.lnkOfficialSite.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lnkOfficialSite.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.lnkOfficialSite.LinkColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(91, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.lnkOfficialSite.Margin = New System.Windows.Forms.Padding(0, 2, 0, 10)
        Me.lnkOfficialSite.Name = "lnkOfficialSite"
        Me.lnkOfficialSite.TabStop = True
        Me.lnkOfficialSite.Text = "WELDALIA公式サイト：https://weldalia-web.example/"
        Me.lnkOfficialSite.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(91, Byte), Integer), CType(CType(158, Byte), Integer))
        '
        'lblCopyright
        '
        Me.lblCopyright.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.lblCopyright.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblCopyright.Appearance.Options.UseFont = True
        Me.lblCopyright.Appearance.Options.UseForeColor = True
        Me.lblCopyright.Appearance.Options.UseTextOptions = True
        Me.lblCopyright.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.lblCopyright.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblCopyright.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Text = "Copyright © WELDALIA"
        '
        'pnlFooter
        '
        Me.pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlFooter.Controls.Add(Me.flpButtons)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(0, 286)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Padding = New System.Windows.Forms.Padding(12, 6, 16, 12)
        Me.pnlFooter.Size = New System.Drawing.Size(540, 54)
        Me.pnlFooter.TabIndex = 2
        '
        'flpButtons
        '
        Me.flpButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpButtons.Name = "flpButtons"
        Me.flpButtons.WrapContents = False
        Me.flpButtons.Controls.Add(Me.btnClose)
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnClose.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(108, 32)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "閉じる"
        '
        'AboutDialog
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(540, 340)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.pnlHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "バージョン情報 - 自社サイト死活・SSL・改ざん監視モニター by WELDALIA"
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        CType(Me.pnlCard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCard.ResumeLayout(False)
        Me.tblInfo.ResumeLayout(False)
        Me.tblInfo.PerformLayout()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.flpButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblAppFormalName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pnlCard As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblVersion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblProvider As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lnkLatestVersion As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkOfficialSite As System.Windows.Forms.LinkLabel
    Friend WithEvents lblCopyright As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents flpButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton
End Class
