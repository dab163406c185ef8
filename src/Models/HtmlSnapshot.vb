' Plain data holder for the hashes, text previews and page title taken from one HTML response.
' Every string starts empty and the script list starts as a new empty list, so none of them begins
' as Nothing.
Imports System.Collections.Generic

Namespace Models
    ''' <summary>
    ''' HTML レスポンスから取り出して、ハッシュ化した状態表現を保持する。
    ''' 改ざん検知用に保存したり、ベースラインと比較するための入力データとして用いる。
    ''' </summary>
    Public Class HtmlSnapshot
        Public Property HeadHash As String = String.Empty
        Public Property BodyHash As String = String.Empty
        Public Property ExternalScriptsHash As String = String.Empty
        Public Property ExternalScripts As New List(Of String)
        Public Property HeadTextPreview As String = String.Empty
        Public Property BodyTextPreview As String = String.Empty
        Public Property PageTitle As String = String.Empty
    End Class
End Namespace
