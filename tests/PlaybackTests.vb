Imports System.IO

''' <summary>
''' The playback window as the host's Startup creates it, and the rules it rests on.
''' The sample is 8 x 4 RGB pixels, 60 frames of 50 ms: frames 0-19 light one red pixel each,
''' 20-39 light every pixel half green, 40-59 are dark; a note sits on frame 20.
''' </summary>
Public Class PlaybackTests

    ''' <summary>
    ''' Opens the sample, pauses through the host's F7 and goes to the frame.
    ''' </summary>
    Private Shared Function OpenAt(frame As Integer, Optional change As Action(Of XmlDocument) = Nothing) As GridEditorPlayback
        ' The host's F7 item is clicked before the frame is typed, so the window is already paused
        ' when the frame box takes the number. TransportFollowsTheHost shows that F7 puts
        ' m_vixstate at 1.
        Dim playback As GridEditorPlayback = OpenPlayback(change)
        HostItem(playback, "F7").PerformClick()
        TypeFrame(playback, frame.ToString)
        Return playback
    End Function

    ''' <summary>
    ''' The playback window must be an MDI child of a HostWindow, because its MdiParent is cast to
    ''' one before the host's item is looked up by its key text.
    ''' </summary>
    Private Shared Function HostItem(playback As GridEditorPlayback, key As String) As ToolStripItem
        Return Harness.HostItem(CType(playback.MdiParent, HostWindow), key)
    End Function

    ''' <summary>
    ''' The host's Sequence is cast to EventSequence so that the tests can read EventValues, indexed
    ''' (channel, frame), and LoadableData. Both casts need the window to sit in a HostWindow.
    ''' </summary>
    Private Shared Function SequenceOf(playback As GridEditorPlayback) As EventSequence
        Return CType(CType(playback.MdiParent, HostWindow).Sequence, EventSequence)
    End Function

    Private Shared Sub Click(playback As GridEditorPlayback, item As String)
        ' The window's own toolbar or menu item is read from its private field by name and
        ' clicked, which runs the same handler a user's click would run.
        GetField(Of ToolStripItem)(playback, item).PerformClick()
    End Sub

    ''' <summary>
    ''' Types into the frame box and presses Enter.
    ''' </summary>
    Private Shared Sub TypeFrame(playback As GridEditorPlayback, text As String)
        Dim box As ToolStripTextBox = GetField(Of ToolStripTextBox)(playback, "currentFrameToolStripTextBox")
        ' The box is made the window's ActiveControl first, so the Enter that follows counts as a
        ' key typed in the box. ChrW(13) is the carriage return that Enter sends.
        playback.ActiveControl = box.Control
        box.Text = text
        CallMethod(box, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
    End Sub

    ''' <summary>
    ''' Presses the keys on the X server (xdotool's names), as the keyboard sends them to the
    ''' control that has the focus.
    ''' </summary>
    Private Shared Sub PressKeys(playback As GridEditorPlayback, keys As String)
        ' xdotool receives the window's handle as a number, together with the key names.
        ' WaitForExit lets every key reach the window before Pump runs the queued messages, so the
        ' assertions that follow see the result.
        Process.Start("xdotool", "key --window " & playback.Handle.ToInt64 & " " & keys).WaitForExit()
        Pump()
    End Sub

    ''' <summary>
    ''' Clicks the mouse button (xdotool's number) on the point of the control, as a user does.
    ''' </summary>
    Private Shared Sub RealClick(control As Control, at As Point, button As Integer)
        ' xdotool works in screen coordinates, so the control-relative point is converted first.
        Dim screen As Point = control.PointToScreen(at)
        ' --sync makes xdotool wait until the pointer has reached the point before it clicks.
        Process.Start("xdotool", String.Format("mousemove --sync {0} {1} click {2}", screen.X, screen.Y, button)).WaitForExit()
        Pump()
        ' Afterwards the pointer is parked at the screen origin, away from the control, so later
        ' steps do not begin with it over the grid.
        Process.Start("xdotool", "mousemove 0 0").WaitForExit()
    End Sub

    Private Shared Function Frame(playback As GridEditorPlayback) As Integer
        ' m_curframe holds the window's current frame, the one that navigation and painting act
        ' on.
        Return GetField(Of Integer)(playback, "m_curframe")
    End Function

    ''' <summary>
    ''' Presses the mouse button on the centre of the cell.
    ''' </summary>
    Private Shared Sub MouseOn(playback As GridEditorPlayback, column As Integer, row As Integer, button As MouseButtons)
        ' Cells are 9 pixels apart on the grid picture (the 8 x 4 sample gives 72 x 36), and the
        ' +4 puts the press at a cell's middle. For example, column 2, row 1 is pressed at (22,
        ' 13).
        Mouse(GetField(Of PictureBox)(playback, "pictureBoxShowGrid"), "OnMouseDown", button, column * 9 + 4, row * 9 + 4)
    End Sub

    ''' <summary>
    ''' The red, green and blue values of the cell's pixel in the frame.
    ''' </summary>
    Private Shared Function PixelValues(playback As GridEditorPlayback, column As Integer, row As Integer, at As Integer) As Integer()
        ' Pixels take three channels each and are laid out row by row across 8 columns. Column 7,
        ' row 3 is pixel 31, so its channels are 93-95, the last three of the 96.
        Dim first As Integer = (row * 8 + column) * 3
        Dim values As Byte(,) = SequenceOf(playback).EventValues
        Return {values(first, at), values(first + 1, at), values(first + 2, at)}
    End Function

    Private Shared Function Cells(playback As GridEditorPlayback) As UInteger(,)
        ' m_bkgImageBuffer is indexed (row, column) and holds one ARGB word per cell; lit red
        ' reads &HFFFF0000 and dark reads 0.
        Return GetField(Of UInteger(,))(playback, "m_bkgImageBuffer")
    End Function

    Private Shared Sub EditNote(playback As GridEditorPlayback, text As String)
        Dim box As TextBox = GetField(Of TextBox)(playback, "notesTextBox")
        box.Text = text
        ' The note is only taken in when the box is left, so OnLeave is called after the text is
        ' set.
        CallMethod(box, "OnLeave", EventArgs.Empty)
    End Sub

    Private Shared Sub SetPixelType(doc As XmlDocument, type As String)
        ' The XPath picks the Grid Editor plug-in's PixelType in the setup. If the node is
        ' missing, the property set throws.
        doc.SelectSingleNode("//PlugIn[@name='Grid Editor']/PixelType").InnerText = type
    End Sub

    <Fact>
    Public Sub OpensOnTheSetupWithItsSavedWindowSettings()
        Dim playback As GridEditorPlayback = Nothing
        OnUi(Sub()
                 playback = OpenPlayback(Sub(doc)
                                     ' The grid takes its background image from the Adjustable
                                     ' preview plug-in in the same setup, so the window has an
                                     ' image to show.
                                     Dim grid As XmlNode = doc.SelectSingleNode("//PlugIn[@name='Grid Editor']")
                                     grid.SelectSingleNode("BackgroundImage").InnerText = doc.SelectSingleNode("//PlugIn[@name='Adjustable preview']/BackgroundImage").InnerText
                                     ' The Playback section holds saved WindowSettings for grid 1:
                                     ' position 30,40, size 400 x 250, no scroll, notes hidden.
                                     ' The assertions below check that the window opens with them.
                                     doc.SelectSingleNode("//GridEditor").InnerXml &= "<Playback><WindowSettings grid='1'><Location>30,40</Location><Size>400,250</Size><Scroll>0,0,0,0</Scroll><ShowNotes>False</ShowNotes></WindowSettings></Playback>"
                                 End Sub)
                 ' 96 channels is the sample's 32 pixels at three channels each.
                 Assert.Equal("Matrix [1: 1..96] - Playback", playback.Text)
                 Assert.Equal(New Rectangle(30, 40, 400, 250), playback.Bounds)
                 Assert.False(GetField(Of TextBox)(playback, "notesTextBox").Visible)
                 Dim picture As PictureBox = GetField(Of PictureBox)(playback, "pictureBoxShowGrid")
                 Assert.NotNull(picture.BackgroundImage)
                 ' 72 x 36 is 8 columns and 4 rows at 9 pixels per cell.
                 Assert.Equal(New Size(72, 36), picture.Size)
                 Assert.Equal(8, GetField(Of Integer)(playback, "m_cellSize"))
                 ' m_chwidth is 3 for the sample's RGB pixels, and m_outline has one entry for
                 ' each of the 32 pixels.
                 Assert.Equal(3, GetField(Of Integer)(playback, "m_chwidth"))
                 Assert.Equal(32, GetField(Of Dictionary(Of UInteger, List(Of Integer)))(playback, "m_outline").Count)
                 Assert.Equal("all pixels green", GetField(Of SortedList(Of Integer, String))(playback, "m_notes")(20))
             End Sub)
    End Sub

    <Fact>
    Public Sub OpensOnASetupWithNoDisplay()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenPlayback(Sub(doc)
                                                               Dim grid As XmlNode = doc.SelectSingleNode("//PlugIn[@name='Grid Editor']")
                                                               ' With the Display node removed, the window must
                                                               ' still open on the setup.
                                                               grid.RemoveChild(grid.SelectSingleNode("Display"))
                                                           End Sub)
                 Pump()
                 ' The timeline's maximum is the last frame of 60, which is 59. Pump lets any
                 ' pending messages run before it is read.
                 Assert.Equal(59, GetField(Of MyCustomControls.ToolStripTrackBar)(playback, "timelineToolStripTrackBar").Maximum)
             End Sub)
    End Sub

    <Fact>
    Public Sub ShowsTheRunningSequenceLiveUntilItsEnd()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenPlayback()
                 Dim host As HostWindow = CType(playback.MdiParent, HostWindow)
                 ' 400 ms of live play is about 8 frames at 50 ms each, so the host is still
                 ' inside the red frames 0-19.
                 Pump(400)
                 ' The last frame sent, one of 0-19, lights just its own pixel red.
                 Dim shown As Integer = GetField(Of Integer)(host.SequenceWindow, "m_frame") - 1
                 Assert.InRange(shown, 1, 19)
                 ' Frame n lights pixel n, which is at row n \ 8 and column n Mod 8. For frame 10
                 ' that is row 1, column 2.
                 Assert.Equal(&HFFFF0000UI, Cells(playback)(shown \ 8, shown Mod 8))
                 ' Only that one cell is lit: earlier red frames leave nothing behind on the grid.
                 Assert.Single(Cells(playback).Cast(Of UInteger).Where(Function(c) c <> 0))
                 ' At the end the host stops, and the playback window asks and closes.
                 Dialogs.Expect(Reply(DialogResult.No, "Save"))
                 Dim clock As Stopwatch = Stopwatch.StartNew()
                 ' The 60 frames run 3 s. The 15 s limit stops the loop from hanging if the window
                 ' never closes, and the assertion after it then fails.
                 Do Until playback.IsDisposed OrElse clock.ElapsedMilliseconds > 15000
                     Pump(50)
                 Loop
                 Assert.True(playback.IsDisposed)
                 ' After the host stops, its time item is back at 0:00.
                 Assert.Equal("0:00", Harness.HostItem(host, "0:").Text)
             End Sub)
    End Sub

    <Theory>
    <InlineData("Mono", &HC8C86432UI)>
    <InlineData("R/G", &HC8C87800UI)>
    <InlineData("RGB", &HC8C86432UI)>
    <InlineData("RGBW", &HC8C87878UI)>
    <InlineData("RGWB", &HC8C86478UI)>
    Public Sub ColoursTheCellPerPixelType(type As String, expected As UInteger)
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenPlayback(Sub(doc) SetPixelType(doc, type))
                 ' 96 values, one per channel. Only the first four are set (200, 100, 50, 120), so
                 ' every pixel type sees the same bytes for pixel 0.
                 Dim values(95) As Byte
                 values(0) = 200
                 values(1) = 100
                 values(2) = 50
                 values(3) = 120
                 playback.UpdateWith(values)
                 ' The expected value is an ARGB word read byte by byte. For RGB, &HC8C86432 is
                 ' 200, 200, 100, 50: a first byte of 200, then the three channel values.
                 Assert.Equal(expected, Cells(playback)(0, 0))
             End Sub)
    End Sub

    <Fact>
    Public Sub RedirectOutputsShowsEachPixelWhereItsOutputGoesOnARange()
        OnUi(Sub()
                 ' From channel 4 on, pixels 1 and 2 (channels 4-6 and 7-9) swap their outputs.
                 Dim playback As GridEditorPlayback = OpenPlayback(Sub(doc)
                                                               Dim grid As XmlNode = doc.SelectSingleNode("//PlugIn[@name='Grid Editor']")
                                                               grid.SelectSingleNode("RedirectOutputs").InnerText = "True"
                                                               ' Redirection starts at channel 4, which is channel
                                                               ' index 3.
                                                               grid.Attributes("from").Value = "4"
                                                               Dim channels As XmlNodeList = doc.SelectNodes("/Program/Channels/Channel")
                                                               For ch As Integer = 3 To 8
                                                                   ' For indices 3 to 8 the outputs become 6, 7, 8, 3,
                                                                   ' 4, 5, so channels 4-6 go to outputs 6-8 and
                                                                   ' channels 7-9 go to outputs 3-5.
                                                                   channels(ch).Attributes("output").Value = ((ch Mod 6) + 3).ToString
                                                               Next
                                                           End Sub)
                 ' 93 values are the 96 channels less the 3 before channel 4. values(0) is set to
                 ' 255, and the test expects red on pixel 2 and nothing on pixel 1.
                 Dim values(92) As Byte
                 values(0) = 255
                 playback.UpdateWith(values)
                 Assert.Equal(&HFFFF0000UI, Cells(playback)(0, 2))
                 Assert.Equal(0UI, Cells(playback)(0, 1))
             End Sub)
    End Sub

    <Fact>
    Public Sub TransportFollowsTheHost()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenPlayback()
                 ' m_vixstate is read as a number: 0 while playing, 1 while paused and 2 once
                 ' stopped, as the steps below show.
                 Dim state As Func(Of Integer) = Function() CInt(GetField(Of Object)(playback, "m_vixstate"))
                 Dim hostTimer As Timer = GetField(Of Timer)(CType(playback.MdiParent, HostWindow).SequenceWindow, "m_timer")
                 HostItem(playback, "F7").PerformClick()
                 Assert.Equal(1, state())
                 Click(playback, "playPauseToolStripButton")
                 Assert.Equal(0, state())
                 ' Play and pause in the window start and stop the host's timer, so host and
                 ' window stay in step.
                 Assert.True(hostTimer.Enabled)
                 Click(playback, "playPauseToolStripButton")
                 Assert.Equal(1, state())
                 Assert.False(hostTimer.Enabled)
                 Dim time As ToolStripItem = HostItem(playback, "0:")
                 time.Text = "0:02"
                 ' Setting the host's time to 0:02 makes m_adjtime equal to the stopwatch's
                 ' elapsed milliseconds less 2000, so elapsed minus m_adjtime reads as the host's
                 ' 2 s.
                 Assert.Equal(GetField(Of Stopwatch)(playback, "m_stopwatch").ElapsedMilliseconds - 2000, GetField(Of Long)(playback, "m_adjtime"))
                 ' Stopping from Pause: the window clicks the host's Play and Stop, then closes.
                 Dialogs.Expect(Reply(DialogResult.No, "Save"))
                 HostItem(playback, "F8").PerformClick()
                 Assert.Equal(2, state())
                 ' Pump lets the close that F8 starts finish before the window is checked for
                 ' disposal.
                 Pump()
                 Assert.True(playback.IsDisposed)
                 Assert.False(hostTimer.Enabled)
             End Sub)
    End Sub

    <Fact>
    Public Sub NavigatesFramesWhilePaused()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(10)
                 Assert.Equal(10, Frame(playback))
                 Click(playback, "nextFrameToolStripButton")
                 Assert.Equal(11, Frame(playback))
                 ' Two steps back from 11 gives 9.
                 Click(playback, "prevFrameToolStripButton")
                 Click(playback, "prevFrameToolStripButton")
                 Assert.Equal(9, Frame(playback))
                 Click(playback, "lastFrameToolStripButton")
                 Assert.Equal(59, Frame(playback))
                 ' Next on the last frame stays there.
                 Click(playback, "nextFrameToolStripButton")
                 Assert.Equal(59, Frame(playback))
                 ' The recent-frame button goes back to 9, the frame left when the last-frame jump
                 ' was made.
                 Click(playback, "recentFrameToolStripButton")
                 Assert.Equal(9, Frame(playback))
                 Click(playback, "firstFrameToolStripButton")
                 Assert.Equal(0, Frame(playback))
                 Dim timeline As MyCustomControls.ToolStripTrackBar = GetField(Of MyCustomControls.ToolStripTrackBar)(playback, "timelineToolStripTrackBar")
                 timeline.Value = 25
                 Assert.Equal(25, Frame(playback))
                 TypeFrame(playback, "0:01.500")
                 ' 0:01.500 is 1500 ms, and 1500 ms at 50 ms per frame is frame 30.
                 Assert.Equal(30, Frame(playback))
                 ' Left in the frame box is the box's own; outside the text boxes Left and Right step.
                 PressKeys(playback, "Left")
                 Assert.Equal(30, Frame(playback))
                 timeline.Focus()
                 ' OnKeyDown is called on the window directly, with the focus on the timeline,
                 ' outside both text boxes.
                 CallMethod(playback, "OnKeyDown", New KeyEventArgs(Keys.Right))
                 Assert.Equal(31, Frame(playback))
                 timeline.Focus()
                 CallMethod(playback, "OnKeyDown", New KeyEventArgs(Keys.Left))
                 Assert.Equal(30, Frame(playback))
                 ' That leaves the focus in the notes box, where Ctrl+X and Left are the box's own.
                 PressKeys(playback, "ctrl+x Left")
                 Assert.Equal(30, Frame(playback))
                 ' Frame 30 lies in the half-green range, so channel 1 (pixel 0's green) still
                 ' holding 128 shows that Ctrl+X cut no frame data.
                 Assert.Equal(128, SequenceOf(playback).EventValues(1, 30))
             End Sub)
    End Sub

    <Fact>
    Public Sub AnEmptyNextFrameTakesThePreviousFramesValues()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(39)
                 Click(playback, "nextFrameToolStripButton")
                 ' Frame 40 starts the dark range. Stepping into it from 39 copies 39's values, so
                 ' the last pixel, at column 7, row 3, keeps its green 128.
                 Assert.Equal({0, 128, 0}, PixelValues(playback, 7, 3, 40))
                 Click(playback, "nextFrameToolStripButton")
                 ' The copied frame 40 is no longer empty, so the step to 41 carries the same
                 ' values on.
                 Assert.Equal({0, 128, 0}, PixelValues(playback, 7, 3, 41))
                 TypeFrame(playback, "5")
                 Click(playback, "nextFrameToolStripButton")
                 ' Frame 6 has its own red pixel, so it is not overwritten.
                 Assert.Equal({0, 0, 0}, PixelValues(playback, 5, 0, 6))
             End Sub)
    End Sub

    <Theory>
    <InlineData("99:00")>
    <InlineData("60")>
    <InlineData("next")>
    <InlineData("0:xx")>
    <InlineData("0:00.xx")>
    Public Sub RefusesAnInvalidTimeOrFrame(typed As String)
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(10)
                 ' The message prompt is set up before typing, and each string below fails for its
                 ' own reason: past the 3 s sequence, past frame 59, not a number, or a bad
                 ' seconds or fraction part.
                 Dialogs.Expect(Reply(DialogResult.OK, "Invalid frame number or time: '" & typed & "'"))
                 TypeFrame(playback, typed)
                 ' After the refusal the window stays on frame 10.
                 Assert.Equal(10, Frame(playback))
             End Sub)
    End Sub

    <Theory>
    <InlineData("1:01.700", 1234)>
    <InlineData("0:02.950? (59)", 59)>
    <InlineData("0:01", 20)>
    <InlineData("42", 42)>
    <InlineData("0:00.049", 0)>
    <InlineData("", -1)>
    Public Sub ParsesTimesAndFrameNumbers(typed As String, expected As Integer)
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenPlayback()
                 Assert.Equal(expected, CallMethod(playback, "Time2Frame", typed))
                 ' Frame2Time and Time2Frame should agree on any frame that parses. Texts with ?
                 ' are left out of the round trip, and so is -1.
                 If expected >= 0 AndAlso Not typed.Contains("?") Then
                     Assert.Equal(expected, CallMethod(playback, "Time2Frame", CallMethod(playback, "Frame2Time", expected)))
                 End If
             End Sub)
    End Sub

    <Fact>
    Public Sub PaintsCellsWithTheMouse()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(45)
                 ' Palette entry 5 is red (255, 0, 0), as the assertions show.
                 Click(playback, "color05ToolStripMenuItem")
                 MouseOn(playback, 2, 1, MouseButtons.Left)
                 Assert.Equal({255, 0, 0}, PixelValues(playback, 2, 1, 45))
                 Assert.Equal(&HFFFF0000UI, Cells(playback)(1, 2))
                 ' The status label names the cell as column, row.
                 Assert.Equal("mouse on 2,1", GetField(Of ToolStripItem)(playback, "statusToolStripLabel").Text)
                 ' The right button clears the cell whatever the brush is.
                 MouseOn(playback, 2, 1, MouseButtons.Right)
                 Assert.Equal({0, 0, 0}, PixelValues(playback, 2, 1, 45))
                 ' Colour copy takes the cell's colour as the brush, which then paints another cell.
                 SequenceOf(playback).EventValues(3 * 3 + 1, 45) = 77
                 Click(playback, "colorcopyToolStripButton")
                 MouseOn(playback, 3, 0, MouseButtons.Left)
                 Assert.Equal(Color.FromArgb(0, 77, 0), GetField(Of ToolStripItem)(playback, "colorToolStripSplitButton").BackColor)
                 ' After the copy, the brush stays (0, 77, 0) and paints the next cell with it.
                 MouseOn(playback, 4, 0, MouseButtons.Left)
                 Assert.Equal({0, 77, 0}, PixelValues(playback, 4, 0, 45))
             End Sub)
    End Sub

    <Fact>
    Public Sub RightClickClearsACellInTheWindowThatPlayOpened()
        OnUi(Sub()
                 Dim host As HostWindow = OpenSample()
                 ' F5 then F7 on the host's toolbar, clicked with the real mouse: play opens the
                 ' playback window and pause stops it on some frame.
                 For Each key As String In {"F5", "F7"}
                     Dim item As ToolStripItem = Harness.HostItem(host, key)
                     ' Item bounds are relative to the owning strip, so the click lands 5 pixels
                     ' inside the item.
                     RealClick(item.Owner, item.Bounds.Location + New Size(5, 5), 1)
                 Next
                 Dim playback As GridEditorPlayback = host.MdiChildren.OfType(Of GridEditorPlayback).Single
                 Dim at As Integer = Frame(playback)
                 ' Channel 3 is pixel 1's red. It is given a value so there is something for the
                 ' right click to clear.
                 SequenceOf(playback).EventValues(3, at) = 200
                 ' (13, 4) is the middle of column 1, row 0 at 9 pixels per cell, and xdotool's
                 ' button 3 is the right button.
                 RealClick(GetField(Of PictureBox)(playback, "pictureBoxShowGrid"), New Point(13, 4), 3)
                 Assert.Equal({0, 0, 0}, PixelValues(playback, 1, 0, at))
             End Sub)
    End Sub

    <Fact>
    Public Sub PicksPaletteAndChosenColours()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(45)
                 Dim brush As ToolStripItem = GetField(Of ToolStripItem)(playback, "colorToolStripSplitButton")
                 Click(playback, "color13ToolStripMenuItem")
                 ' Palette entry 13 is cyan.
                 Assert.Equal(Color.FromArgb(0, 255, 255), brush.BackColor)
                 Dim title As String = Nothing
                 ' The chooser is driven once it opens: it must start on the brush's colour, and
                 ' its accept button takes the new colour.
                 Dialogs.Expect(Drive(Of ColorChooser.ColorChooser3)(Sub(chooser)
                                                                         title = chooser.Text
                                                                         Assert.Equal(Color.FromArgb(0, 255, 255), chooser.Color)
                                                                         chooser.Color = Color.FromArgb(10, 20, 30)
                                                                         chooser.AcceptButton.PerformClick()
                                                                     End Sub))
                 Click(playback, "customColorToolStripMenuItem")
                 ' The chooser's title names the palette entry being changed.
                 Assert.Equal("Select Palette[13] Color", title)
                 Assert.Equal(Color.FromArgb(10, 20, 30), brush.BackColor)
                 ' Accepting changes both the brush and palette entry 13.
                 Assert.Equal(Color.FromArgb(10, 20, 30), GetField(Of ToolStripItem)(playback, "color13ToolStripMenuItem").BackColor)
             End Sub)
    End Sub

    <Fact>
    Public Sub PaintsAGradientOverTheRange()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(42)
                 Click(playback, "color05ToolStripMenuItem")
                 ' The gradient starts at frame 42 in red.
                 Click(playback, "GradStartToolStripMenuItem")
                 TypeFrame(playback, "46")
                 Click(playback, "color15ToolStripMenuItem")
                 ' It finishes at frame 46 in blue, the palette entry 15 colour.
                 Click(playback, "GradFinishToolStripMenuItem")
                 Click(playback, "GradOnOffToolStripMenuItem")
                 TypeFrame(playback, "44")
                 ' Painting while on frame 44, inside the range, fills the cell on every frame
                 ' from 42 to 46.
                 MouseOn(playback, 0, 0, MouseButtons.Left)
                 Assert.Equal({255, 0, 0}, PixelValues(playback, 0, 0, 42))
                 ' Midway, at 44, both red and blue are full: blue has risen in the first half
                 ' while red has not yet fallen.
                 Assert.Equal({255, 0, 255}, PixelValues(playback, 0, 0, 44))
                 Assert.Equal({0, 0, 255}, PixelValues(playback, 0, 0, 46))
                 ' Frame 47 is past the finish and stays dark.
                 Assert.Equal({0, 0, 0}, PixelValues(playback, 0, 0, 47))
                 ' A real right click clears the cell and paints no gradient.
                 RealClick(GetField(Of PictureBox)(playback, "pictureBoxShowGrid"), New Point(13, 4), 3)
                 ' The right click clears column 1, row 0 on the current frame.
                 Assert.Equal({0, 0, 0}, PixelValues(playback, 1, 0, 42))
             End Sub)
    End Sub

    <Fact>
    Public Sub GradientRisesInTheFirstHalfAndFallsInTheSecond()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenPlayback()
                 SetField(playback, "m_gradstartcolor", Color.FromArgb(200, 0, 100))
                 SetField(playback, "m_gradstartframe", 10)
                 SetField(playback, "m_gradlen", 10)
                 SetField(playback, "m_rdiff", -100)
                 SetField(playback, "m_gdiff", 100)
                 SetField(playback, "m_bdiff", 0)
                 ' The gradient is 10 frames long from frame 10, with red falling 100 and green
                 ' rising 100. At frame 13, 3 frames in, green has risen 60 and red has not moved.
                 Assert.Equal(Color.FromArgb(200, 60, 100), CallMethod(playback, "MakeGradient", 13))
                 ' At frame 17, 7 frames in, green is at its full 100 and red has fallen 40, to
                 ' 160.
                 Assert.Equal(Color.FromArgb(160, 100, 100), CallMethod(playback, "MakeGradient", 17))
                 SetField(playback, "m_gradlen", 0)
                 ' A gradient length of 0 gives black.
                 Assert.Equal(Color.Black, CallMethod(playback, "MakeGradient", 13))
             End Sub)
    End Sub

    <Fact>
    Public Sub NewAndCutClearTheFrameAndPasteWantsABitmap()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(25)
                 Click(playback, "newToolStripButton")
                 ' New clears all 96 channels on frame 25 only; frame 26 below keeps its green
                 ' 128.
                 Assert.All(Enumerable.Range(0, 96), Sub(ch) Assert.Equal(0, SequenceOf(playback).EventValues(ch, 25)))
                 Assert.Equal(128, SequenceOf(playback).EventValues(1, 26))
                 TypeFrame(playback, "26")
                 Click(playback, "copyToolStripButton")
                 ' The copy is taken before the cut clears frame 26.
                 Click(playback, "cutToolStripButton")
                 Assert.All(Enumerable.Range(0, 96), Sub(ch) Assert.Equal(0, SequenceOf(playback).EventValues(ch, 26)))
                 ' With the clipboard emptied, paste finds no bitmap and shows the message set up
                 ' just before.
                 Clipboard.Clear()
                 Dialogs.Expect(Reply(DialogResult.OK, "No bitmap found on clipboard."))
                 Click(playback, "pasteToolStripButton")
                 ' The earlier New is still listed among the unsaved changes.
                 Assert.Contains("channel data (new)", GetField(Of String)(playback, "m_dirtydesc"))
             End Sub)
    End Sub

    <Fact>
    Public Sub AddsChangesAndRemovesNotes()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(30)
                 Dim box As TextBox = GetField(Of TextBox)(playback, "notesTextBox")
                 ' No note sits on frame 30, so the box shows the one at or before it, from frame
                 ' 20, prefixed with its frame.
                 Assert.Equal("@20: all pixels green", box.Text)
                 EditNote(playback, "verse")
                 ' Plain text becomes a note on the current frame and is shown with its @30:
                 ' prefix.
                 Assert.Equal("@30: verse", box.Text)
                 EditNote(playback, "@30: chorus")
                 ' Text that already carries the prefix keeps it once and replaces the note's
                 ' text.
                 Assert.Equal("@30: chorus", box.Text)
                 Dim notes As XmlNode = SequenceOf(playback).LoadableData.GetLoadableData("GridEditor", "Notes")
                 ' The note is stored in the sequence's GridEditor Notes, with frame 30's time (30
                 ' x 50 ms = 0:01.500), its frame and grid 1.
                 Assert.Equal("chorus", notes.SelectSingleNode("Note[@time='0:01.500' and @frame='30' and @grid='1']").InnerText)
                 EditNote(playback, "")
                 ' Empty text removes the note, and the box falls back to the note from frame 20.
                 Assert.Equal("@20: all pixels green", box.Text)
                 Assert.Null(notes.SelectSingleNode("Note[@time='0:01.500']"))
                 Click(playback, "notesToolStripButton")
                 Assert.False(box.Visible)
             End Sub)
    End Sub

    <Fact>
    Public Sub ShowsTheRightNoteAfterARemoval()
        OnUi(Sub()
                 ' Two more notes are added, on frames 15 and 25, and the window opens on 15.
                 Dim playback As GridEditorPlayback = OpenAt(15, Sub(doc) doc.SelectSingleNode("//Notes").InnerXml &= "<Note time='0:00.750' frame='15' grid='1'>intro</Note><Note time='0:01.250' frame='25' grid='1'>quarter</Note>")
                 EditNote(playback, "")
                 TypeFrame(playback, "22")
                 ' On frame 22, the note on 25 lies ahead and the one on 15 has been removed, so
                 ' the box shows frame 20's note.
                 Assert.Equal("@20: all pixels green", GetField(Of TextBox)(playback, "notesTextBox").Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub ReturnInTheNotesBoxKeepsTheNote()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(30)
                 Dim box As TextBox = GetField(Of TextBox)(playback, "notesTextBox")
                 box.Text = "verse"
                 ' The carriage return as the box receives it from the keyboard (WM_CHAR).
                 CallMethod(box, "WndProc", Message.Create(box.Handle, &H102, New IntPtr(13), IntPtr.Zero))
                 CallMethod(box, "OnLeave", EventArgs.Empty)
                 ' The note survives the return and is stored when the box is left.
                 Assert.Equal("@30: verse", box.Text)
             End Sub)
    End Sub

    <Theory>
    <InlineData(5, -1)>
    <InlineData(20, 20)>
    <InlineData(33, 20)>
    <InlineData(40, 40)>
    <InlineData(59, 40)>
    Public Sub ShowsTheNoteAtOrBeforeTheFrame(at As Integer, expected As Integer)
        OnUi(Sub()
                 ' A second note is added on frame 40, so the notes sit at 20 and 40.
                 Dim playback As GridEditorPlayback = OpenPlayback(Sub(doc) doc.SelectSingleNode("//Notes").InnerXml &= "<Note time='0:02.000' frame='40' grid='1'>dark</Note>")
                 ' The result is the frame of the nearest note at or before the given frame, and
                 ' -1 when there is none: 5 gives -1, 33 gives 20 and 59 gives 40.
                 Assert.Equal(expected, CallMethod(playback, "FindPreviousNoteFrame", at))
             End Sub)
    End Sub

    <Fact>
    Public Sub NoteKeysAreJustTheSortedKeys()
        Dim notes As New FixedupSortedList(Of Integer, String)
        notes.Add(30, "c")
        notes.Add(10, "a")
        notes.Add(20, "b")
        ' The keys come back in ascending order, whatever order they were added in.
        Assert.Equal({10, 20, 30}, notes.KeyArray)
    End Sub

    <Fact>
    Public Sub DirtyJoinsTheChangeDescriptions()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenPlayback()
                 ' The Nothing is wrapped in an array so that Dirty receives a single Nothing
                 ' argument; it leaves m_dirty at No.
                 CallMethod(playback, "Dirty", New Object() {Nothing})
                 Assert.Equal(DialogResult.No, GetField(Of DialogResult)(playback, "m_dirty"))
                 For Each change As String In {"notes", "channel data (mouse)", "channel data (cut)", "window state (move)"}
                     CallMethod(playback, "Dirty", change)
                 Next
                 ' The second channel-data entry, cut, is not added, and the last two items are
                 ' joined with "and".
                 Assert.Equal("notes, channel data (mouse) and window state (move)", GetField(Of String)(playback, "m_dirtydesc"))
                 ' Once a change is recorded, m_dirty is None.
                 Assert.Equal(DialogResult.None, GetField(Of DialogResult)(playback, "m_dirty"))
             End Sub)
    End Sub

    <Theory>
    <InlineData("Mono", 200, 10, 50, "200,0,0,0,0", "200,200,200")>
    <InlineData("R/G", 200, 10, 50, "200,10,0,0,0", "200,10,0")>
    <InlineData("RGB", 200, 10, 50, "200,10,50,0,0", "200,10,50")>
    <InlineData("RGBW", 200, 10, 50, "200,10,50,0,0", "200,10,50")>
    <InlineData("RGBW", 90, 90, 90, "0,0,0,90,0", "90,90,90")>
    <InlineData("RGWB", 200, 10, 50, "200,10,0,50,0", "200,10,50")>
    <InlineData("RGWB", 90, 90, 90, "0,0,90,0,0", "90,90,90")>
    Public Sub SetsAndReadsAPixelPerWidth(type As String, red As Integer, green As Integer, blue As Integer, stored As String, read As String)
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(50, Sub(doc) SetPixelType(doc, type))
                 ' Pixel 0 is set on frame 50, a dark frame, so only the channels written change.
                 CallMethod(playback, "SetPixelColor", 0, Color.FromArgb(red, green, blue), 50)
                 Dim values As Byte(,) = SequenceOf(playback).EventValues
                 ' Five channels are checked so that a wider pixel type is seen to leave the next
                 ' pixel's channels at 0. For RGBW and RGWB, grey (90, 90, 90) goes to the white
                 ' channel alone.
                 Assert.Equal(stored, String.Join(",", Enumerable.Range(0, 5).Select(Function(ch) values(ch, 50))))
                 Dim c As Color = CType(CallMethod(playback, "GetPixelColor", 0), Color)
                 ' Mono stores only red and reads it back as grey, and R/G reads blue back as 0.
                 Assert.Equal(read, String.Join(",", c.R, c.G, c.B))
             End Sub)
    End Sub

    <Fact>
    Public Sub ClosingWithYesSavesTheWindowSettingsAndTheSequence()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenAt(45)
                 Click(playback, "color05ToolStripMenuItem")
                 ' Pixel (1, 1) is painted red on frame 45.
                 MouseOn(playback, 1, 1, MouseButtons.Left)
                 EditNote(playback, "painted")
                 Dim host As HostWindow = CType(playback.MdiParent, HostWindow)
                 ' The prompt lists both pending changes and is answered Yes, so closing the
                 ' host's sequence window saves.
                 Dialogs.Expect(Reply(DialogResult.Yes, "channel data (mouse) and notes changes?"))
                 host.SequenceWindow.Close()
                 Dim saved As XmlDocument = Reload(host.Sequence.FileName)
                 Dim values As Byte() = Convert.FromBase64String(saved.SelectSingleNode("/Program/EventValues").InnerText)
                 ' The saved EventValues hold 60 frames per channel, channel after channel. Pixel
                 ' (1, 1)'s red is channel (8 + 1) * 3 = 27, so frame 45 is at 27 * 60 + 45.
                 Assert.Equal(255, values(27 * 60 + 45))
                 Assert.Equal("painted", saved.SelectSingleNode("//Notes/Note[@frame='45']").InnerText)
                 ' With no WindowSettings of its own the window keeps its settings in the setup's Display.
                 Dim settings As XmlNode = saved.SelectSingleNode("//PlugIn[@name='Grid Editor']/Display")
                 Assert.Equal(String.Format("{0},{1}", playback.Left, playback.Top), settings.SelectSingleNode("Location").InnerText)
                 Assert.Equal(String.Format("{0},{1}", playback.Width, playback.Height), settings.SelectSingleNode("Size").InnerText)
                 Assert.Equal("True", settings.SelectSingleNode("ShowNotes").InnerText)
             End Sub)
    End Sub

End Class
