' Saves and restores the main window's bounds through MonitorSettings, keeps windows on a visible
' monitor, places child dialogs near their owner, and widens DevExpress buttons to fit their text.
' Sizes are stored in 96-DPI logical units: SaveMainFormBounds divides width and height by
' GetDpiScale and ApplyMainFormLocation multiplies them back, while X and Y are stored as raw
' pixels. After restoring, ApplyMainFormLocation calls FormLocationAdjustment to pull the window
' onto the monitor that shows most of it. All members are shared, and the private constructor
' stops instantiation.
Imports DevExpress.XtraEditors
Imports SiteHealthMonitor.Models

Namespace Services
    Public NotInheritable Class FormLocationHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Offset in 96-DPI units by which a child is shifted right and down from its owner's
        ''' top-left corner; at 144 DPI the 80 becomes 120 pixels.
        ''' </summary>
        Private Const ChildOffsetLogicalPx As Double = 80.0

        ''' <summary>
        ''' A null form, or a screen DPI of zero or less, gives 1.0. For example, 144 DPI gives 1.5.
        ''' </summary>
        Public Shared Function GetDpiScale(form As Form) As Double
            If form Is Nothing Then Return 1.0
            Dim dpi As Integer
            ' Reads the horizontal DPI of the desktop device context rather than the form's own
            ' window, so the form argument is used only for the null check.
            Using screenGraphics As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                dpi = CInt(screenGraphics.DpiX)
            End Using
            If dpi <= 0 Then dpi = 96
            Return dpi / 96.0
        End Function

        ''' <summary>
        ''' Records the restored rectangle and the maximized flag; a minimized window falls to Case
        ''' Else and leaves the settings untouched.
        ''' </summary>
        Public Shared Sub SaveMainFormBounds(form As Form, settings As MonitorSettings)
            If form Is Nothing OrElse form.IsDisposed OrElse settings Is Nothing Then Return

            Dim bounds As Rectangle
            Select Case form.WindowState
                Case FormWindowState.Normal
                    bounds = form.Bounds
                    settings.WindowMaximized = False
                Case FormWindowState.Maximized
                    ' RestoreBounds gives the normal-state rectangle, so the size saved for a
                    ' maximized window is the one it returns to when unmaximized.
                    bounds = form.RestoreBounds
                    settings.WindowMaximized = True
                Case Else
                    Return
            End Select

            ' Empty bounds keep the earlier saved position and size, although WindowMaximized was
            ' already updated above.
            If bounds.Width <= 0 OrElse bounds.Height <= 0 Then
                settings.Normalize()
                Return
            End If

            Dim scale As Double = GetDpiScale(form)

            ' Position stays in physical pixels while size becomes logical: at scale 1.5 a 1500 by
            ' 900 window is stored as 1000 by 600.
            settings.WindowX = bounds.X
            settings.WindowY = bounds.Y
            settings.WindowWidth = CInt(bounds.Width / scale)
            settings.WindowHeight = CInt(bounds.Height / scale)

            settings.Normalize()
        End Sub

        ''' <summary>
        ''' Restores the saved rectangle only when all four values are present; otherwise the
        ''' current size is fitted to the primary working area and centered there.
        ''' </summary>
        Public Shared Sub ApplyMainFormLocation(form As Form, settings As MonitorSettings)
            If form Is Nothing OrElse form.IsDisposed Then Return

            If settings IsNot Nothing AndAlso settings.WindowX.HasValue AndAlso settings.WindowY.HasValue AndAlso
               settings.WindowWidth.HasValue AndAlso settings.WindowHeight.HasValue Then

                ' Manual start position makes the form keep the Location set below instead of a
                ' system-chosen placement.
                form.StartPosition = FormStartPosition.Manual

                Dim scale As Double = GetDpiScale(form)
                Dim virtualBounds As Rectangle = SystemInformation.VirtualScreen

                ' Width is scaled back to pixels and kept between MinimumSize and the virtual
                ' screen width; 1000 at scale 1.5 gives 1500, which becomes 1280 on a 1280-wide
                ' virtual screen.
                Dim targetWidth As Integer = ClampToRange(settings.WindowWidth.Value * scale,
                                                       form.MinimumSize.Width, virtualBounds.Width)
                Dim targetHeight As Integer = ClampToRange(settings.WindowHeight.Value * scale,
                                                        form.MinimumSize.Height, virtualBounds.Height)
                ' X may run from one full width left of the virtual screen to its right edge, so
                ' the window can still sit wholly off screen after this clamp;
                ' FormLocationAdjustment moves it back.
                Dim targetX As Integer = ClampToRange(settings.WindowX.Value,
                                                   virtualBounds.Left - targetWidth, virtualBounds.Right)
                Dim targetY As Integer = ClampToRange(settings.WindowY.Value,
                                                   virtualBounds.Top - targetHeight, virtualBounds.Bottom)

                form.Size = New Size(targetWidth, targetHeight)
                form.Location = New Point(targetX, targetY)

                ' The virtual-screen clamp alone allows positions in gaps between monitors, so the
                ' window is then moved fully onto the monitor it overlaps most.
                FormLocationAdjustment(form)
                Return
            End If

            ' Fallback example: a 1920 by 1040 working area at the origin and an 800 by 600 form
            ' give a location of 560, 220; Math.Max keeps the corner inside when MinimumSize stops
            ' the form shrinking.
            Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
            Dim fitW As Integer = Math.Min(form.Width, area.Width)
            Dim fitH As Integer = Math.Min(form.Height, area.Height)
            If fitW <> form.Width OrElse fitH <> form.Height Then
                form.Size = New Size(fitW, fitH)
            End If
            form.Location = New Point(
                area.Left + Math.Max(0, (area.Width - form.Width) \ 2),
                area.Top + Math.Max(0, (area.Height - form.Height) \ 2))
        End Sub

        ''' <summary>
        ''' Rounds value into the range minValue to maxValue; an inverted range collapses to
        ''' minValue and NaN returns minValue, so the CInt below cannot overflow. For example 1500
        ''' with range 400 to 1280 gives 1280, and 1000.5 rounds to even, giving 1000.
        ''' </summary>
        Private Shared Function ClampToRange(value As Double, minValue As Integer, maxValue As Integer) As Integer
            If maxValue < minValue Then maxValue = minValue
            If Double.IsNaN(value) OrElse value <= minValue Then Return minValue
            If value >= maxValue Then Return maxValue
            Return CInt(value)
        End Function

        ''' <summary>
        ''' Chooses the monitor whose working area overlaps the form most, shrinks the form to fit
        ''' it and slides it inside; when no monitor overlaps, the form is centered on the primary
        ''' working area.
        ''' </summary>
        Public Shared Sub FormLocationAdjustment(form As Form)
            If form Is Nothing OrElse form.IsDisposed Then Return

            Dim screens As Screen() = Screen.AllScreens
            If screens Is Nothing OrElse screens.Length = 0 Then Return

            Dim bounds As Rectangle = form.Bounds
            Dim target As Screen = Nothing
            ' Starting at zero means only a positive overlap can choose a monitor, and on a tie
            ' the first in AllScreens order is kept.
            Dim bestScore As Long = 0

            For Each candidate As Screen In screens
                Dim intersection As Rectangle = Rectangle.Intersect(candidate.WorkingArea, bounds)
                If Not intersection.IsEmpty Then
                    ' Long multiplication keeps large overlap areas from overflowing Integer.
                    Dim score As Long = CLng(intersection.Width) * CLng(intersection.Height)
                    If score > bestScore Then
                        bestScore = score
                        target = candidate
                    End If
                End If
            Next

            If target Is Nothing Then
                Dim prim As Rectangle = Screen.PrimaryScreen.WorkingArea
                Dim fitW As Integer = Math.Min(bounds.Width, prim.Width)
                Dim fitH As Integer = Math.Min(bounds.Height, prim.Height)
                If fitW <> bounds.Width OrElse fitH <> bounds.Height Then
                    form.Size = New Size(fitW, fitH)
                End If
                form.Location = New Point(
                    prim.Left + Math.Max(0, (prim.Width - fitW) \ 2),
                    prim.Top + Math.Max(0, (prim.Height - fitH) \ 2))
                Return
            End If

            Dim area As Rectangle = target.WorkingArea

            Dim fitWidth As Integer = Math.Min(bounds.Width, area.Width)
            Dim fitHeight As Integer = Math.Min(bounds.Height, area.Height)
            If fitWidth <> bounds.Width OrElse fitHeight <> bounds.Height Then
                form.Size = New Size(fitWidth, fitHeight)
                ' bounds takes the fitted size so the edge checks below use it.
                bounds = New Rectangle(bounds.X, bounds.Y, fitWidth, fitHeight)
            End If

            Dim newX As Integer = bounds.X
            Dim newY As Integer = bounds.Y

            ' Right and bottom checks come first and left and top checks last, so the left and top
            ' edges win; with an area from 0 to 1920, X 1700 and width 400, X becomes 1520.
            If newX + bounds.Width > area.Right Then newX = area.Right - bounds.Width
            If newX < area.Left Then newX = area.Left
            If newY + bounds.Height > area.Bottom Then newY = area.Bottom - bounds.Height
            If newY < area.Top Then newY = area.Top

            ' Location is assigned only when it differs, avoiding a needless move.
            If newX <> form.Left OrElse newY <> form.Top Then
                form.Location = New Point(newX, newY)
            End If
        End Sub

        ''' <summary>
        ''' Places a dialog offset down and right from its owner, taken from the argument or else
        ''' child.Owner, or centered on its own monitor when there is none, then clamps it into that
        ''' monitor's working area.
        ''' </summary>
        Public Shared Sub ApplyChildFormLocation(child As Form, owner As Form)
            If child Is Nothing OrElse child.IsDisposed Then Return

            child.StartPosition = FormStartPosition.Manual

            Dim ownerForm As Form = If(owner, child.Owner)
            Dim area As Rectangle
            Dim baseX As Integer
            Dim baseY As Integer

            If ownerForm IsNot Nothing AndAlso Not ownerForm.IsDisposed Then
                ' The working area comes from the owner's monitor, so the dialog opens on the same
                ' monitor as its owner.
                area = Screen.FromControl(ownerForm).WorkingArea
                ' The offset uses the desktop DPI scale; at 96 DPI the dialog lands 80 pixels
                ' right of and below the owner's corner.
                Dim offset As Integer = CInt(ChildOffsetLogicalPx * GetDpiScale(child))
                baseX = ownerForm.Left + offset
                baseY = ownerForm.Top + offset
            Else
                area = Screen.FromControl(child).WorkingArea
                baseX = area.Left + Math.Max(0, (area.Width - child.Width) \ 2)
                baseY = area.Top + Math.Max(0, (area.Height - child.Height) \ 2)
            End If

            ' Min is applied before Max, so a child larger than the area gets its left or top edge
            ' at the area's edge; with area right 1920 and width 600, an owner at 1500 plus 80
            ' gives 1580, pulled back to 1320.
            Dim maxX As Integer = area.Right - child.Width
            Dim maxY As Integer = area.Bottom - child.Height

            Dim finalX As Integer = Math.Max(area.Left, Math.Min(baseX, maxX))
            Dim finalY As Integer = Math.Max(area.Top, Math.Min(baseY, maxY))

            child.Location = New Point(finalX, finalY)
        End Sub

        ''' <summary>
        ''' Sets each button's MinimumSize to cover both the DevExpress best size plus a margin and
        ''' the measured text plus icon and padding, then grows the button to it without ever
        ''' shrinking it.
        ''' </summary>
        Public Shared Sub EnsureButtonsFitText(form As Form, ParamArray buttons() As SimpleButton)
            If buttons Is Nothing OrElse buttons.Length = 0 Then Return

            ' A null form still gives a scale of 1.0, because GetDpiScale returns early.
            Dim scale As Double = GetDpiScale(form)

            ' These constants are 96-DPI values; at scale 1.5 the 36, 32, 24, 14 and 16 become 54,
            ' 48, 36, 21 and 24.
            Dim minHorizontalPadding As Integer = CInt(36 * scale)
            Dim buttonHeight As Integer = CInt(32 * scale)
            Dim svgIconWidth As Integer = CInt(24 * scale)
            Dim minVerticalPadding As Integer = CInt(14 * scale)
            Dim measurementErrorMargin As Integer = CInt(16 * scale)

            For Each btn As SimpleButton In buttons
                ' Null or disposed entries are skipped, so callers can pass buttons that may not
                ' exist.
                If btn Is Nothing OrElse btn.IsDisposed Then Continue For

                ' The appearance font is measured only when UseFont is set and a font is assigned;
                ' otherwise the control's Font is used.
                Dim targetFont As Font = If(btn.Appearance.Options.UseFont AndAlso btn.Appearance.Font IsNot Nothing, btn.Appearance.Font, btn.Font)
                Dim textSize As Size = TextRenderer.MeasureText(btn.Text, targetFont)

                ' Only an SVG image reserves icon width; any other image adds nothing.
                Dim iconWidth As Integer = If(btn.ImageOptions.SvgImage IsNot Nothing, svgIconWidth, 0)
                Dim bestSize As Size = btn.CalcBestSize()

                ' At scale 1.0, text 80 wide with an SVG icon and a best width of 110 gives the
                ' larger of 126 and 140, so 140.
                Dim minW As Integer =
                    Math.Max(bestSize.Width + measurementErrorMargin,
                             textSize.Width + iconWidth + minHorizontalPadding)
                ' Height is the largest of 32, text height plus 14, and best height plus 4, all
                ' scaled; text 15 high with a best height of 28 gives 32.
                Dim minH As Integer =
                    Math.Max(bestSize.Height + CInt(4 * scale),
                             Math.Max(buttonHeight, textSize.Height + minVerticalPadding))

                btn.MinimumSize = New Size(minW, minH)
                ' A larger size already set on the button is kept.
                btn.Size = New Size(Math.Max(btn.Width, minW),
                                    Math.Max(btn.Height, minH))
            Next
        End Sub

    End Class
End Namespace
