Partial Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container()
        Me.ribbonControlMain = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.ribbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.rpHome = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgMonitor = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgSiteManage = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgOperation = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgHelp = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.repoProgressCheck = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
        Me.bbiCheckAll = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCheckSelected = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCancelCheck = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiAddSite = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiEditSite = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiDeleteSite = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiImportCsv = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExportReportCsv = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiApproveSelected = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHideToTray = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenManual = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCheckLatest = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenDalrilinOfficial = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiShowSiteDetail = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiResetBaseline = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiToggleSiteEnabled = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenInBrowser = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.beiStatusProgress = New DevExpress.XtraBars.BarEditItem()
        Me.bsiStatusMessage = New DevExpress.XtraBars.BarStaticItem()
        Me.bbiDalrilinCredit = New DevExpress.XtraBars.BarButtonItem()
        Me.popupSitesMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.barManagerHistory = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barHistoryToolbar = New DevExpress.XtraBars.Bar()
        Me.dockHistoryToolbar = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.repoHistoryFilter = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.beiHistoryFilter = New DevExpress.XtraBars.BarEditItem()
        Me.bbiExportHistoryCsv = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiClearHistory = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHistFocusSite = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHistOpenUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHistCopyUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHistCopyRow = New DevExpress.XtraBars.BarButtonItem()
        Me.popupHistoryMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.pnlDashboardHost = New DevExpress.XtraEditors.PanelControl()
        Me.pnlDashboardCard = New DevExpress.XtraEditors.PanelControl()
        Me.tblDashboard = New System.Windows.Forms.TableLayoutPanel()
        Me.tblMonitorIndicator = New System.Windows.Forms.TableLayoutPanel()
        Me.lblMonitorState = New DevExpress.XtraEditors.LabelControl()
        Me.lblNextRunDetail = New DevExpress.XtraEditors.LabelControl()
        Me.tblStatusPills = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlPillCritical = New DevExpress.XtraEditors.PanelControl()
        Me.lblPillCritical = New DevExpress.XtraEditors.LabelControl()
        Me.pnlPillWarning = New DevExpress.XtraEditors.PanelControl()
        Me.lblPillWarning = New DevExpress.XtraEditors.LabelControl()
        Me.pnlPillHealthy = New DevExpress.XtraEditors.PanelControl()
        Me.lblPillHealthy = New DevExpress.XtraEditors.LabelControl()
        Me.pnlPillTotal = New DevExpress.XtraEditors.PanelControl()
        Me.lblPillTotal = New DevExpress.XtraEditors.LabelControl()
        Me.pnlMainHost = New DevExpress.XtraEditors.PanelControl()
        Me.tabMainViews = New DevExpress.XtraTab.XtraTabControl()
        Me.tpSites = New DevExpress.XtraTab.XtraTabPage()
        Me.gridSites = New DevExpress.XtraGrid.GridControl()
        Me.gvSites = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSiteEnabled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteUrl = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteHttp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteSpeed = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteSslDays = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteSslExpiry = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteTamper = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteCheckedAt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSiteSummary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.tpHistory = New DevExpress.XtraTab.XtraTabPage()
        Me.gridHistory = New DevExpress.XtraGrid.GridControl()
        Me.gvHistory = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colHistCheckedAt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistEventType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistSiteName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistUrl = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistHttp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistSpeed = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistSslDays = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistSslExpiry = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistTamper = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistDetail = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.notifyIconMain = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ctxTrayMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiTrayShow = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTrayCheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTrayToggleSchedule = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTraySeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiTrayExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmrSchedule = New System.Windows.Forms.Timer(Me.components)
        Me.toolTipControllerMain = New DevExpress.Utils.ToolTipController(Me.components)
        CType(Me.ribbonControlMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repoProgressCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupSitesMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.barManagerHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repoHistoryFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupHistoryMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlDashboardHost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDashboardHost.SuspendLayout()
        CType(Me.pnlDashboardCard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDashboardCard.SuspendLayout()
        Me.tblDashboard.SuspendLayout()
        Me.tblMonitorIndicator.SuspendLayout()
        Me.tblStatusPills.SuspendLayout()
        CType(Me.pnlPillCritical, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPillCritical.SuspendLayout()
        CType(Me.pnlPillWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPillWarning.SuspendLayout()
        CType(Me.pnlPillHealthy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPillHealthy.SuspendLayout()
        CType(Me.pnlPillTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPillTotal.SuspendLayout()
        CType(Me.pnlMainHost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMainHost.SuspendLayout()
        CType(Me.tabMainViews, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMainViews.SuspendLayout()
        Me.tpSites.SuspendLayout()
        CType(Me.gridSites, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvSites, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpHistory.SuspendLayout()
        CType(Me.gridHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxTrayMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolTipControllerMain
        '
        Me.toolTipControllerMain.AutoPopDelay = 15000
        Me.toolTipControllerMain.InitialDelay = 250
        Me.toolTipControllerMain.ReshowDelay = 100
        Me.toolTipControllerMain.ShowBeak = True
        Me.toolTipControllerMain.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip
        '
        'ribbonControlMain
        '
        Me.ribbonControlMain.AllowMinimizeRibbon = False
        Me.ribbonControlMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.ribbonControlMain.ExpandCollapseItem.Id = 0
        Me.ribbonControlMain.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ribbonControlMain.ExpandCollapseItem, Me.bbiCheckAll, Me.bbiCheckSelected, Me.bbiCancelCheck, Me.bbiAddSite, Me.bbiEditSite, Me.bbiDeleteSite, Me.bbiImportCsv, Me.bbiExportReportCsv, Me.bbiSettings, Me.bbiApproveSelected, Me.bbiHideToTray, Me.bbiOpenManual, Me.bbiCheckLatest, Me.bbiOpenDalrilinOfficial, Me.bbiAbout, Me.bbiShowSiteDetail, Me.bbiResetBaseline, Me.bbiToggleSiteEnabled, Me.bbiOpenInBrowser, Me.bbiCopyUrl, Me.beiStatusProgress, Me.bsiStatusMessage, Me.bbiDalrilinCredit})
        Me.ribbonControlMain.Location = New System.Drawing.Point(0, 0)
        Me.ribbonControlMain.MaxItemId = 26
        Me.ribbonControlMain.Name = "ribbonControlMain"
        Me.ribbonControlMain.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.rpHome})
        Me.ribbonControlMain.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.repoProgressCheck})
        Me.ribbonControlMain.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office365
        Me.ribbonControlMain.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonControlMain.ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonControlMain.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.False
        Me.ribbonControlMain.ShowToolbarCustomizeItem = False
        Me.ribbonControlMain.Size = New System.Drawing.Size(1000, 142)
        Me.ribbonControlMain.StatusBar = Me.ribbonStatusBar
        Me.ribbonControlMain.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        Me.ribbonControlMain.ToolTipController = Me.toolTipControllerMain
        '
        'rpHome
        '
        Me.rpHome.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgMonitor, Me.rpgSiteManage, Me.rpgOperation, Me.rpgHelp})
        Me.rpHome.Name = "rpHome"
        Me.rpHome.Text = "ホーム"
        '
        'rpgMonitor
        '
        Me.rpgMonitor.AllowTextClipping = False
        Me.rpgMonitor.ItemLinks.Add(Me.bbiCheckAll)
        Me.rpgMonitor.ItemLinks.Add(Me.bbiCheckSelected)
        Me.rpgMonitor.ItemLinks.Add(Me.bbiCancelCheck)
        Me.rpgMonitor.Name = "rpgMonitor"
        Me.rpgMonitor.ShowCaptionButton = False
        Me.rpgMonitor.Text = "監視実行"
        '
        'rpgSiteManage
        '
        Me.rpgSiteManage.AllowTextClipping = False
        Me.rpgSiteManage.ItemLinks.Add(Me.bbiAddSite)
        Me.rpgSiteManage.ItemLinks.Add(Me.bbiEditSite)
        Me.rpgSiteManage.ItemLinks.Add(Me.bbiDeleteSite)
        Me.rpgSiteManage.ItemLinks.Add(Me.bbiImportCsv, True)
        Me.rpgSiteManage.ItemLinks.Add(Me.bbiExportReportCsv)
        Me.rpgSiteManage.Name = "rpgSiteManage"
        Me.rpgSiteManage.ShowCaptionButton = False
        Me.rpgSiteManage.Text = "サイト管理"
        '
        'rpgOperation
        '
        Me.rpgOperation.AllowTextClipping = False
        Me.rpgOperation.ItemLinks.Add(Me.bbiSettings)
        Me.rpgOperation.ItemLinks.Add(Me.bbiApproveSelected)
        Me.rpgOperation.ItemLinks.Add(Me.bbiHideToTray)
        Me.rpgOperation.Name = "rpgOperation"
        Me.rpgOperation.ShowCaptionButton = False
        Me.rpgOperation.Text = "操作・設定"
        '
        'rpgHelp
        '
        Me.rpgHelp.AllowTextClipping = False
        Me.rpgHelp.ItemLinks.Add(Me.bbiOpenManual)
        Me.rpgHelp.ItemLinks.Add(Me.bbiCheckLatest)
        Me.rpgHelp.ItemLinks.Add(Me.bbiOpenDalrilinOfficial)
        Me.rpgHelp.ItemLinks.Add(Me.bbiAbout)
        Me.rpgHelp.Name = "rpgHelp"
        Me.rpgHelp.ShowCaptionButton = False
        Me.rpgHelp.Text = "ヘルプ"
        '
        'bbiCheckAll
        '
        Me.bbiCheckAll.Caption = "チェック開始"
        Me.bbiCheckAll.Enabled = False
        Me.bbiCheckAll.Id = 1
        Me.bbiCheckAll.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.F5)
        Me.bbiCheckAll.Name = "bbiCheckAll"
        Me.bbiCheckAll.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiCheckSelected
        '
        Me.bbiCheckSelected.Caption = "選択のみチェック"
        Me.bbiCheckSelected.Enabled = False
        Me.bbiCheckSelected.Id = 2
        Me.bbiCheckSelected.Name = "bbiCheckSelected"
        Me.bbiCheckSelected.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiCancelCheck
        '
        Me.bbiCancelCheck.Caption = "チェック停止"
        Me.bbiCancelCheck.Enabled = False
        Me.bbiCancelCheck.Id = 3
        Me.bbiCancelCheck.Name = "bbiCancelCheck"
        Me.bbiCancelCheck.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiAddSite
        '
        Me.bbiAddSite.Caption = "サイト追加"
        Me.bbiAddSite.Id = 4
        Me.bbiAddSite.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.N Or System.Windows.Forms.Keys.Control)
        Me.bbiAddSite.Name = "bbiAddSite"
        Me.bbiAddSite.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiEditSite
        '
        Me.bbiEditSite.Caption = "編集"
        Me.bbiEditSite.Enabled = False
        Me.bbiEditSite.Id = 5
        Me.bbiEditSite.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.F2)
        Me.bbiEditSite.Name = "bbiEditSite"
        Me.bbiEditSite.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiDeleteSite
        '
        Me.bbiDeleteSite.Caption = "削除"
        Me.bbiDeleteSite.Enabled = False
        Me.bbiDeleteSite.Id = 6
        Me.bbiDeleteSite.Name = "bbiDeleteSite"
        Me.bbiDeleteSite.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiImportCsv
        '
        Me.bbiImportCsv.Caption = "CSV取込"
        Me.bbiImportCsv.Id = 7
        Me.bbiImportCsv.Name = "bbiImportCsv"
        Me.bbiImportCsv.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiExportReportCsv
        '
        Me.bbiExportReportCsv.Caption = "CSV出力"
        Me.bbiExportReportCsv.Enabled = False
        Me.bbiExportReportCsv.Id = 8
        Me.bbiExportReportCsv.Name = "bbiExportReportCsv"
        Me.bbiExportReportCsv.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiSettings
        '
        Me.bbiSettings.Caption = "詳細設定"
        Me.bbiSettings.Id = 9
        Me.bbiSettings.Name = "bbiSettings"
        Me.bbiSettings.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiApproveSelected
        '
        Me.bbiApproveSelected.Caption = "正常として承認"
        Me.bbiApproveSelected.Enabled = False
        Me.bbiApproveSelected.Id = 10
        Me.bbiApproveSelected.Name = "bbiApproveSelected"
        Me.bbiApproveSelected.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiHideToTray
        '
        Me.bbiHideToTray.Caption = "トレイへ格納"
        Me.bbiHideToTray.Id = 11
        Me.bbiHideToTray.Name = "bbiHideToTray"
        Me.bbiHideToTray.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiOpenManual
        '
        Me.bbiOpenManual.Caption = "オンライン" & Global.Microsoft.VisualBasic.ChrW(10) & "マニュアル"
        Me.bbiOpenManual.Id = 12
        Me.bbiOpenManual.Name = "bbiOpenManual"
        Me.bbiOpenManual.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiCheckLatest
        '
        Me.bbiCheckLatest.Caption = "最新版を確認"
        Me.bbiCheckLatest.Id = 13
        Me.bbiCheckLatest.Name = "bbiCheckLatest"
        Me.bbiCheckLatest.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiOpenDalrilinOfficial
        '
        Me.bbiOpenDalrilinOfficial.Caption = "WELDALIA公式サイト"
        Me.bbiOpenDalrilinOfficial.Id = 14
        Me.bbiOpenDalrilinOfficial.Name = "bbiOpenDalrilinOfficial"
        Me.bbiOpenDalrilinOfficial.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiAbout
        '
        Me.bbiAbout.Caption = "バージョン情報"
        Me.bbiAbout.Id = 15
        Me.bbiAbout.Name = "bbiAbout"
        Me.bbiAbout.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiShowSiteDetail
        '
        Me.bbiShowSiteDetail.Caption = "死活・SSL・改ざん詳細を表示..."
        Me.bbiShowSiteDetail.Enabled = False
        Me.bbiShowSiteDetail.Id = 16
        Me.bbiShowSiteDetail.ItemAppearance.Normal.FontStyleDelta = System.Drawing.FontStyle.Bold
        Me.bbiShowSiteDetail.Name = "bbiShowSiteDetail"
        '
        'bbiResetBaseline
        '
        Me.bbiResetBaseline.Caption = "改ざん検知の比較基準をリセット"
        Me.bbiResetBaseline.Enabled = False
        Me.bbiResetBaseline.Id = 17
        Me.bbiResetBaseline.Name = "bbiResetBaseline"
        '
        'bbiToggleSiteEnabled
        '
        Me.bbiToggleSiteEnabled.Caption = "監視の有効 / 無効を切替"
        Me.bbiToggleSiteEnabled.Enabled = False
        Me.bbiToggleSiteEnabled.Id = 18
        Me.bbiToggleSiteEnabled.Name = "bbiToggleSiteEnabled"
        '
        'bbiOpenInBrowser
        '
        Me.bbiOpenInBrowser.Caption = "既定ブラウザで開く"
        Me.bbiOpenInBrowser.Enabled = False
        Me.bbiOpenInBrowser.Id = 19
        Me.bbiOpenInBrowser.Name = "bbiOpenInBrowser"
        '
        'bbiCopyUrl
        '
        Me.bbiCopyUrl.Caption = "URLをクリップボードへコピー"
        Me.bbiCopyUrl.Enabled = False
        Me.bbiCopyUrl.Id = 20
        Me.bbiCopyUrl.Name = "bbiCopyUrl"
        '
        'repoProgressCheck
        '
        Me.repoProgressCheck.EndColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.repoProgressCheck.Name = "repoProgressCheck"
        Me.repoProgressCheck.PercentView = True
        Me.repoProgressCheck.ReadOnly = True
        Me.repoProgressCheck.ShowTitle = True
        Me.repoProgressCheck.StartColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(165, Byte), Integer))
        '
        'beiStatusProgress
        '
        Me.beiStatusProgress.Caption = ""
        Me.beiStatusProgress.Edit = Me.repoProgressCheck
        Me.beiStatusProgress.EditValue = 0
        Me.beiStatusProgress.EditWidth = 128
        Me.beiStatusProgress.Id = 21
        Me.beiStatusProgress.Name = "beiStatusProgress"
        '
        'bsiStatusMessage
        '
        Me.bsiStatusMessage.AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring
        Me.bsiStatusMessage.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiStatusMessage.Caption = "準備完了：上部の［サイト追加］または［CSV取込］からサイトを登録してください。"
        Me.bsiStatusMessage.Id = 22
        Me.bsiStatusMessage.ItemAppearance.Normal.Options.UseTextOptions = True
        Me.bsiStatusMessage.ItemAppearance.Normal.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.bsiStatusMessage.Name = "bsiStatusMessage"
        '
        'bbiDalrilinCredit
        '
        Me.bbiDalrilinCredit.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiDalrilinCredit.Caption = "提供：HP作成ソフト WELDALIA（https://www.vendor.example/）"
        Me.bbiDalrilinCredit.Hint = "クリックしてWELDALIA公式サイトを開く"
        Me.bbiDalrilinCredit.Id = 23
        Me.bbiDalrilinCredit.ItemAppearance.Hovered.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Underline)
        Me.bbiDalrilinCredit.ItemAppearance.Hovered.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.bbiDalrilinCredit.ItemAppearance.Hovered.Options.UseFont = True
        Me.bbiDalrilinCredit.ItemAppearance.Hovered.Options.UseForeColor = True
        Me.bbiDalrilinCredit.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Underline)
        Me.bbiDalrilinCredit.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(175, Byte), Integer))
        Me.bbiDalrilinCredit.ItemAppearance.Normal.Options.UseFont = True
        Me.bbiDalrilinCredit.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bbiDalrilinCredit.ItemAppearance.Pressed.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Underline)
        Me.bbiDalrilinCredit.ItemAppearance.Pressed.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.bbiDalrilinCredit.ItemAppearance.Pressed.Options.UseFont = True
        Me.bbiDalrilinCredit.ItemAppearance.Pressed.Options.UseForeColor = True
        Me.bbiDalrilinCredit.Name = "bbiDalrilinCredit"
        Me.bbiDalrilinCredit.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.Caption
        '
        'ribbonStatusBar
        '
        Me.ribbonStatusBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ribbonStatusBar.ItemLinks.Add(Me.beiStatusProgress)
        Me.ribbonStatusBar.ItemLinks.Add(Me.bsiStatusMessage)
        Me.ribbonStatusBar.ItemLinks.Add(Me.bbiDalrilinCredit)
        Me.ribbonStatusBar.Location = New System.Drawing.Point(0, 733)
        Me.ribbonStatusBar.Name = "ribbonStatusBar"
        Me.ribbonStatusBar.Ribbon = Me.ribbonControlMain
        Me.ribbonStatusBar.Size = New System.Drawing.Size(1000, 27)
        '
        'popupSitesMenu
        '
        Me.popupSitesMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowSiteDetail), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCheckSelected, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiApproveSelected), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiResetBaseline), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiToggleSiteEnabled, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiEditSite), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiDeleteSite), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenInBrowser, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyUrl)})
        Me.popupSitesMenu.Name = "popupSitesMenu"
        Me.popupSitesMenu.Ribbon = Me.ribbonControlMain
        '
        'barManagerHistory
        '
        Me.barManagerHistory.AllowCustomization = False
        Me.barManagerHistory.AllowMoveBarOnToolbar = False
        Me.barManagerHistory.AllowQuickCustomization = False
        Me.barManagerHistory.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.barHistoryToolbar})
        Me.barManagerHistory.DockControls.Add(Me.dockHistoryToolbar)
        Me.barManagerHistory.Form = Me.tpHistory
        Me.barManagerHistory.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.beiHistoryFilter, Me.bbiExportHistoryCsv, Me.bbiClearHistory, Me.bbiHistFocusSite, Me.bbiHistOpenUrl, Me.bbiHistCopyUrl, Me.bbiHistCopyRow})
        Me.barManagerHistory.MaxItemId = 8
        Me.barManagerHistory.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.repoHistoryFilter})
        Me.barManagerHistory.ToolTipController = Me.toolTipControllerMain
        '
        'barHistoryToolbar
        '
        Me.barHistoryToolbar.BarName = "barHistoryToolbar"
        Me.barHistoryToolbar.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Standalone
        Me.barHistoryToolbar.DockCol = 0
        Me.barHistoryToolbar.DockRow = 0
        Me.barHistoryToolbar.DockStyle = DevExpress.XtraBars.BarDockStyle.Standalone
        Me.barHistoryToolbar.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.beiHistoryFilter), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportHistoryCsv), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearHistory)})
        Me.barHistoryToolbar.OptionsBar.AllowQuickCustomization = False
        Me.barHistoryToolbar.OptionsBar.DrawDragBorder = False
        Me.barHistoryToolbar.OptionsBar.UseWholeRow = True
        Me.barHistoryToolbar.StandaloneBarDockControl = Me.dockHistoryToolbar
        Me.barHistoryToolbar.Text = "履歴ツールバー"
        '
        'dockHistoryToolbar
        '
        Me.dockHistoryToolbar.AutoSize = True
        Me.dockHistoryToolbar.CausesValidation = False
        Me.dockHistoryToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.dockHistoryToolbar.Location = New System.Drawing.Point(0, 0)
        Me.dockHistoryToolbar.Manager = Me.barManagerHistory
        Me.dockHistoryToolbar.Name = "dockHistoryToolbar"
        Me.dockHistoryToolbar.Size = New System.Drawing.Size(978, 32)
        Me.dockHistoryToolbar.TabIndex = 0
        '
        'repoHistoryFilter
        '
        Me.repoHistoryFilter.AutoHeight = False
        Me.repoHistoryFilter.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.repoHistoryFilter.Items.AddRange(New Object() {"すべて表示", "異常・警告のみ", "改ざん検知のみ"})
        Me.repoHistoryFilter.Name = "repoHistoryFilter"
        Me.repoHistoryFilter.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'beiHistoryFilter
        '
        Me.beiHistoryFilter.Caption = "表示フィルタ："
        Me.beiHistoryFilter.Edit = Me.repoHistoryFilter
        Me.beiHistoryFilter.EditValue = "すべて表示"
        Me.beiHistoryFilter.EditWidth = 156
        Me.beiHistoryFilter.Id = 0
        Me.beiHistoryFilter.Name = "beiHistoryFilter"
        Me.beiHistoryFilter.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.Caption
        '
        'bbiExportHistoryCsv
        '
        Me.bbiExportHistoryCsv.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiExportHistoryCsv.Caption = "履歴をCSV出力"
        Me.bbiExportHistoryCsv.Enabled = False
        Me.bbiExportHistoryCsv.Id = 1
        Me.bbiExportHistoryCsv.Name = "bbiExportHistoryCsv"
        Me.bbiExportHistoryCsv.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiClearHistory
        '
        Me.bbiClearHistory.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiClearHistory.Caption = "履歴クリア"
        Me.bbiClearHistory.Enabled = False
        Me.bbiClearHistory.Id = 2
        Me.bbiClearHistory.Name = "bbiClearHistory"
        Me.bbiClearHistory.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiHistFocusSite
        '
        Me.bbiHistFocusSite.Caption = "該当サイトを監視一覧で表示"
        Me.bbiHistFocusSite.Enabled = False
        Me.bbiHistFocusSite.Id = 3
        Me.bbiHistFocusSite.Name = "bbiHistFocusSite"
        '
        'bbiHistOpenUrl
        '
        Me.bbiHistOpenUrl.Caption = "既定ブラウザでURLを開く"
        Me.bbiHistOpenUrl.Enabled = False
        Me.bbiHistOpenUrl.Id = 4
        Me.bbiHistOpenUrl.Name = "bbiHistOpenUrl"
        '
        'bbiHistCopyUrl
        '
        Me.bbiHistCopyUrl.Caption = "URLをクリップボードへコピー"
        Me.bbiHistCopyUrl.Enabled = False
        Me.bbiHistCopyUrl.Id = 5
        Me.bbiHistCopyUrl.Name = "bbiHistCopyUrl"
        '
        'bbiHistCopyRow
        '
        Me.bbiHistCopyRow.Caption = "選択行の履歴情報をコピー"
        Me.bbiHistCopyRow.Enabled = False
        Me.bbiHistCopyRow.Id = 6
        Me.bbiHistCopyRow.Name = "bbiHistCopyRow"
        '
        'popupHistoryMenu
        '
        Me.popupHistoryMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiHistFocusSite), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiHistOpenUrl, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiHistCopyUrl), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiHistCopyRow), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExportHistoryCsv, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearHistory)})
        Me.popupHistoryMenu.Manager = Me.barManagerHistory
        Me.popupHistoryMenu.Name = "popupHistoryMenu"
        '
        'pnlDashboardHost
        '
        Me.pnlDashboardHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlDashboardHost.Controls.Add(Me.pnlDashboardCard)
        Me.pnlDashboardHost.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlDashboardHost.Location = New System.Drawing.Point(0, 142)
        Me.pnlDashboardHost.Name = "pnlDashboardHost"
        Me.pnlDashboardHost.Padding = New System.Windows.Forms.Padding(8, 6, 8, 2)
        Me.pnlDashboardHost.Size = New System.Drawing.Size(1000, 60)
        Me.pnlDashboardHost.TabIndex = 1
        '
        'pnlDashboardCard
        '
        Me.pnlDashboardCard.Controls.Add(Me.tblDashboard)
        Me.pnlDashboardCard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDashboardCard.Name = "pnlDashboardCard"
        Me.pnlDashboardCard.Padding = New System.Windows.Forms.Padding(12, 5, 12, 5)
        Me.pnlDashboardCard.TabIndex = 0
        '
        'tblDashboard
        '
        Me.tblDashboard.BackColor = System.Drawing.Color.Transparent
        Me.tblDashboard.ColumnCount = 2
        Me.tblDashboard.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblDashboard.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblDashboard.Controls.Add(Me.tblMonitorIndicator, 0, 0)
        Me.tblDashboard.Controls.Add(Me.tblStatusPills, 1, 0)
        Me.tblDashboard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblDashboard.Name = "tblDashboard"
        Me.tblDashboard.RowCount = 1
        Me.tblDashboard.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'tblMonitorIndicator
        '
        Me.tblMonitorIndicator.BackColor = System.Drawing.Color.Transparent
        Me.tblMonitorIndicator.ColumnCount = 1
        Me.tblMonitorIndicator.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMonitorIndicator.Controls.Add(Me.lblMonitorState, 0, 0)
        Me.tblMonitorIndicator.Controls.Add(Me.lblNextRunDetail, 0, 1)
        Me.tblMonitorIndicator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMonitorIndicator.Margin = New System.Windows.Forms.Padding(0, 0, 12, 0)
        Me.tblMonitorIndicator.Name = "tblMonitorIndicator"
        Me.tblMonitorIndicator.RowCount = 2
        Me.tblMonitorIndicator.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 54.0!))
        Me.tblMonitorIndicator.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 46.0!))
        '
        'lblMonitorState
        '
        Me.lblMonitorState.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.lblMonitorState.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblMonitorState.Appearance.Options.UseFont = True
        Me.lblMonitorState.Appearance.Options.UseForeColor = True
        Me.lblMonitorState.Appearance.Options.UseTextOptions = True
        Me.lblMonitorState.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblMonitorState.AutoEllipsis = True
        Me.lblMonitorState.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblMonitorState.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMonitorState.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.lblMonitorState.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.lblMonitorState.Margin = New System.Windows.Forms.Padding(0)
        Me.lblMonitorState.Name = "lblMonitorState"
        Me.lblMonitorState.Text = "定期監視：停止中"
        Me.lblMonitorState.ToolTipController = Me.toolTipControllerMain
        '
        'lblNextRunDetail
        '
        Me.lblNextRunDetail.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.2!)
        Me.lblNextRunDetail.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblNextRunDetail.Appearance.Options.UseFont = True
        Me.lblNextRunDetail.Appearance.Options.UseForeColor = True
        Me.lblNextRunDetail.Appearance.Options.UseTextOptions = True
        Me.lblNextRunDetail.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblNextRunDetail.AutoEllipsis = True
        Me.lblNextRunDetail.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblNextRunDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNextRunDetail.Margin = New System.Windows.Forms.Padding(22, 0, 0, 0)
        Me.lblNextRunDetail.Name = "lblNextRunDetail"
        Me.lblNextRunDetail.Text = "次回自動巡回：停止中（上部の［詳細設定］から有効化できます）"
        Me.lblNextRunDetail.ToolTipController = Me.toolTipControllerMain
        '
        'tblStatusPills
        '
        Me.tblStatusPills.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.tblStatusPills.AutoSize = True
        Me.tblStatusPills.BackColor = System.Drawing.Color.Transparent
        Me.tblStatusPills.ColumnCount = 4
        Me.tblStatusPills.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblStatusPills.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblStatusPills.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblStatusPills.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblStatusPills.Controls.Add(Me.pnlPillCritical, 0, 0)
        Me.tblStatusPills.Controls.Add(Me.pnlPillWarning, 1, 0)
        Me.tblStatusPills.Controls.Add(Me.pnlPillHealthy, 2, 0)
        Me.tblStatusPills.Controls.Add(Me.pnlPillTotal, 3, 0)
        Me.tblStatusPills.Margin = New System.Windows.Forms.Padding(0)
        Me.tblStatusPills.Name = "tblStatusPills"
        Me.tblStatusPills.RowCount = 1
        Me.tblStatusPills.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'pnlPillCritical
        '
        Me.pnlPillCritical.Controls.Add(Me.lblPillCritical)
        Me.pnlPillCritical.Margin = New System.Windows.Forms.Padding(0, 2, 6, 2)
        Me.pnlPillCritical.MinimumSize = New System.Drawing.Size(90, 34)
        Me.pnlPillCritical.Name = "pnlPillCritical"
        Me.pnlPillCritical.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.pnlPillCritical.Size = New System.Drawing.Size(94, 34)
        Me.pnlPillCritical.TabIndex = 0
        '
        'lblPillCritical
        '
        Me.lblPillCritical.AllowHtmlString = True
        Me.lblPillCritical.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lblPillCritical.Appearance.Options.UseFont = True
        Me.lblPillCritical.Appearance.Options.UseTextOptions = True
        Me.lblPillCritical.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblPillCritical.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblPillCritical.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblPillCritical.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPillCritical.Name = "lblPillCritical"
        Me.lblPillCritical.Text = "<color=#64748B>異常</color>  <b><color=#64748B>0件</color></b>"
        Me.lblPillCritical.ToolTipController = Me.toolTipControllerMain
        '
        'pnlPillWarning
        '
        Me.pnlPillWarning.Controls.Add(Me.lblPillWarning)
        Me.pnlPillWarning.Margin = New System.Windows.Forms.Padding(0, 2, 6, 2)
        Me.pnlPillWarning.MinimumSize = New System.Drawing.Size(90, 34)
        Me.pnlPillWarning.Name = "pnlPillWarning"
        Me.pnlPillWarning.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.pnlPillWarning.Size = New System.Drawing.Size(94, 34)
        Me.pnlPillWarning.TabIndex = 1
        '
        'lblPillWarning
        '
        Me.lblPillWarning.AllowHtmlString = True
        Me.lblPillWarning.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lblPillWarning.Appearance.Options.UseFont = True
        Me.lblPillWarning.Appearance.Options.UseTextOptions = True
        Me.lblPillWarning.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblPillWarning.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblPillWarning.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblPillWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPillWarning.Name = "lblPillWarning"
        Me.lblPillWarning.Text = "<color=#64748B>警告</color>  <b><color=#64748B>0件</color></b>"
        Me.lblPillWarning.ToolTipController = Me.toolTipControllerMain
        '
        'pnlPillHealthy
        '
        Me.pnlPillHealthy.Controls.Add(Me.lblPillHealthy)
        Me.pnlPillHealthy.Margin = New System.Windows.Forms.Padding(0, 2, 6, 2)
        Me.pnlPillHealthy.MinimumSize = New System.Drawing.Size(90, 34)
        Me.pnlPillHealthy.Name = "pnlPillHealthy"
        Me.pnlPillHealthy.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.pnlPillHealthy.Size = New System.Drawing.Size(94, 34)
        Me.pnlPillHealthy.TabIndex = 2
        '
        'lblPillHealthy
        '
        Me.lblPillHealthy.AllowHtmlString = True
        Me.lblPillHealthy.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lblPillHealthy.Appearance.Options.UseFont = True
        Me.lblPillHealthy.Appearance.Options.UseTextOptions = True
        Me.lblPillHealthy.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblPillHealthy.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblPillHealthy.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblPillHealthy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPillHealthy.Name = "lblPillHealthy"
        Me.lblPillHealthy.Text = "<color=#64748B>正常</color>  <b><color=#2D7D7B>0件</color></b>"
        Me.lblPillHealthy.ToolTipController = Me.toolTipControllerMain
        '
        'pnlPillTotal
        '
        Me.pnlPillTotal.Controls.Add(Me.lblPillTotal)
        Me.pnlPillTotal.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.pnlPillTotal.MinimumSize = New System.Drawing.Size(92, 34)
        Me.pnlPillTotal.Name = "pnlPillTotal"
        Me.pnlPillTotal.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.pnlPillTotal.Size = New System.Drawing.Size(96, 34)
        Me.pnlPillTotal.TabIndex = 3
        '
        'lblPillTotal
        '
        Me.lblPillTotal.AllowHtmlString = True
        Me.lblPillTotal.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lblPillTotal.Appearance.Options.UseFont = True
        Me.lblPillTotal.Appearance.Options.UseTextOptions = True
        Me.lblPillTotal.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblPillTotal.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblPillTotal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblPillTotal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPillTotal.Name = "lblPillTotal"
        Me.lblPillTotal.Text = "<color=#64748B>登録</color>  <b>0件</b>"
        Me.lblPillTotal.ToolTipController = Me.toolTipControllerMain
        '
        'pnlMainHost
        '
        Me.pnlMainHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlMainHost.Controls.Add(Me.tabMainViews)
        Me.pnlMainHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMainHost.Location = New System.Drawing.Point(0, 202)
        Me.pnlMainHost.Name = "pnlMainHost"
        Me.pnlMainHost.Padding = New System.Windows.Forms.Padding(8, 4, 8, 6)
        Me.pnlMainHost.Size = New System.Drawing.Size(1000, 531)
        Me.pnlMainHost.TabIndex = 2
        '
        'tabMainViews
        '
        Me.tabMainViews.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMainViews.Location = New System.Drawing.Point(8, 4)
        Me.tabMainViews.Name = "tabMainViews"
        Me.tabMainViews.SelectedTabPage = Me.tpSites
        Me.tabMainViews.Size = New System.Drawing.Size(984, 521)
        Me.tabMainViews.TabIndex = 0
        Me.tabMainViews.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tpSites, Me.tpHistory})
        '
        'tpSites
        '
        Me.tpSites.Controls.Add(Me.gridSites)
        Me.tpSites.Name = "tpSites"
        Me.tpSites.Size = New System.Drawing.Size(978, 491)
        Me.tpSites.Text = "監視サイト一覧"
        '
        'gridSites
        '
        Me.gridSites.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSites.Location = New System.Drawing.Point(0, 0)
        Me.gridSites.MainView = Me.gvSites
        Me.gridSites.MenuManager = Me.ribbonControlMain
        Me.gridSites.Name = "gridSites"
        Me.gridSites.Size = New System.Drawing.Size(978, 491)
        Me.gridSites.TabIndex = 0
        Me.gridSites.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvSites})
        '
        'gvSites
        '
        Me.gvSites.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSiteEnabled, Me.colSiteStatus, Me.colSiteName, Me.colSiteUrl, Me.colSiteHttp, Me.colSiteSpeed, Me.colSiteSslDays, Me.colSiteSslExpiry, Me.colSiteTamper, Me.colSiteCheckedAt, Me.colSiteSummary})
        Me.gvSites.GridControl = Me.gridSites
        Me.gvSites.Name = "gvSites"
        Me.gvSites.OptionsBehavior.AutoPopulateColumns = False
        Me.gvSites.OptionsBehavior.Editable = True
        Me.gvSites.OptionsDetail.EnableMasterViewMode = False
        Me.gvSites.OptionsSelection.MultiSelect = True
        Me.gvSites.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect
        Me.gvSites.OptionsView.ColumnAutoWidth = False
        Me.gvSites.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.True
        Me.gvSites.OptionsView.EnableAppearanceEvenRow = False
        Me.gvSites.OptionsView.ShowGroupPanel = False
        Me.gvSites.OptionsView.ShowIndicator = False
        Me.gvSites.RowHeight = -1
        '
        'colSiteEnabled
        '
        Me.colSiteEnabled.Caption = "監視"
        Me.colSiteEnabled.FieldName = "IsEnabled"
        Me.colSiteEnabled.Name = "colSiteEnabled"
        Me.colSiteEnabled.OptionsColumn.AllowEdit = True
        Me.colSiteEnabled.Visible = True
        Me.colSiteEnabled.VisibleIndex = 0
        Me.colSiteEnabled.Width = 64
        '
        'colSiteStatus
        '
        Me.colSiteStatus.Caption = "状態"
        Me.colSiteStatus.FieldName = "OverallStatusLabel"
        Me.colSiteStatus.Name = "colSiteStatus"
        Me.colSiteStatus.OptionsColumn.AllowEdit = False
        Me.colSiteStatus.Visible = True
        Me.colSiteStatus.VisibleIndex = 1
        Me.colSiteStatus.Width = 68
        '
        'colSiteName
        '
        Me.colSiteName.Caption = "サイト名"
        Me.colSiteName.FieldName = "SiteName"
        Me.colSiteName.Name = "colSiteName"
        Me.colSiteName.OptionsColumn.AllowEdit = False
        Me.colSiteName.Visible = True
        Me.colSiteName.VisibleIndex = 2
        Me.colSiteName.Width = 96
        '
        'colSiteUrl
        '
        Me.colSiteUrl.Caption = "監視URL"
        Me.colSiteUrl.FieldName = "Url"
        Me.colSiteUrl.Name = "colSiteUrl"
        Me.colSiteUrl.OptionsColumn.AllowEdit = False
        Me.colSiteUrl.Visible = True
        Me.colSiteUrl.VisibleIndex = 3
        Me.colSiteUrl.Width = 132
        '
        'colSiteHttp
        '
        Me.colSiteHttp.Caption = "HTTP"
        Me.colSiteHttp.FieldName = "HttpDisplay"
        Me.colSiteHttp.Name = "colSiteHttp"
        Me.colSiteHttp.OptionsColumn.AllowEdit = False
        Me.colSiteHttp.Visible = True
        Me.colSiteHttp.VisibleIndex = 4
        Me.colSiteHttp.Width = 74
        '
        'colSiteSpeed
        '
        Me.colSiteSpeed.Caption = "応答速度"
        Me.colSiteSpeed.FieldName = "ResponseTimeDisplay"
        Me.colSiteSpeed.Name = "colSiteSpeed"
        Me.colSiteSpeed.OptionsColumn.AllowEdit = False
        Me.colSiteSpeed.Visible = True
        Me.colSiteSpeed.VisibleIndex = 5
        Me.colSiteSpeed.Width = 88
        '
        'colSiteSslDays
        '
        Me.colSiteSslDays.Caption = "SSL残日数"
        Me.colSiteSslDays.FieldName = "SslDaysRemainingDisplay"
        Me.colSiteSslDays.Name = "colSiteSslDays"
        Me.colSiteSslDays.OptionsColumn.AllowEdit = False
        Me.colSiteSslDays.Visible = True
        Me.colSiteSslDays.VisibleIndex = 6
        Me.colSiteSslDays.Width = 96
        '
        'colSiteSslExpiry
        '
        Me.colSiteSslExpiry.Caption = "SSL期限日"
        Me.colSiteSslExpiry.FieldName = "SslNotAfterDisplay"
        Me.colSiteSslExpiry.Name = "colSiteSslExpiry"
        Me.colSiteSslExpiry.OptionsColumn.AllowEdit = False
        Me.colSiteSslExpiry.Visible = True
        Me.colSiteSslExpiry.VisibleIndex = 7
        Me.colSiteSslExpiry.Width = 100
        '
        'colSiteTamper
        '
        Me.colSiteTamper.Caption = "改ざん"
        Me.colSiteTamper.FieldName = "TamperStatusDisplay"
        Me.colSiteTamper.Name = "colSiteTamper"
        Me.colSiteTamper.OptionsColumn.AllowEdit = False
        Me.colSiteTamper.Visible = True
        Me.colSiteTamper.VisibleIndex = 8
        Me.colSiteTamper.Width = 72
        '
        'colSiteCheckedAt
        '
        Me.colSiteCheckedAt.Caption = "最終チェック"
        Me.colSiteCheckedAt.FieldName = "LastCheckedAtDisplay"
        Me.colSiteCheckedAt.Name = "colSiteCheckedAt"
        Me.colSiteCheckedAt.OptionsColumn.AllowEdit = False
        Me.colSiteCheckedAt.Visible = True
        Me.colSiteCheckedAt.VisibleIndex = 9
        Me.colSiteCheckedAt.Width = 106
        '
        'colSiteSummary
        '
        Me.colSiteSummary.Caption = "概要"
        Me.colSiteSummary.FieldName = "LastSummaryMessage"
        Me.colSiteSummary.Name = "colSiteSummary"
        Me.colSiteSummary.OptionsColumn.AllowEdit = False
        Me.colSiteSummary.Visible = True
        Me.colSiteSummary.VisibleIndex = 10
        Me.colSiteSummary.Width = 78
        '
        'tpHistory
        '
        Me.tpHistory.Controls.Add(Me.gridHistory)
        Me.tpHistory.Controls.Add(Me.dockHistoryToolbar)
        Me.tpHistory.Name = "tpHistory"
        Me.tpHistory.Size = New System.Drawing.Size(978, 491)
        Me.tpHistory.Text = "監視履歴ログ"
        '
        'gridHistory
        '
        Me.gridHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridHistory.Location = New System.Drawing.Point(0, 32)
        Me.gridHistory.MainView = Me.gvHistory
        Me.gridHistory.MenuManager = Me.barManagerHistory
        Me.gridHistory.Name = "gridHistory"
        Me.gridHistory.Size = New System.Drawing.Size(978, 459)
        Me.gridHistory.TabIndex = 1
        Me.gridHistory.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvHistory})
        '
        'gvHistory
        '
        Me.gvHistory.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colHistCheckedAt, Me.colHistEventType, Me.colHistStatus, Me.colHistSiteName, Me.colHistUrl, Me.colHistHttp, Me.colHistSpeed, Me.colHistSslDays, Me.colHistSslExpiry, Me.colHistTamper, Me.colHistDetail})
        Me.gvHistory.GridControl = Me.gridHistory
        Me.gvHistory.Name = "gvHistory"
        Me.gvHistory.OptionsBehavior.AutoPopulateColumns = False
        Me.gvHistory.OptionsBehavior.Editable = False
        Me.gvHistory.OptionsView.ColumnAutoWidth = False
        Me.gvHistory.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.True
        Me.gvHistory.OptionsView.ShowGroupPanel = False
        Me.gvHistory.OptionsView.ShowIndicator = False
        Me.gvHistory.RowHeight = -1
        '
        'colHistCheckedAt
        '
        Me.colHistCheckedAt.Caption = "チェック日時"
        Me.colHistCheckedAt.FieldName = "CheckedAtDisplay"
        Me.colHistCheckedAt.Name = "colHistCheckedAt"
        Me.colHistCheckedAt.Visible = True
        Me.colHistCheckedAt.VisibleIndex = 0
        Me.colHistCheckedAt.Width = 108
        '
        'colHistEventType
        '
        Me.colHistEventType.Caption = "種別"
        Me.colHistEventType.FieldName = "EventType"
        Me.colHistEventType.Name = "colHistEventType"
        Me.colHistEventType.Visible = True
        Me.colHistEventType.VisibleIndex = 1
        Me.colHistEventType.Width = 72
        '
        'colHistStatus
        '
        Me.colHistStatus.Caption = "状態"
        Me.colHistStatus.FieldName = "OverallStatusLabel"
        Me.colHistStatus.Name = "colHistStatus"
        Me.colHistStatus.Visible = True
        Me.colHistStatus.VisibleIndex = 2
        Me.colHistStatus.Width = 66
        '
        'colHistSiteName
        '
        Me.colHistSiteName.Caption = "サイト名"
        Me.colHistSiteName.FieldName = "SiteName"
        Me.colHistSiteName.Name = "colHistSiteName"
        Me.colHistSiteName.Visible = True
        Me.colHistSiteName.VisibleIndex = 3
        Me.colHistSiteName.Width = 92
        '
        'colHistUrl
        '
        Me.colHistUrl.Caption = "監視URL"
        Me.colHistUrl.FieldName = "Url"
        Me.colHistUrl.Name = "colHistUrl"
        Me.colHistUrl.Visible = True
        Me.colHistUrl.VisibleIndex = 4
        Me.colHistUrl.Width = 128
        '
        'colHistHttp
        '
        Me.colHistHttp.Caption = "HTTP"
        Me.colHistHttp.FieldName = "HttpStatusDisplay"
        Me.colHistHttp.Name = "colHistHttp"
        Me.colHistHttp.Visible = True
        Me.colHistHttp.VisibleIndex = 5
        Me.colHistHttp.Width = 74
        '
        'colHistSpeed
        '
        Me.colHistSpeed.Caption = "応答速度"
        Me.colHistSpeed.FieldName = "ResponseTimeDisplay"
        Me.colHistSpeed.Name = "colHistSpeed"
        Me.colHistSpeed.Visible = True
        Me.colHistSpeed.VisibleIndex = 6
        Me.colHistSpeed.Width = 88
        '
        'colHistSslDays
        '
        Me.colHistSslDays.Caption = "SSL残日数"
        Me.colHistSslDays.FieldName = "SslDaysRemainingDisplay"
        Me.colHistSslDays.Name = "colHistSslDays"
        Me.colHistSslDays.Visible = True
        Me.colHistSslDays.VisibleIndex = 7
        Me.colHistSslDays.Width = 96
        '
        'colHistSslExpiry
        '
        Me.colHistSslExpiry.Caption = "SSL期限日"
        Me.colHistSslExpiry.FieldName = "SslNotAfterDisplay"
        Me.colHistSslExpiry.Name = "colHistSslExpiry"
        Me.colHistSslExpiry.Visible = True
        Me.colHistSslExpiry.VisibleIndex = 8
        Me.colHistSslExpiry.Width = 100
        '
        'colHistTamper
        '
        Me.colHistTamper.Caption = "改ざん"
        Me.colHistTamper.FieldName = "TamperStatusDisplay"
        Me.colHistTamper.Name = "colHistTamper"
        Me.colHistTamper.Visible = True
        Me.colHistTamper.VisibleIndex = 9
        Me.colHistTamper.Width = 72
        '
        'colHistDetail
        '
        Me.colHistDetail.Caption = "詳細"
        Me.colHistDetail.FieldName = "DetailMessage"
        Me.colHistDetail.Name = "colHistDetail"
        Me.colHistDetail.Visible = True
        Me.colHistDetail.VisibleIndex = 10
        Me.colHistDetail.Width = 78
        '
        'ctxTrayMenu
        '
        Me.ctxTrayMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiTrayShow, Me.tsmiTrayCheckAll, Me.tsmiTrayToggleSchedule, Me.tsmiTraySeparator, Me.tsmiTrayExit})
        Me.ctxTrayMenu.Name = "ctxTrayMenu"
        Me.ctxTrayMenu.Size = New System.Drawing.Size(210, 98)
        '
        'tsmiTrayShow
        '
        Me.tsmiTrayShow.Name = "tsmiTrayShow"
        Me.tsmiTrayShow.Text = "画面を表示"
        '
        'tsmiTrayCheckAll
        '
        Me.tsmiTrayCheckAll.Enabled = False
        Me.tsmiTrayCheckAll.Name = "tsmiTrayCheckAll"
        Me.tsmiTrayCheckAll.Text = "今すぐ全件チェック"
        '
        'tsmiTrayToggleSchedule
        '
        Me.tsmiTrayToggleSchedule.Name = "tsmiTrayToggleSchedule"
        Me.tsmiTrayToggleSchedule.Text = "定期巡回：停止中"
        '
        'tsmiTraySeparator
        '
        Me.tsmiTraySeparator.Name = "tsmiTraySeparator"
        '
        'tsmiTrayExit
        '
        Me.tsmiTrayExit.Name = "tsmiTrayExit"
        Me.tsmiTrayExit.Text = "終了"
        '
        'notifyIconMain
        '
        Me.notifyIconMain.ContextMenuStrip = Me.ctxTrayMenu
        Me.notifyIconMain.Text = AppShortName
        Me.notifyIconMain.Visible = True
        '
        'tmrSchedule
        '
        Me.tmrSchedule.Interval = 30000
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1000, 760)
        Me.Controls.Add(Me.pnlMainHost)
        Me.Controls.Add(Me.pnlDashboardHost)
        Me.Controls.Add(Me.ribbonStatusBar)
        Me.Controls.Add(Me.ribbonControlMain)
        Me.MinimumSize = New System.Drawing.Size(880, 640)
        Me.Name = "MainForm"
        Me.Ribbon = Me.ribbonControlMain
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.StatusBar = Me.ribbonStatusBar
        Me.Text = "自社サイト死活・SSL・改ざん監視モニター by WELDALIA"
        CType(Me.ribbonControlMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repoProgressCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupSitesMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.barManagerHistory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repoHistoryFilter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupHistoryMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlDashboardHost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDashboardHost.ResumeLayout(False)
        CType(Me.pnlDashboardCard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDashboardCard.ResumeLayout(False)
        Me.tblDashboard.ResumeLayout(False)
        Me.tblDashboard.PerformLayout()
        Me.tblMonitorIndicator.ResumeLayout(False)
        Me.tblStatusPills.ResumeLayout(False)
        CType(Me.pnlPillCritical, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPillCritical.ResumeLayout(False)
        CType(Me.pnlPillWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPillWarning.ResumeLayout(False)
        CType(Me.pnlPillHealthy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPillHealthy.ResumeLayout(False)
        CType(Me.pnlPillTotal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPillTotal.ResumeLayout(False)
        CType(Me.pnlMainHost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMainHost.ResumeLayout(False)
        CType(Me.tabMainViews, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMainViews.ResumeLayout(False)
        Me.tpSites.ResumeLayout(False)
        CType(Me.gridSites, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvSites, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpHistory.ResumeLayout(False)
        Me.tpHistory.PerformLayout()
        CType(Me.gridHistory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxTrayMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
