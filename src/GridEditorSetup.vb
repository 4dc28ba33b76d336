' Lets the user assign a range of Vixen channels to cells of a grid drawn over an optional
' background image, and saves that mapping to the setup XML or to an adjustable preview node. All
' edits act on m_previewBitmaps, which maps a grid-pixel index (one combo entry, covering one to
' four channels) to packed cell keys, with x in the high 16 bits and y in the low 16.
' UpdateFromSetupNode fills the map during construction. Mouse, shape, clipboard and shift
' commands change it, Paint draws it, and UpdateSetup writes it back. Dirty and m_dirty drive the
' prompt on closing. Option Compare Text makes string = and <> ignore case.
Option Compare Text

Imports System.Drawing.Imaging

Public Partial Class GridEditorSetup

    ''' <summary>
    ''' Holds one of three things. It is the path of the last image opened from disk, the
    ''' ADJUSTABLE_PREVIEW marker when the image came from the preview node, or String.Empty.
    ''' UpdateSetup rereads the file from this path at save time, so the file must still exist then.
    ''' </summary>
    Private m_backgroundImageFileName As String
    ''' <summary>
    ''' Side length, in screen pixels, of one drawn cell. Every conversion between cells and screen
    ''' pixels uses m_cellSize + 1, because one pixel is left as a gap. With a size of 8, cell 3
    ''' starts at screen pixel 27.
    ''' </summary>
    Private m_cellSize As Integer

    ''' <summary>
    ''' Maps a grid-pixel index (the combo box index) to its list of cell keys. A key is (x &lt;&lt;
    ''' 16) Or y, so cell (5,3) becomes &amp;H50003. Both coordinates must stay below 65536, or y
    ''' spills into x's bits. A list may hold the same key more than once after ShiftBitmaps clamps
    ''' cells at an edge.
    ''' </summary>
    Private m_previewBitmaps As Dictionary(Of Integer, List(Of UInt32))
    ''' <summary>
    ''' Only the channels from m_startChannel to m_endChannel, so index 0 here is absolute channel
    ''' m_startChannel. UpdateSetup renames and recolours these objects in place.
    ''' </summary>
    Private m_channels As List(Of Vixen.Channel)
    ''' <summary>
    ''' Follows the Ctrl key through the form's KeyDown and KeyUp events. While it is set, a right
    ''' click erases the cell from every channel instead of only the selected one.
    ''' </summary>
    Private m_controlDown As Boolean
    ''' <summary>
    ''' The unaltered background image at its original resolution. The picture box only ever shows a
    ''' brightened copy of it. SetBackground disposes the previous image before storing a new one.
    ''' </summary>
    Private m_bkgImageBitmap As Image
    ''' <summary>
    ''' Set between ResizeBegin and ResizeEnd, so that a drag-resize runs layout once at the end
    ''' rather than on every Resize event.
    ''' </summary>
    Private m_resizing As Boolean
    Private m_setupData As Vixen.SetupData
    Private m_setupNode As Xml.XmlNode
    ''' <summary>
    ''' Inclusive and zero-based. The caption, combo entries and channel names add 1 to show these
    ''' numbers to the user.
    ''' </summary>
    Private m_startChannel As Integer
    Private m_endChannel As Integer
    ''' <summary>
    ''' The adjustable preview node, or Nothing when the setup has none. Dirty uses it to enable or
    ''' disable the load-from-preview and save-to-preview items.
    ''' </summary>
    Private m_adjprev As Xml.XmlNode = Nothing
    Private m_parent As VixenGridEditorPlugin = Nothing
    ''' <summary>
    ''' Scratch points for drags. (0) is the anchor of the drag, (1) the current corner, (2) the
    ''' last cell handled, so events on the same cell are skipped, and (3) the anchor for the line
    ''' tool. Setting both coordinates of (3) to -1 makes the next left event take a new line
    ''' anchor.
    ''' </summary>
    Private m_drawrect(0 To 3) As Point
    ''' <summary>
    ''' Set to -1 when no drag is in progress. Otherwise it is the next grid-pixel index that the
    ''' polygon and line tools will assign. It is reset to -1 by a right-button or no-button event
    ''' made without Shift.
    ''' </summary>
    Private m_prevch As Integer = -1
    Private m_gridname As String
    ''' <summary>
    ''' Stored in m_backgroundImageFileName instead of a path. UpdateSetup then copies the preview's
    ''' image text rather than reading a file.
    ''' </summary>
    Const ADJUSTABLE_PREVIEW As String = "(adjustable preview image)"

    ''' <summary>
    ''' Holds one of the three results below, so FormClosing can treat it as an answer already
    ''' given. None means ask the user, Cancel keeps the form open, and No closes without saving.
    ''' </summary>
    Private m_dirty As DialogResult
    Const ConfirmChanges As DialogResult = Windows.Forms.DialogResult.None
    Const KeepChanges As DialogResult = Windows.Forms.DialogResult.Cancel
    Const NoChanges As DialogResult = Windows.Forms.DialogResult.No

    ''' <summary>
    ''' Receives the full channel list plus a zero-based inclusive range into it. Any error is
    ''' rethrown as a new exception that names the last numeric label reached.
    ''' </summary>
    Public Sub New(ByRef parent As VixenGridEditorPlugin, _
                   setupData As Vixen.SetupData, _
                   setupNode As Xml.XmlNode, _
                   channels As List(Of Vixen.Channel), _
                   startChannel As Integer, endChannel As Integer)

        MyBase.New()

        '###0### NOTE: errors are rethrown up the call stack with the failing line number
        On Error GoTo L0

10:     m_parent = parent
        m_setupNode = Nothing
        m_setupData = Nothing
        m_backgroundImageFileName = String.Empty
        ' The map is created before InitializeComponent, so handlers and Paint never see it as
        ' Nothing.
        m_previewBitmaps = New Dictionary(Of Integer, List(Of UInt32))
        m_channels = Nothing
        m_controlDown = False
        m_bkgImageBitmap = Nothing
        m_resizing = False

        '###10### Initializes components
        '###10### MUST do this before updating size info
        Me.components = Nothing
        ' Must run before any control below is touched, and before UpdateFromSetupNode sizes the
        ' picture box.
        Me.InitializeComponent()

        '###20### Initializes members
20:     m_setupData = setupData
        m_setupNode = setupNode
        m_startChannel = startChannel
        m_endChannel = endChannel

        '###30### Draws things
        Me.pixelSizeToolStripLabelledUpDown.Value = 8
        Me.brightnessTrackBar.SendToBack()

        '###50### Gets the channels that we're interested in
30:     Me.m_channels = New List(Of Vixen.Channel)
        ' Shows the configured and available channel counts in a message box. It runs before the
        ' copy loop, which throws when the range reaches past channels.Count.
        MsgBox("start " & m_startChannel & ", end " & m_endChannel & ", configured channels " & _
               (m_endChannel - m_startChannel + 1) & ", available channels " & channels.Count)

        '###30### For each channel, add to our list
        '###40### NOTE: each grid "pixel" is one channel
32:     For i As Integer = m_startChannel To m_endChannel
34:         Me.m_channels.Add(channels(i))
        Next
36:     Me.m_gridname = GridHelpers.GetGridName(Me.m_setupNode, Me.m_channels(0).Name)

        '###60### Updates global widget properties
38:     Me.UpdateFromSetupNode()

        '###70### Updates the window text caption to reflect number of channels
40:     Me.Text = Me.Text.Replace("Grid Editor", _
                                  String.Format("{0} [{1}..{2}]", _
                                                Me.m_gridname, (m_startChannel + 1), (m_endChannel + 1)))
        ' May return Nothing. It must be set before the Dirty call below, because Dirty enables
        ' the preview menu items from it.
        Me.m_adjprev = GridHelpers.FindAdjustablePreview(setupNode)

        '###100### Adds a set of "typed" menu items to main toolbar menus 
        MakeSticky(Me.newToolStripSplitButton, Me.clearSelectedChannelToolStripMenuItem)
        MakeSticky(Me.saveToolStripSplitButton, Me.savetoPluginToolStripMenuItem)
        MakeSticky(Me.openToolStripSplitButton, Me.fromFileToolStripMenuItem)

        '###110### Resets dirty flag
        Me.Dirty(False)

        ' Keeps normal execution from falling into the error handler.
        Exit Sub

' Erl() returns the last numeric line label passed (10 to 40), which places the failure within a
' section of the constructor.
L0:     '###10### Throws an error up the call stack
        Throw New System.Exception(Err.Description _
                                   & " at " & Erl() _
                                   & " in GridEditorSetup ctor")

    End Sub

    '###20### Private methods - form elements

    Private Sub SetupDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        '## check for unsaved changes

        DebugMsg("closing, user cancel? " & (e.CloseReason = Windows.Forms.CloseReason.UserClosing).ToString & ", reason " & e.CloseReason)

        ' Turns the stored state into a dialog answer. Only None, meaning there are unsaved edits,
        ' asks the user. After a save m_dirty is No, so the form closes without a prompt.
        Dim choice As DialogResult = m_dirty
        If choice = ConfirmChanges Then
            choice = MessageBox.Show("There are unsaved changes.  Do you want to keep them?", _
                                     Me.Text, _
                                     MessageBoxButtons.YesNoCancel, _
                                     MessageBoxIcon.Question)
        End If

        Select Case choice
            Case KeepChanges
                ' Cancel from the prompt, or a stored KeepChanges, leaves the form open.
                e.Cancel = True
            Case NoChanges
                'do nothing
            Case Windows.Forms.DialogResult.Yes
                ' Yes saves to the plugin's setup node, not the preview node, before the close
                ' goes ahead.
                Me.UpdateSetup(False)
        End Select

    End Sub

    Private Sub SetupDialog_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        m_controlDown = e.Control
    End Sub

    Private Sub SetupDialog_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        m_controlDown = e.Control
    End Sub

    Private Sub SetupDialog_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Skipped during a drag-resize. ResizeEnd does the layout once instead.
        If Not m_resizing Then Me.UpdateWndSize()
    End Sub

    Private Sub SetupDialog_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        m_resizing = True
    End Sub

    Private Sub SetupDialog_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        m_resizing = False
        Me.UpdateWndSize()
    End Sub

    Private Sub buttonOK_Click(sender As Object, e As EventArgs) Handles buttonOK.Click
        Me.UpdateSetup(False)
        ' UpdateSetup already clears m_dirty. Dirty(False) also disables the save-to-plugin item.
        Me.Dirty(False)
    End Sub

    ''' <summary>
    ''' Handles press, move and release alike. Left draws, right erases, and no button (plain
    ''' hovering) shows which grid pixels use the cell under the cursor.
    ''' </summary>
    Private Sub pictureBoxSetupGrid_MouseEvent(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pictureBoxSetupGrid.MouseDown, pictureBoxSetupGrid.MouseMove, pictureBoxSetupGrid.MouseUp
        '## NOTE: m_cellSize == pixel width, pixel width+1 == channel width
        If ((e.X < 0) Or (e.Y < 0)) Then
            '## do nothing
        Else
            DebugMsg("mouse move: x " & e.X & ", y " & e.Y)
            ' Screen pixels become cell coordinates through integer division by the cell pitch.
            ' With a cell size of 8, e.X = 40 gives 40 \ 9 = cell 4.
            Dim x As Integer = e.X \ (m_cellSize + 1)
            Dim y As Integer = e.Y \ (m_cellSize + 1)

            '## don't bother if we're in an area larger than the picture box
            If ((x >= Me.pictureBoxSetupGrid.Width \ (m_cellSize + 1)) Or (y >= Me.pictureBoxSetupGrid.Height \ (m_cellSize + 1))) Then
                ' Ignores the strip to the right of or below the last whole cell, and drags that
                ' leave the box while the button is held.
                Exit Sub
            End If

            '## does the user want to MOVE or SET pixels?
            If e.Button = Windows.Forms.MouseButtons.Left Then
                '## LEFT mouse button pressed, so see if MOVE or SET
                If Me.moveToolStripButton.Checked Then
                    '## user wants to MOVE pixels
                    Me.MovePreview(x, y)
                    ' The move tool takes the left button before any drawing tool is considered.
                    Exit Sub
                End If

                '## user wants to SET pixels (left mouse button)
                If (Me.rectToolStripMenuItem.Checked Or _
                    Me.starToolStripMenuItem.Checked Or _
                    Me.polyToolStripMenuItem.Checked Or _
                    Me.lineToolStripMenuItem.Checked) Then
                    '## rectangles and stars
                    '## (also polygon and line)
                    If m_prevch = -1 Then
                        '## first click
                        m_drawrect(0).X = x
                        ' First event of a shape drag: the anchor, the last cell and the line
                        ' anchor all become this cell.
                        m_drawrect(0).Y = y
                        m_drawrect(2).X = x
                        m_drawrect(2).Y = y
                        m_drawrect(3).X = x
                        m_drawrect(3).Y = y
                        m_prevch = 0
                        ' Selects the first entry, because shape tools number grid pixels from
                        ' index 0.
                        Me.channelsToolStripComboBox.SelectedIndex = 0
                        ' A new shape drag throws away every existing cell mapping. It is not
                        ' merged with the old ones.
                        m_previewBitmaps.Clear()
                        ' Renames every combo entry's bracket text to "extra". Shape tools then
                        ' rename the entries they actually assign.
                        For i As Integer = 1 To Me.channelsToolStripComboBox.Items.Count
                            UpdateChannelName(i - 1, "extra")
                        Next
                        Me.pictureBoxSetupGrid.Invalidate()

                    ElseIf (m_drawrect(3).X = -1) Or (m_drawrect(3).Y = -1) Then
                        '## user has shift-clicked at least once before
                        m_drawrect(3).X = x
                        ' Right-click with Shift set (3) to -1. This left event makes the current
                        ' cell the new line anchor, and channel numbering carries on.
                        m_drawrect(3).Y = y
                    End If

                    ' On the first event of a drag, (2) was just set to this cell, so the code
                    ' returns here. The polygon tool therefore never assigns the anchor cell
                    ' itself, and a rectangle waits for the mouse to reach a second cell.
                    If (m_drawrect(2).X = x) And (m_drawrect(2).Y = y) Then
                        '## don't bother if same pixel as last mouse move event
                        Exit Sub
                    ElseIf Me.polyToolStripMenuItem.Checked Then
                        '## polygon (set successive channels to X/Y)
                        Me.SetStatusText(x & "," & y, (m_prevch + 1).ToString)

                        '## don't overwrite existing pixels
                        If m_prevch < Me.channelsToolStripComboBox.Items.Count Then
                            ' A channel that already has cells keeps them. Indexes past the last
                            ' combo entry assign nothing.
                            If Not Me.ChannelHasPixels(m_prevch) Then
                                Me.UpdateChannelName(m_prevch, m_prevch.ToString)
                                Me.SetPixelChannelReference(m_prevch, x, y)
                            End If
                        End If
                        ' Advances even when nothing was assigned, so each new cell the mouse
                        ' enters uses up one index.
                        m_prevch += 1
                    ElseIf Me.lineToolStripMenuItem.Checked Then
                        '## straight line (starting point to this point)

                        If Me.lrtbToolStripMenuItem.Checked Then
                            '## clip to L-R, T-B orientation
                            y = m_drawrect(3).Y
                        Else
                            '## clip to T-B, L-R orientation
                            x = m_drawrect(3).X
                        End If

                        '## don't bother if same value as last mouse move event
                        If (m_drawrect(2).X = x) And (m_drawrect(2).Y = y) Then
                            ' Clipping can put the cursor back onto the cell already handled, so
                            ' the line then gains no cell.
                            Exit Sub
                        End If

                        ' The line is clipped to the anchor's row when L-R T-B is checked, and to
                        ' its column otherwise. With anchor (2,5) and the cursor at (7,9), L-R T-B
                        ' gives cell (7,5).
                        Me.SetStatusText(x & "," & y, (m_prevch + 1).ToString)

                        '## don't overwrite existing pixels
                        If m_prevch < Me.channelsToolStripComboBox.Items.Count Then
                            If Not Me.ChannelHasPixels(m_prevch) Then
                                Me.UpdateChannelName(m_prevch, m_prevch.ToString)
                                Me.SetPixelChannelReference(m_prevch, x, y)
                            End If
                        End If
                        m_prevch += 1

                    Else
                        '## rectangle
                        Me.SetStatusText(x & "," & y, String.Format("{0}{1}{2}", _
                                                                    Math.Abs(x - m_drawrect(0).X) + 1, _
                                                                    IIf(Me.rectToolStripMenuItem.Checked, "x", "@").ToString, _
                                                                    Math.Abs(y - m_drawrect(0).Y) + 1))
                        ' Corner (1) is the current cell. (2) still holds the previous cell, which
                        ' SetAreaChannelReference uses to detect a shrinking rectangle.
                        m_drawrect(1).X = x
                        m_drawrect(1).Y = y
                        ' Rebuilds the whole rectangle or star mapping from the anchor to this
                        ' corner.
                        Me.SetAreaChannelReference(m_drawrect)
                    End If

                    '## save the last mouse position so we know when it changes
                    m_drawrect(2).X = x
                    ' Recorded after the shape is built, so the next call compares against this
                    ' cell.
                    m_drawrect(2).Y = y
                Else
                    '## single pixel
                    Me.SetPixelChannelReference(Me.channelsToolStripComboBox.SelectedIndex, x, y)
                End If

            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                '## RIGHT mouse button pressed, so reset pixel changes
                If Not IsShiftOn() Then
                    ' Without Shift, the right button ends the drag. The next left event starts a
                    ' new shape or numbering from 0.
                    m_prevch = -1
                Else
                    '## shift click + drag to reset
                    m_drawrect(3).X = -1
                    ' With Shift, numbering continues, and the next left event re-anchors the line
                    ' there.
                    m_drawrect(3).Y = -1
                End If

                Me.SetStatusText(x & "," & y, String.Empty)
                ' Ctrl chooses erasure from all channels. Without it only the selected entry loses
                ' the cell, and nothing happens when no entry is selected.
                If Not m_controlDown Then
                    '## right mouse removes from selected channel
                    Me.ResetPixelChannelReference(Me.channelsToolStripComboBox.SelectedIndex, x, y)
                Else
                    '## control + right mouse removes from all channels
                    Me.ResetPixelChannelReference(-1, x, y)
                End If

            Else
                '## some other button
                If Not IsShiftOn() Then
                    ' Plain hovering also lands here. Without Shift it ends any drag in progress.
                    m_prevch = -1
                Else
                    '## shift click + drag to reset
                    m_drawrect(3).X = -1
                    m_drawrect(3).Y = -1
                End If

                Me.SetStatusText(x & "," & y, String.Empty)

                ' In move mode, hovering only re-anchors. m_prevch was just set to -1, so
                ' MovePreview resets (2) to this cell and returns without moving anything.
                If Me.moveToolStripButton.Checked Then
                    '## user wants to MOVE pixels
                    Me.MovePreview(x, y)
                    Exit Sub
                End If

                '## show which channel(s) reference the pixel under the cursor
                Dim key As UInt32 = (x << 16) Or y

                ' Lists every mapped grid pixel whose cells include the hovered one. Keys at or
                ' past the combo count are skipped, since they have no entry to name.
                Dim selchaninfo As New System.Text.StringBuilder
                For Each i As Integer In m_previewBitmaps.Keys
                    If (i < Me.channelsToolStripComboBox.Items.Count) AndAlso m_previewBitmaps(i).Contains(key) Then
                        selchaninfo.AppendFormat("{0}, ", Me.channelsToolStripComboBox.Items(i))
                    End If
                Next

                If (selchaninfo.Length > 0) Then
                    Dim pretty As String = selchaninfo.ToString
                    ' Removes the trailing ", " left by the last append.
                    Me.labelChannel.Text = pretty.Substring(0, pretty.Length - 2)
                Else
                    Me.labelChannel.Text = String.Empty
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' The first event anchors the drag in m_drawrect(0) and (2). Later events on a new cell pass
    ''' the offset from the last cell, (2), to ShiftBitmaps and append its report to the status text.
    ''' </summary>
    Private Sub MovePreview(ByVal x As Integer, ByVal y As Integer)
        ' m_prevch = -1 marks the start of a move drag.
        If m_prevch = -1 Then
            '## first click
            m_drawrect(0).X = x
            m_drawrect(0).Y = y
            m_drawrect(2).X = x
            m_drawrect(2).Y = y
            m_drawrect(3).X = x
            m_drawrect(3).Y = y
            m_prevch = 0
        End If

        ' The anchor event, and repeat events on the same cell, move nothing.
        If (m_drawrect(2).X = x) And (m_drawrect(2).Y = y) Then
            Exit Sub
        End If

        '## try to move existing bitmaps
        Dim linkdelta As String = ShiftBitmaps(Me.channelsToolStripComboBox.SelectedIndex, _
                                                x - m_drawrect(2).X, y - m_drawrect(2).Y)

        ' Each step moves by the difference from the previous cell, not from the anchor, so the
        ' total move equals the drag distance.
        m_drawrect(2).X = x
        m_drawrect(2).Y = y

        ' Appended rather than replaced, so reports pile up in the status label until the next
        ' SetStatusText call.
        Me.msgToolStripStatusLabel.Text &= linkdelta

    End Sub

    Private Sub pictureBoxSetupGrid_MouseLeave(sender As Object, e As EventArgs) Handles pictureBoxSetupGrid.MouseLeave
        Me.SetStatusText(String.Empty, String.Empty)
    End Sub

    Private Sub pictureBoxSetupGrid_Paint(sender As Object, e As PaintEventArgs) Handles pictureBoxSetupGrid.Paint
        '## NOTE: background image is pre-scaled to grid editor setup,
        'so we just need to draw what's asked here

        Dim filled As Boolean = (Not m_bkgImageBitmap Is Nothing)
        ' One brush is reused for every cell, with only its colour changing, and it is disposed at
        ' the end.
        Dim brush As New SolidBrush(Color.Black)

        '## draws clipping area
        Dim selpixel As Integer = Me.channelsToolStripComboBox.SelectedIndex

        ' With a background image, the transparent fill changes nothing, so the picture box's
        ' background image stays visible. Without one, the clip area is blanked to black.
        If filled Then
            e.Graphics.FillRectangle(Brushes.Transparent, _
                                     e.ClipRectangle.Left, e.ClipRectangle.Top, _
                                     e.ClipRectangle.Width, e.ClipRectangle.Height)
        Else
            e.Graphics.FillRectangle(Brushes.Black, _
                                     e.ClipRectangle.Left, e.ClipRectangle.Top, _
                                     e.ClipRectangle.Width, e.ClipRectangle.Height)
        End If

        '## get width for adjacent channels
        Dim chwidth As Integer = Me.GridChannelWidth()

        '## draws unselected pixel locations if any
        For Each ch As Integer In m_previewBitmaps.Keys
            ' The selected entry is skipped here and drawn last, so its cells appear on top. Keys
            ' past the combo count are not drawn.
            If ((ch <> selpixel) AndAlso _
                ch < Me.channelsToolStripComboBox.Items.Count) Then

                '## draw colored bitmap
                If chwidth = 1 Then
                    ' Only single-channel pixels can take a channel's own colour. Multi-channel
                    ' pixels are drawn in white instead. Alpha 128 dims the unselected pixels.
                    brush.Color = Color.FromArgb(128, m_channels(ch * chwidth).Color)
                Else
                    brush.Color = Color.FromArgb(128, 255, 255, 255)
                End If

                '## draw cell
                For Each pixel As UInt32 In m_previewBitmaps(ch)
                    ' Unpacks the key: the high 16 bits are x and the low 16 are y.
                    Dim px As Integer = pixel >> 16
                    Dim py As Integer = pixel And &HFFFF

                    ' Converts cells to screen pixels using the same pitch as the mouse handler.
                    ' Cell 4 at a cell size of 8 starts at pixel 36.
                    px *= m_cellSize + 1
                    py *= m_cellSize + 1

                    ' A cell is repainted only when its top-left pixel lies inside the clip
                    ' rectangle.
                    If e.ClipRectangle.Contains(px, py) Then
                        e.Graphics.FillRectangle(brush, px, py, m_cellSize, m_cellSize)
                    End If
                Next

            End If
        Next

        If m_previewBitmaps.ContainsKey(selpixel) Then
            '## draws selected pixel (always on top)

            '## draw colored bitmap
            If chwidth = 1 Then
                ' The selected pixel is drawn fully opaque, in its channel colour for
                ' single-channel grids or in white otherwise.
                brush.Color = Color.FromArgb(255, m_channels(selpixel * chwidth).Color)
            Else
                brush.Color = Color.White
            End If

            '## draw cell
            For Each pixel As UInt32 In m_previewBitmaps(selpixel)
                Dim px As Integer = pixel >> 16
                Dim py As Integer = pixel And &HFFFF

                px *= m_cellSize + 1
                py *= m_cellSize + 1

                If e.ClipRectangle.Contains(px, py) Then
                    e.Graphics.FillRectangle(brush, px, py, m_cellSize, m_cellSize)
                End If
            Next
        End If

        brush.Dispose()
    End Sub

    Private Sub clipbdToolStripButtons_Click(sender As Object, e As EventArgs) Handles cutToolStripButton.Click, copyToolStripButton.Click, pasteToolStripButton.Click
        '## NOTE WINFORMS: calls unknown delegates in base class
        '## probably it's the base class ctor; ensure we skip that
        If String.IsNullOrEmpty(Me.Name) Then Exit Sub

        ' The action is picked by the part of the sender's name before "Tool" (cut, copy or
        ' paste). Option Compare Text makes the match ignore case.
        Dim item As String = [NameOf](sender)
        Dim tool As String = LeftOf(item, "Tool")

        If tool = "cut" Then
            ' Cut first copies, then removes the selected pixel's cells. When nothing is selected
            ' (-1), both the copy and the removal cover every pixel.
            Me.CopyGridToClipboard(Me.channelsToolStripComboBox.SelectedIndex)
            If Me.channelsToolStripComboBox.SelectedIndex <> -1 Then
                m_previewBitmaps.Remove(Me.channelsToolStripComboBox.SelectedIndex)
            Else
                m_previewBitmaps.Clear()
            End If
            Me.pictureBoxSetupGrid.Refresh()
            Me.Dirty(True)

        ElseIf tool = "copy" Then
            Me.CopyGridToClipboard(Me.channelsToolStripComboBox.SelectedIndex)

        ElseIf tool = "paste" Then
            ' Pastes into the selected entry, or spreads the image over all entries when nothing
            ' is selected.
            Me.PasteClipboardToGrid(Me.channelsToolStripComboBox.SelectedIndex)

        Else
            ' Reached for any sender whose name prefix matches none of the three.
            MessageBox.Show("unhandled item: " & item, "BUG", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub clearToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles clearImageToolStripMenuItem.Click, clearSelectedChannelToolStripMenuItem.Click, clearAllChannelsToolStripMenuItem.Click, newToolStripSplitButton.ButtonClick
        '## NOTE WINFORMS: calls unknown delegates in base class
        '## probably it's the base class ctor; ensure we skip that
        If String.IsNullOrEmpty(Me.Name) Then Exit Sub

        Dim item As String = [NameOf](sender)
        Dim tool As String = LeftOf(item, "Tool")

        ' Clearing all entries also deselects, so Paint draws no highlighted pixel.
        If tool = "clearAllChannels" Then
            Me.channelsToolStripComboBox.SelectedIndex = -1
            m_previewBitmaps.Clear()
            Me.pictureBoxSetupGrid.Refresh()
            Me.Dirty(True)

        ElseIf tool = "clearSelectedChannel" Then
            ' With no entry selected, this command does nothing and leaves the state clean.
            If Me.channelsToolStripComboBox.SelectedIndex <> -1 Then
                m_previewBitmaps.Remove(Me.channelsToolStripComboBox.SelectedIndex)
                Me.pictureBoxSetupGrid.Refresh()
                Me.Dirty(True)
            End If

        ElseIf tool = "clearImage" Then
            ' Nothing to clear when no image is shown.
            If Me.pictureBoxSetupGrid.BackgroundImage Is Nothing Then Exit Sub
            Me.pictureBoxSetupGrid.BackgroundImage = Nothing

            ' Disposes the original image, hides the brightness controls and unlocks the
            ' resolution box, since the size no longer comes from an image.
            Me.SetBackground(Nothing)
            m_backgroundImageFileName = String.Empty
            Me.Dirty(True)
        Else
            MessageBox.Show("unhandled item: " & item, "BUG", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
            ' Returns before the default item of the New split button is changed.
            Exit Sub

        End If

        '## this little trick sticks the new default
        MakeSticky(Me.newToolStripSplitButton, sender)

    End Sub

    Private Sub channelWidthToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles monoToolStripMenuItem.Click, rgToolStripMenuItem.Click, rgbToolStripMenuItem.Click, rgbwToolStripMenuItem.Click, rgwbToolStripMenuItem.Click
        '## NOTE WINFORMS: calls unknown delegates in base class
        '## probably it's the base class ctor; ensure we skip that
        If String.IsNullOrEmpty(Me.Name) Then Exit Sub

        ' The width currently in effect is read before the menu checks change. The new width comes
        ' from the sender's name.
        Dim pixwidth As Integer = GridChannelWidth()
        Dim chwidth As Integer = 1
        Dim numpix As Integer
        Dim ret As DialogResult

        Dim item As String = [NameOf](sender)
        Dim tool As String = LeftOf(item, "Tool")

        If tool = "mono" Then
            chwidth = 1
        ElseIf tool = "rg" Then
            chwidth = 2
        ElseIf tool = "rgb" Then
            chwidth = 3
        ElseIf tool = "rgbw" Then
            chwidth = 4
        ElseIf tool = "rgwb" Then
            ' 5 stands for RGWB. It still uses four channels per pixel and only swaps the order of
            ' B and W. That is why Math.Min(width, 4) is used wherever channels are counted.
            chwidth = 5
        Else
            MessageBox.Show("unhandled item: " & item, "BUG", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If Me.channelsToolStripComboBox.Items.Count > 0 Then
            ' Shows the old and new number of grid pixels. For 100 channels, switching from mono
            ' to RGB goes from 100 to 33.
            ret = MessageBox.Show("This will change the number of grid pixels from " & _
                                   (m_endChannel - m_startChannel + 1) \ Math.Min(pixwidth, 4) & _
                                  " to " & _
                                   (m_endChannel - m_startChannel + 1) \ Math.Min(chwidth, 4) & _
                                   " " & LeftOf(item, "Tool") & ".  Okay to continue?", _
                                   Me.Text, _
                                   MessageBoxButtons.OKCancel, _
                                   MessageBoxIcon.Question)
            ' Anything other than OK leaves the old width and its checks in place.
            If ret <> Windows.Forms.DialogResult.OK Then Exit Sub
        End If

        '## single-mutex grid pixel "type" menu items
        Me.monoToolStripMenuItem.Checked = (chwidth = 1)
        ' Only the chosen width stays checked. GridChannelWidth reads these checks in the order 2,
        ' 3, 4, 5, else 1.
        Me.rgToolStripMenuItem.Checked = (chwidth = 2)
        Me.rgbToolStripMenuItem.Checked = (chwidth = 3)
        Me.rgbwToolStripMenuItem.Checked = (chwidth = 4)
        Me.rgwbToolStripMenuItem.Checked = (chwidth = 5)

        ' Counts the entries before the list is rebuilt for the new width. When the list is empty,
        ' only the menu checks change.
        numpix = Me.channelsToolStripComboBox.Items.Count
        If Me.channelsToolStripComboBox.Items.Count > 0 Then
            Me.LoadChannelList()
            ' Drops map entries whose index no longer has a combo entry. Going from 100 to 33
            ' removes keys 99 down to 33. Lower keys keep their cells under the new grouping.
            While numpix > Me.channelsToolStripComboBox.Items.Count
                m_previewBitmaps.Remove(numpix - 1)
                numpix -= 1
            End While
            Me.pictureBoxSetupGrid.Invalidate()
            Me.Dirty(True)
        End If
    End Sub

    Private Sub shapeToolStripMenuItems_Click(sender As Object, e As EventArgs) Handles rectToolStripMenuItem.Click, starToolStripMenuItem.Click, polyToolStripMenuItem.Click, lineToolStripMenuItem.Click
        '## NOTE WINFORMS: calls unknown delegates in base class
        '## probably it's the base class ctor; ensure we skip that
        If String.IsNullOrEmpty(Me.Name) Then Exit Sub

        Dim item As String = [NameOf](sender)

        ' Clicking a checked tool clears the name, so no tool matches and all four become
        ' unchecked. Clicking an unchecked tool checks only that tool. With none checked, a left
        ' drag sets single cells.
        If CType(sender, ToolStripMenuItem).Checked Then item = String.Empty

        Me.rectToolStripMenuItem.Checked = (LeftOf(item, "Tool") = "rect")
        Me.starToolStripMenuItem.Checked = (LeftOf(item, "Tool") = "star")
        Me.polyToolStripMenuItem.Checked = (LeftOf(item, "Tool") = "poly")
        Me.lineToolStripMenuItem.Checked = (LeftOf(item, "Tool") = "line")

    End Sub

    Private Sub draworderToolStripMenuItems_Click(sender As Object, e As EventArgs) Handles lrtbToolStripMenuItem.Click, tblrToolStripMenuItem.Click
        '## NOTE WINFORMS: calls unknown delegates in base class
        '## probably it's the base class ctor; ensure we skip that
        If String.IsNullOrEmpty(Me.Name) Then Exit Sub

        Dim item As String = [NameOf](sender)

        ' Works the same way as the shape items. Both orders can end up unchecked, and then the
        ' line, rectangle and star code takes the top-to-bottom, left-to-right branch.
        If CType(sender, ToolStripMenuItem).Checked Then item = String.Empty

        Me.lrtbToolStripMenuItem.Checked = (LeftOf(item, "Tool") = "lrtb")
        Me.tblrToolStripMenuItem.Checked = (LeftOf(item, "Tool") = "tblr")
    End Sub

    Private Sub openImageToolStripButton_Click(sender As Object, e As EventArgs) Handles openToolStripSplitButton.ButtonClick, fromFileToolStripMenuItem.Click, fromPreviewToolStripMenuItem.Click
        '## NOTE WINFORMS: calls unknown delegates in base class
        '## probably it's the base class ctor; ensure we skip that
        If String.IsNullOrEmpty(Me.Name) Then Exit Sub

        Dim item As String = [NameOf](sender)

        Dim data As Byte() = Nothing
        Dim refsize As Integer

        Select Case LeftOf(item, "Tool")
            Case "fromFile"
                ' Cancelling the file dialog leaves everything unchanged.
                If Me.openFileDialog.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
                Dim fs As New System.IO.FileStream(Me.openFileDialog.FileName, _
                                                   System.IO.FileMode.Open, _
                                                   System.IO.FileAccess.Read, _
                                                   System.IO.FileShare.Read)

                '## save name for later reference
                m_backgroundImageFileName = Me.openFileDialog.FileName

                '## create new data array
                ReDim data(CInt(fs.Length) - 1)
                ' Reads the whole file into memory, so the stream can be closed before the bitmap
                ' is made.
                fs.Read(data, 0, CInt(fs.Length))
                fs.Close()
                fs.Dispose()

            ' Reachable only from the From Preview item. Dirty enables that item only when
            ' m_adjprev is set.
            Case "fromPreview"
                '## use pixel size from preview
                refsize = Convert.ToInt32(SafeInner(m_adjprev.SelectSingleNode("Display/PixelSize"), "0", 0))

                '## ensure pixel sizes match before reflecting preview to setup
                If refsize <> m_cellSize Then
                    ' Yes adopts the preview's cell size, No keeps the current one, and Cancel
                    ' stops the load.
                    Select Case MessageBox.Show(String.Format("Adjustable Preview cell size is different than Grid Editor ({0} vs. {1}).  Use Adjustable Preview cell size?", refsize, m_cellSize), _
                                                Me.Text, _
                                                MessageBoxButtons.YesNoCancel, _
                                                MessageBoxIcon.Question)
                        Case Windows.Forms.DialogResult.Yes
                            Me.pixelSizeToolStripLabelledUpDown.Value = refsize
                        Case Windows.Forms.DialogResult.No
                            'do nothing, use existing cell size
                        Case Else
                            Exit Sub
                    End Select
                End If

                ' An empty BackgroundImage text decodes to an empty array. The image is then
                ' cleared and the load stops.
                data = Convert.FromBase64String(m_adjprev.SelectSingleNode("BackgroundImage").InnerText)
                If data.Length < 1 Then
                    MessageBox.Show("No Adjustable Preview background image found.", _
                                    "BUG?", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Hand)
                    Me.SetBackground(Nothing)
                    Exit Sub
                Else
                    ' Keeps no path, only the marker, so a later save copies the preview's text
                    ' instead of reading a file.
                    m_backgroundImageFileName = ADJUSTABLE_PREVIEW
                End If

            Case Else
                MessageBox.Show("unhandled item: " & item, "BUG", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
                Exit Sub
        End Select

        '## create bitmap from the loaded data
        Dim bmp As Bitmap = GridHelpers.LoadBitmap(data)

        ' The picture box takes the image's exact pixel size, and the grid is derived from it. A
        ' 577 x 289 image at a cell size of 8 becomes 64 x 32 cells.
        Me.SetPictureBoxSize(bmp.Width, bmp.Height)
        Me.UpdateSizeUI()
        ' The box is sized before the image is set, so UpdateSizeUI has already written the cell
        ' counts when SetBackground locks the resolution box.
        Me.SetBackground(bmp)
        ' Draws the shown copy with no brightness offset.
        Me.SetBrightness(0)

        '## confirm changes
        Me.Dirty(True)

        If TypeOf sender Is ToolStripMenuItem Then
            ' The split button shows the icon of the last item used.
            Me.openToolStripSplitButton.Image = CType(sender, ToolStripMenuItem).Image
        End If

    End Sub

    Private Sub saveToolStripButton_Click(sender As Object, e As EventArgs) Handles saveToolStripSplitButton.ButtonClick, savetoFileToolStripMenuItem.Click, savetoPluginToolStripMenuItem.Click, savetoPreviewToolStripMenuItem.Click
        '## NOTE WINFORMS: calls unknown delegates in base class
        '## probably it's the base class ctor; ensure we skip that
        If String.IsNullOrEmpty(Me.Name) Then Exit Sub

        Dim item As String = [NameOf](sender)

        Select Case LeftOf(item, "Tool")
            Case "savetoFile"

                ' Saving to a file needs an image, and it writes the original, not the brightened
                ' copy shown.
                If m_bkgImageBitmap Is Nothing Then Exit Sub

                If Me.saveFileDialog.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

                Dim obmp As New Bitmap(m_bkgImageBitmap)
                ' Always writes JPEG and forces a .jpg extension, so "grid.png" is saved as
                ' "grid.jpg".
                obmp.Save(System.IO.Path.ChangeExtension(Me.saveFileDialog.FileName, ".jpg"), _
                          ImageFormat.Jpeg)
                obmp.Dispose()
                MessageBox.Show("File saved.", Me.Text, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)

            Case "savetoPlugin"
                Me.UpdateSetup(False)

            Case "savetoPreview"

                '## grab current pixel size from preview
                Dim refsize As Integer = Convert.ToInt32(SafeInner(m_adjprev.SelectSingleNode("Display/PixelSize"), "0", 0))

                '## ensure pixel sizes match before reflecting setup to preview
                If refsize <> m_cellSize Then
                    ' "grow" means the preview draws larger cells than the editor, so the same
                    ' grid covers more screen space there.
                    Dim growshrink As String = IIf(refsize > m_cellSize, "grow", "shrink").ToString
                    If MessageBox.Show(String.Format("Adjustable Preview pixel size is different than Grid Editor ({0} vs. {1}).  Okay to continue (grid will {2} in Preview)?", refsize, m_cellSize, growshrink), _
                                       Me.Text, _
                                       MessageBoxButtons.OKCancel, _
                                       MessageBoxIcon.Question) <> Windows.Forms.DialogResult.OK Then
                        Exit Sub
                    End If
                End If

                ' Writes to the preview node instead of the setup node, and skips PixelType and
                ' the window size.
                Me.UpdateSetup(True)

            Case Else
                MessageBox.Show("unhandled item: " & item, "BUG", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
        End Select

        If TypeOf sender Is ToolStripMenuItem Then
            ' Keeps the last save destination as the button's icon.
            Me.saveToolStripSplitButton.Image = CType(sender, ToolStripMenuItem).Image
        End If

    End Sub

    Private Sub perfToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles perfToolStripMenuItem.Click
        '## fetch node (or create if not present)
        Dim perfNode As Xml.XmlNode = m_setupNode.SelectSingleNode("Performance")
        ' Creates an empty Performance element the first time, so the options window always gets a
        ' node to edit.
        If perfNode Is Nothing Then
            perfNode = Vixen.Xml.SetValue(m_setupNode, "Performance", String.Empty)
        End If

        '## configure performance dialog and display (modal)
        Dim perfwin As New PerformanceOptionsWindow(perfNode, m_endChannel - m_startChannel + 1)
        ' Modal. The window receives the size of the channel range and edits the node directly.
        perfwin.ShowDialog()
        perfwin.Dispose()

    End Sub

    Private Sub resetSizeToolStripButton_Click(sender As Object, e As EventArgs) Handles resetSizeToolStripMenuItem.Click, autoResizeToolStripMenuItem.CheckedChanged
        '## NOTE WINFORMS: calls unknown delegates in base class
        '## probably it's the base class ctor; ensure we skip that
        If String.IsNullOrEmpty(Me.Name) Then Exit Sub

        'size is in pixels

        Dim item As String = [NameOf](sender)

        Select Case LeftOf(item, "Tool")
            Case "resetSize"
                If m_bkgImageBitmap Is Nothing Then Exit Sub
                ' Returns the grid to the image's own size, undoing any manual resolution change.
                Me.SetPictureBoxSize(m_bkgImageBitmap.Width, m_bkgImageBitmap.Height)
                Me.UpdateSizeUI()
            Case "autoResize"
                ' While auto-resize is on, every size change snaps back to the image, so a manual
                ' reset has nothing to do.
                Me.resetSizeToolStripMenuItem.Enabled = Not Me.autoResizeToolStripMenuItem.Checked
            Case Else
                MessageBox.Show("unhandled item: " & item, "BUG", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
                Exit Sub
        End Select
    End Sub

    Private Sub channelsToolStripComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles channelsToolStripComboBox.SelectedIndexChanged
        '## re-draws highlighting
        Me.pictureBoxSetupGrid.Refresh()
    End Sub

    Private Sub updateToolStripDropDownButton_Click(sender As Object, e As EventArgs) Handles pixelSizeToolStripLabelledUpDown.ValueChanged, pixelSizeToolStripLabelledUpDown.TextChanged, resolutionToolStripTextBox.LostFocus
        ' Runs on every change to the cell-size control and when the resolution box loses focus.
        ' The cell size is re-read first, because all the sizes below depend on it.
        m_cellSize = Convert.ToInt32(pixelSizeToolStripLabelledUpDown.Value)

        '## 1st, try to set picturebox width/height; there's some data
        'validation here so we won't overflow the grid
        Dim newwidth As Integer
        Dim newheight As Integer

        ' Resolution text like "64 x 32" at a cell size of 8 gives a width of 64 * 9 = 576.
        ' Unreadable text keeps the current size.
        Try
            newwidth = Integer.Parse(LeftOf(Me.resolutionToolStripTextBox.Text, "x").Trim) * (m_cellSize + 1)
        Catch ex As Exception
            newwidth = Me.pictureBoxSetupGrid.Width
        End Try

        Try
            newheight = Integer.Parse(RightOf(Me.resolutionToolStripTextBox.Text, "x", False).Trim) * (m_cellSize + 1)
        Catch ex As Exception
            newheight = Me.pictureBoxSetupGrid.Height
        End Try
        DebugMsg("pix change: w " & newwidth & ", h " & newheight & ", auto " & Me.autoResizeToolStripMenuItem.Checked)

        ' An auto-resize with an image wins over the typed resolution.
        If (Me.autoResizeToolStripMenuItem.Checked And Not m_bkgImageBitmap Is Nothing) Then
            Me.SetPictureBoxSize(m_bkgImageBitmap.Width, m_bkgImageBitmap.Height)

            '##NOTE: not called by me.setbackground, preview not updated yet
            Me.UpdateSizeUI()

        Else
            ' A typed size applies only when there is no image or auto-resize is off.
            Me.SetPictureBoxSize(newwidth, newheight)
            ' Writes the size back, so unreadable text never stays in the box.
            Me.UpdateSizeUI()
        End If

        '##NOTE: this *must* come after updatesizeui call (otherwise references
        'non-updated grid x/y and picturebox size mismatch causes error)
        Me.AskShiftBitmaps()

        '## refresh status text
        Me.SetStatusText(String.Empty, String.Empty)

    End Sub

    Private Sub brightnessTrackBar_ValueChanged(sender As Object, e As EventArgs) Handles brightnessTrackBar.ValueChanged
        ' The track bar value is centred on 10. A value of 10 gives offset 0, 15 gives +0.5, and 5
        ' gives -0.5.
        SetBrightness(((Me.brightnessTrackBar.Value - 10) / 10))
    End Sub

    ''' <summary>
    ''' Wired to the reorder button but does nothing.
    ''' </summary>
    Private Sub reorderToolStripButton_Click(sender As Object, e As EventArgs) Handles reorderToolStripButton.Click
        '## do nothing
    End Sub

    '###30### Private methods - worker threads

    Private Sub CopyGridToClipboard(ByVal selpixel As Integer)
        ' Builds a bitmap with one image pixel per grid cell, not per screen pixel, sized from the
        ' resolution text: "64 x 32" gives a 64 x 32 image. Integer.Parse throws if the text
        ' cannot be read.
        Dim w As Integer = Integer.Parse(LeftOf(Me.resolutionToolStripTextBox.Text, "x").Trim)
        Dim h As Integer = Integer.Parse(RightOf(Me.resolutionToolStripTextBox.Text, "x", False).Trim)

        Dim bmp As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(bmp)
        ' Unmapped cells stay black. PasteClipboardToGrid treats near-black pixels as empty, so a
        ' copied image pastes back the same way.
        g.FillRectangle(Brushes.Black, 0, 0, bmp.Width, bmp.Height)

        Dim chwidth As Integer = GridChannelWidth()

        'now switch in all relevant colors
        Dim brush As New SolidBrush(Color.Black)

        '### check if only one channel is selected
        Dim plist As Dictionary(Of Integer, List(Of UInt32))
        ' With an entry selected, the one-key dictionary only names that key. Its Nothing value is
        ' never read, because cells always come from m_previewBitmaps.
        plist = m_previewBitmaps
        If selpixel <> -1 Then
            plist = New Dictionary(Of Integer, List(Of UInt32))
            plist(selpixel) = Nothing
        End If

        '## select all set pixels
        For Each i As Integer In plist.Keys
            ' A selected entry with no cells draws nothing but is still counted in the message.
            If Not m_previewBitmaps.ContainsKey(i) Then Continue For

            If chwidth = 1 Then
                ' Single-channel grids copy each channel's colour. Wider grids use white, just as
                ' Paint does.
                brush.Color = Color.FromArgb(255, m_channels(i).Color)
            Else
                brush.Color = Color.White
            End If

            For Each pv As UInt32 In m_previewBitmaps(i)
                '## unpack channel's X/Y location and set bitmap 
                Dim px As Integer = pv >> 16
                ' Cell (x, y) becomes image pixel (x, y), drawn as a 1 x 1 fill.
                Dim py As Integer = pv And &HFFFF

                'ignore width
                g.FillRectangle(brush, px, py, 1, 1)
            Next
        Next
        brush.Dispose()
        ' Releases the Graphics before the bitmap goes to the clipboard.
        g.Dispose()

        '## dump to Windows clipboard
        Clipboard.SetDataObject(bmp, True)
        ' The copy flag on SetDataObject leaves the clipboard its own data, so the local bitmap
        ' can be disposed here.
        bmp.Dispose()

        ' Counts keys, not cells, so a single selection always reports 1.
        MessageBox.Show(plist.Keys.Count & " grid pixel" & _
                        IIf(plist.Keys.Count <> 1, "s", _
                        String.Empty).ToString & " copied to clipboard.", _
                        Me.Text, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Information)
    End Sub

    Private Sub PasteClipboardToGrid(ByVal selpixel As Integer)
        '## try to grab bitmap
        If Not Clipboard.ContainsData(DataFormats.Bitmap) Then
            ' Stops when no bitmap-format data is on the clipboard.
            MessageBox.Show("No bitmap found on clipboard.", _
                            Me.Text, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Exit Sub
        End If

        '## get picture box drawing area
        Dim w As Integer = Integer.Parse(LeftOf(Me.resolutionToolStripTextBox.Text, "x").Trim)
        Dim h As Integer = Integer.Parse(RightOf(Me.resolutionToolStripTextBox.Text, "x", False).Trim)
        ' relx and rely start at the grid size, which marks "no cell found yet". The minimum over
        ' the existing cells becomes the paste offset, so image pixel (0,0) lands on the top-left
        ' of the current mapping.
        Dim relx As Integer = w
        Dim rely As Integer = h

        '## find smallest channel x/y numbers-- that's the offset
        If m_previewBitmaps.Count > 0 Then
            Dim plist As Dictionary(Of Integer, List(Of UInt32))

            plist = m_previewBitmaps
            ' With an entry selected, only that entry's cells set the offset.
            If selpixel <> -1 Then
                plist = New Dictionary(Of Integer, List(Of UInt32))
                plist(selpixel) = Nothing
            End If

            Dim pv As UInt32
            For Each i As Integer In plist.Keys
                If Not m_previewBitmaps.ContainsKey(i) Then Continue For

                For Each pv In m_previewBitmaps(i)
                    ' With existing cells at (10,6) and (12,4), the offset becomes (10,4).
                    relx = Math.Min(CInt(pv >> 16), relx)
                    rely = Math.Min(CInt(pv And &HFFFF), rely)
                Next
            Next
        End If
        ' No existing cells means the paste starts at cell (0,0).
        If (relx = w) And (rely = h) Then
            relx = 0
            rely = 0
        End If

        '## load bitmap, clip to picturebox grid size
        Dim clipboardBitmap As Bitmap = CType(Clipboard.GetDataObject.GetData(DataFormats.Bitmap), Bitmap)
        ' Clips to the part of the grid right of and below the offset. A 100-pixel-wide image on a
        ' 64-cell grid with an offset of 10 reads only 54 columns.
        w = Math.Min(clipboardBitmap.Width, w - relx)
        h = Math.Min(clipboardBitmap.Height, h - rely)

        'channels are interpreted pixel per pixel, not cell per cell
        Dim bd As System.Drawing.Imaging.BitmapData
        ' Stride is the padded byte length of one locked row. Offsets use it rather than 3 * w.
        Dim stride As Integer, bytes As Integer
        Dim row As Byte()

        '## this call locks bitmap in place and gets information about memory
        bd = clipboardBitmap.LockBits(New Rectangle(0, 0, w, h), _
                              Imaging.ImageLockMode.ReadOnly, _
                              Imaging.PixelFormat.Format24bppRgb)

        '## row width parameters
        stride = bd.Stride

        '## get total length of all bytes
        bytes = Math.Abs(bd.Stride) * bd.Height

        '## copy bytes into this chunk of managed buffer 
        ReDim row(bytes - 1)
        ' Copies the locked 24-bit pixels into a managed array, three bytes per pixel.
        Runtime.InteropServices.Marshal.Copy(bd.Scan0, row, 0, bytes)

        ' Saved before selpixel is reused as a counter in the all-entries branch.
        Dim onechannel As Boolean = (selpixel <> -1)

        '### check if only one channel is selected
        If selpixel <> -1 Then
            Dim l As New List(Of UInt32)
            ' The selected entry's old cells are replaced by every lit pixel of the image.
            m_previewBitmaps(selpixel) = l

            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim offset As Integer
                    Dim key As UInt32

                    '## NOTE: only check red-green-blue
                    'NOTE: anything > 4 in any color is considered significant
                    offset = Math.Abs(bd.Stride) * y + 3 * x
                    ' A pixel counts as lit when any of its three colour bytes is above 4. Values
                    ' of 0 to 4 in all three count as black.
                    If (row(offset + 0) <= 4) And _
                       (row(offset + 1) <= 4) And _
                       (row(offset + 2) <= 4) Then
                        Continue For
                    End If

                    '## pack channel's X/Y location
                    key = ((x + relx) << 16) Or (y + rely)
                    ' Image pixel (x, y) maps to cell (x + relx, y + rely).
                    l.Add(key)
                Next
            Next
        Else
            Dim l As List(Of UInt32) = Nothing

            'pixels assigned to channels
            m_previewBitmaps.Clear()
            ' In this branch every existing mapping is dropped first. Lit pixels are then handed
            ' out in row-major order, one cell per grid pixel.
            selpixel = 0

            For y As Integer = 0 To (h - 1)
                For x As Integer = 0 To (w - 1)
                    Dim offset As Integer
                    Dim key As UInt32

                    offset = Math.Abs(bd.Stride) * y + 3 * x
                    If (row(offset + 0) <= 4) And _
                       (row(offset + 1) <= 4) And _
                       (row(offset + 2) <= 4) Then
                        Continue For
                    End If

                    '## pack channel's X/Y location
                    key = ((x + relx) << 16) Or (y + rely)

                    '## each lit pixel goes to the next channel,
                    'but there may be more pixels than channels
                    If selpixel < Me.channelsToolStripComboBox.Items.Count Then
                        ' Each grid pixel gets a new single-cell list. Lit pixels beyond the last
                        ' combo entry are counted but not stored.
                        l = New List(Of UInt32)
                        m_previewBitmaps(selpixel) = l
                        l.Add(key)
                    End If

                    ' If image row 0 is lit at x = 2 and x = 5, grid pixel 0 gets cell (2,0) and
                    ' grid pixel 1 gets cell (5,0).
                    selpixel += 1
                Next
            Next
        End If

        '## cleanup
        clipboardBitmap.UnlockBits(bd)
        ' The bits are unlocked before the bitmap is disposed.
        row = Nothing
        bd = Nothing
        clipboardBitmap.Dispose()

        '## re-draw pictureboxes
        Me.pictureBoxSetupGrid.Refresh()
        ' Marks the form dirty even when no lit pixel was found.
        Me.Dirty(True)

        '## display info message
        MessageBox.Show(IIf(onechannel, "1 grid pixel", m_previewBitmaps.Keys.Count & " grid pixels").ToString & " pasted from clipboard.", _
                        Me.Text, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' channelIndex -1 erases the cell from every grid pixel. Any other index erases it only from
    ''' that pixel, if the pixel is mapped. List.Remove drops one matching key, so one call cannot
    ''' erase every copy of a cell that appears twice.
    ''' </summary>
    Private Sub ResetPixelChannelReference(ByVal channelIndex As Integer, ByVal x As Integer, ByVal y As Integer)
        '## remove references to a cell
        'channel may or may not actually be present, so be defensive

        Dim key As UInt32 = (x << 16) Or y

        If channelIndex = -1 Then
            '## remove this cell from every channel
            For Each l As List(Of UInt32) In m_previewBitmaps.Values
                l.Remove(key)
            Next
            ' Repaints only the erased cell's screen rectangle.
            Me.pictureBoxSetupGrid.Invalidate(New Rectangle(x * (m_cellSize + 1), _
                                                            y * (m_cellSize + 1), _
                                                            m_cellSize, m_cellSize))
        Else
            '## remove this cell from a valid channel
            Dim l As List(Of UInt32) = Nothing
            If m_previewBitmaps.TryGetValue(channelIndex, l) Then
                l.Remove(key)
                Me.pictureBoxSetupGrid.Invalidate(New Rectangle(x * (m_cellSize + 1), _
                                                                y * (m_cellSize + 1), _
                                                                m_cellSize, m_cellSize))
            End If
        End If

        '## confirm changes
        Me.Dirty(True)
    End Sub

    ''' <summary>
    ''' Takes ownership of bmp, which may be Nothing, and disposes the previous original.
    ''' </summary>
    Private Sub SetBackground(bmp As Bitmap)
        If Not m_bkgImageBitmap Is Nothing Then m_bkgImageBitmap.Dispose()
        m_bkgImageBitmap = bmp
        ' The brightness controls and the save-image item exist only while there is an image.
        Me.labelBrightness.Visible = (Not bmp Is Nothing)
        Me.brightnessTrackBar.Visible = (Not bmp Is Nothing)
        Me.saveImageToolStripMenuItem.Enabled = (Not bmp Is Nothing)
        ' With an image, the grid size comes from the image, so the resolution box cannot be
        ' edited.
        Me.resolutionToolStripTextBox.Enabled = (bmp Is Nothing)
        If bmp IsNot Nothing Then
            ' Resets to the neutral setting, which means offset 0 in the ValueChanged handler.
            Me.brightnessTrackBar.Value = 10 '## no scaling
        End If
    End Sub

    ''' <summary>
    ''' value is added to each of R, G and B in normalised 0-to-1 units. 0.2 lifts a red byte of 100
    ''' by about 51. A value of -1 or lower turns every pixel black.
    ''' </summary>
    Private Sub SetBrightness(value As Single)
        '## redraw background bitmap at current brightness level
        If Me.m_bkgImageBitmap Is Nothing Then Exit Sub

        'ensure original is not modified
        Dim brightened As Image = New Bitmap(Me.m_bkgImageBitmap)

        ' The fifth row of a ColorMatrix is the translation row. Putting value in its first three
        ' entries adds a constant to each colour channel while keeping alpha.
        Dim cmap As ColorMatrix = New ColorMatrix(New Single()() _
                                                    {New Single() {1, 0, 0, 0, 0}, _
                                                     New Single() {0, 1, 0, 0, 0}, _
                                                     New Single() {0, 0, 1, 0, 0}, _
                                                     New Single() {0, 0, 0, 1, 0}, _
                                                     New Single() {value, value, value, 0, 1}})

        Dim gfx As Graphics = Graphics.FromImage(brightened)
        Dim attributes As ImageAttributes = New ImageAttributes()

        attributes.SetColorMatrix(cmap)
        ' The copy is redrawn through the matrix, so m_bkgImageBitmap stays untouched for later
        ' brightness changes and for saving.
        gfx.DrawImage(brightened, _
                      New Rectangle(0, 0, _
                                    brightened.Width, _
                                    brightened.Height), _
                                    0, 0, _
                                    brightened.Width, _
                                    brightened.Height, _
                                    GraphicsUnit.Pixel, attributes)
        gfx.Dispose()
        attributes.Dispose()

        ' The copy it replaces is disposed.
        Dim shown As Image = Me.pictureBoxSetupGrid.BackgroundImage
        ' The new copy goes on screen before the old one is disposed.
        Me.pictureBoxSetupGrid.BackgroundImage = brightened
        If shown IsNot Nothing Then shown.Dispose()
    End Sub

    Private Sub SetStatusText(cursorat As String, gridsize As String)
        Dim mytext As String = "Image: none"

        'determine background image size
        If m_bkgImageBitmap IsNot Nothing Then
            ' Reports the image size in whole cells. A 577-pixel-wide image at a cell size of 8
            ' counts as 64 cells.
            mytext = String.Format("Image: {0} x {1} cells", m_bkgImageBitmap.Width \ (m_cellSize + 1), m_bkgImageBitmap.Height \ (m_cellSize + 1))
        End If

        mytext &= String.Format(", cell size: {0}x{1}", m_cellSize, m_cellSize)

        If Not String.IsNullOrEmpty(cursorat) Then
            mytext &= String.Format(", cursor at: ({0})", cursorat)
        End If

        If Not String.IsNullOrEmpty(gridsize) Then
            Dim gridtype As String = "array"
            ' Rectangle sizes such as "3x4" are labelled a grid. Channel counts from the polygon
            ' and line tools, and star sizes such as "3@2", are labelled an array.
            If gridsize.IndexOf("x") <> -1 Then gridtype = "grid"
            mytext &= String.Format(", {0} size: {1}", gridtype, gridsize)
        End If

        msgToolStripStatusLabel.Text = mytext
    End Sub

    Private Sub AskShiftBitmaps()
        ' Returns when the form has no Name, before the prompt would be shown.
        If String.IsNullOrEmpty(Me.Name) Then Exit Sub

        Dim prompt As String = InputBox(String.Format("Move existing Preview bitmaps?{0}If Yes, enter +/- x offset, comma, +/- y offset.", vbCrLf), _
                                        Me.Text, _
                                        "0, 0")
        ' Input "2, -1" moves every cell 2 right and 1 up.
        Dim xofs As Integer = SafeInt(LeftOf(prompt, ","), 0, 0)
        Dim yofs As Integer = SafeInt(RightOf(prompt, ",", False), 0, 0)
        Dim info As String

        ' The default "0, 0", or any pair of zeros, shifts nothing and says so.
        If xofs = 0 And yofs = 0 Then
            MessageBox.Show("Preview bitmaps NOT shifted.", _
                            Me.Text, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)
        Else
            ' Always passes -1, so every mapped grid pixel is shifted.
            info = ShiftBitmaps(-1, xofs, yofs)
            MessageBox.Show(info, _
                            Me.Text, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Returns the report text. Builds a new map and swaps it in. Each shifted cell is clamped at 0
    ''' and at the grid's last column and row, so cells pushed past an edge collapse onto one key,
    ''' and the duplicates stay in the list.
    ''' </summary>
    Private Function ShiftBitmaps(ByVal which As Integer, ByVal xofs As Integer, ByVal yofs As Integer) As String
        Dim h As Integer, w As Integer
        Dim chdesc As String = "all channels"

        ' which only chooses the channel named in the report. -1 reports all channels.
        If which <> -1 Then
            chdesc = String.Format("channel '{0}'", m_channels(which).Name)
        End If

        ' Clamp limits come from the current picture box size in whole cells: a 580-pixel width at
        ' a cell size of 8 allows x from 0 to 63.
        w = Me.pictureBoxSetupGrid.Width \ (m_cellSize + 1)
        h = Me.pictureBoxSetupGrid.Height \ (m_cellSize + 1)
        DebugMsg("shift: w " & w & ", h " & h)

        Dim numpix As Integer = 0
        Dim map As Dictionary(Of Integer, List(Of UInt32)) = New Dictionary(Of Integer, List(Of UInt32))

        '###60### Move each bitmap, clipped to the picture box
        For Each pch As Integer In m_previewBitmaps.Keys
            Dim l As New List(Of UInt32)
            For Each pv As UInt32 In m_previewBitmaps(pch)
                Dim px As Integer = pv >> 16
                Dim py As Integer = pv And &HFFFF
                px += xofs
                py += yofs
                ' Pushing cells past an edge clamps them. Shifting cells x = 62 and 63 by +5 on a
                ' 64-wide grid puts both at x = 63.
                If px < 0 Then px = 0
                If px >= w Then px = w - 1
                If py < 0 Then py = 0
                If py >= h Then py = h - 1
                ' Repacks the clamped coordinates with the same x-high, y-low layout used
                ' everywhere.
                pv = (px << 16) Or py
                l.Add(pv)
                numpix += 1
            Next
            map.Add(pch, l)
        Next
        ' The map object is replaced, not edited. Any list taken from the old map no longer
        ' belongs to it.
        m_previewBitmaps = map

        ' Positive offsets get an explicit plus sign, giving text such as "x +2, y -1".
        ShiftBitmaps = _
            String.Format("{0} pixels in {1} Preview bitmap shifted by x {2}{3}, y {4}{5}",
                          numpix, _
                          chdesc, _
                          IIf(xofs >= 0, "+", String.Empty), xofs, _
                          IIf(yofs >= 0, "+", String.Empty), yofs)

        Me.pictureBoxSetupGrid.Refresh()
        DebugMsg(ShiftBitmaps)

    End Function

    ''' <summary>
    ''' Takes screen pixels, not cells. UpdateWndSize re-centres the box in its container
    ''' afterwards.
    ''' </summary>
    Private Sub SetPictureBoxSize(pbWidth As Integer, pbHeight As Integer)
        DebugMsg("set pb size: w " & pbWidth & ", h " & pbHeight)
        Me.pictureBoxSetupGrid.Width = pbWidth
        Me.pictureBoxSetupGrid.Height = pbHeight
        Me.UpdateWndSize()
        Me.pictureBoxSetupGrid.Invalidate()
        Me.pictureBoxSetupGrid.Refresh()
    End Sub

    '###40### Private methods - channel status 

    Private Function ChannelHasPixels(ByVal chinx As Integer) As Boolean
        ' False both when the grid pixel has no entry in the map and when its list is empty.
        Dim l As List(Of UInt32) = Nothing
        If Not m_previewBitmaps.TryGetValue(chinx, l) Then Return False
        Return (l.Count > 0)
    End Function

    Private Sub SetPixelChannelReference(ByVal channelIndex As Integer, ByVal x As Integer, ByVal y As Integer)
        ' -1 means no combo entry is selected, so a single-cell click has nowhere to go.
        If channelIndex = -1 Then Exit Sub
        Dim l As List(Of UInt32) = Nothing

        ' Creates the list the first time a grid pixel gets a cell.
        If Not m_previewBitmaps.TryGetValue(channelIndex, l) Then
            l = New List(Of UInt32)
            m_previewBitmaps(channelIndex) = l
        End If

        '## add bitmap to a channel
        '## NOTE: handles (ignores) the case where a square is defined two or more times
        Dim key As UInt32 = (x << 16) Or y

        ' The cell is added only if missing, so repeated mouse-move events on one cell do not add
        ' it twice.
        If Not l.Contains(key) Then l.Add(key)
        Me.pictureBoxSetupGrid.Invalidate(New Rectangle(x * (m_cellSize + 1), _
                                                        y * (m_cellSize + 1), _
                                                        m_cellSize, m_cellSize))

        '## confirm changes
        Me.Dirty(True)

    End Sub

    ''' <summary>
    ''' area holds the m_drawrect points: (0) anchor, (1) current corner and (2) previous cell. Each
    ''' call rebuilds the whole shape. One cell goes to each grid pixel in turn, up to the number of
    ''' combo entries.
    ''' </summary>
    Private Sub SetAreaChannelReference(ByRef area As Point())
        Dim pl As List(Of UInt32) = Nothing

        Dim reflrect As New Rectangle

        '## try to "fix" undo
        'NOTE: only undo if the last mouse position lies outside the current rectangle
        If Me.rectToolStripMenuItem.Checked Then
            Dim undo As Boolean = False
            ' The previous cell lying outside the new rectangle means the drag shrank.
            If area(2).X > Math.Max(area(0).X, area(1).X) Then undo = True
            If area(2).X < Math.Min(area(0).X, area(1).X) Then undo = True
            If area(2).Y > Math.Max(area(0).Y, area(1).Y) Then undo = True
            If area(2).Y < Math.Min(area(0).Y, area(1).Y) Then undo = True
            ' After a shrink, every mapping is cleared so no grid pixel keeps a cell outside the
            ' new rectangle. The repaint area runs from the anchor to the previous cell, which
            ' covers the dropped cells.
            If undo Then
                '## this "fixes" undo among other things
                m_previewBitmaps.Clear()

                '## only update the most recently drawn portion of the screen
                reflrect.X = Math.Min(area(0).X, area(2).X)
                reflrect.Y = Math.Min(area(0).Y, area(2).Y)
                reflrect.Width = Math.Max(area(0).X, area(2).X) - reflrect.X
                reflrect.Height = Math.Max(area(0).Y, area(2).Y) - reflrect.Y
            Else
                '## draw from: start1.x/y to start2.x/y
                reflrect.X = Math.Min(area(0).X, area(1).X)
                reflrect.Y = Math.Min(area(0).Y, area(1).Y)
                reflrect.Width = Math.Max(area(0).X, area(1).X) - reflrect.X
                reflrect.Height = Math.Max(area(0).Y, area(1).Y) - reflrect.Y
            End If

            Dim chindex As Integer = 0
            ' Adding 0.1 makes a zero difference count as positive, so the step is +1 or -1 and
            ' never 0. With anchor x = 5 and corner x = 2, the loop visits 5, 4, 3, 2.
            Dim incx As Integer = Math.Sign(area(1).X - area(0).X + 0.1)
            Dim incy As Integer = Math.Sign(area(1).Y - area(0).Y + 0.1)

            If Me.lrtbToolStripMenuItem.Checked Then
                'draw lrtb
                For y As Integer = area(0).Y To area(1).Y Step incy
                    ' Row by row from the anchor. In a 3-wide rectangle, index 4 is the cell one
                    ' column and one row from the anchor, named "1,1".
                    For x As Integer = area(0).X To area(1).X Step incx
                        If chindex < Me.channelsToolStripComboBox.Items.Count Then
                            UpdateChannelName(chindex, _
                                             String.Format("{0},{1}", _
                                                           Math.Abs(x - area(0).X), _
                                                           Math.Abs(y - area(0).Y)))
                            '## used by all cases
                            Dim key As UInt32 = (x << 16) Or y

                            ' Each grid pixel gets a new one-cell list, which replaces whatever it
                            ' held before.
                            pl = New List(Of UInt32)
                            m_previewBitmaps(chindex) = pl
                            pl.Add(key)
                        End If
                        ' Counts cells past the last combo entry too, so the numbering stays tied
                        ' to the cell position.
                        chindex += 1
                    Next
                Next
            Else
                'draw tblr, transposed loops
                For x As Integer = area(0).X To area(1).X Step incx
                    For y As Integer = area(0).Y To area(1).Y Step incy
                        If chindex < Me.channelsToolStripComboBox.Items.Count Then
                            UpdateChannelName(chindex, _
                                             String.Format("{0},{1}", _
                                                           Math.Abs(x - area(0).X), _
                                                           Math.Abs(y - area(0).Y)))
                            '## used by all cases
                            Dim key As UInt32 = (x << 16) Or y

                            pl = New List(Of UInt32)
                            m_previewBitmaps(chindex) = pl
                            pl.Add(key)
                        End If
                        chindex += 1
                    Next
                Next
            End If
        End If

        '### selected channels are radii of a star, from start/center
        'to current pixel
        If Me.starToolStripMenuItem.Checked Then
            ' Used only for the repaint area, as the larger of the current and previous horizontal
            ' reach plus one cell.
            Dim radius As Integer = _
                Math.Max(Math.Abs(area(1).X - area(0).X), _
                         Math.Abs(area(2).X - area(0).X)) + 1
            ' A star always rebuilds from an empty map.
            m_previewBitmaps.Clear()

            '**NOTE: use main drawing box for rectangle coordinates
            reflrect.X = area(0).X - radius
            reflrect.Y = area(0).Y - radius
            reflrect.Width = 2 * radius
            reflrect.Height = 2 * radius

            Dim i As Integer = 0
            ' Each row of vertical drag adds one spoke. rowrad is the angle between spokes, so 2
            ' rows give spokes half a turn apart.
            Dim rows As Integer = Math.Abs(area(1).Y - area(0).Y) + 1

            Dim rowrad As Single = 2 * Math.PI / rows
            Dim xdir As Integer = _
                Math.Sign(area(1).X - area(0).X + 0.1)
            ' Dragging left mirrors pivotx, so each spoke is numbered from its outer end inward.
            Dim xin As Boolean = area(1).X > area(0).X
            Dim twist As Single

            '### left-to-right top-to-bottom orientations
            If Me.lrtbToolStripMenuItem.Checked Then
                'LRTB
                For y As Integer = 1 To rows
                    ' Dragging up turns the spokes the other way.
                    twist = (y - 1) * rowrad * Math.Sign(area(1).Y - area(0).Y + 0.1)

                    For x As Integer = area(0).X To area(1).X Step xdir
                        Dim pivotx As Integer = CInt(IIf(xin, x, area(0).X + area(1).X - x))
                        ' Spoke cells lie at the anchor plus (sin, cos) times the distance along
                        ' the spoke, clamped at 0. With anchor (10,10) and corner (12,11), spoke 0
                        ' gets (10,11), (10,12) and (10,13), and spoke 1 gets (10,9), (10,8) and
                        ' (10,7).
                        Dim chx As Integer = Math.Max(area(0).X + CInt(Math.Sin(twist) * (pivotx - area(0).X + xdir)), 0)
                        Dim chy As Integer = Math.Max(area(0).Y + CInt(Math.Cos(twist) * (pivotx - area(0).X + xdir)), 0)
                        If i < Me.channelsToolStripComboBox.Items.Count Then
                            ' Names read "distance@spoke", such as "2@1".
                            UpdateChannelName(i, _
                                              String.Format("{0}@{1}", _
                                                            Math.Abs(pivotx - area(0).X), _
                                                            y - 1))
                            '## used by both cases
                            Dim key As UInt32 = (chx << 16) Or chy

                            pl = New List(Of UInt32)
                            m_previewBitmaps(i) = pl
                            pl.Add(key)
                        End If
                        i += 1
                    Next
                Next

            Else
                'TBLR
                For x As Integer = area(0).X To area(1).X Step xdir
                    Dim pivotx As Integer = CInt(IIf(xin, x, area(0).X + area(1).X - x))

                    For y As Integer = 1 To rows
                        twist = (y - 1) * rowrad * Math.Sign(area(1).Y - area(0).Y + 0.1)
                        Dim chx As Integer = Math.Max(area(0).X + CInt(Math.Sin(twist) * (pivotx - area(0).X + xdir)), 0)
                        Dim chy As Integer = Math.Max(area(0).Y + CInt(Math.Cos(twist) * (pivotx - area(0).X + xdir)), 0)
                        If i < Me.channelsToolStripComboBox.Items.Count Then
                            UpdateChannelName(i, _
                                              String.Format("{0}@{1}", _
                                                            Math.Abs(pivotx - area(0).X), _
                                                            y - 1))
                            '## used by both cases
                            Dim key As UInt32 = (chx << 16) Or chy

                            pl = New List(Of UInt32)
                            m_previewBitmaps(i) = pl
                            pl.Add(key)
                        End If
                        i += 1
                    Next
                Next
            End If
        End If

        ' Converts the repaint area from cells to screen pixels. Cells 2 to 5 at a cell size of 8
        ' give X = 18 and width = 35, which ends at the last pixel of cell 5.
        reflrect.X *= (m_cellSize + 1)
        reflrect.Y *= (m_cellSize + 1)
        reflrect.Width = (reflrect.Width + 1) * (m_cellSize + 1) - 1
        reflrect.Height = (reflrect.Height + 1) * (m_cellSize + 1) - 1
        Me.pictureBoxSetupGrid.Invalidate(reflrect)

        '## confirm changes
        Me.Dirty(True)

    End Sub

    '###20### Private methods - Setup node access

    Private Sub UpdateFromSetupNode()
        '## fetch base-class "preferences"
        Me.respectOrderToolStripMenuItem.Checked = m_setupData.GetBoolean(m_setupNode, "RedirectOutputs", False)

        '## declare XML high-level variables
        Dim displayNode As Xml.XmlNode
        ' Height and Width count cells, and PixelSize is the cell size. When Display exists, all
        ' three children must be present, or reading InnerText fails.
        Dim gridrows As Integer, gridcolumns As Integer
        Dim databin As Byte()

        displayNode = m_setupNode.SelectSingleNode("Display")
        If Not displayNode Is Nothing Then
            gridrows = Convert.ToInt32(displayNode.SelectSingleNode("Height").InnerText)
            gridcolumns = Convert.ToInt32(displayNode.SelectSingleNode("Width").InnerText)
            m_cellSize = Convert.ToInt32(displayNode.SelectSingleNode("PixelSize").InnerText)
        Else
            ' Defaults to 64 x 32 cells of 8 pixels, a 576 x 288 box.
            gridrows = 32
            gridcolumns = 64
            m_cellSize = 8
        End If

        '## load/cache resize before background image
        Me.SetPictureBoxSize(gridcolumns * (m_cellSize + 1), _
                             gridrows * (m_cellSize + 1))
        ' The box is sized before the image is loaded, so the image never sets the grid size here.
        Me.UpdateSizeUI()

        'fetch window sizes if any
        Dim wwidth As Integer = Me.ClientSize.Width
        ' Restores the saved client size, falling back to the current size for each missing value.
        Dim wheight As Integer = Me.ClientSize.Height
        If displayNode IsNot Nothing Then
            wwidth = m_setupData.GetInteger(displayNode, "WindowWidth", Me.ClientSize.Width)
            wheight = m_setupData.GetInteger(displayNode, "WindowHeight", Me.ClientSize.Height)
        End If
        Me.ClientSize = New Size(wwidth, wheight)

        '## load background image and create bitmap
        'NOTE: use original resolution for optimum image quality
        databin = Convert.FromBase64String(m_setupNode.SelectSingleNode("BackgroundImage").InnerText)
        ' A BackgroundImage child is required. Empty text decodes to no bytes and clears the
        ' image.
        If databin.Length > 0 Then
            Me.SetBackground(GridHelpers.LoadBitmap(databin))
        Else
            Me.SetBackground(Nothing)
        End If
        If displayNode IsNot Nothing Then
            ' SetBackground has already set the bar to 10. The handler is called directly because
            ' assigning a value the bar already has raises no ValueChanged event.
            Me.brightnessTrackBar.Value = m_setupData.GetInteger(displayNode, "Brightness", 10)
            brightnessTrackBar_ValueChanged(Nothing, Nothing)
        End If

        '## check all relevant grid menu items
        Dim gridtype As String = m_setupData.GetString(m_setupNode, "PixelType", "Mono")
        ' Unknown or missing types fall through to Mono. Option Compare Text makes the matches
        ' ignore case.
        Me.rgToolStripMenuItem.Checked = (gridtype = "R/G")
        Me.rgbToolStripMenuItem.Checked = (gridtype = "RGB")
        Me.rgbwToolStripMenuItem.Checked = (gridtype = "RGBW")
        Me.rgwbToolStripMenuItem.Checked = (gridtype = "RGWB")
        Me.monoToolStripMenuItem.Checked = (Not Me.rgToolStripMenuItem.Checked And _
                                            Not Me.rgbToolStripMenuItem.Checked And _
                                            Not Me.rgbwToolStripMenuItem.Checked And _
                                            Not Me.rgwbToolStripMenuItem.Checked)

        '## load channel list
        Me.LoadChannelList()

        '## NOTE: pointIndex is a "grid" number, not a "channel" number;
        'n channels go to one "grid pixel"

        Dim chwidth As Integer = GridChannelWidth()
        ' Runs after the width checks are set, because the grouping below depends on them.
        Dim i As Integer
        For Each channelNode As Xml.XmlNode In m_setupNode.SelectNodes("Channels/Channel")
            ' The number attribute is absolute. Channels outside this dialog's range belong to
            ' other grids and are skipped.
            i = Convert.ToInt32(channelNode.Attributes("number").Value)

            'ignore channels outside our range
            If (i < m_startChannel) Or (i > m_endChannel) Then Continue For

            Dim l As New List(Of UInt32)
            Dim b As Byte() = Convert.FromBase64String(channelNode.InnerText)
            Dim j As Integer = 0
            ' The text decodes to back-to-back 4-byte UInt32 keys in BitConverter's layout, the
            ' same layout UpdateSetup writes. The byte count must be a multiple of 4.
            While j < b.Length
                l.Add(BitConverter.ToUInt32(b, j))
                j += 4
            End While

            '## map channel to its multi-channel "grid pixel"
            Dim pointIndex As Integer = (i - m_startChannel) \ Math.Min(chwidth, 4)
            'new/added item
            If Not m_previewBitmaps.ContainsKey(pointIndex) Then
                ' With RGB starting at channel 100, channel 105 goes to grid pixel 5 \ 3 = 1. The
                ' first channel of a group stores its list directly.
                m_previewBitmaps(pointIndex) = l
            Else
                ' The group's other channels merge into that list without repeating keys.
                ' UpdateSetup writes the same keys to all of them, so this usually adds nothing.
                For j = 1 To l.Count
                    Dim merged As List(Of UInt32) = m_previewBitmaps(pointIndex)
                    If Not merged.Contains(l(j - 1)) Then merged.Add(l(j - 1))
                Next
            End If
        Next

        '## re-draw pictureboxes
        Me.pictureBoxSetupGrid.Refresh()

        '## set global status label
        SetStatusText(String.Empty, _
                      String.Empty)

    End Sub

    Private Sub UpdateWndSize()
        '## centers "small" images in the dialog, sets brightness controls
        'under picturebox
        Dim topLeft As New Point(0, 0)

        ' A box narrower than its container is centred. With a container of 800 and a box of 576,
        ' X becomes 112. A larger box sits at 0 so the container can scroll it.
        If Me.pictureBoxSetupGrid.Width < Me.panelPictureBoxContainer.Width Then
            topLeft.X = (Me.panelPictureBoxContainer.Width - Me.pictureBoxSetupGrid.Width) / 2 + _
                            Me.ClientRectangle.Left
        End If
        If Me.pictureBoxSetupGrid.Height < Me.panelPictureBoxContainer.Height Then
            topLeft.Y = (Me.panelPictureBoxContainer.Height - Me.pictureBoxSetupGrid.Height) / 2 + _
                            Me.ClientRectangle.Top
        End If
        Me.pictureBoxSetupGrid.Location = topLeft

        ' Centres the brightness bar under the form and aligns its label with it.
        Me.brightnessTrackBar.Left = (Me.ClientSize.Width - Me.brightnessTrackBar.Width) \ 2
        Me.labelBrightness.Left = Me.brightnessTrackBar.Left
        Me.SetStatusText(String.Empty, String.Empty)

    End Sub

    ''' <summary>
    ''' toPreview picks the adjustable preview node as the target instead of the setup node. Three
    ''' independent menu checks choose what is written: display and image, cell mappings, and
    ''' channel names and colours. A summary of the parts written is shown at the end.
    ''' </summary>
    Private Sub UpdateSetup(ByVal toPreview As Boolean)
        '## set form state
        m_dirty = KeepChanges

        '## allow flexible destination node - setup or adjustable preview
        Dim destnode As Xml.XmlNode = m_setupNode
        ' Must not be reached with toPreview True while m_adjprev is Nothing. The menu item is
        ' disabled in that case.
        If toPreview Then destnode = m_adjprev

        Dim chwidth As Integer = GridChannelWidth()
        Dim summary As String = String.Empty

        '## update setup background/info when requested
        If Me.saveImageToolStripMenuItem.Checked Then
            Dim dispnode As Xml.XmlNode
            dispnode = Vixen.Xml.SetValue(destnode, "Display", String.Empty)
            ' Height and Width are copied as text from the resolution box, so they count cells,
            ' not screen pixels.
            Vixen.Xml.SetValue(dispnode, "Height", Trim(RightOf(Me.resolutionToolStripTextBox.Text, "x", False)))
            Vixen.Xml.SetValue(dispnode, "Width", Trim(LeftOf(Me.resolutionToolStripTextBox.Text, "x")))
            Vixen.Xml.SetValue(dispnode, "PixelSize", m_cellSize.ToString)
            Vixen.Xml.SetValue(dispnode, "Brightness", Me.brightnessTrackBar.Value.ToString)
            ' Only the setup node gets PixelType and the window size. The preview node receives
            ' the shared display settings only.
            If Not toPreview Then
                'distinct to grid editor!
                Select Case chwidth
                    Case 2
                        Vixen.Xml.SetValue(destnode, "PixelType", "R/G")
                    Case 3
                        Vixen.Xml.SetValue(destnode, "PixelType", "RGB")
                    Case 4
                        Vixen.Xml.SetValue(destnode, "PixelType", "RGBW")
                    Case 5
                        Vixen.Xml.SetValue(destnode, "PixelType", "RGWB")
                    Case Else
                        Vixen.Xml.SetValue(destnode, "PixelType", "Mono")
                End Select
                Vixen.Xml.SetValue(dispnode, "WindowWidth", Me.ClientSize.Width.ToString)
                Vixen.Xml.SetValue(dispnode, "WindowHeight", Me.ClientSize.Height.ToString)
            End If

            If Me.m_bkgImageBitmap IsNot Nothing Then
                ' When the image came from the preview, its encoded text is copied over. For a
                ' preview target this copies the node onto itself.
                If m_backgroundImageFileName = ADJUSTABLE_PREVIEW Then
                    '## already loaded from adjustable preview
                    destnode.SelectSingleNode("BackgroundImage").InnerText = _
                        m_adjprev.SelectSingleNode("BackgroundImage").InnerText

                ElseIf m_backgroundImageFileName <> String.Empty Then
                    ' The image is read again from disk at save time, not taken from memory, so
                    ' the saved bytes are the file's current contents.
                    Dim fs As New System.IO.FileStream(m_backgroundImageFileName, _
                                                       System.IO.FileMode.Open, _
                                                       System.IO.FileAccess.Read, _
                                                       System.IO.FileShare.Read)
                    Dim databin(0 To CInt(fs.Length) - 1) As Byte
                    fs.Read(databin, 0, CInt(fs.Length))
                    destnode.SelectSingleNode("BackgroundImage").InnerText = _
                        Convert.ToBase64String(databin)
                    fs.Close()
                    fs.Dispose()
                End If
            Else
                '## clear out background image (change from existing)
                destnode.SelectSingleNode("BackgroundImage").InnerText = _
                Convert.ToBase64String(New Byte() {})
            End If
            ' Set even when the image text was left unchanged because there was neither a path nor
            ' the marker.
            summary = "Background image/display info saved."
        End If

        '## set basic plugin "preferences"
        m_setupData.SetBoolean(destnode, "RedirectOutputs", Me.respectOrderToolStripMenuItem.Checked)

        '## update preview channels (and bitmaps) when requested
        If Me.saveBitmapsToolStripMenuItem.Checked Then
            If toPreview Then
                '## blow away current bitmaps in our channel range
                'NOTE CAREFULLY: this DOES delete channels
                ' A copy of the list, which the removals would otherwise cut short.
                For Each n As Xml.XmlNode In destnode.SelectNodes("Channels/Channel").Cast(Of Xml.XmlNode).ToList
                    ' Only preview channels inside this dialog's range are removed. Other grids
                    ' sharing the preview keep theirs.
                    Dim i As Integer = Convert.ToInt32(n.Attributes("number").Value)
                    If (i < m_startChannel) Or (i > m_endChannel) Then Continue For
                    DebugMsg("remove my old channel " & i)
                    n.ParentNode.RemoveChild(n)
                Next
            End If

            ' The preview target keeps its other channels and gains new ones, while the setup
            ' target asks for an empty Channels node.
            Dim destchnl As Xml.XmlNode = Vixen.Xml.GetNodeAlways(destnode, "Channels")
            If Not toPreview Then destchnl = Vixen.Xml.GetEmptyNodeAlways(destnode, "Channels")
            Dim channels As New List(Of Byte)
            For Each pixelIndex As Integer In m_previewBitmaps.Keys
                channels.Clear()
                ' A grid pixel's cells are encoded once as 4-byte keys.
                For Each pixel As UInt32 In m_previewBitmaps(pixelIndex)
                    channels.AddRange(BitConverter.GetBytes(pixel))
                Next

                'Preview = same handling as setup now!
                For i As Integer = 1 To Math.Min(chwidth, 4)
                    Dim n As Xml.XmlNode = _
                        Vixen.Xml.SetNewValue(destchnl, "Channel", String.Empty)
                    'convert normalized/relative channel # to absolute channel #
                    Dim newndx As Integer = m_startChannel + pixelIndex * Math.Min(chwidth, 4) + i - 1
                    Vixen.Xml.SetAttribute(n, "number", newndx.ToString)
                    n.InnerText = Convert.ToBase64String(channels.ToArray)
                Next
            Next
            If String.IsNullOrEmpty(summary) Then
                summary = "Preview bitmaps saved."
            Else
                ' Merges the two messages into "Background image/display info and preview bitmaps
                ' saved."
                summary = summary.Replace("saved.", "and preview bitmaps saved.")
            End If
        End If

        '## update channel numbers/names/colors when requested
        If Me.saveChannelsToolStripMenuItem.Checked Then
            Dim monoColor As Color = Color.Black
            Dim colorOpts As MessageBoxButtons = MessageBoxButtons.OKCancel
            Dim colorQual As String = String.Empty
            Dim ret As DialogResult

            ' When the first channel is not white, a No answer offers its colour as the shared
            ' colour.
            If m_channels(0).Color <> Color.FromArgb(255, 255, 255, 255) Then
                colorOpts = MessageBoxButtons.YesNoCancel
                colorQual = String.Format(" No to set all to first channel ({0}),", _
                                             m_channels(0).Color)
            End If

            ' Only single-channel grids ask. Wider grids always get fixed colours.
            If chwidth = 1 Then
                ret = MessageBox.Show(String.Format("Reset monochrome channel colors?  Choose Yes to set all to white,{0} or Cancel to leave colors as-is.", _
                                                     colorQual), _
                                                                        Me.Text, _
                                                                        colorOpts, _
                                                                        MessageBoxIcon.Question)
                Select Case ret
                    Case Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Yes
                        monoColor = Color.White
                    Case Windows.Forms.DialogResult.No
                        monoColor = m_channels(0).Color
                    Case Windows.Forms.DialogResult.Cancel
                        ' Black is the "leave as is" value: the loop below skips recolouring when
                        ' it sees it.
                        monoColor = Color.Black
                    Case Else
                        MessageBox.Show("unhandled item", "BUG", _
                                      MessageBoxButtons.OK, _
                                      MessageBoxIcon.Exclamation)
                End Select
            End If

            ' Only mapped grid pixels are renamed and recoloured. Channels of unmapped pixels keep
            ' their names.
            For Each ch As Integer In m_previewBitmaps.Keys
                ' Only grid pixels present in the map and the list are renamed and recoloured.
                If ch >= Me.channelsToolStripComboBox.Items.Count Then Continue For
                ' The pixel's name is taken from the current combo text, so names set by the shape
                ' tools carry into the channel names.
                Dim pixelname As String = LeftOf(StrBtwn(Me.channelsToolStripComboBox.Items(ch).ToString, "[", "]"), " R, G")
                For i As Integer = 1 To Math.Min(chwidth, 4)
                    '## assume RGBW order, set origin channel
                    Dim index As Integer = ch * Math.Min(chwidth, 4) + i - 1
                    Dim suffix As String = String.Empty

                    '## check if we need to skip around
                    Dim j As Integer = i
                    'swap B and W to make RGWB
                    If (chwidth = 5) And (i > 2) Then
                        ' For RGWB (width 5), positions 3 and 4 swap, so the third channel becomes
                        ' W and the fourth becomes B.
                        j = 7 - j
                    End If

                    Select Case j
                        Case 1
                            If chwidth = 1 Then
                                'single, monochrome pixel; so set to dialog
                                If monoColor <> Color.Black Then
                                    m_channels(index).Color = monoColor
                                End If
                                suffix = String.Empty
                            Else
                                'polychrome red pixel
                                m_channels(index).Color = Color.Red
                                suffix = " R"
                            End If
                        Case 2
                            ' Lime is pure green (0,255,0), which is why it is used instead of
                            ' Color.Green.
                            m_channels(index).Color = Color.Lime
                            suffix = " G"
                        Case 3
                            m_channels(index).Color = Color.Blue
                            suffix = " B"
                        Case 4
                            m_channels(index).Color = Color.White
                            suffix = " W"
                    End Select

                    '###15### update name/description
                    m_channels(index).Name = _
                           String.Format("{0} [{1}{2}] #{3}", m_gridname, pixelname, suffix, m_startChannel + index + 1)
                Next
            Next
            If String.IsNullOrEmpty(summary) Then
                summary = "Channel names/colors updated."
            Else
                ' Every period is replaced. Each summary above ends with a single one, so the text
                ' comes out as one sentence.
                summary = summary.Replace(".", ", channel names/colors updated.")
            End If
        End If

        '## display update summary here (or nothing to do?)
        If String.IsNullOrEmpty(summary) Then summary = "Nothing was saved (this is probably a BUG)."
        ' Shown even when nothing was selected for saving.
        MessageBox.Show(summary, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

        'dirty state
        m_dirty = NoChanges

    End Sub

    '###50### Pixel color (grid) changes (and utilities)

    Private Sub UpdateChannelName(ByVal pixel As Integer, ByVal newdesc As String)
        ' Replaces only the text right after "[", so the channel suffixes and numbers in the entry
        ' stay as they are. "G [3 R, G, B] #10-12" renamed to "extra" becomes "G [extra R, G, B]
        ' #10-12".
        Dim pixelname As String = LeftOf(StrBtwn(Me.channelsToolStripComboBox.Items(pixel).ToString, "[", "]"), " R, G")
        Me.channelsToolStripComboBox.Items(pixel) = Me.channelsToolStripComboBox.Items(pixel).ToString.Replace(String.Format("[{0}", pixelname), String.Format("[{0}", newdesc))

    End Sub

    ''' <summary>
    ''' The first checked width item wins. With none checked the result is 1, meaning mono.
    ''' </summary>
    Private Function GridChannelWidth() As Integer
        If Me.rgToolStripMenuItem.Checked Then Return 2
        If Me.rgbToolStripMenuItem.Checked Then Return 3
        If Me.rgbwToolStripMenuItem.Checked Then Return 4
        If Me.rgwbToolStripMenuItem.Checked Then Return 5
        Return 1
    End Function

    Private Sub LoadChannelList()
        ' Rebuilt from scratch, so the entries always match the current width and range.
        Me.channelsToolStripComboBox.Items.Clear()
        Dim chwidth As Integer = GridChannelWidth()
        Dim pixbasename As String
        Me.channelsToolStripComboBox.BeginUpdate()

        ' One entry per whole group of channels. For channels 0 to 9 in RGB, groups start at 0, 3
        ' and 6, and the group at 9 is dropped because it would reach 11.
        For i As Integer = m_startChannel To m_endChannel Step Math.Min(chwidth, 4)
            '###50### stop on last full "logical" pixel
            If i + Math.Min(chwidth, 4) - 1 > m_endChannel Then Exit For

            '###50### Gets logical pixel name (assumes R or red or first channel)
            pixbasename = LeftOf(StrBtwn(m_channels(i - m_startChannel).Name, "[", "]"), " R")
            ' Without a bracketed name on the group's first channel, the group's ordinal number is
            ' used.
            If String.IsNullOrEmpty(pixbasename) Then pixbasename = ((i - m_startChannel) \ Math.Min(chwidth, 4)).ToString()

            Select Case chwidth
                Case 1
                    Me.channelsToolStripComboBox.Items.Add(String.Format("{0} [{1}] #{2}", m_gridname, pixbasename, i + 1))
                Case 2
                    ' Channel numbers in the text are one-based. RGBW and RGWB entries span four
                    ' channels.
                    Me.channelsToolStripComboBox.Items.Add(String.Format("{0} [{1} R, G] #{2}-{3}", m_gridname, pixbasename, i + 1, i + 2))
                Case 3
                    Me.channelsToolStripComboBox.Items.Add(String.Format("{0} [{1} R, G, B] #{2}-{3}", m_gridname, pixbasename, i + 1, i + 3))
                Case 4
                    Me.channelsToolStripComboBox.Items.Add(String.Format("{0} [{1} R, G, B, W] #{2}-{3}", m_gridname, pixbasename, i + 1, i + 4))
                Case 5
                    Me.channelsToolStripComboBox.Items.Add(String.Format("{0} [{1} R, G, W, B] #{2}-{3}", m_gridname, pixbasename, i + 1, i + 4))
            End Select
        Next

        Me.channelsToolStripComboBox.EndUpdate()

    End Sub

    Private Sub UpdateSizeUI()
        ' Writes the cell counts derived from the box back into the resolution box. This replaces
        ' unreadable text, and turns a 580-pixel width at a cell size of 8 into 64.
        Me.resolutionToolStripTextBox.Text = _
            String.Format("{0} x {1}", Me.pictureBoxSetupGrid.Width \ (m_cellSize + 1), Me.pictureBoxSetupGrid.Height \ (m_cellSize + 1))
        DebugMsg("update size ui: w " & Me.resolutionToolStripTextBox.Text & ", cell size " & m_cellSize)

        Me.pixelSizeToolStripLabelledUpDown.Value = m_cellSize
    End Sub
  
    Private Sub Dirty(ByVal isdirty As Boolean)
        ' True stores None, so closing asks. False stores No, so closing does not ask.
        m_dirty = IIf(isdirty, ConfirmChanges, NoChanges)
        Me.savetoPluginToolStripMenuItem.Enabled = isdirty
        ' The preview items depend only on whether an adjustable preview exists, not on the dirty
        ' state.
        Me.savetoPreviewToolStripMenuItem.Enabled = (Not m_adjprev Is Nothing)
        Me.fromPreviewToolStripMenuItem.Enabled = (Not m_adjprev Is Nothing)
    End Sub

End Class
