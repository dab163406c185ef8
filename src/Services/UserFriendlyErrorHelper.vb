' Classifies exceptions and turns them into Japanese messages that state a cause and a remedy, for
' file operations and for network, HTTP and SSL failures. Every type check walks the
' InnerException chain through FindException, so a wrapped IOException or SocketException is still
' recognised. FormatFileError and FormatNetworkError test categories in a fixed order and fall
' back to the innermost exception message when nothing matches. The public Is... predicates expose
' the same categories for callers to branch on.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Security
Imports System.Text

Namespace Services
''' <summary>
''' 例外を分類し、原因と対処が分かる日本語メッセージへ変換するヘルパー
''' </summary>
Public NotInheritable Class UserFriendlyErrorHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' These are Windows HRESULT values compared against IOException.HResult. A sharing or lock
    ''' violation marks a file as in use, and the other two mark a full disk.
    ''' </summary>
    Private Const HResultSharingViolation As Integer = &H80070020
    Private Const HResultLockViolation As Integer = &H80070021
    Private Const HResultDiskFull As Integer = &H80070070
    Private Const HResultHandleDiskFull As Integer = &H80070027

    ''' <summary>
    ''' ネットワーク到達可否（全インターフェイスの状態）を確認
    ''' </summary>
    Public Shared Function IsNetworkAvailable() As Boolean
        Try
            Return NetworkInterface.GetIsNetworkAvailable()
        Catch
            ' If the interface query itself throws, the network is treated as available, so
            ' classification continues with the exception-based checks instead of reporting
            ' offline.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' ファイルが他プロセスにより使用中（共有違反・ロック違反）かを判定
    ''' </summary>
    Public Shared Function IsFileInUseException(ex As Exception) As Boolean
        Dim ioEx = FindException(Of IOException)(ex)
        If ioEx Is Nothing Then Return False
        ' Only the first IOException found in the chain, starting from ex, is compared.
        Return ioEx.HResult = HResultSharingViolation OrElse ioEx.HResult = HResultLockViolation
    End Function

    ''' <summary>
    ''' アクセス権限不足・読み取り専用等のセキュリティ例外かを判定
    ''' </summary>
    Public Shared Function IsAccessDeniedException(ex As Exception) As Boolean
        Return FindException(Of UnauthorizedAccessException)(ex) IsNot Nothing _
            OrElse FindException(Of SecurityException)(ex) IsNot Nothing
    End Function

    ''' <summary>
    ''' オフライン（ネットワーク未接続・名前解決失敗等）に起因する例外かを判定
    ''' </summary>
    Public Shared Function IsOfflineLikeException(ex As Exception) As Boolean
        ' When no interface is available, any exception counts as offline, even one unrelated to
        ' the network, and the exception is not inspected.
        If Not IsNetworkAvailable() Then Return True

        Dim socketEx = FindException(Of SocketException)(ex)
        If socketEx IsNot Nothing Then
            ' Name-resolution codes (HostNotFound, TryAgain, NoData) count as offline-like,
            ' alongside unreachable-network codes. ConnectionRefused and TimedOut do not.
            Select Case socketEx.SocketErrorCode
                Case SocketError.NetworkDown,
                     SocketError.NetworkUnreachable,
                     SocketError.HostUnreachable,
                     SocketError.HostNotFound,
                     SocketError.TryAgain,
                     SocketError.NoData
                    Return True
            End Select
        End If

        Dim webEx = FindException(Of WebException)(ex)
        If webEx IsNot Nothing Then
            If webEx.Status = WebExceptionStatus.NameResolutionFailure _
                OrElse webEx.Status = WebExceptionStatus.ConnectFailure _
                OrElse webEx.Status = WebExceptionStatus.ProxyNameResolutionFailure Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' ファイル操作失敗時の原因別・ユーザー向けメッセージを生成
    ''' </summary>
    Public Shared Function FormatFileError(operationDescription As String, filePath As String, ex As Exception) As String
        Dim sb As New StringBuilder()
        sb.AppendFormat("{0}に失敗しました。", operationDescription).AppendLine()
        sb.AppendLine()

        ' The branches are tested in this order, and only the first match is reported. An in-use
        ' file is checked before access denied, disk-full comes last, and the innermost message is
        ' the fallback.
        If IsFileInUseException(ex) Then
            sb.AppendLine("【原因】ファイルが別のアプリ（Excelなど）で開かれたまま使用中です。")
            sb.AppendLine("【対処】対象ファイルを閉じてから、もう一度お試しください。別名での保存も有効です。")
        ElseIf IsAccessDeniedException(ex) Then
            sb.AppendLine("【原因】対象フォルダまたはファイルへのアクセス権限が不足しているか、読み取り専用に設定されています。")
            sb.AppendLine("【対処】デスクトップやドキュメントなど書き込み可能な別のフォルダを選択するか、ファイルの読み取り専用属性を解除してください。")
        ElseIf FindException(Of DirectoryNotFoundException)(ex) IsNot Nothing Then
            sb.AppendLine("【原因】指定されたフォルダが見つかりませんでした（移動・削除またはネットワークドライブ切断の可能性があります）。")
            sb.AppendLine("【対処】存在するフォルダを選択し直してください。")
        ElseIf FindException(Of FileNotFoundException)(ex) IsNot Nothing Then
            sb.AppendLine("【原因】指定されたファイルが見つかりませんでした。")
            sb.AppendLine("【対処】ファイルが存在するか確認し、再度選択してください。")
        ElseIf FindException(Of PathTooLongException)(ex) IsNot Nothing Then
            sb.AppendLine("【原因】ファイルパス（フォルダ名＋ファイル名）が長すぎます。")
            sb.AppendLine("【対処】浅い階層のフォルダを選ぶか、より短いファイル名で保存してください。")
        ElseIf IsDiskFullException(ex) Then
            sb.AppendLine("【原因】保存先ドライブの空き容量が不足しています。")
            sb.AppendLine("【対処】不要なファイルを削除して空き容量を確保するか、別のドライブへ保存してください。")
        Else
            sb.AppendLine("【詳細】" + ExtractInnermostMessage(ex))
        End If

        ' The path is appended after the cause block, separated by a blank line, only when one is
        ' supplied.
        If Not String.IsNullOrWhiteSpace(filePath) Then
            sb.AppendLine()
            sb.Append("対象パス：").Append(filePath)
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' ネットワーク・HTTP・SSL通信失敗時の原因別・ユーザー向けメッセージを生成
    ''' </summary>
    Public Shared Function FormatNetworkError(ex As Exception, isSslContext As Boolean) As String
        Dim prefix = If(isSslContext, "SSL接続エラー: ", "接続エラー: ")

        ' Offline state takes priority over the exception details, and the message carries no
        ' prefix. Only the refused, timeout, aborted/reset and access-denied socket cases and the
        ' final fallback add the prefix.
        If Not IsNetworkAvailable() Then
            Return "オフラインのため接続できません（PCのWi-Fi・LAN接続を確認してください）"
        End If

        ' Socket codes are checked before WebException status. A socket code not listed here falls
        ' through to the WebException checks and then to the fallback.
        Dim socketEx = FindException(Of SocketException)(ex)
        If socketEx IsNot Nothing Then
            Select Case socketEx.SocketErrorCode
                Case SocketError.NetworkDown,
                     SocketError.NetworkUnreachable,
                     SocketError.HostUnreachable
                    Return "オフラインまたはネットワーク到達不可（インターネット接続・プロキシ設定を確認してください）"
                Case SocketError.HostNotFound,
                     SocketError.TryAgain,
                     SocketError.NoData
                    Return "名前解決エラー（オフライン状態、またはドメイン名が存在しない可能性があります）"
                Case SocketError.ConnectionRefused
                    Return prefix + "サーバーから接続が拒否されました（サーバー停止中またはポート設定を確認してください）"
                Case SocketError.TimedOut
                    Return prefix + "応答がタイムアウトしました（サーバー負荷またはファイアウォール遮断の可能性があります）"
                Case SocketError.ConnectionAborted,
                     SocketError.ConnectionReset
                    Return prefix + "通信中にサーバーとの接続が切断されました"
                Case SocketError.AccessDenied
                    Return prefix + "システムまたはセキュリティソフトの権限制限により通信がブロックされました"
            End Select
        End If

        Dim webEx = FindException(Of WebException)(ex)
        If webEx IsNot Nothing Then
            ' TrustFailure and SecureChannelFailure produce SSL wording whatever the value of
            ' isSslContext.
            Select Case webEx.Status
                Case WebExceptionStatus.NameResolutionFailure
                    Return "名前解決エラー（オフライン状態、またはURLのドメイン名が正しくありません）"
                Case WebExceptionStatus.ProxyNameResolutionFailure
                    Return "プロキシサーバーに接続できません（ネットワーク・プロキシ設定を確認してください）"
                Case WebExceptionStatus.ConnectFailure
                    Return "サーバーへ接続できません（オフライン状態またはサーバー停止中の可能性があります）"
                Case WebExceptionStatus.TrustFailure
                    Return "SSL証明書の検証に失敗しました（期限切れ・自己署名・ドメイン不一致等を確認してください）"
                Case WebExceptionStatus.SecureChannelFailure
                    Return "SSL/TLS通信の確立に失敗しました（サーバーのTLS設定を確認してください）"
                Case WebExceptionStatus.Timeout
                    Return "通信がタイムアウトしました（回線状況またはサーバー応答を確認してください）"
            End Select
        End If

        ' For example, with isSslContext True and an unrecognised exception, the result is
        ' "SSL接続エラー: " followed by the innermost message.
        Return prefix + ExtractInnermostMessage(ex)
    End Function

    ''' <summary>
    ''' Like IsFileInUseException, this compares only the first IOException in the chain, here
    ''' against the two disk-full HRESULTs.
    ''' </summary>
    Private Shared Function IsDiskFullException(ex As Exception) As Boolean
        Dim ioEx = FindException(Of IOException)(ex)
        If ioEx Is Nothing Then Return False
        Return ioEx.HResult = HResultDiskFull OrElse ioEx.HResult = HResultHandleDiskFull
    End Function

    ''' <summary>
    ''' Returns the first exception in the chain, starting with ex itself, that is a T or derives
    ''' from it, so searching for IOException also matches a FileNotFoundException. It returns
    ''' Nothing when ex is Nothing or nothing matches.
    ''' </summary>
    Private Shared Function FindException(Of T As Exception)(ex As Exception) As T
        Dim current = ex
        While current IsNot Nothing
            Dim typed = TryCast(current, T)
            If typed IsNot Nothing Then Return typed
            current = current.InnerException
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' 内部に例外を含む場合はそれを優先し、最も詳細なメッセージを抽出
    ''' </summary>
    Public Shared Function ExtractInnermostMessage(ex As Exception) As String
        ' Follows InnerException down to the deepest exception. An exception with no inner one
        ' returns its own Message.
        If ex Is Nothing Then Return String.Empty
        Dim current = ex
        While current.InnerException IsNot Nothing
            current = current.InnerException
        End While
        Return current.Message
    End Function
End Class
End Namespace
