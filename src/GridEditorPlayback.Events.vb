' Handles the grid editor's user events: painting cells with the mouse, stepping through frames,
' editing notes, switching playback state, tracking window moves, saving on close, and copying or
' pasting the grid as a bitmap. Cells live in m_outline under the key (column << 16) Or row, and
' each key lists channel offsets that are added to m_startChannel. The mouse, paint, clear and
' clipboard routines all walk that same map. Edits are written with SetPixelColor into m_curframe,
' then UpdateWith redraws and Dirty records a description that form_Closing later turns into a
' save prompt. Several handlers do nothing while Me.Name is empty.
Option Compare Text

Imports Vixen
Imports System.Text

Partial Public Class GridEditorPlayback
    Inherits OutputPlugInUIBase

#Region "Mouse actions"
    ''' <summary>
    ''' Routes Click and MouseLeave through pictureBoxShowGrid_mouse, so they pass the same bounds,
    ''' read-only and IsMoved checks as real mouse events.
    ''' </summary>
    Private Sub pictureBoxShowGrid_moremouse(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictureBoxShowGrid.Click, pictureBoxShowGrid.MouseLeave
        ' Click is replayed with its own button, and MouseLeave as a left-button event, at the
        ' current cursor position. Points outside the box are rejected below.
        Dim pt = pictureBoxShowGrid.PointToClient(Cursor.Position)
        pictureBoxShowGrid_mouse(sender, New MouseEventArgs(If(TypeOf e Is MouseEventArgs, CType(e, MouseEventArgs).Button, MouseButtons.Left), 1, pt.X, pt.Y, 0))
    End Sub

    ''' <summary>
    ''' Maps the pointer to a grid cell and, for the left or right button, writes a color into every
    ''' channel of that cell. Each cell is m_cellSize pixels plus a one-pixel gap, so with
    ''' m_cellSize 9 a pointer at e.X 25 falls in column 25 \ 10 = 2.
    ''' </summary>
    Private Sub pictureBoxShowGrid_mouse(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pictureBoxShowGrid.MouseUp, pictureBoxShowGrid.MouseDown, pictureBoxShowGrid.MouseMove
        Dim updated As Boolean
        Dim channelNames As StringBuilder
        Dim x As Integer
        Dim y As Integer
        Dim key As UInt32

        ' Click and MouseLeave can report points outside the picture box, so both edges are
        ' checked before any cell math.
        If e.X < 0 Or e.Y < 0 Then Return
        If e.X >= pictureBoxShowGrid.Width Or e.Y >= pictureBoxShowGrid.Height Then Return
        If m_readonly Then Return

        ' Cleared first, so it stays empty when the pointer is on no grid cell or on the same cell
        ' as before.
        statusToolStripLabel.Text = String.Empty

        x = (e.X) \ (m_cellSize + 1)
        y = (e.Y) \ (m_cellSize + 1)

        ' The cell and button are saved only after the check, so the comparison is always against
        ' the last event that was acted on.
        If Not m_prevmouse.IsMoved(x, y, e.Button) Then Return
        m_prevmouse.Save(x, y, e.Button)

        ' Column in the high 16 bits, row in the low 16: column 2, row 5 gives &H00020005. The
        ' paint, clear and clipboard code unpack the same layout.
        key = ((x << 16) Or (y))

        DebugMsg("mouse over cell " & x & "," & y & ", in grid? " & m_outline.ContainsKey(key) & ", left button? " & (e.Button = MouseButtons.Left) & ", right button? " & (e.Button = MouseButtons.Right))

        ' Cells outside the outline have no channels, so there is nothing to set or name.
        If Not m_outline.ContainsKey(key) Then Return

        updated = False
        channelNames = New StringBuilder
        For Each ch In m_outline(key)

            ' x is reused here as the absolute channel index, since the column is no longer needed
            ' once the key is built.
            x = ch + m_startChannel
            DebugMsg("mouse is over channel " & x & "..+" & (m_chwidth - 1) & ", sel color " & (ColorName(colorToolStripSplitButton.BackColor, True)))
            ' Each channel adds ", name", and the status text later drops the first two characters
            ' of the joined string.
            channelNames.AppendFormat(", {0}", LeftOf(StrBtwn(m_seq(x).Name, "[", "]"), " R"))

            ' bah. just record an update; don't try to change state here (it upsets vixen)
            Select Case e.Button
                Case MouseButtons.Left
                    ' Color-copy mode samples the first channel at the current frame, switches the
                    ' mode off and returns at once, with no redraw or Dirty call.
                    If colorcopyToolStripButton.Checked Then
                        CopyPixelColor(x, m_curframe)
                        colorcopyToolStripButton.Checked = False
                        Return
                    End If

                    ' In gradient mode, a click inside [m_gradstartframe, m_gradfinishframe]
                    ' rewrites the whole range with MakeGradient(frame) for each frame. Outside
                    ' that range only the current frame gets the plain selected color.
                    If GradOnOffToolStripMenuItem.Checked And m_curframe >= m_gradstartframe And m_curframe <= m_gradfinishframe Then
                        For frame = m_gradstartframe To m_gradfinishframe
                            SetPixelColor(x, MakeGradient(frame), frame)
                        Next
                    Else
                        SetPixelColor(x, colorToolStripSplitButton.BackColor, m_curframe)
                    End If

                    updated = True
                Case MouseButtons.Right
                    ' Right button erases the channel to black, in the current frame only.
                    SetPixelColor(x, Color.Black, m_curframe)
                    updated = True
            End Select
        Next
        statusToolStripLabel.Text = "mouse on " & channelNames.ToString(2, channelNames.Length - 2)

        ' Redraw and dirty marking happen once, after all of the cell's channels are written.
        If (updated) Then
            UpdateWith(CurrentFrame(), True)
            Dirty("channel data (mouse)")
            notesTextBox.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Keeps the timeline trackbar's orientation matching the toolstrip when the toolstrip is
    ''' docked to another edge.
    ''' </summary>
    Private Sub redock(ByVal sender As Object, ByVal e As System.EventArgs) Handles playbackToolStrip.DockChanged
        If String.IsNullOrEmpty(Me.Name) Then Return

        DebugMsg("redock: orient " & playbackToolStrip.Orientation & " vs. " & timelineToolStripTrackBar.Orientation)
        timelineToolStripTrackBar.Orientation = playbackToolStrip.Orientation
    End Sub
#End Region


#Region "state control"
    ''' <summary>
    ''' Shortcuts work only while paused and when neither text box has focus, so typing in them is
    ''' not taken as navigation. The arrow keys pass the real button as sender, so its name picks
    ''' the case. Keys.Control alone is required, and Ctrl+Shift does not match.
    ''' </summary>
    Private Sub framenavKeys_Click(ByVal sender As Object, ByVal kea As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If m_vixstate <> PlaybackState.Paused Then Return
        If notesTextBox.Focused Or currentFrameToolStripTextBox.Focused Then Return

        Select Case kea.KeyCode
            Case Keys.Left
                framenavButtons_Click(prevFrameToolStripButton, Nothing)
            Case Keys.Right
                framenavButtons_Click(nextFrameToolStripButton, Nothing)
            Case Keys.C ' copy.
                If Control.ModifierKeys = Keys.Control Then clipbd("copyTool", Nothing)
            Case Keys.V
                If Control.ModifierKeys = Keys.Control Then clipbd("pasteTool", Nothing)
            Case Keys.X
                If Control.ModifierKeys = Keys.Control Then clipbd("cutTool", Nothing)
            Case Else
                Return
        End Select

        ' Reached only by recognized keys. Any other key returned earlier, unhandled.
        kea.Handled = True
        notesTextBox.Focus()

    End Sub

    ''' <summary>
    ''' Dispatches on the sender's name before "Tool", so "nextFrameToolStripButton" becomes
    ''' "nextFrame" and "timelineToolStripTrackBar" becomes "timeline". Renaming a control sends it
    ''' to the "unhandled item" box. Ignored while playback is running.
    ''' </summary>
    Private Sub framenavButtons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles recentFrameToolStripButton.Click, timelineToolStripTrackBar.ValueChanged, currentFrameToolStripTextBox.TextChangedAndLostFocus, lastFrameToolStripButton.Click, nextFrameToolStripButton.AnotherClick, nextFrameToolStripButton.Click, prevFrameToolStripButton.AnotherClick, prevFrameToolStripButton.Click, firstFrameToolStripButton.Click
        If String.IsNullOrEmpty(Me.Name) Then Return
        If m_vixstate = PlaybackState.Running Then Return

        Dim itm = MyExt.NameOf(sender)
        Dim frm As Integer

        Select Case LeftOf(itm, "Tool") ' remove "ToolXxx" from end.
            Case "firstFrame"
                m_curframe = 0
            Case "recentFrame"
                m_curframe = m_recentframe
            Case "prevFrame"
                ' Already at frame 0, so it stays there.
                If (m_curframe > 0) Then m_curframe -= 1
            Case "timeline"
                ' The trackbar value is used directly as the zero-based frame index.
                m_curframe = timelineToolStripTrackBar.Value
            Case "currentFrame"
                ' timestamp or frame number ok.
                frm = Time2Frame(currentFrameToolStripTextBox.Text)

                DebugMsg("frame/time entered: " & currentFrameToolStripTextBox.Text & " => frame " & frm)
                ' Valid frames run from 0 to TotalEventPeriods - 1. A negative result from
                ' Time2Frame is rejected the same way.
                If frm < 0 Or frm >= m_seq.TotalEventPeriods Then
                    MessageBox.Show("Invalid frame number or time: '" & currentFrameToolStripTextBox.Text & "'.  Please re-enter.", "Invalid", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ' focus on current
                    ActiveControl = currentFrameToolStripTextBox.Control
                    ' Returns without UpdateWith, so the display stays on the old frame.
                    Return
                End If

                m_curframe = frm
            Case "nextFrame"
                ' are we going to be extending the end of sequence? (note total event is 1... based whereas frames are 0..
                ' No: the last frame stays the current one.
                If m_curframe >= m_seq.TotalEventPeriods - 1 Then GoTo gotframe
                ' If any channel in m_startChannel..m_endChannel is nonzero in the new frame, that
                ' frame is shown as it is. Only an all-zero frame gets values carried over. For
                ' example, stepping from frame 10 onto an empty frame 11 copies frame 10's values
                ' into 11.
                m_curframe += 1
                For ch As Integer = m_startChannel To m_endChannel
                    If m_seq.EventValues(ch, m_curframe) <> 0 Then
                        GoTo gotframe
                    End If
                Next

                ' the new frame is empty, so carry the previous frame's values over.
                For ch As Integer = m_startChannel To m_endChannel
                    m_seq.EventValues(ch, m_curframe) = m_seq.EventValues(ch, m_curframe - 1)
                Next

            Case "lastFrame"
                ' Jumps to the last valid zero-based frame.
                m_curframe = (m_seq.TotalEventPeriods - 1)
            Case Else
                MessageBox.Show("unhandled item: " & itm, "BUG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
        End Select

' Every successful case ends here: the current frame is redrawn in paused style and editing is
' enabled.
gotframe:
        UpdateWith(CurrentFrame(), True)
        EditEnable(True)
    End Sub
#End Region

#Region "note stuff"
    ''' <summary>
    ''' Showing notes shrinks the grid panel to the top of the notes box, and hiding them stretches
    ''' it to the box's bottom. This is marked dirty because form_Closing saves the checked state as
    ''' ShowNotes.
    ''' </summary>
    Private Sub notesButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles notesToolStripButton.Click
        notesTextBox.Visible = CType(sender, ToolStripButton).Checked
        pictureBoxScrollerPanel.Height = IIf(CType(sender, ToolStripButton).Checked, notesTextBox.Top, notesTextBox.Bottom)
        If notesTextBox.Visible Then
            notesTextBox.Refresh()
        End If
        DebugMsg("turned notes on/off: " & CType(sender, ToolStripButton).Checked)
        Dirty("display state (notes)")
        ShowNote()
    End Sub

#End Region


#Region "Frame Updates"

    ''' <summary>
    ''' Entry point for updates during playback: it flags FromVixen for the debug message, then
    ''' draws in running (non-paused) style.
    ''' </summary>
    Public Sub UpdateWith(ByRef channelValues() As Byte)
        FromVixen = True
        UpdateWith(channelValues, False)
    End Sub


    ''' <summary>
    ''' Passes channel values to Recalc, picks the outline pen color, refreshes if needed and
    ''' updates the note and timestamp. The numeric labels feed Erl(), so the error box names the
    ''' step that failed.
    ''' </summary>
    Public Sub UpdateWith(ByRef channelValues() As Byte, ByVal paused As Boolean)
        On Error GoTo L0

        ' Read before Recalc, so the refresh test can compare the empty state before and after
        ' this frame.
        Dim wasempty As Boolean = m_curempty

10:
        DebugMsg(IIf(FromVixen, "", "non-").ToString & "vixen update with " & channelValues.Length() & " channels")
        FromVixen = False
20:
        Recalc(channelValues)

30:
        ' Paused frames get a light outline pen (240 grey) and running frames a mid grey (128). In
        ' the running branch, paused is reused to mean "pen was not already 128", so the first
        ' running update after a pause still forces a refresh.
        If paused Then
            m_channelPen.Color = Color.FromArgb(255, 240, 240, 240) 'White 
        Else
            paused = m_channelPen.Color.R <> 128
            m_channelPen.Color = Color.FromArgb(255, 128, 128, 128)
        End If

40:
        ' A refresh is skipped only while running and when both the previous and the current frame
        ' are empty.
        If paused Or Not (m_curempty And wasempty) Then
            pictureBoxShowGrid.Refresh()
        End If

50:
        ShowNote()

60:
        UpdateTimestamp()
        SetWindowPos() ' since notes/timestamp were flakey, make sure window resize happens now.
        Return
L0:
        ' Shows the error with the last numeric label passed, as returned by Erl().
        MsgBox("UpdateWith: " & Err.Description & " at " & Erl())
    End Sub


#End Region

#Region "Paint handlers"

    ''' <summary>
    ''' Walks m_bkgImageBuffer (rows by columns of packed ARGB UInt32) and fills each cell at (col *
    ''' pitch, row * pitch). Cells with a zero alpha byte are left unfilled. Cells in m_outline also
    ''' get an outline drawn with m_channelPen.
    ''' </summary>
    Private Sub pictureBoxShowGrid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pictureBoxShowGrid.Paint
        Dim cellValue As UInt32
        Dim xOffset, yOffset As Integer
        Dim row As Integer
        Dim rowOverlap As Integer
        Dim col As Integer
        Dim colOverlap As Integer
        Dim cellPitch As Integer

        e.Graphics.FillRectangle(Brushes.Transparent, pictureBoxShowGrid.ClientRectangle)

        cellPitch = m_cellSize + 1

        Dim rowCount = m_bkgImageBuffer.GetLength(0)
        Dim colCount = m_bkgImageBuffer.GetLength(1)


        yOffset = 0
        row = 0
        rowOverlap = 0
        Do While row < rowCount
            xOffset = 0

            'if we find a alpha'd color, fill the rectangle area with the alpha'd color. Otherwise just plot the pixel.
            col = 0
            colOverlap = 0
            Do While col < colCount
                cellValue = m_bkgImageBuffer(row, col)

                ' If the value has any alpha.. then draw.
                If (cellValue And &HFF000000) <> 0 Then

                    ' optimize: cache rects, then use drawrectangles
                    If (cellValue And &H80000000) <> 0 Then   ' if the top bit is set, then we are drawing a vixen color value
                        ' A UInt32 above Integer.MaxValue cannot convert to Integer directly, so
                        ' the top bit is masked off and then put back by adding Integer.MinValue.
                        ' For example, &HFF102030 becomes &H7F102030 (2131763248), and adding
                        ' -2147483648 gives -15720400, which is &HFF102030 as a signed Integer.
                        Dim argb As Integer
                        argb = cellValue And &H7FFFFFFFL
                        argb += Integer.MinValue

                        m_channelBrush.Color = Color.FromArgb(argb)
                    Else
                        'still maybe transparent, but not showing a vixen value
                        m_channelBrush.Color = Color.FromArgb(cellValue)
                    End If

                    e.Graphics.FillRectangle(m_channelBrush, xOffset, yOffset, m_cellSize, m_cellSize)
                End If
                ' hit detection rectangle
                If m_outline.ContainsKey((col << 16) Or (row)) Then
                    ' From the second row and column on, the rectangle reaches one pixel up and
                    ' left into the gap, so neighbouring outlines share a line. The first row and
                    ' column use an overlap of 0, so no coordinate goes negative.
                    e.Graphics.DrawRectangle(m_channelPen, xOffset - colOverlap, yOffset - rowOverlap, m_cellSize + colOverlap, m_cellSize + rowOverlap)
                End If

                col += 1
                xOffset += cellPitch
                colOverlap = 1
            Loop
            row += 1
            yOffset += cellPitch
            rowOverlap = 1
        Loop

    End Sub


    ''' <summary>
    ''' Empty text deletes the note found by FindPreviousNoteFrame(m_curframe). Other text updates
    ''' or creates the note for m_curframe. The XML Note is matched by its grid id and time
    ''' attributes, and m_notes, keyed by frame, is kept in step.
    ''' </summary>
    Private Sub noteText_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles notesTextBox.TextChangedAndLostFocus
        If String.IsNullOrEmpty(Me.Name) Then Return
        Dim noteNode As System.Xml.XmlNode
        Dim txt As String
        Dim spec As String

        If String.IsNullOrEmpty(CType(sender, TextBox).Text.Trim) Then
            ' remove note on this frame (if any)
            Dim noteFrame = FindPreviousNoteFrame(m_curframe)
            DebugMsg("remove node " & noteFrame & ", time " & Frame2Time(noteFrame))
            If noteFrame < 0 Then
                Return ' already removed
            End If

            'cant just remove by name; must remove specific note by xpath. note that the name of the ids is very important (must be "id")
            m_notesNode.RemoveChild(m_notesNode.SelectSingleNode(String.Format("Note[@grid='{0}' and @time='{1}']", m_setupNode.Attributes("id").Value, Frame2Time(noteFrame))))
            ' Keeps the frame-keyed dictionary in step with the XML removal.
            m_notes.Remove(noteFrame)
        Else
            ' new note (or update current note).
            txt = notesTextBox.Text
            ' remove timestamp from note, if it's there.
            spec = StrBtwn(notesTextBox.Text, "@", ":")
            ' A "@spec:" prefix is stripped only when spec parses as an integer that passes IsBtwn
            ' against 0 and TotalEventPeriods. For example, "@120: fade in" becomes "fade in".
            ' SafeInt returns -1 when parsing fails, so unparseable text is kept as typed.
            If IsBtwn(SafeInt(spec, -1, -1), 0, m_seq.TotalEventPeriods) Then
                txt = txt.Replace("@" & spec & ":", String.Empty).Trim
            End If

            noteNode = m_notesNode.SelectSingleNode(String.Format("Note[@grid='{0}' and @time='{1}']", m_setupNode.Attributes("id").Value, Frame2Time(m_curframe)))
            If noteNode IsNot Nothing Then
                noteNode.InnerText = txt
            Else
                ' New notes carry time, frame and grid attributes, and the time and grid are what
                ' the lookups match on.
                noteNode = Vixen.Xml.SetNewValue(m_notesNode, "Note", txt)
                Vixen.Xml.SetAttribute(noteNode, "time", Frame2Time(m_curframe))
                Vixen.Xml.SetAttribute(noteNode, "frame", m_curframe.ToString)
                Vixen.Xml.SetAttribute(noteNode, "grid", m_setupNode.Attributes("id").Value)
            End If
            If m_notes.ContainsKey(m_curframe) Then
                DebugMsg("replace/add node " & m_curframe & ", timestamp " & Frame2Time(m_curframe) & ", text " & txt)
                m_notes(m_curframe) = txt
            Else
                DebugMsg("add node " & m_curframe & ", timestamp " & Frame2Time(m_curframe) & ", text " & txt)
                m_notes.Add(m_curframe, txt)
            End If

        End If
        Dirty("notes")
        ShowNote()

    End Sub

#End Region

    ''' <summary>
    ''' Menu items are told apart by the hotkey in their caption: F5 and F6 both start running, F7
    ''' pauses and F8 stops. Stopping from a pause sets m_doingstate and replays a play click then a
    ''' stop click. Those replayed clicks re-enter this handler and return at the guard, so
    ''' SetPlaybackState is not called again for them.
    ''' </summary>
    Private Sub vixenstate(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_vixplay.Click, m_vixstart.Click, m_vixpause.Click, m_vixstop.Click
        Dim itm As ToolStripItem
        If m_doingstate Then Return  ' avoid re-entrancy.

        itm = DirectCast(sender, ToolStripItem)


        If itm.Text.IndexOf("F5") <> -1 Then
            SetPlaybackState(PlaybackState.Running, False)
        ElseIf itm.Text.IndexOf("F6") <> -1 Then
            SetPlaybackState(PlaybackState.Running, False)
        ElseIf itm.Text.IndexOf("F7") <> -1 Then
            SetPlaybackState(PlaybackState.Paused, False)
        ElseIf itm.Text.IndexOf("F8") <> -1 Then
            m_doingstate = (m_vixstate = PlaybackState.Paused)
            SetPlaybackState(PlaybackState.Stopped, False)
            If m_doingstate Then
                m_vixplay.PerformClick()
                m_vixstop.PerformClick()
                m_doingstate = False
            End If
        Else
            MessageBox.Show("unhandled item: " & itm.Text, "BUG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub


    ''' <summary>
    ''' When the time label changes, its "m:ss" text is parsed. For example, "2:05" gives 125
    ''' seconds, and m_adjtime becomes the stopwatch's elapsed milliseconds minus 125000. Timer
    ''' ticks only refresh the note and timestamp.
    ''' </summary>
    Private Sub timesync(ByVal sender As Object, ByVal e As System.EventArgs) Handles seqTimer.Tick, m_vixtime.TextChanged
        If TypeOf (sender) Is ToolStripLabel AndAlso Not String.IsNullOrEmpty(m_vixtime.Text) Then
            ' drift sync. every time the toolstriplabel changes, adjust internal timer to slip if required
            Dim secs = Integer.Parse(RightOf(m_vixtime.Text, ":", False).Trim)
            secs += (60 * Integer.Parse(LeftOf(m_vixtime.Text, ":").Trim))
            m_adjtime = m_stopwatch.ElapsedMilliseconds - (secs * 1000)
        End If
        ShowNote()

        UpdateTimestamp()

    End Sub

    Private Sub scrolled(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles pictureBoxScrollerPanel.Scroll
        wnd_resize(sender, e)
    End Sub

    ''' <summary>
    ''' Builds a description of how the window changed from its initial position and size, then
    ''' marks the window state dirty. Scrolling goes through here too.
    ''' </summary>
    Private Sub wnd_resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged, Me.Move
        If String.IsNullOrEmpty(Me.Name) Then Return
        Dim state = "#HOW# to #TO# from #FROM#"

        DebugMsg("wnd_resize: doing? " & m_doingrepos & ", rdonly? " & m_readonly & ", vix running? " & (m_vixstate = PlaybackState.Running))

        ' While m_doingrepos is set, size and move events are ignored.
        If m_doingrepos Then Return ' avoid re-entrancy

        ' In read-only mode during playback, the window is repositioned and nothing is marked
        ' dirty.
        If m_readonly And m_vixstate = PlaybackState.Running Then
            ' force repositioning.
            SetWindowPos()
            Return
        End If

        ' For a move only, the template becomes "move/#HOW# to 10, 20, #TO# from 0, 0, #FROM#",
        ' and the final strip leaves "move to 10, 20 from 0, 0". If the size also changed, the
        ' result reads "move/resize …".
        If Left <> m_initx Or Me.Top <> m_inity Then state = state.Replace("#HOW#", "move/#HOW#").Replace("#TO#", String.Format("{0}, {1}, #TO#", Left, Me.Top)).Replace("#FROM#", String.Format("{0}, {1}, #FROM#", m_initx, m_inity))
        If Width <> m_initw Or Me.Height <> m_inith Then state = state.Replace("#HOW#", "resize/#HOW#").Replace("#TO#", String.Format("{0} x {1}, #TO#", Width, Me.Height)).Replace("#FROM#", String.Format("{0} x {1}, #FROM#", m_initw, m_inith))
        state = state.Replace("/#HOW#", String.Empty).Replace(", #TO#", String.Empty).Replace(", #FROM#", String.Empty)

        Dirty(String.Format("window state ({0})", state))
    End Sub

    Private Sub formHide(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Hiding the form is treated as a user close, so the save prompt still runs.
        If Me.Visible Then Return
        form_Closing(sender, New System.Windows.Forms.FormClosingEventArgs(CloseReason.UserClosing, False))
    End Sub

    Private Sub form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' read the last known value...
        e.Cancel = e.CloseReason = CloseReason.UserClosing
        Dim rc = m_dirty
        If m_readonly Then
            Return ' not allowed to change
        End If
        ' Playback is stopped before asking. The Yes/No/Cancel answer is then matched against the
        ' same cases as m_dirty, and Yes falls into the save branch.
        If rc = ConfirmChanges Then
            SetPlaybackState(PlaybackState.Stopped, False)
            rc = MessageBox.Show(String.Format("Save {0} changes?", m_dirtydesc), Me.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        End If
        Select Case rc
            Case KeepChanges
                e.Cancel = True

            Case NoChanges
                m_dirty = rc

            Case Windows.Forms.DialogResult.Yes
                ' ready to save.
                m_dirty = rc

                DebugMsg("save window size/pos: x = " & Me.Left & ", y = " & Me.Top & ", w = " & Me.Width & ", h = " & Me.Height)
                On Error GoTo L0

                ' The first save creates a WindowSettings node under the GridEditor/Playback
                ' loadable data, tagged with this grid's id and the window title.
                If m_playbackSettings Is Nothing Then
                    m_playbackSettings = Vixen.Xml.SetNewValue(m_seq.LoadableData.GetLoadableData("GridEditor", "Playback"), "WindowSettings", String.Empty)
                    Vixen.Xml.SetAttribute(m_playbackSettings, "grid", m_setupNode.Attributes("id").Value)
                    Vixen.Xml.SetAttribute(m_playbackSettings, "desc", Me.Text)
                End If

49:
                DebugMsg("playback settings: " & SafeOuter(m_playbackSettings, "(null)", 300))

53:
                ' Stores Location "x,y", Size "w,h", Scroll "h,v,hmax,vmax", ShowNotes and the
                ' stopwatch Timestamp. The numeric labels let the error box report which write
                ' failed.
                Vixen.Xml.SetValue(m_playbackSettings, "Location", String.Format("{0},{1}", Me.Left, Me.Top))
54:
                Vixen.Xml.SetValue(m_playbackSettings, "Size", String.Format("{0},{1}", Me.Width, Me.Height))
                Vixen.Xml.SetValue(m_playbackSettings, "Scroll", String.Format("{0},{1},{2},{3}", pictureBoxScrollerPanel.HorizontalScroll.Value, pictureBoxScrollerPanel.VerticalScroll.Value, pictureBoxScrollerPanel.HorizontalScroll.Maximum, pictureBoxScrollerPanel.VerticalScroll.Maximum))
55:
                DebugMsg("set notes vis = " & notesToolStripButton.Checked)
56:
                Vixen.Xml.SetValue(m_playbackSettings, "ShowNotes", notesToolStripButton.Checked.ToString)
57:
                Vixen.Xml.SetValue(m_playbackSettings, "Timestamp", m_stopwatch.ElapsedMilliseconds.ToString)

                ' The sequence is saved before Dirty(Nothing) resets the change record.
                m_seq.Save()
                Dirty(Nothing)
        End Select
        Return
L0:     MsgBox("Closing: " & Err.Description & " at " & Erl())
    End Sub


    ''' <summary>
    ''' Returns "0" for a null or empty string, and any other string unchanged.
    ''' </summary>
    Private Function lpad0(ByVal valstr As String) As String
        If String.IsNullOrEmpty(valstr) Then Return "0"
        Return valstr
    End Function


    ' wipes out the entire frame but doesn't save.
    Private Sub ClearFrame()
        ' Sets every channel of every outlined cell to black in the current frame only. It does
        ' not redraw or call Dirty.
        Dim cell As UInt32
        Dim ch As Integer

        ' clear all pixels in setup:

        For Each cell In m_outline.Keys
            For Each ch In m_outline(cell)
                SetPixelColor(ch + m_startChannel, Color.Black, m_curframe)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds one bitmap pixel per grid cell, sized from the picture box divided by the cell pitch.
    ''' Each cell takes the color of its first non-black channel, and Exit For stops after that
    ''' channel. Cells whose channels are all black keep the black fill.
    ''' </summary>
    Private Sub CopyGridToClipboard()
        Dim x As Integer
        Dim y As Integer

        ' the grid size is easy: just look at the shape of the grid outline
        x = (pictureBoxShowGrid.Width) \ (m_cellSize + 1)
        y = (pictureBoxShowGrid.Height) \ (m_cellSize + 1)

        Dim bm As New Bitmap(x, y)
        Dim g = Graphics.FromImage(bm)
        g.FillRectangle(Brushes.Black, 0, 0, x, y) ' are empty bitmaps white by default?  apparently.

        Dim brush = New SolidBrush(Color.Black)
        For Each k In m_outline.Keys
            For Each ch In m_outline(k)
                Dim realchan = ch + m_startChannel
                brush.Color = GetPixelColor(realchan)
                If brush.Color.ToArgb = Color.Black.ToArgb Then
                    Continue For
                End If

                ' Unpacks the cell key: column from the high 16 bits, row from the low 16.
                Dim xx = CInt(k >> 16)
                Dim yy = CInt(k And UInt16.MaxValue)

                g.FillRectangle(brush, xx, yy, 1, 1)
                Exit For
            Next
        Next
        brush.Dispose()
        g.Dispose()

        Clipboard.SetDataObject(bm, True)
        bm.Dispose()

        ' Answering anything but Yes turns off this confirmation for later copies.
        If ConfirmCopyPaste AndAlso MessageBox.Show(x & " x " & y & " grid frame copied to clipboard.  Show this message again next time?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then
            ConfirmCopyPaste = False
        End If

    End Sub


    ''' <summary>
    ''' Pastes the clipboard bitmap at the grid's top left, one pixel per cell, applying each
    ''' pixel's color to every channel of its cell in the current frame.
    ''' </summary>
    Private Sub PasteClipboardToGrid()
        Dim bm As Bitmap
        Dim bitdata As Imaging.BitmapData
        Dim bytes As Integer
        Dim w As Integer
        Dim h As Integer
        Dim bitValues() As Byte

        If Not Clipboard.ContainsData(DataFormats.Bitmap) Then
            MessageBox.Show("No bitmap found on clipboard.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If


        ' the grid size is easy: just look at the shape of the grid outline
        w = (pictureBoxShowGrid.Width) \ (m_cellSize + 1)
        h = (pictureBoxShowGrid.Height) \ (m_cellSize + 1)

        Dim lowX As Integer = w
        Dim lowY As Integer = h
        Dim cell As UInt32
        For Each cell In m_outline.Keys
            lowX = System.Math.Min(CInt(cell >> 16), lowX)
            lowY = System.Math.Min(CInt(cell And UInt16.MaxValue), lowY)
        Next
        If lowX = w And lowY = h Then
            ' dangerous to presume, but this is only possible if it's an empty outline.
            lowX = 0 : lowY = 0
        End If

        lowX = 0 : lowY = 0 ' right now, paste always goes in top left corner. whatever.

        ' always paste at the top left of the grid.
        ' fix bitmap sizes

        bm = Clipboard.GetDataObject.GetData(DataFormats.Bitmap)
        ' The locked area is clipped to the smaller of the bitmap and the grid. For example, a
        ' 100x50 bitmap on a 32x16 grid reads only its top-left 32x16 pixels.
        w = System.Math.Min(bm.Width, w - lowX)
        h = System.Math.Min(bm.Height, h - lowY)
        bitdata = bm.LockBits(New Drawing.Rectangle(0, 0, w, h), Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format24bppRgb)


        ' Stride can be negative for bottom-up bitmaps, so its absolute value is used. The byte
        ' count includes each row's padding.
        bytes = Math.Abs(bitdata.Stride) * bitdata.Height
        ReDim bitValues(bytes - 1)

        System.Runtime.InteropServices.Marshal.Copy(bitdata.Scan0, bitValues, 0, bytes)

        Dim colx As Integer
        Dim rowy As Integer
        Dim dataoffset As Integer
        Dim pasteColor As Color


        For Each refKey In m_outline.Keys
            colx = (CInt(refKey >> 16)) + lowX
            rowy = (CInt(refKey And UInt16.MaxValue)) + lowY

            pasteColor = Color.Black
            ' Cells beyond the pasted area are set to black, so a paste also clears the rest of
            ' the grid.
            If colx < w And rowy < h Then
                ' Pixels are 3 bytes stored blue, green, red, so red is at +2. For example, with
                ' stride 96, column 2 and row 1 start at byte 96 + 6 = 102.
                dataoffset = (Math.Abs(bitdata.Stride) * rowy) + (3 * colx)
                pasteColor = Color.FromArgb(255, bitValues(dataoffset + 2), bitValues(dataoffset + 1), bitValues(dataoffset))
            End If

            ' there is currently no concept of a vertical channel outline in vixen, so apply the color to every channel of the cell.
            For Each ch In m_outline(refKey)
                SetPixelColor(ch + m_startChannel, pasteColor, m_curframe)
            Next

        Next

        ' The bits are unlocked before the bitmap is disposed.
        bm.UnlockBits(bitdata)
        bitValues = Nothing
        bitdata = Nothing
        bm.Dispose()
    End Sub


End Class
