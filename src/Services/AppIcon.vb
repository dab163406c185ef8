' Names each icon the interface can ask for, with white variants as separate members; no member
' has an explicit value, so each is numbered from zero in declaration order and inserting or
' reordering members changes the numbers of all that follow.
Namespace Services
    Public Enum AppIcon
        PlayAll
        PlaySelected
        StopCheck
        ApproveShield
        ApproveShieldWhite
        ResetBaseline
        AddSite
        AddSiteWhite
        EditSite
        DeleteSite
        ToggleEnable
        ImportCsv
        ImportCsvWhite
        ExportCsv
        ExportCsvWhite
        Globe
        Copy
        UpdateCheck
        Info
        Tray
        ExitApp
        ClearHistory
        FocusSite
        ShieldLogoWhite
        ShieldLogo
        SaveCheckWhite
        SaveCheck
        CancelClose
        ManualBook
        SettingsGear
        DetailInspect
        StatusDotIdle
        StatusDotActive
        StatusDotRunning
    End Enum
End Namespace
