Imports DevExpress.XtraGrid.Views.Grid
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services
Imports System.ComponentModel

Partial Public Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Returns the selected sites, or the focused site when no rows are selected, so commands still
    ''' act on the current row. The list is empty when neither exists.
    ''' </summary>
    Private Function GetSelectedSites() As List(Of MonitoredSite)
        Dim selectedSites As New List(Of MonitoredSite)()
        Dim selectedRows As Integer() = gvSites.GetSelectedRows()

        If selectedRows IsNot Nothing AndAlso selectedRows.Length > 0 Then
            For Each rowHandle As Integer In selectedRows
                ' Negative row handles are group rows, which have no MonitoredSite behind them.
                If rowHandle < 0 Then Continue For

                Dim selectedSite As MonitoredSite = TryCast(gvSites.GetRow(rowHandle), MonitoredSite)
                If selectedSite IsNot Nothing Then
                    selectedSites.Add(selectedSite)
                End If
            Next
        Else
            Dim focusedSite As MonitoredSite = GetFocusedSite()
            If focusedSite IsNot Nothing Then
                selectedSites.Add(focusedSite)
            End If
        End If

        Return selectedSites
    End Function

    Private Sub FocusSiteById(siteId As String)
        ' A null or empty id leaves focus and selection unchanged, as does an id with no match.
        If String.IsNullOrEmpty(siteId) Then Return

        For i As Integer = 0 To gvSites.DataRowCount - 1
            Dim site As MonitoredSite = TryCast(gvSites.GetRow(i), MonitoredSite)
            If site IsNot Nothing AndAlso String.Equals(site.Id, siteId, StringComparison.Ordinal) Then
                ' Clearing first leaves the matched site as the only selection.
                gvSites.ClearSelection()
                gvSites.FocusedRowHandle = i
                gvSites.SelectRow(i)
                gvSites.MakeRowVisible(i)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pass the edited site's id as excludeSiteId so it is not reported as a duplicate of itself. A
    ''' null or empty id checks every site.
    ''' </summary>
    Private Function IsDuplicateUrl(candidateUrl As String, excludeSiteId As String) As Boolean
        Dim candidateKey As String = UrlNormalizer.BuildDuplicateKey(candidateUrl)

        For Each site As MonitoredSite In _sites
            If Not String.IsNullOrEmpty(excludeSiteId) AndAlso String.Equals(site.Id, excludeSiteId, StringComparison.Ordinal) Then Continue For
            ' Keys are compared ignoring case.
            If String.Equals(UrlNormalizer.BuildDuplicateKey(site.Url), candidateKey, StringComparison.OrdinalIgnoreCase) Then Return True
        Next

        Return False
    End Function

    Private Sub UpdateStatusIcons()
        If IsClosingOrDisposed() Then Return

        ' Only enabled sites count, and Critical takes precedence over Warning.
        Dim hasCritical As Boolean = _sites.Any(Function(s) s.IsEnabled AndAlso s.OverallStatus = OverallHealthStatus.Critical)
        Dim hasWarning As Boolean = _sites.Any(Function(s) s.IsEnabled AndAlso s.OverallStatus = OverallHealthStatus.Warning)

        Dim fgColor As System.Drawing.Color?
        Dim statusText As String

        If hasCritical Then
            fgColor = ColorCriticalFg
            statusText = "異常・改ざん検知あり"
        ElseIf hasWarning Then
            fgColor = ColorWarningFg
            statusText = "警告あり：SSL期限・リダイレクト等"
        Else
            fgColor = Nothing
            statusText = "正常監視中"
        End If

        Dim newIcon As System.Drawing.Icon = AppIconLoader.CreateTrayIcon(fgColor)
        Dim oldIcon As System.Drawing.Icon = _currentTrayIcon
        ' The old icon is disposed only after the tray has switched to the new one.
        _currentTrayIcon = newIcon

        If newIcon IsNot Nothing Then
            notifyIconMain.Icon = newIcon
        End If

        ' On .NET Framework, NotifyIcon.Text throws ArgumentException above 63 characters, so this
        ' name plus status must stay under that limit.
        notifyIconMain.Text = String.Format("{0}（{1}）", AppShortName, statusText)

        If oldIcon IsNot Nothing Then
            oldIcon.Dispose()
        End If
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form is disposed even if disposing the components throws.
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
