Imports System.IO

Namespace Services
    ''' <summary>
    ''' ウィンドウ用のアプリアイコンと、監視状態を色で示すタスクトレイ用アイコンを作る。
    ''' 呼び出し側がそれぞれ破棄するため、毎回新しいインスタンスを返す。
    ''' </summary>
    Public NotInheritable Class AppIconLoader
        ''' <summary>
        ''' 正常監視中のトレイアイコンの色（ダッシュボードの正常色と同じ）。
        ''' </summary>
        Private Shared ReadOnly NormalTrayColor As Color = Color.FromArgb(45, 125, 123)
        ''' <summary>
        ''' The ICO entry stores width and height as single bytes. This size must stay at 255 or
        ''' below for the Byte array initializer below to compile.
        ''' </summary>
        Private Const TrayIconSize As Integer = 16

        ''' <summary>
        ''' Private, so the class cannot be instantiated; all members are Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' 埋め込みリソースのアプリアイコン。見つからなければ Nothing（呼び出し側は既定のアイコンのままにする）。
        ''' </summary>
        Public Shared Function LoadApplicationIcon() As Icon
            ' The resource name has to match the embedded icon's manifest name exactly. A mismatch
            ' gives Nothing rather than an error.
            Using stream As Stream = GetType(AppIconLoader).Assembly.GetManifestResourceStream("SiteHealthMonitor.AppIcon.ico")
                If stream Is Nothing Then Return Nothing
                ' Icon reads the stream's data while it is constructed, so disposing the stream at
                ' End Using leaves the returned icon usable.
                Return New Icon(stream)
            End Using
        End Function

        ''' <summary>
        ''' 指定色の丸印のトレイアイコンを描く。Nothing は正常監視中の色。
        ''' </summary>
        Public Shared Function CreateTrayIcon(color As Color?) As Icon
            Using bitmap As New Bitmap(TrayIconSize, TrayIconSize, Imaging.PixelFormat.Format32bppArgb)
                Using g As Graphics = Graphics.FromImage(bitmap)
                    g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                    Using brush As New SolidBrush(If(color, NormalTrayColor))
                        ' Inset by one pixel, the circle is 14 pixels across and leaves a
                        ' transparent edge.
                        g.FillEllipse(brush, 1, 1, TrayIconSize - 2, TrayIconSize - 2)
                    End Using
                End Using
                ' GetHicon を使わずに ICO 形式（32bit BMP）をメモリ上で組み立てるので、ハンドルが残らず Mono でも動く。
                Using stream As New MemoryStream()
                    Using writer As New BinaryWriter(stream)
                        ' For size 16, 16 x 16 x 4 = 1024 bytes of colour. The 1-bit AND mask pads
                        ' each 16-pixel row to 4 bytes, so 16 x 4 = 64.
                        Dim pixelBytes As Integer = TrayIconSize * TrayIconSize * 4
                        Dim maskBytes As Integer = TrayIconSize * 4
                        ' ICONDIR と ICONDIRENTRY（16x16・32bit・1枚）
                        writer.Write(CShort(0))
                        writer.Write(CShort(1))
                        writer.Write(CShort(1))
                        ' Width, height, palette count 0 for no palette, and a reserved byte.
                        writer.Write(New Byte() {TrayIconSize, TrayIconSize, 0, 0})
                        writer.Write(CShort(1))
                        writer.Write(CShort(32))
                        ' Size of the image data: 40 + 1024 + 64 = 1128 bytes for size 16.
                        writer.Write(40 + pixelBytes + maskBytes)
                        ' The image data starts after the 6-byte header and the single 16-byte
                        ' entry.
                        writer.Write(22)
                        ' BITMAPINFOHEADER（高さは AND マスク分を含めて 2 倍）
                        writer.Write(40)
                        writer.Write(TrayIconSize)
                        writer.Write(TrayIconSize * 2)
                        writer.Write(CShort(1))
                        writer.Write(CShort(32))
                        ' Compression 0 means uncompressed RGB. The 16 zero bytes below fill the
                        ' resolution and palette fields.
                        writer.Write(0)
                        writer.Write(pixelBytes + maskBytes)
                        writer.Write(New Byte(15) {})
                        ' 画素は下の行から BGRA で並べる
                        For y As Integer = TrayIconSize - 1 To 0 Step -1
                            For x As Integer = 0 To TrayIconSize - 1
                                ' ToArgb gives an Int32 that BinaryWriter writes little-endian,
                                ' which yields the B, G, R, A byte order the bitmap needs.
                                writer.Write(bitmap.GetPixel(x, y).ToArgb())
                            Next
                        Next
                        ' A mask of all zeros leaves transparency to each pixel's alpha value.
                        writer.Write(New Byte(maskBytes - 1) {})
                        writer.Flush()
                        ' Rewound so Icon reads from the first header byte.
                        stream.Position = 0
                        Return New Icon(stream)
                    End Using
                End Using
            End Using
        End Function
    End Class
End Namespace
