Imports System.Security.Cryptography
Imports System.Threading
Imports ComponentFactory.Krypton.Toolkit
Imports Microsoft.Win32

''' <summary>
''' The library's forms: CommonForm and its theme menu, ProgressForm, BorderlessOverlayForm,
''' ToolTipForm with InfoIcon, and PolicyPasswordForm.
''' </summary>
Public Class FormTests

    <Fact>
    Public Sub CommonFormsTakeTheGlobalPaletteAndTheThemeMenuChangesIt()
        ' The user-global key holds the palette (under the name "Pallete", spelled as the library
        ' stores it) and the chrome flag; both values are saved and restored in Finally.
        Dim key As RegistryKey = AppRegistry.GetUserGlobalKey()
        Dim savedPalette As Object = key.GetValue("Pallete")
        Dim savedChrome As Object = key.GetValue("AllowFormChrome")
        ' The palette mode is read through a KryptonManager instance, while the mode itself is
        ' global, which is why a fresh manager can restore it later.
        Dim savedMode As PaletteModeManager = New KryptonManager().GlobalPaletteMode
        Dim savedAllow As Boolean = KryptonManager.AllowFormChrome
        ' Results are captured on the UI thread and asserted only after Finally has restored the
        ' settings, so a failing assert cannot skip the restore.
        Dim markedAtOpening As String = Nothing
        Dim stored As Object = Nothing
        Dim chrome As Boolean = True
        Dim systemBack, systemFore, otherBack As Color
        Dim blueA, blueB As Boolean
        Dim blueFore As Color
        Try
            ' Both stored values are preset, so the new forms must read the blue palette and
            ' chrome off from the registry.
            key.SetValue("Pallete", CInt(PaletteModeManager.Office2007Blue), RegistryValueKind.DWord)
            key.SetValue("AllowFormChrome", 0, RegistryValueKind.DWord)
            UiThread.Run(
                Sub()
                    Dim a As New CommonForm
                    Dim b As New CommonForm
                    a.Show()
                    b.Show()
                    ' The options button of the first form drops down the theme menu.
                    Dim menu As ContextMenuStrip = a.ButtonSpecs(0).ContextMenuStrip
                    menu.Show(a, Point.Empty)
                    ' Exactly one item is checked when the menu opens, and it must name the
                    ' palette read from the registry.
                    markedAtOpening = menu.Items.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Checked).Text
                    ' Picking a palette on one form stores it in the registry and repaints every
                    ' open CommonForm, as the readings from b show.
                    menu.Items.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Text = "ProfessionalSystem").PerformClick()
                    menu.Close()
                    stored = key.GetValue("Pallete")
                    chrome = KryptonManager.AllowFormChrome
                    ' Under the system palette the primary header takes ActiveCaption and the
                    ' form's ForeColor takes ControlText.
                    systemBack = a.Palette.GetBackColor1(PaletteBackStyle.HeaderPrimary, PaletteState.Normal)
                    systemFore = a.ForeColor
                    otherBack = b.Palette.GetBackColor1(PaletteBackStyle.HeaderPrimary, PaletteState.Normal)

                    ' Back to the blue palette, from the menu of the second form.
                    b.ButtonSpecs(0).ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Text = "Office2007Blue").PerformClick()
                    blueA = TypeOf a.Palette Is PaletteOffice2007Blue
                    blueB = TypeOf b.Palette Is PaletteOffice2007Blue
                    blueFore = a.ForeColor
                    a.Close()
                    b.Close()
                End Sub)
        Finally
            Restore(key, "Pallete", savedPalette)
            Restore(key, "AllowFormChrome", savedChrome)
            KryptonManager.AllowFormChrome = savedAllow
            Dim manager As New KryptonManager
            manager.GlobalPaletteMode = savedMode
        End Try

        Assert.Equal("Office2007Blue", markedAtOpening)
        Assert.Equal(CInt(PaletteModeManager.ProfessionalSystem), stored)
        Assert.False(chrome)
        Assert.Equal(SystemColors.ActiveCaption.ToArgb(), systemBack.ToArgb())
        Assert.Equal(SystemColors.ControlText.ToArgb(), systemFore.ToArgb())
        Assert.Equal(SystemColors.ActiveCaption.ToArgb(), otherBack.ToArgb())
        Assert.True(blueA)
        Assert.True(blueB)
        Assert.Equal(Color.FromArgb(21, 66, 139).ToArgb(), blueFore.ToArgb())
    End Sub

    ''' <summary>
    ''' A value that did not exist before is deleted; False makes DeleteValue ignore a value that is
    ''' already gone, and SetValue stores an Integer as a DWORD.
    ''' </summary>
    Private Shared Sub Restore(ByVal key As RegistryKey, ByVal name As String, ByVal value As Object)
        If value Is Nothing Then
            key.DeleteValue(name, False)
        Else
            key.SetValue(name, value)
        End If
    End Sub

    <Fact>
    Public Sub ProgressFormRunsTheWorkOnAThreadAndClosesWhenItEnds()
        Dim ui As Thread = Nothing
        Dim worker As Thread = Nothing
        Dim shown As ProgressForm = Nothing
        Dim topMost, marquee, barShown As Boolean
        UiThread.Run(
            Sub()
                ui = Thread.CurrentThread
                ' The handler is registered before the form opens; the predicate selects it and
                ' the callback reads its state while it is on screen.
                UiThread.OnceOpen(Function(f) TypeOf f Is ProgressForm,
                                  Sub(f)
                                      shown = DirectCast(f, ProgressForm)
                                      topMost = f.TopMost
                                      marquee = shown.ProgressBar.Style = ProgressBarStyle.Marquee
                                      barShown = shown.ProgressBar.Visible
                                  End Sub)
                ' By the time UiThread.Run returns, the work has run on its own thread and the
                ' form has closed and been disposed.
                ProgressForm.Run(Sub()
                                     worker = Thread.CurrentThread
                                     ' The sleep keeps the work alive long enough for the form to
                                     ' open and be inspected.
                                     Thread.Sleep(300)
                                 End Sub, True)
            End Sub, 3000)

        Assert.NotNull(worker)
        Assert.NotSame(ui, worker)
        Assert.False(worker.IsAlive)
        Assert.NotNull(shown)
        Assert.True(topMost)
        Assert.True(marquee)
        Assert.True(barShown)
        Assert.True(shown.IsDisposed)
    End Sub

    <Fact>
    Public Sub ProgressFormCancelStopsTheWorkAndCallsBackAndWorkThatEndsAtOnceStillCloses()
        Dim finished As Boolean
        Dim callbacks As Integer
        ' Uninterrupted, the work needs about 500 x 10 ms = 5 seconds, more than the 3-second run,
        ' so finished can stay False only if Cancel stopped it.
        Dim work As New Thread(Sub()
                                   For i As Integer = 1 To 500
                                       Thread.Sleep(10)
                                   Next
                                   finished = True
                               End Sub)
        Dim form As ProgressForm = Nothing
        Dim instant As ProgressForm = Nothing
        UiThread.Run(
            Sub()
                form = New ProgressForm
                ' Cancel is called the moment the dialog opens.
                UiThread.OnceOpen(Function(f) f Is form, Sub(f) form.Cancel())
                form.ShowProgress(ProgressForm.ProgressOptions.ShowModal Or ProgressForm.ProgressOptions.ShowProgressBar, work, Sub() callbacks += 1)

                ' Work that is over before the dialog is up.
                instant = New ProgressForm
                ' A thread that returns at once with no callback: the modal dialog must still
                ' close by itself rather than wait for the time limit.
                instant.ShowProgress(ProgressForm.ProgressOptions.ShowModal, New Thread(Sub() Return), Nothing)
            End Sub, 3000)

        ' The cancelled work must end within a second, with the callback called exactly once.
        Assert.True(work.Join(1000))
        Assert.False(finished)
        Assert.Equal(1, callbacks)
        Assert.True(form.IsDisposed)
        Assert.True(instant.IsDisposed)
    End Sub

    <Fact>
    Public Sub BorderlessOverlayFormCoversTheMonitorUnderTheMouseEachTimeItShows()
        Dim first, second As Rectangle
        Dim border As FormBorderStyle
        Dim topMost, inTaskbar As Boolean
        Dim screenBounds As Rectangle = Rectangle.Empty
        Dim shot As Size
        UiThread.Run(
            Sub()
                screenBounds = Screen.PrimaryScreen.Bounds
                ' The screen as the one monitor, and a scaled capture of it.
                Assert.Equal(1, ScreenSnapshot.Monitors.Count)
                Assert.Equal(screenBounds, ScreenSnapshot.Monitors.Bounds)
                shot = ScreenSnapshot.Monitors.CaptureScaled(32, 24).Size
                ' The cursor is placed on the primary screen, the monitor the overlay is expected
                ' to cover.
                Cursor.Position = New Point(20, 20)
                Using f As New BorderlessOverlayForm
                    ' Bounds are set before each Show, yet both times Show replaces them with the
                    ' monitor's bounds.
                    f.Bounds = New Rectangle(5, 5, 50, 50)
                    f.Show()
                    first = f.Bounds
                    f.Hide()
                    f.Bounds = New Rectangle(100, 100, 30, 30)
                    f.Show()
                    second = f.Bounds
                    ' The overlay is borderless, top-most and kept out of the taskbar.
                    border = f.FormBorderStyle
                    topMost = f.TopMost
                    inTaskbar = f.ShowInTaskbar
                    f.Close()
                End Using
            End Sub, 3000)

        Assert.Equal(New Size(32, 24), shot)
        Assert.Equal(screenBounds, first)
        Assert.Equal(screenBounds, second)
        Assert.Equal(FormBorderStyle.None, border)
        Assert.True(topMost)
        Assert.False(inTaskbar)
    End Sub

    <Fact>
    Public Sub ToolTipFormShowsNearTheCursorWithinTheScreenAndItsMaxWidth()
        Dim area As Rectangle
        Dim visible As Boolean
        Dim below, above, pulledBack As Rectangle
        Dim wide As Size
        Dim maxWidth As Integer
        Dim textWidth As Integer
        Dim frameless, inTaskbar, topMost As Boolean
        UiThread.Run(
            Sub()
                ' The working area excludes the taskbar, and the placements below are checked
                ' against it.
                area = Screen.PrimaryScreen.WorkingArea
                Using owner As New Form, tip As New ToolTipForm
                    tip.ToolTipInfo.Title = "Title"
                    tip.ToolTipInfo.Contents = "Body"
                    ' The body text's width is measured so the tip can be shown to be wider than
                    ' its text.
                    textWidth = TextRenderer.MeasureText("Body", tip.Font).Width
                    Cursor.Position = New Point(500, 400)
                    tip.ShowNearCursor(owner)
                    ' Mono sets a window's Bounds from the X server's reports of it, and one from
                    ' before the move can come in while Show runs: each check waits until the tip's
                    ' Bounds hold the place it was put.
                    UiThread.PumpUntil(Function() tip.Location = New Point(484, 416), 500)
                    visible = tip.Visible
                    ' A client area equal to the window size means the tip has no frame.
                    frameless = tip.ClientSize = tip.Size
                    inTaskbar = tip.ShowInTaskbar
                    topMost = tip.TopMost
                    below = tip.Bounds
                    ' Five pixels above the bottom there is no room below, so the tip goes above,
                    ' its bottom edge 8 pixels over the cursor.
                    Cursor.Position = New Point(500, area.Bottom - 5)
                    tip.ShowNearCursor(owner)
                    UiThread.PumpUntil(Function() tip.Location = New Point(484, area.Bottom - 5 - below.Height - 8), 500)
                    above = tip.Bounds
                    ' Near the right edge x would be area.Right - 21, which runs off the area, so
                    ' the tip is pulled back until its right edge meets area.Right while y stays
                    ' 416.
                    Cursor.Position = New Point(area.Right - 5, 400)
                    tip.ShowNearCursor(owner)
                    UiThread.PumpUntil(Function() tip.Location = New Point(area.Right - below.Width, 416), 500)
                    pulledBack = tip.Bounds
                    ' Setting the contents resizes the tip: 80 words widen it up to MaxWidth and
                    ' wrap the text to more than three times the first height.
                    tip.ToolTipInfo.Contents = String.Join(" ", Enumerable.Repeat("words", 80))
                    wide = tip.Size
                    maxWidth = tip.MaxWidth
                    tip.Hide()
                End Using
            End Sub, 3000)

        Assert.True(visible)
        Assert.True(frameless)
        Assert.False(inTaskbar)
        Assert.True(topMost)
        Assert.Equal(New Point(484, 416), below.Location)
        Assert.True(below.Width > textWidth)
        Assert.Equal(New Point(484, area.Bottom - 5 - below.Height - 8), above.Location)
        Assert.Equal(area.Right - below.Width, pulledBack.X)
        Assert.Equal(416, pulledBack.Y)
        Assert.InRange(wide.Width, below.Width, maxWidth)
        Assert.True(wide.Height > 3 * below.Height)
    End Sub

    <Fact>
    Public Sub ToolTipFormDrawsItsFrameAroundTheWholeWindowWhenAStripIsRepainted()
        Dim top, across As Color
        UiThread.Run(
            Sub()
                ' The image gives the tip a size, and the 200x200 bitmap must cover the whole
                ' window.
                Using tip As New ToolTipForm With {.BorderColor = Color.Red}, shot As New Bitmap(200, 200)
                    tip.ToolTipInfo.Image = New Bitmap(100, 60)
                    Using g As Graphics = Graphics.FromImage(shot)
                        ' The paint request covers only a 10-pixel strip at y 40, and OnPaint is
                        ' protected, so it is invoked through reflection.
                        Dim strip As New PaintEventArgs(g, New Rectangle(0, 40, tip.Width, 10))
                        GetType(ToolTipForm).GetMethod("OnPaint", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(tip, {strip})
                    End Using
                    ' Row 0 lies outside the strip yet turns red, so the frame is drawn around the
                    ' whole window; row 40 in the middle is interior and not red.
                    top = shot.GetPixel(tip.Width \ 2, 0)
                    across = shot.GetPixel(tip.Width \ 2, 40)
                End Using
            End Sub, 3000)

        Assert.Equal(Color.Red.ToArgb(), top.ToArgb())
        Assert.NotEqual(Color.Red.ToArgb(), across.ToArgb())
    End Sub

    <Fact>
    Public Sub InfoIconShowsItsTextAsATipWhileTheMouseRestsOnIt()
        Dim tip As ToolTipForm = Nothing
        Dim title As String = Nothing
        Dim hidden As Boolean
        UiThread.Run(
            Sub()
                Using host As New Form
                    ' A manual start position makes the host stay at the given bounds, away from
                    ' the cursor at (50, 50).
                    host.StartPosition = FormStartPosition.Manual
                    host.Bounds = New Rectangle(100, 100, 200, 150)
                    Dim icon As New InfoIcon
                    icon.Text = "About this setting"
                    icon.IconKind = InfoIcon.DisplayMode.Warning
                    icon.Location = New Point(20, 20)
                    host.Controls.Add(icon)
                    Cursor.Position = New Point(50, 50)
                    host.Show()
                    ' PumpUntil keeps messages flowing until the condition holds and reports
                    ' whether it did.
                    UiThread.PumpUntil(Function() host.Visible)
                    ' The user rests the mouse on the icon, then moves it away.
                    Cursor.Position = icon.PointToScreen(New Point(8, 8))
                    ' The If keeps a tip that never appears from failing inside the UI run; tip
                    ' stays Nothing and the asserts afterwards report it.
                    If UiThread.PumpUntil(Function() Application.OpenForms.OfType(Of ToolTipForm)().Any(Function(f) f.Visible)) Then
                        tip = Application.OpenForms.OfType(Of ToolTipForm)().First()
                        title = tip.ToolTipInfo.Title
                        Cursor.Position = New Point(50, 50)
                        ' Moving the cursor away must hide the tip again.
                        hidden = UiThread.PumpUntil(Function() Not tip.Visible)
                    End If
                    host.Close()
                End Using
            End Sub, 4000)

        Assert.NotNull(tip)
        Assert.Equal("About this setting", title)
        Assert.True(hidden)
    End Sub

    <Fact>
    Public Sub OptionsFormClosesWithOkOnTheRightPasswordAndWithCancel()
        Dim hash As Byte()
        Using md5 As MD5 = MD5.Create()
            ' The form receives only the MD5 of the UTF-16 bytes of the password, and the typed
            ' text must hash to the same value.
            hash = md5.ComputeHash(System.Text.Encoding.Unicode.GetBytes("secret"))
        End Using
        Dim okResult, cancelResult As DialogResult
        UiThread.Run(
            Sub()
                Using f As New PolicyPasswordForm(hash)
                    UiThread.OnceOpen(Function(x) x Is f, Sub(x)
                                                             ' Single requires the form to have exactly one
                                                             ' TextBox.
                                                             x.Controls.OfType(Of TextBox)().Single().Text = "secret"
                                                             UiThread.Press(x, "OK")
                                                         End Sub)
                    ' ShowDialog blocks until the OnceOpen callback, running while the dialog is
                    ' up, presses a button.
                    okResult = f.ShowDialog()
                End Using
                Using f As New PolicyPasswordForm(hash)
                    UiThread.OnceOpen(Function(x) x Is f, Sub(x)
                                                             x.Controls.OfType(Of TextBox)().Single().Text = "secret"
                                                             ' Cancel ends the dialog with Cancel even when the
                                                             ' password typed is the right one.
                                                             UiThread.Press(x, "Cancel")
                                                         End Sub)
                    cancelResult = f.ShowDialog()
                End Using
            End Sub, 3000)

        Assert.Equal(DialogResult.OK, okResult)
        Assert.Equal(DialogResult.Cancel, cancelResult)
    End Sub

End Class
