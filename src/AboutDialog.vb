Imports System.Reflection
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports SiteHealthMonitor.Services

Public Class AboutDialog
    Inherits XtraForm

    Private Const LatestVersionUrl As String = "https://weldalia-web.example/freesoft/"
    Private Const OfficialSiteUrl As String = "https://weldalia-web.example/"

    Private _dialogIcon As Icon

    Public Sub New()
        InitializeComponent()
        ' The icon is kept in a field so OnFormClosed can detach and dispose it; if the loader
        ' returns Nothing, the designer's icon stays.
        _dialogIcon = AppIconLoader.LoadApplicationIcon()
        If _dialogIcon IsNot Nothing Then
            Icon = _dialogIcon
        End If
        lblAppFormalName.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.ShieldLogo)
        lblAppFormalName.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default

        Dim asm = Assembly.GetExecutingAssembly()
        Dim ver = asm.GetName().Version
        If ver IsNot Nothing Then
            ' Build is -1 when the version has only two parts, so Math.Max clamps it; for example,
            ' version 2.1 shows as 2.1.0, and Revision is never shown.
            lblVersion.Text = $"バージョン {ver.Major}.{ver.Minor}.{Math.Max(0, ver.Build)}"
        End If

        Dim copyright = TryCast(
            Attribute.GetCustomAttribute(asm, GetType(AssemblyCopyrightAttribute)),
            AssemblyCopyrightAttribute)
        If copyright IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(copyright.Copyright) Then
            lblCopyright.Text = copyright.Copyright
        End If

        AdjustButtonSizesForDpi()
    End Sub

    Private Sub AdjustButtonSizesForDpi()
        FormLocationHelper.EnsureButtonsFitText(Me, btnClose)

        ' The footer must fit the button plus its margin, the panel padding and 6 extra pixels;
        ' for example, 30+6+10+6 gives 52, and the height only ever grows.
        Dim minFooterHeight = btnClose.Height + btnClose.Margin.Vertical + pnlFooter.Padding.Vertical + 6
        pnlFooter.Height = Math.Max(pnlFooter.Height, minFooterHeight)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        AdjustButtonSizesForDpi()
        FormLocationHelper.ApplyChildFormLocation(Me, Owner)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If _dialogIcon IsNot Nothing Then
            ' The form's Icon is cleared before Dispose so the form no longer points at the
            ' disposed icon.
            Icon = Nothing
            _dialogIcon.Dispose()
            _dialogIcon = Nothing
        End If
    End Sub

    Private Sub lnkLatestVersion_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkLatestVersion.LinkClicked
        OpenUrl(LatestVersionUrl)
    End Sub

    Private Sub lnkOfficialSite_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkOfficialSite.LinkClicked
        OpenUrl(OfficialSiteUrl)
    End Sub

    Private Sub OpenUrl(url As String)
        Try
            Dim startInfo As New ProcessStartInfo(url) With {
                .UseShellExecute = True
            }
            ' UseShellExecute hands the URL to the shell's default handler, and Using disposes the
            ' returned Process at once, even when it is Nothing.
            Using Process.Start(startInfo)
            End Using
        Catch ex As Exception
            ' Any launch failure is shown as a message box instead of escaping the link click
            ' handler.
            XtraMessageBox.Show(Me, $"ブラウザを起動できませんでした。{Environment.NewLine}{ex.Message}", "起動エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Class
