Imports System.IO
Imports System.Text
Imports DevExpress.Utils.Svg

Namespace Services
    ''' <summary>
    ''' AppIcon ごとの SVG アイコンを返す。アイコンの図柄は未収録のため、すべて空白のプレースホルダ SVG を返す。
    ''' </summary>
    Public NotInheritable Class SvgIconProvider
        Private Const PlaceholderSvg As String = "<svg xmlns=""http://www.w3.org/2000/svg"" viewBox=""0 0 32 32""></svg>"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The icon argument is ignored. Every call parses the placeholder again and returns a new
        ''' SvgImage instance.
        ''' </summary>
        Public Shared Function GetIcon(icon As AppIcon) As SvgImage
            Using stream As New MemoryStream(Encoding.UTF8.GetBytes(PlaceholderSvg))
                Return SvgImage.FromStream(stream)
            End Using
        End Function
    End Class
End Namespace
