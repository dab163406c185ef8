<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SiteDetailDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlHeader = New DevExpress.XtraEditors.PanelControl()
        Me.tblHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSiteTitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblLastChecked = New DevExpress.XtraEditors.LabelControl()
        Me.lnkSiteUrl = New System.Windows.Forms.LinkLabel()
        Me.pnlBody = New DevExpress.XtraEditors.PanelControl()
        Me.tblDetailColumns = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlSslDetailBox = New DevExpress.XtraEditors.PanelControl()
        Me.lblSslDetailCaption = New DevExpress.XtraEditors.LabelControl()
        Me.txtSslDetail = New DevExpress.XtraEditors.MemoEdit()
        Me.pnlTamperDetailBox = New DevExpress.XtraEditors.PanelControl()
        Me.lblTamperDetailCaption = New DevExpress.XtraEditors.LabelControl()
        Me.txtTamperDetail = New DevExpress.XtraEditors.MemoEdit()
        Me.pnlButtons = New DevExpress.XtraEditors.PanelControl()
        Me.flpButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.btnApprove = New DevExpress.XtraEditors.SimpleButton()
        Me.toolTipControllerDialog = New DevExpress.Utils.ToolTipController(Me.components)
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        Me.tblHeader.SuspendLayout()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        Me.tblDetailColumns.SuspendLayout()
        CType(Me.pnlSslDetailBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSslDetailBox.SuspendLayout()
        CType(Me.txtSslDetail.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlTamperDetailBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTamperDetailBox.SuspendLayout()
        CType(Me.txtTamperDetail.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.pnlHeader.Controls.Add(Me.tblHeader)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(16, 10, 16, 6)
        Me.pnlHeader.Size = New System.Drawing.Size(860, 60)
        Me.pnlHeader.TabIndex = 0
        '
        'tblHeader
        '
        Me.tblHeader.ColumnCount = 2
        Me.tblHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblHeader.Controls.Add(Me.lblSiteTitle, 0, 0)
        Me.tblHeader.Controls.Add(Me.lblLastChecked, 1, 0)
        Me.tblHeader.Controls.Add(Me.lnkSiteUrl, 0, 1)
        Me.tblHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblHeader.Name = "tblHeader"
        Me.tblHeader.RowCount = 2
        Me.tblHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblHeader.SetColumnSpan(Me.lnkSiteUrl, 2)
        '
        'lblSiteTitle
        '
        Me.lblSiteTitle.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblSiteTitle.Appearance.Options.UseFont = True
        Me.lblSiteTitle.AutoEllipsis = True
        Me.lblSiteTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblSiteTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSiteTitle.Margin = New System.Windows.Forms.Padding(0, 0, 12, 2)
        Me.lblSiteTitle.Name = "lblSiteTitle"
        Me.lblSiteTitle.Text = "選択サイトの詳細"
        '
        'lblLastChecked
        '
        Me.lblLastChecked.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblLastChecked.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.lblLastChecked.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblLastChecked.Appearance.Options.UseFont = True
        Me.lblLastChecked.Appearance.Options.UseForeColor = True
        Me.lblLastChecked.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.lblLastChecked.Name = "lblLastChecked"
        Me.lblLastChecked.Text = "最終チェック：未実施"
        '
        'lnkSiteUrl
        '
        Me.lnkSiteUrl.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(78, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.lnkSiteUrl.AutoEllipsis = True
        Me.lnkSiteUrl.AutoSize = False
        Me.lnkSiteUrl.BackColor = System.Drawing.Color.Transparent
        Me.lnkSiteUrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkSiteUrl.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.lnkSiteUrl.Height = 20
        Me.lnkSiteUrl.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.lnkSiteUrl.LinkColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(91, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.lnkSiteUrl.Margin = New System.Windows.Forms.Padding(0)
        Me.lnkSiteUrl.Name = "lnkSiteUrl"
        Me.lnkSiteUrl.Text = ""
        Me.lnkSiteUrl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lnkSiteUrl.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(91, Byte), Integer), CType(CType(158, Byte), Integer))
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlBody.Controls.Add(Me.tblDetailColumns)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 60)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Padding = New System.Windows.Forms.Padding(12, 8, 12, 8)
        Me.pnlBody.Size = New System.Drawing.Size(860, 444)
        Me.pnlBody.TabIndex = 1
        '
        'tblDetailColumns
        '
        Me.tblDetailColumns.ColumnCount = 2
        Me.tblDetailColumns.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 46.0!))
        Me.tblDetailColumns.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 54.0!))
        Me.tblDetailColumns.Controls.Add(Me.pnlSslDetailBox, 0, 0)
        Me.tblDetailColumns.Controls.Add(Me.pnlTamperDetailBox, 1, 0)
        Me.tblDetailColumns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblDetailColumns.Name = "tblDetailColumns"
        Me.tblDetailColumns.RowCount = 1
        Me.tblDetailColumns.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblDetailColumns.TabIndex = 0
        '
        'pnlSslDetailBox
        '
        Me.pnlSslDetailBox.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlSslDetailBox.Controls.Add(Me.txtSslDetail)
        Me.pnlSslDetailBox.Controls.Add(Me.lblSslDetailCaption)
        Me.pnlSslDetailBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSslDetailBox.Margin = New System.Windows.Forms.Padding(0, 0, 8, 0)
        Me.pnlSslDetailBox.Name = "pnlSslDetailBox"
        Me.pnlSslDetailBox.TabIndex = 0
        '
        'lblSslDetailCaption
        '
        Me.lblSslDetailCaption.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSslDetailCaption.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblSslDetailCaption.Appearance.Options.UseFont = True
        Me.lblSslDetailCaption.Appearance.Options.UseForeColor = True
        Me.lblSslDetailCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblSslDetailCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSslDetailCaption.Name = "lblSslDetailCaption"
        Me.lblSslDetailCaption.Padding = New System.Windows.Forms.Padding(2, 0, 0, 5)
        Me.lblSslDetailCaption.Text = "■ 稼働状況・SSL証明書の詳細"
        '
        'txtSslDetail
        '
        Me.txtSslDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSslDetail.Name = "txtSslDetail"
        Me.txtSslDetail.Properties.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.txtSslDetail.Properties.Appearance.Options.UseFont = True
        Me.txtSslDetail.Properties.ReadOnly = True
        Me.txtSslDetail.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSslDetail.TabIndex = 1
        '
        'pnlTamperDetailBox
        '
        Me.pnlTamperDetailBox.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlTamperDetailBox.Controls.Add(Me.txtTamperDetail)
        Me.pnlTamperDetailBox.Controls.Add(Me.lblTamperDetailCaption)
        Me.pnlTamperDetailBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTamperDetailBox.Margin = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.pnlTamperDetailBox.Name = "pnlTamperDetailBox"
        Me.pnlTamperDetailBox.TabIndex = 1
        '
        'lblTamperDetailCaption
        '
        Me.lblTamperDetailCaption.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblTamperDetailCaption.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblTamperDetailCaption.Appearance.Options.UseFont = True
        Me.lblTamperDetailCaption.Appearance.Options.UseForeColor = True
        Me.lblTamperDetailCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblTamperDetailCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTamperDetailCaption.Name = "lblTamperDetailCaption"
        Me.lblTamperDetailCaption.Padding = New System.Windows.Forms.Padding(2, 0, 0, 5)
        Me.lblTamperDetailCaption.Text = "■ 改ざん検知・外部スクリプトの比較詳細"
        '
        'txtTamperDetail
        '
        Me.txtTamperDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtTamperDetail.Name = "txtTamperDetail"
        Me.txtTamperDetail.Properties.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.txtTamperDetail.Properties.Appearance.Options.UseFont = True
        Me.txtTamperDetail.Properties.ReadOnly = True
        Me.txtTamperDetail.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTamperDetail.TabIndex = 1
        '
        'pnlButtons
        '
        Me.pnlButtons.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlButtons.Controls.Add(Me.flpButtons)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 504)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Padding = New System.Windows.Forms.Padding(12, 8, 14, 12)
        Me.pnlButtons.Size = New System.Drawing.Size(860, 56)
        Me.pnlButtons.TabIndex = 2
        '
        'flpButtons
        '
        Me.flpButtons.Controls.Add(Me.btnClose)
        Me.flpButtons.Controls.Add(Me.btnApprove)
        Me.flpButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpButtons.Name = "flpButtons"
        Me.flpButtons.WrapContents = False
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Margin = New System.Windows.Forms.Padding(8, 2, 0, 2)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(108, 34)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "閉じる"
        Me.btnClose.ToolTipController = Me.toolTipControllerDialog
        '
        'btnApprove
        '
        Me.btnApprove.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnApprove.Appearance.Options.UseFont = True
        Me.btnApprove.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.btnApprove.Name = "btnApprove"
        Me.btnApprove.Size = New System.Drawing.Size(244, 34)
        Me.btnApprove.TabIndex = 0
        Me.btnApprove.Text = "現在の状態を正常として承認"
        Me.btnApprove.ToolTipController = Me.toolTipControllerDialog
        '
        'SiteDetailDialog
        '
        Me.CancelButton = Me.btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(860, 560)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.MaximizeBox = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(720, 440)
        Me.Name = "SiteDetailDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "死活・SSL・改ざん詳細"
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        Me.tblHeader.ResumeLayout(False)
        Me.tblHeader.PerformLayout()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        Me.tblDetailColumns.ResumeLayout(False)
        CType(Me.pnlSslDetailBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSslDetailBox.ResumeLayout(False)
        CType(Me.txtSslDetail.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlTamperDetailBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTamperDetailBox.ResumeLayout(False)
        CType(Me.txtTamperDetail.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlButtons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.flpButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblHeader As TableLayoutPanel
    Friend WithEvents lblSiteTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblLastChecked As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lnkSiteUrl As LinkLabel
    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblDetailColumns As TableLayoutPanel
    Friend WithEvents pnlSslDetailBox As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblSslDetailCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtSslDetail As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents pnlTamperDetailBox As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblTamperDetailCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtTamperDetail As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents pnlButtons As DevExpress.XtraEditors.PanelControl
    Friend WithEvents flpButtons As FlowLayoutPanel
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnApprove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents toolTipControllerDialog As DevExpress.Utils.ToolTipController
End Class
