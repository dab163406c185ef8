<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SettingsDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlHeader = New DevExpress.XtraEditors.PanelControl()
        Me.lblDialogTitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblDialogSubtitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlBody = New DevExpress.XtraEditors.PanelControl()
        Me.tblGroups = New System.Windows.Forms.TableLayoutPanel()
        Me.grpSchedule = New DevExpress.XtraEditors.GroupControl()
        Me.tblSchedule = New System.Windows.Forms.TableLayoutPanel()
        Me.chkScheduleEnabled = New DevExpress.XtraEditors.CheckEdit()
        Me.lblScheduleInterval = New DevExpress.XtraEditors.LabelControl()
        Me.cmbScheduleInterval = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.grpCheckOptions = New DevExpress.XtraEditors.GroupControl()
        Me.tblCheckOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSslWarningDays = New DevExpress.XtraEditors.LabelControl()
        Me.spnSslWarningDays = New DevExpress.XtraEditors.SpinEdit()
        Me.lblTimeoutSec = New DevExpress.XtraEditors.LabelControl()
        Me.spnTimeoutSec = New DevExpress.XtraEditors.SpinEdit()
        Me.lblConcurrency = New DevExpress.XtraEditors.LabelControl()
        Me.spnConcurrency = New DevExpress.XtraEditors.SpinEdit()
        Me.chkIgnoreDynamicTokens = New DevExpress.XtraEditors.CheckEdit()
        Me.grpTrayOptions = New DevExpress.XtraEditors.GroupControl()
        Me.tblTrayOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.chkMinimizeToTray = New DevExpress.XtraEditors.CheckEdit()
        Me.chkCloseToTray = New DevExpress.XtraEditors.CheckEdit()
        Me.chkNotifyOnAlertOnly = New DevExpress.XtraEditors.CheckEdit()
        Me.lblTrayExitHint = New DevExpress.XtraEditors.LabelControl()
        Me.pnlButtons = New DevExpress.XtraEditors.PanelControl()
        Me.tblButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnResetDefaults = New DevExpress.XtraEditors.SimpleButton()
        Me.flpButtonsRight = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.toolTipControllerDialog = New DevExpress.Utils.ToolTipController(Me.components)
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        Me.tblGroups.SuspendLayout()
        CType(Me.grpSchedule, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSchedule.SuspendLayout()
        Me.tblSchedule.SuspendLayout()
        CType(Me.chkScheduleEnabled.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbScheduleInterval.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpCheckOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCheckOptions.SuspendLayout()
        Me.tblCheckOptions.SuspendLayout()
        CType(Me.spnSslWarningDays.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnTimeoutSec.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnConcurrency.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIgnoreDynamicTokens.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpTrayOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTrayOptions.SuspendLayout()
        Me.tblTrayOptions.SuspendLayout()
        CType(Me.chkMinimizeToTray.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCloseToTray.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkNotifyOnAlertOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlButtons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        Me.tblButtons.SuspendLayout()
        Me.flpButtonsRight.SuspendLayout()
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
        Me.pnlHeader.Controls.Add(Me.lblDialogSubtitle)
        Me.pnlHeader.Controls.Add(Me.lblDialogTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(16, 12, 16, 6)
        Me.pnlHeader.Size = New System.Drawing.Size(560, 56)
        Me.pnlHeader.TabIndex = 0
        '
        'lblDialogTitle
        '
        Me.lblDialogTitle.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblDialogTitle.Appearance.Options.UseFont = True
        Me.lblDialogTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblDialogTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDialogTitle.Name = "lblDialogTitle"
        Me.lblDialogTitle.Text = "詳細設定"
        '
        'lblDialogSubtitle
        '
        Me.lblDialogSubtitle.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.lblDialogSubtitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblDialogSubtitle.Appearance.Options.UseFont = True
        Me.lblDialogSubtitle.Appearance.Options.UseForeColor = True
        Me.lblDialogSubtitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblDialogSubtitle.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblDialogSubtitle.Name = "lblDialogSubtitle"
        Me.lblDialogSubtitle.Text = "自動定期巡回タイマー・チェック検知条件・タスクトレイ常駐と通知の設定"
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlBody.Controls.Add(Me.tblGroups)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 56)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Padding = New System.Windows.Forms.Padding(14, 8, 14, 10)
        Me.pnlBody.Size = New System.Drawing.Size(560, 448)
        Me.pnlBody.TabIndex = 1
        '
        'tblGroups
        '
        Me.tblGroups.ColumnCount = 1
        Me.tblGroups.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblGroups.Controls.Add(Me.grpSchedule, 0, 0)
        Me.tblGroups.Controls.Add(Me.grpCheckOptions, 0, 1)
        Me.tblGroups.Controls.Add(Me.grpTrayOptions, 0, 2)
        Me.tblGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblGroups.Name = "tblGroups"
        Me.tblGroups.RowCount = 3
        Me.tblGroups.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGroups.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGroups.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGroups.TabIndex = 0
        '
        'grpSchedule
        '
        Me.grpSchedule.AppearanceCaption.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpSchedule.AppearanceCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.grpSchedule.AppearanceCaption.Options.UseFont = True
        Me.grpSchedule.AppearanceCaption.Options.UseForeColor = True
        Me.grpSchedule.Controls.Add(Me.tblSchedule)
        Me.grpSchedule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSchedule.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.grpSchedule.Name = "grpSchedule"
        Me.grpSchedule.Padding = New System.Windows.Forms.Padding(12, 8, 12, 10)
        Me.grpSchedule.Size = New System.Drawing.Size(532, 102)
        Me.grpSchedule.TabIndex = 0
        Me.grpSchedule.Text = "自動定期巡回タイマー"
        '
        'tblSchedule
        '
        Me.tblSchedule.ColumnCount = 2
        Me.tblSchedule.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 58.0!))
        Me.tblSchedule.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 42.0!))
        Me.tblSchedule.Controls.Add(Me.chkScheduleEnabled, 0, 0)
        Me.tblSchedule.Controls.Add(Me.lblScheduleInterval, 0, 1)
        Me.tblSchedule.Controls.Add(Me.cmbScheduleInterval, 1, 1)
        Me.tblSchedule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblSchedule.Name = "tblSchedule"
        Me.tblSchedule.RowCount = 2
        Me.tblSchedule.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblSchedule.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'chkScheduleEnabled
        '
        Me.tblSchedule.SetColumnSpan(Me.chkScheduleEnabled, 2)
        Me.chkScheduleEnabled.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkScheduleEnabled.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.chkScheduleEnabled.Name = "chkScheduleEnabled"
        Me.chkScheduleEnabled.Properties.Caption = "自動定期巡回を有効にする"
        Me.chkScheduleEnabled.TabIndex = 0
        '
        'lblScheduleInterval
        '
        Me.lblScheduleInterval.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblScheduleInterval.Margin = New System.Windows.Forms.Padding(2, 0, 8, 0)
        Me.lblScheduleInterval.Name = "lblScheduleInterval"
        Me.lblScheduleInterval.Text = "定期巡回の実行間隔："
        '
        'cmbScheduleInterval
        '
        Me.cmbScheduleInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbScheduleInterval.EditValue = "1時間ごと"
        Me.cmbScheduleInterval.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbScheduleInterval.Name = "cmbScheduleInterval"
        Me.cmbScheduleInterval.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbScheduleInterval.Properties.Items.AddRange(New Object() {"1時間ごと", "6時間ごと", "24時間ごと"})
        Me.cmbScheduleInterval.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cmbScheduleInterval.TabIndex = 1
        '
        'grpCheckOptions
        '
        Me.grpCheckOptions.AppearanceCaption.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpCheckOptions.AppearanceCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.grpCheckOptions.AppearanceCaption.Options.UseFont = True
        Me.grpCheckOptions.AppearanceCaption.Options.UseForeColor = True
        Me.grpCheckOptions.Controls.Add(Me.tblCheckOptions)
        Me.grpCheckOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpCheckOptions.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.grpCheckOptions.Name = "grpCheckOptions"
        Me.grpCheckOptions.Padding = New System.Windows.Forms.Padding(12, 8, 12, 10)
        Me.grpCheckOptions.Size = New System.Drawing.Size(532, 166)
        Me.grpCheckOptions.TabIndex = 1
        Me.grpCheckOptions.Text = "チェック・検知条件設定"
        '
        'tblCheckOptions
        '
        Me.tblCheckOptions.ColumnCount = 2
        Me.tblCheckOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 58.0!))
        Me.tblCheckOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 42.0!))
        Me.tblCheckOptions.Controls.Add(Me.lblSslWarningDays, 0, 0)
        Me.tblCheckOptions.Controls.Add(Me.spnSslWarningDays, 1, 0)
        Me.tblCheckOptions.Controls.Add(Me.lblTimeoutSec, 0, 1)
        Me.tblCheckOptions.Controls.Add(Me.spnTimeoutSec, 1, 1)
        Me.tblCheckOptions.Controls.Add(Me.lblConcurrency, 0, 2)
        Me.tblCheckOptions.Controls.Add(Me.spnConcurrency, 1, 2)
        Me.tblCheckOptions.Controls.Add(Me.chkIgnoreDynamicTokens, 0, 3)
        Me.tblCheckOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblCheckOptions.Name = "tblCheckOptions"
        Me.tblCheckOptions.RowCount = 4
        Me.tblCheckOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblCheckOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblCheckOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblCheckOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblCheckOptions.SetColumnSpan(Me.chkIgnoreDynamicTokens, 2)
        '
        'lblSslWarningDays
        '
        Me.lblSslWarningDays.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSslWarningDays.Margin = New System.Windows.Forms.Padding(2, 0, 8, 6)
        Me.lblSslWarningDays.Name = "lblSslWarningDays"
        Me.lblSslWarningDays.Text = "SSL有効期限の事前警告（残り日数以下）："
        '
        'spnSslWarningDays
        '
        Me.spnSslWarningDays.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spnSslWarningDays.EditValue = New Decimal(New Integer() {30, 0, 0, 0})
        Me.spnSslWarningDays.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.spnSslWarningDays.Name = "spnSslWarningDays"
        Me.spnSslWarningDays.Properties.IsFloatValue = False
        Me.spnSslWarningDays.Properties.MaxValue = New Decimal(New Integer() {365, 0, 0, 0})
        Me.spnSslWarningDays.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnSslWarningDays.TabIndex = 0
        '
        'lblTimeoutSec
        '
        Me.lblTimeoutSec.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTimeoutSec.Margin = New System.Windows.Forms.Padding(2, 0, 8, 6)
        Me.lblTimeoutSec.Name = "lblTimeoutSec"
        Me.lblTimeoutSec.Text = "応答待ちタイムアウト（秒）："
        '
        'spnTimeoutSec
        '
        Me.spnTimeoutSec.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spnTimeoutSec.EditValue = New Decimal(New Integer() {15, 0, 0, 0})
        Me.spnTimeoutSec.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.spnTimeoutSec.Name = "spnTimeoutSec"
        Me.spnTimeoutSec.Properties.IsFloatValue = False
        Me.spnTimeoutSec.Properties.MaxValue = New Decimal(New Integer() {120, 0, 0, 0})
        Me.spnTimeoutSec.Properties.MinValue = New Decimal(New Integer() {3, 0, 0, 0})
        Me.spnTimeoutSec.TabIndex = 1
        '
        'lblConcurrency
        '
        Me.lblConcurrency.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblConcurrency.Margin = New System.Windows.Forms.Padding(2, 0, 8, 6)
        Me.lblConcurrency.Name = "lblConcurrency"
        Me.lblConcurrency.Text = "同時にチェックするサイト数（1〜16件）："
        '
        'spnConcurrency
        '
        Me.spnConcurrency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spnConcurrency.EditValue = New Decimal(New Integer() {4, 0, 0, 0})
        Me.spnConcurrency.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.spnConcurrency.Name = "spnConcurrency"
        Me.spnConcurrency.Properties.IsFloatValue = False
        Me.spnConcurrency.Properties.MaxValue = New Decimal(New Integer() {16, 0, 0, 0})
        Me.spnConcurrency.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnConcurrency.TabIndex = 2
        '
        'chkIgnoreDynamicTokens
        '
        Me.chkIgnoreDynamicTokens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkIgnoreDynamicTokens.EditValue = True
        Me.chkIgnoreDynamicTokens.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.chkIgnoreDynamicTokens.Name = "chkIgnoreDynamicTokens"
        Me.chkIgnoreDynamicTokens.Properties.Caption = "セッションIDなど毎回変わる文字列を改ざん検知から自動除外する"
        Me.chkIgnoreDynamicTokens.TabIndex = 3
        '
        'grpTrayOptions
        '
        Me.grpTrayOptions.AppearanceCaption.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpTrayOptions.AppearanceCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.grpTrayOptions.AppearanceCaption.Options.UseFont = True
        Me.grpTrayOptions.AppearanceCaption.Options.UseForeColor = True
        Me.grpTrayOptions.Controls.Add(Me.tblTrayOptions)
        Me.grpTrayOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpTrayOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.grpTrayOptions.Name = "grpTrayOptions"
        Me.grpTrayOptions.Padding = New System.Windows.Forms.Padding(12, 8, 12, 10)
        Me.grpTrayOptions.Size = New System.Drawing.Size(532, 152)
        Me.grpTrayOptions.TabIndex = 2
        Me.grpTrayOptions.Text = "タスクトレイ常駐・通知設定"
        '
        'tblTrayOptions
        '
        Me.tblTrayOptions.ColumnCount = 1
        Me.tblTrayOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblTrayOptions.Controls.Add(Me.chkMinimizeToTray, 0, 0)
        Me.tblTrayOptions.Controls.Add(Me.chkCloseToTray, 0, 1)
        Me.tblTrayOptions.Controls.Add(Me.chkNotifyOnAlertOnly, 0, 2)
        Me.tblTrayOptions.Controls.Add(Me.lblTrayExitHint, 0, 3)
        Me.tblTrayOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblTrayOptions.Name = "tblTrayOptions"
        Me.tblTrayOptions.RowCount = 4
        Me.tblTrayOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrayOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrayOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrayOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'chkMinimizeToTray
        '
        Me.chkMinimizeToTray.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkMinimizeToTray.EditValue = True
        Me.chkMinimizeToTray.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.chkMinimizeToTray.Name = "chkMinimizeToTray"
        Me.chkMinimizeToTray.Properties.Caption = "最小化でタスクトレイへ格納する"
        Me.chkMinimizeToTray.TabIndex = 0
        '
        'chkCloseToTray
        '
        Me.chkCloseToTray.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkCloseToTray.EditValue = False
        Me.chkCloseToTray.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.chkCloseToTray.Name = "chkCloseToTray"
        Me.chkCloseToTray.Properties.Caption = "×ボタンでも終了せずタスクトレイに格納する"
        Me.chkCloseToTray.TabIndex = 1
        '
        'chkNotifyOnAlertOnly
        '
        Me.chkNotifyOnAlertOnly.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkNotifyOnAlertOnly.EditValue = True
        Me.chkNotifyOnAlertOnly.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.chkNotifyOnAlertOnly.Name = "chkNotifyOnAlertOnly"
        Me.chkNotifyOnAlertOnly.Properties.Caption = "異常・警告・改ざん検知時のみWindows通知する"
        Me.chkNotifyOnAlertOnly.TabIndex = 2
        '
        'lblTrayExitHint
        '
        Me.lblTrayExitHint.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.2!)
        Me.lblTrayExitHint.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblTrayExitHint.Appearance.Options.UseFont = True
        Me.lblTrayExitHint.Appearance.Options.UseForeColor = True
        Me.lblTrayExitHint.Appearance.Options.UseTextOptions = True
        Me.lblTrayExitHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblTrayExitHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblTrayExitHint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTrayExitHint.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.lblTrayExitHint.Name = "lblTrayExitHint"
        Me.lblTrayExitHint.Text = "※トレイ常駐中に完全終了したい場合は、タスクトレイのアイコンを右クリックして［終了］を選択してください。"
        '
        'pnlButtons
        '
        Me.pnlButtons.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlButtons.Controls.Add(Me.tblButtons)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 504)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Padding = New System.Windows.Forms.Padding(14, 8, 14, 12)
        Me.pnlButtons.Size = New System.Drawing.Size(560, 56)
        Me.pnlButtons.TabIndex = 2
        '
        'tblButtons
        '
        Me.tblButtons.ColumnCount = 2
        Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblButtons.Controls.Add(Me.btnResetDefaults, 0, 0)
        Me.tblButtons.Controls.Add(Me.flpButtonsRight, 1, 0)
        Me.tblButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblButtons.Name = "tblButtons"
        Me.tblButtons.RowCount = 1
        Me.tblButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'btnResetDefaults
        '
        Me.btnResetDefaults.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnResetDefaults.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.btnResetDefaults.Name = "btnResetDefaults"
        Me.btnResetDefaults.Size = New System.Drawing.Size(134, 34)
        Me.btnResetDefaults.TabIndex = 2
        Me.btnResetDefaults.Text = "既定値に戻す"
        Me.btnResetDefaults.ToolTipController = Me.toolTipControllerDialog
        '
        'flpButtonsRight
        '
        Me.flpButtonsRight.Controls.Add(Me.btnCancel)
        Me.flpButtonsRight.Controls.Add(Me.btnOk)
        Me.flpButtonsRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpButtonsRight.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpButtonsRight.Margin = New System.Windows.Forms.Padding(0)
        Me.flpButtonsRight.Name = "flpButtonsRight"
        Me.flpButtonsRight.WrapContents = False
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
        'SettingsDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.CancelButton = Me.btnCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(560, 560)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "詳細設定"
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        Me.tblGroups.ResumeLayout(False)
        CType(Me.grpSchedule, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSchedule.ResumeLayout(False)
        Me.tblSchedule.ResumeLayout(False)
        Me.tblSchedule.PerformLayout()
        CType(Me.chkScheduleEnabled.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbScheduleInterval.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpCheckOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCheckOptions.ResumeLayout(False)
        Me.tblCheckOptions.ResumeLayout(False)
        Me.tblCheckOptions.PerformLayout()
        CType(Me.spnSslWarningDays.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnTimeoutSec.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnConcurrency.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIgnoreDynamicTokens.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpTrayOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTrayOptions.ResumeLayout(False)
        Me.tblTrayOptions.ResumeLayout(False)
        CType(Me.chkMinimizeToTray.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCloseToTray.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkNotifyOnAlertOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlButtons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.tblButtons.ResumeLayout(False)
        Me.flpButtonsRight.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblDialogTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDialogSubtitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblGroups As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpSchedule As DevExpress.XtraEditors.GroupControl
    Friend WithEvents tblSchedule As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkScheduleEnabled As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents lblScheduleInterval As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbScheduleInterval As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents grpCheckOptions As DevExpress.XtraEditors.GroupControl
    Friend WithEvents tblCheckOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblSslWarningDays As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnSslWarningDays As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblTimeoutSec As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnTimeoutSec As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblConcurrency As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnConcurrency As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents chkIgnoreDynamicTokens As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents grpTrayOptions As DevExpress.XtraEditors.GroupControl
    Friend WithEvents tblTrayOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkMinimizeToTray As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkCloseToTray As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkNotifyOnAlertOnly As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents lblTrayExitHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlButtons As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnResetDefaults As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents flpButtonsRight As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents toolTipControllerDialog As DevExpress.Utils.ToolTipController
End Class
