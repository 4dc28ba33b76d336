' Builds a grid playback and editing window for a range of channels, and handles its clipboard,
' play/pause, gradient and palette toolbar buttons. The constructor reads the setup node first:
' the background image, pixel type, display size and brightness, and the Channels/Channel cell
' lists, which fill m_previewBitmaps and m_outline. It then reads the sequence's stored notes and
' the per-grid window settings, restores size, position and scroll, and sets up the timeline. It
' finishes by calling the play-state, notes and palette handlers so the toolbar starts in a
' consistent state. The toolbar handlers share state across calls, such as m_selectedPalette and
' the gradient endpoints, and the host's play and pause controls are looked up lazily on first
' use.
Option Compare Text
Imports System.Xml

Partial Public Class GridEditorPlayback
    Inherits Vixen.OutputPlugInUIBase

    Private WithEvents firstFrameToolStripButton As ToolStripButton
    Private WithEvents playbackToolStrip As ToolStrip
    Private WithEvents pictureBoxShowGrid As PictureBox
    Private WithEvents pictureBoxScrollerPanel As Panel

    Public Sub New(ByVal seq As Vixen.IExecutable, ByVal setupNode As System.Xml.XmlNode, ByVal channels As List(Of Vixen.Channel), ByVal startChannel As Integer, ByVal endChannel As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Dim gridBitmap() As Byte
        Dim displayNode As Xml.XmlNode
        Dim errorDetail As String = String.Empty
        ' Any runtime error in the constructor jumps to whoops. That handler shows a message
        ' instead of throwing, so the form can be left partly initialized. Erl() reports the most
        ' recent numeric label, which is why the bare numbers are scattered through this method.
        On Error GoTo whoops

2:
        Me.m_startChannel = startChannel
        Me.m_endChannel = endChannel

        Me.m_setupNode = setupNode
        Dim id As String = setupNode.Attributes("id").Value
10:
        If TypeOf (seq) Is Vixen.EventSequence Then
            ' An event sequence is wrapped directly. For a profile, MySequence gets Nothing. Any
            ' other IExecutable leaves m_seq unset, and later uses of m_seq then fail into the
            ' error handler.
            m_seq = New MySequence(seq)
        ElseIf TypeOf (seq) Is Vixen.Profile Then
            m_seq = New MySequence(Nothing)
        End If

        gridBitmap = Convert.FromBase64String(setupNode.SelectSingleNode("BackgroundImage").InnerText)
30:
        ' An empty BackgroundImage text decodes to a zero-length array, so m_bkgImageBitmap stays
        ' Nothing and the Display node decides the size instead.
        If gridBitmap.Length > 0 Then
            m_bkgImageBitmap = GridHelpers.LoadBitmap(gridBitmap)
        End If
31:
        displayNode = setupNode.SelectSingleNode("Display")
        Dim pixelType As String = MyExt.SafeInner(setupNode.SelectSingleNode("PixelType"), String.Empty, 0)
        ' Option Compare Text makes these cases match regardless of case, so "rgb" selects width
        ' 3. An unknown or missing PixelType falls back to one channel per pixel.
        Select Case pixelType
            Case "Mono"
                m_chwidth = 1
            Case "R/G"
                m_chwidth = 2
            Case "RGB"
                m_chwidth = 3
            Case "RGBW"
                m_chwidth = 4
            Case "RGWB"
                m_chwidth = 5
            Case Else
                m_chwidth = 1
        End Select

32:
        m_cellSize = 8
        If displayNode IsNot Nothing Then
            m_cellSize = Convert.ToInt32(displayNode.SelectSingleNode("PixelSize").InnerText)
        End If
33:
        If m_bkgImageBitmap Is Nothing Then
34:
            If displayNode IsNot Nothing Then
                ' Each cell takes PixelSize plus one pixel. For example, a width of 32 with
                ' PixelSize 8 gives 32 * 9 = 288 pixels.
                SetPictureBoxSize(Convert.ToInt32(displayNode.SelectSingleNode("Width").InnerText) * (m_cellSize + 1), Convert.ToInt32(displayNode.SelectSingleNode("Height").InnerText) * (m_cellSize + 1))
            End If
        Else
35:
            SetPictureBoxSize(m_bkgImageBitmap.Width, m_bkgImageBitmap.Height)
        End If
36:
        If displayNode IsNot Nothing Then 'boy this sucks
            ' Maps the stored brightness so that 10 gives 0. A value of 15 gives 0.5 and 0 gives
            ' -1.
            SetBrightness((Integer.Parse(displayNode.SelectSingleNode("Brightness").InnerText) - 10) / 10.0F)
        End If
37:
        If displayNode IsNot Nothing Then
            ' VB array bounds are upper indexes, so subtracting 1 gives exactly Height rows by
            ' Width columns.
            m_bkgImageBuffer = New UInt32(Convert.ToInt32(displayNode.SelectSingleNode("Height").InnerText) - 1, Convert.ToInt32(displayNode.SelectSingleNode("Width").InnerText) - 1) {}
        End If
        Dim reorder As Boolean = Boolean.Parse(Vixen.Xml.GetNodeAlways(setupNode, "RedirectOutputs", "False").InnerText)

        ' Holds one color per channel in the range, indexed from startChannel. The array has
        ' endChannel - startChannel + 1 entries.
        ReDim m_channelColors(endChannel - startChannel)
        For cinx As Integer = startChannel To endChannel
            Dim croutput As Integer
            If reorder Then
                croutput = channels(cinx).OutputChannel
            Else
                croutput = cinx
            End If
            ' With RedirectOutputs on, a channel whose output channel falls outside this range
            ' gets no color, and its slot keeps the default Color value. The color is stored under
            ' the source channel's index, not the output's.
            If croutput >= startChannel And croutput <= endChannel Then
                m_channelColors(cinx - startChannel) = channels(cinx).Color
            Else
                'huh? bad configuration? impossible - normalized.
            End If
        Next

20:
        If setupNode.SelectNodes("Channels/Channel") Is Nothing Then
            Throw New Exception("No preview bitmap found for Grid Editor")
        End If
        For Each s As XmlNode In setupNode.SelectNodes("Channels/Channel")
            ' Entries for channels outside the start..end range are ignored entirely.
            Dim cnum As Integer = Convert.ToInt32(s.Attributes("number").Value) ' channel number
            If cnum >= m_startChannel And cnum <= m_endChannel Then
                Dim chinx As Integer = cnum - m_startChannel ' channel index
                If m_chwidth > 1 Then
                    ' Snaps the index down to the first channel of its pixel group. For RGB, index
                    ' 7 becomes 7 - (7 Mod 3) = 6. For RGWB the group size is capped at 4, so
                    ' index 7 becomes 7 - 3 = 4.
                    chinx -= (chinx Mod Math.Min(m_chwidth, 4))
                End If
                If reorder Then ' reorder according to playback order
                    ' The redirect uses the output channel of the group's first channel. All cells
                    ' of the group therefore land under that output index.
                    chinx = channels(chinx + m_startChannel).OutputChannel - m_startChannel ' redirect data stream according to user preference
                End If
                If cnum < m_startChannel + 10 Then
                    MyExt.DebugMsg("load channel " & cnum & " -> chinx " & chinx & ", reorder? " & reorder)
                End If

                If Not m_previewBitmaps.ContainsKey(chinx) Then
                    m_previewBitmaps.Add(chinx, New List(Of UInt32))
                End If
                Dim ch As List(Of UInt32) = m_previewBitmaps(chinx)
                gridBitmap = Convert.FromBase64String(s.InnerText)
                ' The decoded bytes are read as consecutive 4-byte cells. Each cell packs two
                ' 16-bit values, as the debug line shows.
                For offset As Integer = 0 To gridBitmap.Length - 1 Step 4
                    Dim cell As UInt32 = BitConverter.ToUInt32(gridBitmap, offset)
                    If cnum < m_startChannel + 10 Then
                        MyExt.DebugMsg("add bitmap (" & CInt(cell >> 16) & "," & CInt(cell And UInt16.MaxValue) & ")")
                    End If
                    ' m_previewBitmaps keeps each cell only once per channel index. m_outline is
                    ' the reverse map: each cell lists every channel index that lights it, without
                    ' duplicates.
                    If Not ch.Contains(cell) Then
                        ch.Add(cell)
                    End If
                    If Not m_outline.ContainsKey(cell) Then
                        m_outline.Add(cell, New List(Of Integer))
                    End If
                    If Not m_outline.Item(cell).Contains(chinx) Then
                        m_outline.Item(cell).Add(chinx)
                    End If
                Next
                m_previewBitmaps(chinx) = ch
                MyExt.DebugMsg("load channel " & cnum & ", chinx " & chinx & ", preview has list len " & ch.Count)
            End If
        Next

40:
        ' The channel numbers in the title are shown 1-based. With a start channel of 0 and an end
        ' channel of 99, the title shows 1..100.
        Me.Text = Me.Text.Replace("Grid Editor", String.Format("{0} [{1}: {2}..{3}]", GridHelpers.GetGridName(setupNode, channels(Me.m_startChannel).Name), id, Me.m_startChannel + 1, Me.m_endChannel + 1))
        Me.m_notesNode = Me.m_seq.LoadableData.GetLoadableData("GridEditor", "Notes")

        Me.m_notes = New FixedupSortedList(Of Integer, String)
        If Me.m_notesNode IsNot Nothing Then
5:
            ' Only notes whose grid attribute equals this setup's id are loaded. Each note is
            ' keyed by the frame computed from its time attribute.
            For Each noteNode As Xml.XmlNode In Me.m_notesNode.SelectNodes(String.Format("Note[@grid='{0}']", setupNode.Attributes("id").Value))
                Dim evtime As Integer = Me.Time2Frame(noteNode.Attributes("time").Value)
                Me.m_notes.Add(evtime, noteNode.InnerText)
            Next
        End If
6:
        MyExt.DebugMsg(Me.m_notes.Count & " notes found")
        ' Saved window settings are kept per grid id in the sequence's data. If none exist, the
        ' profile's Display node is used instead, and only in that case can ReadOnly be set.
        Me.m_playbackSettings = Me.m_seq.LoadableData.GetLoadableData("GridEditor", "Playback").SelectSingleNode(String.Format("WindowSettings[@grid='{0}']", setupNode.Attributes("id").Value))
        m_readonly = False

        If Me.m_playbackSettings Is Nothing Then
            Me.m_playbackSettings = displayNode ' use loaded prof config as default
            MyExt.DebugMsg(Me.Text & " no playback settings found, found in profile? " & (Not Me.m_playbackSettings Is Nothing))
            m_readonly = m_playbackSettings IsNot Nothing AndAlso Boolean.Parse(MyExt.SafeInner(m_playbackSettings.SelectSingleNode("ReadOnly"), "False", 0))
        End If
        Dim gridpos As String
        Dim gridsize As String
        Dim gridscroll() As String
        If Me.m_playbackSettings IsNot Nothing Then
8:
            gridpos = MyExt.SafeInner(Me.m_playbackSettings.SelectSingleNode("Location"), String.Empty, 0)
            gridsize = MyExt.SafeInner(Me.m_playbackSettings.SelectSingleNode("Size"), String.Empty, 0)
            ' Appending ",,," guarantees Split returns at least four elements. gridscroll(0) to
            ' gridscroll(3) are then always indexable, even when Scroll is missing.
            gridscroll = String.Concat(MyExt.SafeInner(Me.m_playbackSettings.SelectSingleNode("Scroll"), String.Empty, 0), ",,,").Split(","c)

81:
            MyExt.DebugMsg(Me.Text & " saved window size was " & gridsize & ", position was " & gridpos & ", scroll was " & gridscroll(0) & "," & gridscroll(1) & "," & gridscroll(2) & "," & gridscroll(3))
            Me.SuspendLayout()
82:
            If Not String.IsNullOrEmpty(gridsize) Then
83:
                ' Size is stored as "width,height". The text left of the comma is the width and
                ' the text right of it is the height.
                m_initw = Convert.ToInt32(lpad0(MyExt.LeftOf(gridsize, ",")))
84:
                m_inith = Convert.ToInt32(lpad0(MyExt.RightOf(gridsize, ",", False)))
            End If
85:
            If Not String.IsNullOrEmpty(gridpos) Then
86:
                ' Location is stored as "x,y". errorDetail records the y text so the error message
                ' can show it if the conversion fails.
                m_initx = Convert.ToInt32(lpad0(MyExt.LeftOf(gridpos, ",")))
                errorDetail = "pad " & MyExt.RightOf(gridpos, ",", False)
87:
                m_inity = Convert.ToInt32(lpad0(MyExt.RightOf(gridpos, ",", False)))
            End If
11:
            MyExt.DebugMsg(Me.Text & " default window size is " & Me.Width & "," & Me.Height & ", location " & Me.Left & "," & Me.Top)

            Me.SetWindowPos()
9:
            Me.ResumeLayout(True) ' this is the magic line that makes it work
            ' The "0" prefix turns an empty field into 0 and leaves digits unchanged. For example,
            ' "12" becomes "012", which converts to 12.
            m_bkimgScroll = New Integer() {Convert.ToInt32("0" & gridscroll(0)), Convert.ToInt32("0" & gridscroll(1)), Convert.ToInt32("0" & gridscroll(2)), Convert.ToInt32("0" & gridscroll(3))}
12:
            ' ShowNotes defaults to True when absent. The notesButton_Click call below then
            ' applies this checked state.
            Me.notesToolStripButton.Checked = Boolean.Parse(MyExt.SafeInner(Me.m_playbackSettings.SelectSingleNode("ShowNotes"), "True", 0))
        End If
        Me.m_curframe = 0
        Me.m_recentframe = -1
        Me.m_curempty = False
        Me.m_prevmouse.Clear()

14:
        ' SmallChange is the number of frames in one second and LargeChange the number in one
        ' minute. With a 50 ms event period, these are 1000 \ 50 = 20 and 60000 \ 50 = 1200. A
        ' zero event period makes the integer division throw into the error handler.
        Me.timelineToolStripTrackBar.Maximum = Me.m_seq.TotalEventPeriods - 1
        Me.timelineToolStripTrackBar.SmallChange = 1000 \ Me.m_seq.EventPeriod
        Me.timelineToolStripTrackBar.LargeChange = 60000 \ Me.m_seq.EventPeriod
        Me.timelineToolStripTrackBar.TickFrequency = Me.m_seq.TotalEventPeriods \ 10
        Me.seqTimer.Interval = 250

16:
        ' Runs after the window settings are applied and the timeline is configured, so the
        ' playback state starts from the restored layout.
        Me.SetPlaybackState(GridEditorPlayback.PlaybackState.Running, False)
17:
        Me.notesButton_Click(Me.notesToolStripButton, Nothing)

        ' Relabels each palette entry with its color's name and a contrasting text color. The loop
        ' stops at the first drop-down item that is not a menu item, so entries after it are left
        ' as they are.
        For Each item As ToolStripItem In Me.colorToolStripSplitButton.DropDownItems
            If Not TypeOf (item) Is ToolStripMenuItem Then
                Exit For
            End If
            item.Text = ColorName(item.BackColor, False)
            item.ToolTipText = ColorName(item.BackColor, True)
            item.ForeColor = ContrastingFillColor(item.BackColor)
        Next
        ' Selects the second palette entry as the initial brush. The same handler a click would
        ' run updates the brush color and tooltip.
        Me.colorSelect(Me.color01ToolStripMenuItem, Nothing)

        Me.Dirty(Nothing)
        Return
whoops:
        MsgBox("New: " & Err.Description & " at " & Erl() & " " & errorDetail)

    End Sub
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            ' The CreateParams property is read when the window handle is created, so the class
            ' style applies from creation onward.
            Const CS_NOCLOSE As Integer = &H200
            ' Disables Close on the window menu
            Dim params As CreateParams = MyBase.CreateParams
            params.ClassStyle = params.ClassStyle Or CS_NOCLOSE
            Return params
        End Get
    End Property
    Dim m_stopwatch As New Stopwatch
    ''' <summary>
    ''' m_prevmouse is cleared in the constructor. m_seq wraps the sequence that supplies timing and
    ''' stored data, and m_setupNode is the grid's profile configuration.
    ''' </summary>
    Dim m_prevmouse As New MouseTracker, m_seq As MySequence = Nothing, m_setupNode As XmlNode = Nothing
    Dim m_notesNode, m_playbackSettings As XmlNode, m_dirtydesc As String = String.Empty


    ''' <summary>
    ''' All four clipboard buttons share this handler. It dispatches on the part of the sender's
    ''' name before "Tool", compared case-insensitively under Option Compare Text.
    ''' </summary>
    Private Sub clipbd(ByVal sender As Object, ByVal ea As EventArgs) Handles newToolStripButton.Click, cutToolStripButton.Click, copyToolStripButton.Click, pasteToolStripButton.Click

        ' Returns without acting while the form's Name is empty. The same guard appears in the
        ' other toolbar handlers.
        If String.IsNullOrEmpty(Me.Name) Then
            Exit Sub
        End If

        Dim whichOne As String = MyExt.NameOf(sender)
        Select Case MyExt.LeftOf(whichOne, "Tool")
            Case "new"
                Me.ClearFrame()
                Me.UpdateWith(Me.CurrentFrame, True)
                Me.Dirty("channel data (new)")
            Case "cut"
                ' Cut copies the grid before clearing it, so the clipboard keeps the frame's old
                ' contents. The frame is then redrawn and marked dirty.
                Me.CopyGridToClipboard()
                Me.ClearFrame()
                Me.UpdateWith(Me.CurrentFrame, True)
                Me.Dirty("channel data (cut)")
            Case "copy"
                Me.CopyGridToClipboard()
            Case "paste"
                Me.PasteClipboardToGrid()
                Me.UpdateWith(Me.CurrentFrame, True)
                Me.Dirty("channel data (paste)")
                If Me.ConfirmCopyPaste Then
                    ' The pasted-pixel count is the number of distinct cells in m_outline.
                    ' Answering anything other than Yes turns the confirmation off for later
                    ' pastes.
                    If MessageBox.Show(Me.m_outline.Keys.Count & " grid pixels pasted from clipboard.  Show this message again next time?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                        Me.ConfirmCopyPaste = False
                    End If
                End If
            Case Else
                MessageBox.Show("unhandled item: " & whichOne, "BUG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Select
    End Sub




#Region "play/pause logic"


    ''' <summary>
    ''' Mirrors the toolbar's checked state onto the host's play and pause controls. It clicks one
    ''' of them only when m_vixstate differs from the requested state, so the host does not receive
    ''' a redundant toggle.
    ''' </summary>
    Private Sub PlayPauseButton_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles playPauseToolStripButton.CheckedChanged
        If String.IsNullOrEmpty(Me.Name) Then
            Exit Sub
        End If
        ' The host controls are searched for only while either one is still unknown. If a search
        ' finds nothing, the click is skipped.
        If Me.m_vixplay Is Nothing Or Me.m_vixpause Is Nothing Then
            Me.FindVixenControls() ' might modify vixplay pause on first pass to find
        End If
        If sender Is Nothing Then
            MyExt.DebugMsg("whoops1")
        End If
        If DirectCast(sender, ToolStripButton).Checked Then

            MyExt.DebugMsg("play at T+" & Me.m_stopwatch.ElapsedMilliseconds)
            If Me.m_vixstate <> GridEditorPlayback.PlaybackState.Running Then
                If Me.m_vixplay IsNot Nothing Then
                    Me.m_vixplay.PerformClick()
                End If

            End If

        Else

            MyExt.DebugMsg("pause at T+" & Me.m_stopwatch.ElapsedMilliseconds & ", cur " & Me.m_curframe & ", recent " & Me.m_recentframe)
            If Me.m_vixstate = GridEditorPlayback.PlaybackState.Running Then
                If Me.m_vixpause IsNot Nothing Then
                    Me.m_vixpause.PerformClick()
                End If
            End If
        End If
    End Sub
#End Region

#Region "color / gradiant logic"
    ''' <summary>
    ''' These colors stay at black and white until the start and finish menu items are used. The
    ''' frames and differences below are derived from them.
    ''' </summary>
    Dim m_gradstartcolor As Color = Color.Black, m_gradfinishcolor As Color = Color.White

    ''' <summary>
    ''' Records the current brush color and current frame as one end of the gradient. The menu item
    ''' is then labeled with the color name, time and frame.
    ''' </summary>
    Private Sub gradient(ByVal sender As Object, ByVal e As EventArgs) Handles GradStartToolStripMenuItem.Click, GradFinishToolStripMenuItem.Click
        Dim sendername As String = MyExt.NameOf(sender)
        Select Case MyExt.LeftOf(sendername, "Tool")
            Case "GradStart"
                Me.m_gradstartcolor = Me.colorToolStripSplitButton.BackColor
                Me.m_gradstartframe = Me.m_curframe

                Me.GradStartToolStripMenuItem.BackColor = Me.colorToolStripSplitButton.BackColor
                Me.GradStartToolStripMenuItem.Text = String.Format("Start: {0} at {1} ({2})", ColorName(Me.GradStartToolStripMenuItem.BackColor, False), Me.Frame2Time(Me.m_gradstartframe), Me.m_gradstartframe)
                Me.GradStartToolStripMenuItem.ForeColor = ContrastingFillColor(Me.GradStartToolStripMenuItem.BackColor)

            Case "GradFinish"
                Me.m_gradfinishcolor = Me.colorToolStripSplitButton.BackColor
                Me.m_gradfinishframe = Me.m_curframe
                Me.GradFinishToolStripMenuItem.BackColor = Me.colorToolStripSplitButton.BackColor
                Me.GradFinishToolStripMenuItem.Text = String.Format("Finish: {0} at {1} ({2})", ColorName(Me.GradFinishToolStripMenuItem.BackColor, False), Me.Frame2Time(Me.m_gradfinishframe), Me.m_gradfinishframe)
                Me.GradFinishToolStripMenuItem.ForeColor = ContrastingFillColor(Me.GradFinishToolStripMenuItem.BackColor)
        End Select
        ' Recomputed after either end changes. For example, black at frame 100 and white at frame
        ' 300 give m_gradlen 200 and an m_rdiff of 255. A finish frame before the start frame
        ' gives a negative length.
        Me.m_gradlen = Me.m_gradfinishframe - Me.m_gradstartframe
        ' CInt is needed because Color.R is a Byte. Without it, finish minus start would be Byte
        ' arithmetic and would overflow whenever the finish component is smaller.
        Me.m_rdiff = CInt(Me.m_gradfinishcolor.R) - Me.m_gradstartcolor.R
        Me.m_gdiff = CInt(Me.m_gradfinishcolor.G) - Me.m_gradstartcolor.G
        Me.m_bdiff = CInt(Me.m_gradfinishcolor.B) - Me.m_gradstartcolor.B
    End Sub
    Dim m_gradlen As Integer = 0

    Friend FromVixen As Boolean = False
    Private Sub colorSelect(ByVal sender As Object, ByVal e As EventArgs) Handles color00ToolStripMenuItem.Click, color01ToolStripMenuItem.Click, _
                                    color02ToolStripMenuItem.Click, color03ToolStripMenuItem.Click, color04ToolStripMenuItem.Click, _
                                    color05ToolStripMenuItem.Click, color06ToolStripMenuItem.Click, color07ToolStripMenuItem.Click, _
                                    color08ToolStripMenuItem.Click, color09ToolStripMenuItem.Click, color10ToolStripMenuItem.Click, _
                                    color11ToolStripMenuItem.Click, color12ToolStripMenuItem.Click, color13ToolStripMenuItem.Click, _
                                    color14ToolStripMenuItem.Click, color15ToolStripMenuItem.Click, customColorToolStripMenuItem.Click

        If String.IsNullOrEmpty(Me.Name) Then
            Exit Sub
        End If
        Me.colorcopyToolStripButton.Checked = False ' don't set color to be copied if user is selecting from Palette
        Dim sendername As String = MyExt.NameOf(sender)
        ' The custom entry opens a chooser. With a palette entry selected, the chosen color
        ' overwrites that entry; otherwise it only sets an ad-hoc brush. Cancelling changes
        ' nothing.
        If MyExt.LeftOf(sendername, "Tool") = "customColor" Then
            Dim chooser As New VixenGridEditor.ColorChooser.ColorChooser3
            If Me.m_selectedPalette Is Nothing Then
                chooser.Text = "Select Ad-hoc Color"
                chooser.Color = Me.colorToolStripSplitButton.BackColor
            Else
                chooser.Text = String.Format("Select Palette[{0}] Color", MyExt.StrBtwn(Me.m_selectedPalette.Name, "color", "Tool"))
                chooser.Color = Me.m_selectedPalette.BackColor
            End If
            If chooser.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Me.colorToolStripSplitButton.BackColor = chooser.Color
                Me.colorToolStripSplitButton.ToolTipText = "Current brush: " & ColorName(chooser.Color, True)
                If Me.m_selectedPalette IsNot Nothing Then
                    Me.m_selectedPalette.BackColor = chooser.Color
                    Me.m_selectedPalette.ForeColor = ContrastingFillColor(chooser.Color)
                    Me.m_selectedPalette.ToolTipText = ColorName(chooser.Color, True)
                    Me.m_selectedPalette.Text = ColorName(chooser.Color, False)
                End If
            End If
            chooser.Dispose()
        Else
            ' Clicking a different palette entry unchecks the previously selected one first, so at
            ' most one entry stays checked.
            If Me.m_selectedPalette IsNot Nothing Then
                If Me.m_selectedPalette.Name <> sendername Then
                    Me.m_selectedPalette.Checked = False
                End If
            End If

            Me.m_selectedPalette = DirectCast(sender, ToolStripMenuItem)
            MyExt.DebugMsg("set button back color = " & ColorName(Me.m_selectedPalette.BackColor, True))
            Me.colorToolStripSplitButton.ToolTipText = "Current brush: " & ColorName(Me.m_selectedPalette.BackColor, True)
            Me.colorToolStripSplitButton.BackColor = Me.m_selectedPalette.BackColor
            ' Clicking the already-checked entry unchecks it and clears the selection. The brush
            ' keeps that entry's color, and the next custom color becomes ad-hoc.
            If Not Me.m_selectedPalette.Checked Then
                Me.m_selectedPalette.Checked = True
            Else
                Me.m_selectedPalette.Checked = False
                Me.m_selectedPalette = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps the current-color label in step with the split button whenever the button's back color
    ''' changes, whether from the palette or the chooser.
    ''' </summary>
    Private Sub curcolor_changed(ByVal sender As Object, ByVal ea As EventArgs) Handles colorToolStripSplitButton.BackColorChanged
        Me.currentColorToolStripLabel.BackColor = Me.colorToolStripSplitButton.BackColor
        Me.currentColorToolStripLabel.ToolTipText = Me.colorToolStripSplitButton.ToolTipText
    End Sub

#End Region

    Friend m_doingstate As Boolean = False
    Dim m_didrepos As Integer = 0, m_doingrepos As Boolean = False

End Class
