Partial Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents ribbonControlMain As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents ribbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents rpHome As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents rpgMonitor As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgSiteManage As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgOperation As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgHelp As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents repoProgressCheck As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
    Friend WithEvents bbiCheckAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCheckSelected As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCancelCheck As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiAddSite As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiEditSite As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiDeleteSite As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiImportCsv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExportReportCsv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSettings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiApproveSelected As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiHideToTray As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenManual As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCheckLatest As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenDalrilinOfficial As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiAbout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiShowSiteDetail As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiResetBaseline As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiToggleSiteEnabled As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenInBrowser As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyUrl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents beiStatusProgress As DevExpress.XtraBars.BarEditItem
    Friend WithEvents bsiStatusMessage As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bbiDalrilinCredit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents popupSitesMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents barManagerHistory As DevExpress.XtraBars.BarManager
    Friend WithEvents barHistoryToolbar As DevExpress.XtraBars.Bar
    Friend WithEvents dockHistoryToolbar As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents repoHistoryFilter As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents beiHistoryFilter As DevExpress.XtraBars.BarEditItem
    Friend WithEvents bbiExportHistoryCsv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiClearHistory As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiHistFocusSite As DevExpress.XtraBars.BarButtonItem
End Class
