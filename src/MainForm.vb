' Sets up the main monitoring window: the constructor creates the config, monitoring and CSV
' services and the lists behind the site and history grids, then builds the designer controls and
' binds those grids. After that it attaches the ribbon highlight handler, applies icons and
' tooltips, loads the saved data, and reads window placement from the loaded settings. The last
' steps refresh the status icons, dashboard strip and button states. ApplySvgIcons gives each
' ribbon command its SVG image and puts the status label into its idle look.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Microsoft.Win32
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm

    Private Const DalrilinUrl As String = "https://vendor.example/"
    Private Const LatestVersionUrl As String = "https://vendor.example/freesoft/"
    Private Const OnlineManualUrl As String = "https://vendor.example/help/site-health-monitor.html"
    Private Const AppShortName As String = "自社サイト死活・SSL・改ざん監視モニター"

    Private ReadOnly _repository As ConfigRepository
    Private ReadOnly _monitorService As SiteMonitorService
    Private ReadOnly _csvService As CsvService
    ''' <summary>
    ''' Site list bound to gridSites; as a BindingList it raises change notifications, so adding or
    ''' removing sites updates the grid without rebinding.
    ''' </summary>
    Private ReadOnly _sites As BindingList(Of MonitoredSite)
    ''' <summary>
    ''' A plain List that the constructor binds to no grid; only _filteredHistory is handed to
    ''' gridHistory.
    ''' </summary>
    Private ReadOnly _allHistory As List(Of MonitorHistoryEntry)
    Private ReadOnly _filteredHistory As BindingList(Of MonitorHistoryEntry)

    Private _settings As MonitorSettings
    Private _cts As Threading.CancellationTokenSource
    Private _isChecking As Boolean
    Private _isLoadingUi As Boolean
    Private _isExiting As Boolean
    Private _hasShownTrayHint As Boolean
    Private _nextScheduledRunAt As Date?
    Private _lastAlertSiteId As String
    Private _windowIcon As Icon
    Private _currentTrayIcon As Icon
    Private _startMaximized As Boolean

    Private components As System.ComponentModel.IContainer

    Friend WithEvents tsmiTrayToggleSchedule As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTraySeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiTrayExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrSchedule As System.Windows.Forms.Timer
    Friend WithEvents toolTipControllerMain As DevExpress.Utils.ToolTipController

    ''' <summary>
    ''' Palette of Background, Foreground and Border triples for the critical, warning and healthy
    ''' states, plus a muted and a running colour; Shared, so each colour is built once for the type
    ''' rather than per form.
    ''' </summary>
    Private Shared ReadOnly ColorCriticalBg As Color = Color.FromArgb(254, 242, 242)
    Private Shared ReadOnly ColorCriticalFg As Color = Color.FromArgb(185, 28, 28)
    Private Shared ReadOnly ColorCriticalBorder As Color = Color.FromArgb(252, 165, 165)
    Private Shared ReadOnly ColorWarningBg As Color = Color.FromArgb(255, 251, 235)
    Private Shared ReadOnly ColorWarningFg As Color = Color.FromArgb(180, 83, 9)
    Private Shared ReadOnly ColorWarningBorder As Color = Color.FromArgb(252, 211, 77)
    Private Shared ReadOnly ColorHealthyBg As Color = Color.FromArgb(240, 253, 250)
    Private Shared ReadOnly ColorHealthyFg As Color = Color.FromArgb(45, 125, 123)
    Private Shared ReadOnly ColorHealthyBorder As Color = Color.FromArgb(167, 217, 214)
    Private Shared ReadOnly ColorMutedFg As Color = Color.FromArgb(100, 116, 139)
    Private Shared ReadOnly ColorRunningBlue As Color = Color.FromArgb(59, 110, 165)

    ''' <summary>
    ''' Fields are created before InitializeComponent, so they already exist if designer-raised
    ''' events reach them; grid binding must wait until after it, because the grids exist only once
    ''' it has run.
    ''' </summary>
    Public Sub New()
        _repository = New ConfigRepository()
        _monitorService = New SiteMonitorService()
        _csvService = New CsvService()
        _sites = New BindingList(Of MonitoredSite)()
        _allHistory = New List(Of MonitorHistoryEntry)()
        _filteredHistory = New BindingList(Of MonitorHistoryEntry)()
        _settings = New MonitorSettings()
        ' Set before InitializeComponent and LoadInitialData, so handlers raised while the
        ' designer builds controls or data is loaded can tell that setup is under way.
        ' LoadInitialData clears it when loading ends.
        _isLoadingUi = True
        _lastAlertSiteId = String.Empty

        InitializeComponent()
        ' When no icon is loaded, the form keeps the icon set by the designer.
        _windowIcon = AppIconLoader.LoadApplicationIcon()
        If _windowIcon IsNot Nothing Then
            Icon = _windowIcon
        End If
        gridSites.DataSource = _sites
        gridHistory.DataSource = _filteredHistory
        ' The handler is attached once here and not removed in this constructor.
        AddHandler ribbonControlMain.Manager.HighlightedLinkChanged, AddressOf OnRibbonHighlightedLinkChanged
        ApplySvgIcons()
        ConfigureAllButtonToolTips()
        LoadInitialData()
        ' Read only after LoadInitialData, since that call fills _settings; the null checks let
        ' construction go on if it leaves _settings as Nothing. The flag is only stored here and
        ' is not applied to WindowState.
        _startMaximized = _settings IsNot Nothing AndAlso _settings.WindowMaximized
        ' Manual placement needs both coordinates; with WindowX = 100 and WindowY empty, the
        ' designer's StartPosition is kept.
        If _settings IsNot Nothing AndAlso _settings.WindowX.HasValue AndAlso _settings.WindowY.HasValue Then
            StartPosition = FormStartPosition.Manual
        End If
        ' Runs after the data load and before the status, dashboard and button refreshes, so those
        ' work on the loaded settings and the adjusted layout.
        AdjustLayoutForCurrentDpi()
        UpdateStatusIcons()
        UpdateDashboardStrip()
        UpdateButtonStates()

    End Sub

    ''' <summary>
    ''' Several commands share one image: Globe appears four times, Copy three times and ExportCsv
    ''' twice, so changing one of those AppIcon values changes every item that uses it.
    ''' </summary>
    Private Sub ApplySvgIcons()
        SetBarItemSvgIcon(bbiCheckAll, AppIcon.PlayAll)
        SetBarItemSvgIcon(bbiCheckSelected, AppIcon.PlaySelected)
        SetBarItemSvgIcon(bbiCancelCheck, AppIcon.StopCheck)
        SetBarItemSvgIcon(bbiAddSite, AppIcon.AddSite)
        SetBarItemSvgIcon(bbiEditSite, AppIcon.EditSite)
        SetBarItemSvgIcon(bbiDeleteSite, AppIcon.DeleteSite)
        SetBarItemSvgIcon(bbiImportCsv, AppIcon.ImportCsv)
        SetBarItemSvgIcon(bbiExportReportCsv, AppIcon.ExportCsv)
        SetBarItemSvgIcon(bbiSettings, AppIcon.SettingsGear)
        SetBarItemSvgIcon(bbiApproveSelected, AppIcon.ApproveShield)
        SetBarItemSvgIcon(bbiHideToTray, AppIcon.Tray)
        SetBarItemSvgIcon(bbiOpenManual, AppIcon.ManualBook)
        SetBarItemSvgIcon(bbiCheckLatest, AppIcon.UpdateCheck)
        SetBarItemSvgIcon(bbiOpenDalrilinOfficial, AppIcon.Globe)
        SetBarItemSvgIcon(bbiAbout, AppIcon.Info)
        SetBarItemSvgIcon(bbiShowSiteDetail, AppIcon.DetailInspect)
        SetBarItemSvgIcon(bbiResetBaseline, AppIcon.ResetBaseline)
        SetBarItemSvgIcon(bbiToggleSiteEnabled, AppIcon.ToggleEnable)
        SetBarItemSvgIcon(bbiOpenInBrowser, AppIcon.Globe)
        SetBarItemSvgIcon(bbiCopyUrl, AppIcon.Copy)
        SetBarItemSvgIcon(bbiHistFocusSite, AppIcon.FocusSite)
        SetBarItemSvgIcon(bbiHistOpenUrl, AppIcon.Globe)
        SetBarItemSvgIcon(bbiHistCopyUrl, AppIcon.Copy)
        SetBarItemSvgIcon(bbiHistCopyRow, AppIcon.Copy)
        SetBarItemSvgIcon(bbiExportHistoryCsv, AppIcon.ExportCsv)
        SetBarItemSvgIcon(bbiClearHistory, AppIcon.ClearHistory)

        ' CommonPalette recolours the SVG from the active skin's palette, and the label starts on
        ' the idle dot before any check has run.
        lblMonitorState.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.CommonPalette
        lblMonitorState.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.StatusDotIdle)
    End Sub

End Class
