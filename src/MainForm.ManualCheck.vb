' Starts manual site checks from the tray menu and the ribbon. Each handler builds a list of
' sites, either the enabled ones or the current selection, and passes it to ExecuteCheckAsync with
' a label that names where the check came from.
Imports DevExpress.XtraBars

Partial Public Class MainForm

#Region " 手動チェック "

    ''' <summary>トレイメニュー - 全サイトチェック</summary>
    Private Async Sub tsmiTrayCheckAll_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles tsmiTrayCheckAll.Click

        ' Only enabled sites are checked. If none are enabled, this tray path just returns,
        ' without refreshing the button states as the ribbon paths do.
        Dim enabledSites = _sites.Where(Function(s) s.IsEnabled).ToList()
        If enabledSites.Count > 0 Then
            Await ExecuteCheckAsync(enabledSites, "手動チェック(トレイ)", False, True)
        End If
    End Sub

    ''' <summary>リボン - 全サイトチェック</summary>
    Private Async Sub bbiCheckAll_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) _
        Handles bbiCheckAll.ItemClick

        Await RunAllSitesCheckAsync()
    End Sub

    ''' <summary>監視が有効な全サイトをチェックする</summary>
    Private Async Function RunAllSitesCheckAsync() As Task
        Dim enabledSites = _sites.Where(Function(s) s.IsEnabled).ToList()
        ' When no sites are enabled, no check runs, but the button states are still refreshed.
        If enabledSites.Count = 0 Then
            UpdateButtonStates()
            Return
        End If

        Await ExecuteCheckAsync(enabledSites, "手動チェック", False, True)
    End Function

    ''' <summary>リボン - 選択サイトチェック</summary>
    Private Async Sub bbiCheckSelected_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) _
        Handles bbiCheckSelected.ItemClick

        Await RunSelectedSitesCheckAsync()
    End Sub

    Private Async Function RunSelectedSitesCheckAsync() As Task
        Dim targets = GetSelectedSites()
        ' An empty selection is handled the same way: the buttons are refreshed and nothing is
        ' checked.
        If targets.Count = 0 Then
            UpdateButtonStates()
            Return
        End If

        Await ExecuteCheckAsync(targets, "手動チェック(選択)", False, True)
    End Function

#End Region

End Class
