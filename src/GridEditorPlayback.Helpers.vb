' Helper routines for the grid editor's playback form: switching between running, paused and
' stopped, rendering a frame's channel bytes into a packed pixel buffer, brightening the
' background image, restoring window and scroll position, converting between frames and time text,
' and reading or writing a pixel's color as channel bytes. During playback, UpdateTimestamp
' derives m_curframe from m_stopwatch. CurrentFrame then reads that frame's values from m_seq, and
' Recalc draws them through m_previewBitmaps into m_bkgImageBuffer. SetPixelColor, GetPixelColor
' and Recalc must agree on one channel layout, which is set by m_chwidth and BlueChannelOffset.
Option Compare Text

Imports System.Drawing.Imaging
Imports Vixen

Partial Public Class GridEditorPlayback
	Inherits OutputPlugInUIBase

#Region "Playback state"

	''' <summary>
	''' Running sends the current frame to UpdateWith with editing off and starts the stopwatch. The
	''' first start sets m_adjtime to 500, which UpdateTimestamp later subtracts. Stopped and Paused
	''' both halt the stopwatch and timer, but only Paused redraws and re-enables editing. An
	''' unknown state shows a message and returns before m_vixstate changes.
	''' </summary>
	Private Sub SetPlaybackState(ByVal state As PlaybackState, Optional ByVal first As Boolean = False)
		Select Case state
			Case PlaybackState.Running
				UpdateWith(CurrentFrame, False)
				EditEnable(False)
				' Start resumes the stopwatch without resetting it, so elapsed time carries on
				' from a pause. m_mostrecentstart records this resume point, and StartedRecently
				' measures from it.
				m_stopwatch.Start()
				m_mostrecentstart = m_stopwatch.ElapsedMilliseconds
				If first Then m_adjtime = 500
				seqTimer.Enabled = True
			Case PlaybackState.Stopped, PlaybackState.Paused
				m_stopwatch.Stop()
				seqTimer.Enabled = False
				If state = PlaybackState.Paused Then
					UpdateWith(CurrentFrame, True)
					EditEnable(True)
				End If
			Case Else : MessageBox.Show("unhandled state: " & state, "BUG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return
		End Select

		m_vixstate = state
		' Stopping leaves the play/pause button's check state as it was; only Running checks it
		' and Paused clears it.
		If state <> PlaybackState.Stopped Then
			playPauseToolStripButton.Checked = state = PlaybackState.Running
		End If
	End Sub

#End Region

#Region "Output"

	''' <summary>
	''' Only the upper bound is tested: an index at or past the end gives 0 instead of throwing.
	''' </summary>
	Private Function SafeElement(ByRef bytes() As Byte, ByVal index As Integer) As Byte
		If index < bytes.Length Then
			Return bytes(index)
		End If
		Return 0
	End Function
	''' <summary>
	''' Rebuilds m_bkgImageBuffer from scratch for one frame. The channels are walked in groups,
	''' each group becomes one color, and that color is merged into every buffer point mapped to the
	''' group's first channel. On any error the handler logs the last numeric line label reached,
	''' and the buffer may be left partly drawn.
	''' </summary>
	Private Sub Recalc(ByRef channelValues() As Byte)
		On Error GoTo err
		Array.Clear(m_bkgImageBuffer, 0, m_bkgImageBuffer.Length) ' clear background to black
		' The buffer is indexed (y, x), so dimension 1 is the width and dimension 0 the height.
		Dim w As Integer = m_bkgImageBuffer.GetLength(1)
		Dim h As Integer = m_bkgImageBuffer.GetLength(0)
		m_curempty = True ' assume nothing will be drawn
		Dim chStart As Integer
		Dim green As Byte
		Dim red As Byte
		Dim c As Color
		Dim alpha As Byte
		Dim blue As Byte
		Dim p As UInt32
		Dim i As UInt32
		Dim x As Int32
		Dim y As Int32
		Dim ch As Integer

		DebugMsg("recalc: " & w & "x" & h & ", #channels " & _
				 (m_endChannel - m_startChannel + 1) & " vs. " & channelValues.Length & ": " & DumpHex(channelValues, channelValues.Length, 1024) & _
				 ", #preview ents " & m_previewBitmaps.Count)
111:		For ch = 1 To channelValues.Length Step Math.Min(m_chwidth, 4)
			chStart = ch
			' The stride is m_chwidth capped at 4, so groups start at 1, 4, 7 for m_chwidth 3. For
			' m_chwidth 5 they still start every 4 channels. The dictionary key chStart - 1 is the
			' zero-based index of the group's first channel.
			If m_chwidth > 1 Then ' round down 
				chStart -= (chStart - 1) Mod (Math.Min(m_chwidth, 4)) ' where multiple channels, row starts are 1, 4, 7 for m_chwidth = 3, cant be 2 
			End If

			'loop checking if any preview event contains this channel num
			If m_previewBitmaps.ContainsKey(chStart - 1) Then
112:				Select Case m_chwidth
					Case 1
						' A single channel scales its configured color by its value. Value 128 on
						' a color with R = 200 gives 128 * 200 / 255 = 100.4, which CByte rounds
						' to 100.
						c = Color.FromArgb(255,
										   CByte(CInt(channelValues(chStart - 1)) * m_channelColors(chStart - 1).R / &HFF),
										   CByte(CInt(channelValues(chStart - 1)) * m_channelColors(chStart - 1).G / &HFF),
										   CByte(CInt(channelValues(chStart - 1)) * m_channelColors(chStart - 1).B / &HFF))
					Case 2
						' Two channels supply red and green, and blue stays 0.
						c = Color.FromArgb(255, channelValues(chStart - 1), channelValues(chStart), 0)
					Case 3
						c = Color.FromArgb(255, channelValues(chStart - 1), channelValues(chStart), channelValues(chStart + 1))
					Case 4
						' With four channels, the value at chStart + 2 lifts all three components
						' through Max. Values (10, 20, 30, 200) give (200, 200, 200).
						c = Color.FromArgb(255, Math.Max(channelValues(chStart - 1), channelValues(chStart + 2)), Math.Max(channelValues(chStart), channelValues(chStart + 2)), Math.Max(channelValues(chStart + 1), channelValues(chStart + 2)))
					Case 5
						' In the five-channel layout, red, green, white and blue sit at offsets 0,
						' 1, 2 and 3, the same offsets SetPixelColor writes. With white 5 and R,
						' G, B = 10, 20, 30 the color stays (10, 20, 30).
						c = Color.FromArgb(255, Math.Max(channelValues(chStart - 1), channelValues(chStart + 1)), Math.Max(channelValues(chStart), channelValues(chStart + 1)), Math.Max(channelValues(chStart + 2), channelValues(chStart + 1)))
				End Select

				' are any of the this channels' color components non-black?
1121:				If c.ToArgb <> Color.Black.ToArgb Then
					' m_curempty stays True only if every mapped group was black. A black group
					' leaves its points at the cleared value.
					m_curempty = False

					' for every spot in every preview event that involves this channel number, compute & set max color component
1122:					For Each p In m_previewBitmaps(chStart - 1)
116:						x = CInt(p >> 16)
						' The high 16 bits are x and the low 16 bits are y. Points outside the
						' buffer bounds are skipped rather than indexed.
						y = CInt(p) And &HFFFF
						' x and y both come from 16-bit fields, so they are never negative and
						' only the upper bounds need testing.
						If Not x < w Or Not y < h Then
							Continue For ' this point is off my screen
						End If
						i = m_bkgImageBuffer(y, x)

117:						red = CByte(Math.Max((i >> 16) And &HFFL, c.R))
						green = CByte(Math.Max((i >> 8) And &HFFL, c.G))
						blue = CByte(Math.Max(i And &HFFL, c.B))
						' Taking the Max with the stored pixel means overlapping points keep the
						' brightest of each component. Alpha equals the largest component, so a
						' pixel with red 200 and nothing else gets alpha 200, and unlit points
						' stay fully transparent.
						alpha = Math.Max(Math.Max(red, green), blue)

						' set background color at this point to the brightest components found here
118:						i = (CUInt(alpha) << 24) + (CUInt(red) << 16) + (CUInt(green) << 8) + blue
120:						m_bkgImageBuffer(y, x) = i
					Next
				End If
			End If
		Next

		' m_recentframe and the button text change only when this frame lit at least one point.
		' EditEnable enables that button once m_recentframe is no longer -1.
		If Not m_curempty Then
			m_recentframe = m_curframe
			recentFrameToolStripButton.Text = String.Format("Most Recent Frame ({0})", m_curframe)
		End If
		Exit Sub

err:
		' Erl returns the most recent numeric label (111, 112, 1121 and so on), which narrows down
		' the step that failed.
		DebugMsg("Recalc: " & Err.Description & " at " & Erl())
	End Sub

	''' <summary>
	''' Works on a copy, so m_bkgImageBitmap itself never changes, and nothing happens while it is
	''' Nothing. The matrix's last row adds value to red, green and blue in the 0-to-1 color range,
	''' so 0.5 adds about 128 to each channel while alpha is left unchanged.
	''' </summary>
	Private Sub SetBrightness(ByVal value As Single)
		If m_bkgImageBitmap Is Nothing Then Exit Sub

		Dim newimg As Image
		Dim g As Graphics
		Dim matrixValues As Single()()
		Dim matrix As ColorMatrix
		Dim imgAttributes As ImageAttributes
		newimg = New Bitmap(m_bkgImageBitmap)

		matrixValues = New Single()() {New Single() {1, 0, 0, 0, 0}, _
							New Single() {0, 1, 0, 0, 0}, _
							New Single() {0, 0, 1, 0, 0}, _
							New Single() {0, 0, 0, 1, 0}, _
							New Single() {value, value, value, 0, 1}}
		matrix = New ColorMatrix(matrixValues)
		g = Graphics.FromImage(newimg)
		imgAttributes = New ImageAttributes
		imgAttributes.SetColorMatrix(matrix)

		DebugMsg("draw img " & newimg.Width & "x" & newimg.Height)
		' The copy is drawn onto itself through the color matrix, and the result becomes the
		' picture box background.
		g.DrawImage(newimg, New Rectangle(0, 0, newimg.Width, newimg.Height), _
					0, 0, newimg.Width, newimg.Height, GraphicsUnit.Pixel, imgAttributes)
		g.Dispose()
		imgAttributes.Dispose()

		pictureBoxShowGrid.BackgroundImage = newimg
	End Sub

	Private Sub SetWindowPos()
		' Needs a saved size of at least 1x1. Calls 1 to 3 apply the position; from the fourth
		' call on, m_didrepos is above 2 and nothing happens.
		If m_initw < 1 Or m_inith < 1 Then Exit Sub
		' apparently setting width/height prematurely has 'anchoring' side-effects 
		' such that several attempts are necessary to restore the original setup
		'(probably due to '...can't be done before the window is created by the OS...')
		If m_didrepos > 2 Then Exit Sub
		m_didrepos += 1
		DebugMsg("SetWindowPos try# " & m_didrepos & ": x " & m_initx & ", y " & m_inity & ", w " & m_initw & ", h " & m_inith)
		' m_doingrepos is True only while the four bounds properties are being assigned.
		m_doingrepos = True
		Width = m_initw
		Height = m_inith
		Left = m_initx
		Top = m_inity
		m_doingrepos = False
	End Sub
	''' <summary>
	''' The empty branches defer the work: the saved position is applied only once both scroll
	''' maxima have grown to at least the saved values. Until then m_bkimgScroll is kept, and
	''' UpdateTimestamp calls this again on each update. Clearing it at the end makes the restore
	''' happen once. A maximum of 2000 gives a LargeChange of 200 and a SmallChange of 100.
	''' </summary>
	Private Sub SetScrollPos()
		If m_bkimgScroll Is Nothing Then
		ElseIf pictureBoxScrollerPanel.HorizontalScroll.Maximum < m_bkimgScroll(0) Then
		ElseIf pictureBoxScrollerPanel.VerticalScroll.Maximum < m_bkimgScroll(1) Then
		Else
			pictureBoxScrollerPanel.HorizontalScroll.Value = m_bkimgScroll(0)
			pictureBoxScrollerPanel.HorizontalScroll.LargeChange = pictureBoxScrollerPanel.HorizontalScroll.Maximum \ 10
			pictureBoxScrollerPanel.HorizontalScroll.SmallChange = pictureBoxScrollerPanel.HorizontalScroll.Maximum \ 20
			pictureBoxScrollerPanel.VerticalScroll.Value = m_bkimgScroll(1)
			pictureBoxScrollerPanel.VerticalScroll.LargeChange = pictureBoxScrollerPanel.VerticalScroll.Maximum \ 10
			pictureBoxScrollerPanel.VerticalScroll.SmallChange = pictureBoxScrollerPanel.VerticalScroll.Maximum \ 20
			pictureBoxScrollerPanel.Refresh()
			pictureBoxShowGrid.Refresh()
			m_bkimgScroll = Nothing
		End If
	End Sub

#End Region

#Region "UI"

	Private Sub SetPictureBoxSize(ByVal width As Integer, ByVal height As Integer)
		DebugMsg("set picture box size to " & width & "x" & height & _
				 ", form was " & Me.Width & "x" & Me.Height & ", pb was " & pictureBoxShowGrid.Width & "x" & pictureBoxShowGrid.Height)
		' Suspending layout applies both size changes in a single layout pass.
		SuspendLayout()
		pictureBoxShowGrid.Width = width
		pictureBoxShowGrid.Height = height
		ResumeLayout(True)
	End Sub

	Private Sub ShowNote()
		' Does nothing unless the notes button is checked. Otherwise it shows the nearest note at
		' or before the current frame, prefixed with that note's frame.
		If Not notesToolStripButton.Checked Then Exit Sub
		Dim noteFrame As Integer = FindPreviousNoteFrame(m_curframe)
		If noteFrame >= 0 Then
			notesTextBox.TextSilentlyChange = String.Format("@{0}: {1}", noteFrame, m_notes(noteFrame))
		Else
			notesTextBox.TextSilentlyChange = "(enter notes here)"
		End If
		notesTextBox.Refresh()
	End Sub

#End Region

#Region "SeqFrame"

	''' <summary>
	''' VB array bounds are inclusive, so the array holds m_endChannel - m_startChannel + 1 bytes,
	''' with index 0 for m_startChannel. Channels 10 to 13 give 4 bytes.
	''' </summary>
	Private Function CurrentFrame() As Byte()
		Dim values() As Byte = New Byte(m_endChannel - m_startChannel) {}
		Dim ch As Integer
		For ch = m_startChannel To m_endChannel
			values(ch - m_startChannel) = m_seq.EventValues(ch, m_curframe)
		Next
		DebugMsg("frame nav update with " & values.Length & " channels " & m_startChannel & ".." & m_endChannel)
		Return values
	End Function
	''' <summary>
	''' Navigation buttons also depend on position: first and previous need m_curframe of at least
	''' 1, and next and last need a later frame to exist. With editing off, a side panel stays
	''' visible only if it holds the playback strip. With editing on, a panel holding any of the
	''' four strips stays visible. The top panel's visibility is never set here.
	''' </summary>
	Private Sub EditEnable(ByVal allowed As Boolean)
		firstFrameToolStripButton.Enabled = allowed And m_curframe - 1 >= 0
		recentFrameToolStripButton.Enabled = allowed And m_recentframe <> -1
		prevFrameToolStripButton.Enabled = allowed And m_curframe - 1 >= 0
		currentFrameToolStripTextBox.Enabled = allowed
		nextFrameToolStripButton.Enabled = allowed And m_curframe + 1 < m_seq.TotalEventPeriods
		lastFrameToolStripButton.Enabled = allowed And m_curframe + 1 < m_seq.TotalEventPeriods
		timelineToolStripTrackBar.Enabled = allowed
		notesToolStripButton.Enabled = allowed
		editToolStrip.Visible = allowed
		drawToolStrip.Visible = allowed
		statusToolStrip.Visible = allowed
		pictureBoxScrollerPanel.HorizontalScroll.Visible = allowed
		pictureBoxScrollerPanel.VerticalScroll.Visible = allowed
		Dim t As Boolean = toolStripContainer1.TopToolStripPanel.Contains(playbackToolStrip)
		Dim l As Boolean = toolStripContainer1.LeftToolStripPanel.Contains(playbackToolStrip)
		Dim r As Boolean = toolStripContainer1.RightToolStripPanel.Contains(playbackToolStrip)
		Dim b As Boolean = toolStripContainer1.BottomToolStripPanel.Contains(playbackToolStrip)
		If allowed Then
			t = (toolStripContainer1.TopToolStripPanel.Contains(playbackToolStrip) Or _
				 toolStripContainer1.TopToolStripPanel.Contains(editToolStrip) Or _
				 toolStripContainer1.TopToolStripPanel.Contains(drawToolStrip) Or _
				 toolStripContainer1.TopToolStripPanel.Contains(statusToolStrip))
			l = (toolStripContainer1.LeftToolStripPanel.Contains(playbackToolStrip) Or _
				 toolStripContainer1.LeftToolStripPanel.Contains(editToolStrip) Or _
				 toolStripContainer1.LeftToolStripPanel.Contains(drawToolStrip) Or _
				 toolStripContainer1.LeftToolStripPanel.Contains(statusToolStrip))
			r = (toolStripContainer1.RightToolStripPanel.Contains(playbackToolStrip) Or _
				 toolStripContainer1.RightToolStripPanel.Contains(editToolStrip) Or _
				 toolStripContainer1.RightToolStripPanel.Contains(drawToolStrip) Or _
				 toolStripContainer1.RightToolStripPanel.Contains(statusToolStrip))
			b = (toolStripContainer1.BottomToolStripPanel.Contains(playbackToolStrip) Or _
				 toolStripContainer1.BottomToolStripPanel.Contains(editToolStrip) Or _
				 toolStripContainer1.BottomToolStripPanel.Contains(drawToolStrip) Or _
				 toolStripContainer1.BottomToolStripPanel.Contains(statusToolStrip))
			' The clipboard is checked only when editing is enabled, so the paste state can lag
			' while playback runs.
			pasteToolStripButton.Enabled = Clipboard.ContainsData(DataFormats.Bitmap)
		End If
		toolStripContainer1.LeftToolStripPanelVisible = l
		toolStripContainer1.RightToolStripPanelVisible = r
		toolStripContainer1.BottomToolStripPanelVisible = b
		notesTextBox.Enabled = allowed
	End Sub
	''' <summary>
	''' Array.BinarySearch needs m_notes.KeyArray in ascending frame order. A miss returns the
	''' complement of the insertion point, so -j - 1 is the insertion point and -j - 2 is the key
	''' before it. For keys 10, 50, 90, frame 60 gives j = -3 and returns 50. Frame 5 has insertion
	''' point 0 and gives -1.
	''' </summary>
	Private Function FindPreviousNoteFrame(ByVal frame As Integer) As Integer
		If m_notes.Count < 1 Then Return -1
		Dim j As Integer = Array.BinarySearch(m_notes.KeyArray, frame)
		If j >= 0 Then ' if frame == a point, return that point; otherwise, return previous point
			Return m_notes.Keys(Math.Min(j, m_notes.Count - 1))
		ElseIf (-j - 1) > 0 Then
			Return m_notes.Keys(Math.Min((-j - 2), m_notes.Count - 1)) ' insertion point ==> *previous* link.key
		End If
		Return -1
	End Function
	''' <summary>
	''' Over m_gradlen frames, a rising component (diff above 0) ramps during the first half and
	''' then holds, and a falling one holds for the first half and then ramps. With m_gradlen 100,
	''' start R 0 and m_rdiff 200, frame start+25 gives 25 * 200 / 50 = 100. The / operator is
	''' floating division, so odd lengths still split evenly. Results are clamped to 0..255.
	''' </summary>
	Private Function MakeGradient(ByVal frame As Integer) As Color
		If m_gradlen = 0 Then
			Return Color.Black
		End If
		Dim red As Double
		Dim green As Double
		Dim blue As Double
		If m_rdiff > 0 Then
			red = m_gradstartcolor.R + Math.Min(frame - m_gradstartframe, m_gradlen / 2) * m_rdiff / (m_gradlen / 2)
		Else
			red = m_gradstartcolor.R + Math.Max((frame - m_gradstartframe) - m_gradlen / 2, 0) * m_rdiff / (m_gradlen / 2)
		End If
		If m_gdiff > 0 Then
			green = m_gradstartcolor.G + Math.Min(frame - m_gradstartframe, m_gradlen / 2) * m_gdiff / (m_gradlen / 2)
		Else
			green = m_gradstartcolor.G + Math.Max((frame - m_gradstartframe) - m_gradlen / 2, 0) * m_gdiff / (m_gradlen / 2)
		End If
		If m_bdiff > 0 Then
			blue = m_gradstartcolor.B + Math.Min(frame - m_gradstartframe, m_gradlen / 2) * m_bdiff / (m_gradlen / 2)
		Else
			blue = m_gradstartcolor.B + Math.Max((frame - m_gradstartframe) - m_gradlen / 2, 0) * m_bdiff / (m_gradlen / 2)
		End If
		Return Color.FromArgb(255, CByte(Math.Max(Math.Min(red, 255), 0)), CByte(Math.Max(Math.Min(green, 255), 0)), CByte(Math.Max(Math.Min(blue, 255), 0)))
	End Function

#End Region

#Region "Time to frame"

	Private Function Frame2Time(ByVal frame As Integer) As String
		' Frame 1234 at 50 ms per frame gives 61700 ms, formatted as "1:01.700". Minutes are not
		' wrapped into hours.
		Dim ms As Long = frame * m_seq.EventPeriod
		Dim mins As Long
		mins = ms \ 60000 : ms = ms - 60000 * mins
		Dim secs As Long
		secs = ms \ 1000 : ms = ms - 1000 * secs
		Return String.Format("{0}:{1:D2}.{2:D3}", mins, secs, ms)
	End Function
	''' <summary>
	''' Parses the "m:ss.mmm? (frame)" text that UpdateTimestamp writes. The "(frame)" part and the
	''' "?" marker are dropped. The pieces after "." and ":" are cut from timestamp and read from
	''' their second character, skipping the separator. Text with neither separator is read as a
	''' plain number and returned undivided, so "1234" is taken as frame 1234.
	''' </summary>
	Private Function Time2Frame(ByVal timestamp As String) As Integer
		timestamp = LeftOf(timestamp, "(")
		timestamp = timestamp.Replace("?", String.Empty).Trim()
		Dim millisecs As String = RightOf(timestamp, ".", True)
		If Not String.IsNullOrEmpty(millisecs) Then
			timestamp = timestamp.Replace(millisecs, String.Empty)
		End If
		Dim secs As String = RightOf(timestamp, ":", True)
		If Not String.IsNullOrEmpty(secs) Then
			timestamp = timestamp.Replace(secs, String.Empty)
		End If
		Dim ms As Integer = 0
		If String.IsNullOrEmpty(millisecs) And String.IsNullOrEmpty(secs) Then
			ms = SafeInt(timestamp, -1, -1)
		Else
			ms += 60000 * SafeInt(timestamp, 0, -1)
			If Not String.IsNullOrEmpty(secs) Then ms += 1000 * SafeInt(secs.Substring(1), 0, -1 - ms)
			If Not String.IsNullOrEmpty(millisecs) Then ms += SafeInt(millisecs.Substring(1), 0, -1 - ms)
			' "1:01.700" at 50 ms per frame gives 61700 / 50 = 1234. Partial frames round down,
			' so an unreadable part's negative total stays below frame 0.
			ms = CInt(Math.Floor(ms / m_seq.EventPeriod))
		End If
		Return ms
	End Function

#End Region

#Region "Time & state"

	Private Sub UpdateTimestamp()
		Dim vixtime As Boolean
		Dim tssuffix As String
		Dim ms As Long

		' The Vixen controls are looked up lazily on each call until they are found. Without them,
		' the time shows a "?" suffix and m_adjtime is not subtracted.
		If m_vixtime Is Nothing Then FindVixenControls()
		vixtime = Not m_vixtime Is Nothing

		If m_stopwatch.IsRunning Then
			ms = m_stopwatch.ElapsedMilliseconds
			If vixtime Then
				ms = Math.Max(0, ms - m_adjtime)
			End If
			' The frame advances only while the stopwatch runs. For example, 1530 ms minus 500 is
			' 1030, and 1030 / 50 = 20.6, which CInt rounds to 21. The result is capped at the
			' last frame.
			m_curframe = Math.Min(CInt(CDbl(ms) / m_seq.EventPeriod), m_seq.TotalEventPeriods - 1)
		End If

		tssuffix = MyExt.IIf(vixtime, String.Empty, "?").ToString()
		currentFrameToolStripTextBox.TextSilentlyChange = String.Format("{0}{1} ({2})", Frame2Time(m_curframe), tssuffix, m_curframe)
		timelineToolStripTrackBar.Value = m_curframe
		' The playback strip is repainted on each update only during the first 2500 ms of running
		' time after a start.
		If StartedRecently() Then playbackToolStrip.Refresh()
		If Not m_bkimgScroll Is Nothing Then
			SetScrollPos()
		End If

		' The gradient color applies only between m_gradstartframe and m_gradfinishframe. Outside
		' that span, the selected palette's color is used if there is one.
		If GradOnOffToolStripMenuItem.Checked And m_gradlen <> 0 _
		   And m_curframe >= m_gradstartframe And m_curframe <= m_gradfinishframe Then

			colorToolStripSplitButton.BackColor = MakeGradient(m_curframe)
			colorToolStripSplitButton.ToolTipText = "Gradient brush: " & ColorName(colorToolStripSplitButton.BackColor, True)

		ElseIf Not m_selectedPalette Is Nothing Then

			colorToolStripSplitButton.ToolTipText = "Current brush: " & ColorName(m_selectedPalette.BackColor, True)
			colorToolStripSplitButton.BackColor = m_selectedPalette.BackColor

		End If

	End Sub

#End Region

#Region "Dirty"

	''' <summary>
	''' A description whose text before "(" already appears still marks the editor dirty but is not
	''' appended again. Earlier " and " joins turn into commas, so "x", then "y", then "z" reads "x,
	''' y and z".
	''' </summary>
	Private Sub Dirty(Optional ByVal desc As String = Nothing)
		If String.IsNullOrEmpty(desc) Then
			m_dirtydesc = String.Empty
			' No description marks the editor clean. Any description marks it unsaved with
			' ConfirmChanges.
			m_dirty = NoChanges
		Else
			DebugMsg("dirty: " & Text & " " & desc)
			m_dirty = ConfirmChanges
			If (m_dirtydesc.IndexOf(LeftOf(desc, "(")) <> -1) Then Return
			If String.IsNullOrEmpty(m_dirtydesc) Then
				m_dirtydesc = desc
			Else ' append
				m_dirtydesc = m_dirtydesc.Replace(" and ", ", ")
				m_dirtydesc += String.Format(" and {0}", desc)
			End If
		End If
	End Sub

#End Region

#Region "Set or Copy"

	''' <summary>
	''' Layout: chnum holds red, chnum + 1 green, chnum + BlueChannelOffset blue, and chnum + 5 -
	''' BlueChannelOffset white (offset 3 for four channels, 2 for five). For four or more channels,
	''' a gray such as (100, 100, 100) zeroes red, green and blue and writes 100 to white. The
	''' Finally block logs chnum through chnum + 3 whatever the width.
	''' </summary>
	Private Sub SetPixelColor(ByVal chnum As Integer, ByVal c As Color, ByVal frame As Integer)
		Dim blueOffset As Integer
		Try
			DebugMsg("set ch " & chnum & "..+" & m_chwidth & "/" & m_startChannel & ".." & m_endChannel & ", frame " & m_curframe & "/" & m_seq.TotalEventPeriods & " to color " & ColorName(c, True))
			'set the nearest byte in each channel to the color of this pixel,
			'putting the greatest intensity in the first appropriate channel
			If m_chwidth = 1 Then
				' one-color channel has no RGB info, use greatest intensity as value
				m_seq.EventValues(chnum, frame) = CByte((Math.Max(c.R, Math.Max(c.G, c.B))))
			Else
				blueOffset = BlueChannelOffset()
				' if (3 or more) and 4-color, use R=B=G, G=0,  B=0
				If m_chwidth >= 4 AndAlso (c.R = c.G And c.G = c.B) Then
					m_seq.EventValues(chnum, frame) = 0
					m_seq.EventValues(chnum + 1, frame) = 0
					m_seq.EventValues(chnum + blueOffset, frame) = 0
					m_seq.EventValues(chnum + 5 - blueOffset, frame) = c.R
				Else
					m_seq.EventValues(chnum, frame) = c.R
					If m_chwidth >= 2 Then m_seq.EventValues(chnum + 1, frame) = c.G
					If m_chwidth >= 3 Then m_seq.EventValues(chnum + blueOffset, frame) = c.B
				End If
			End If
		Finally
			DebugMsg("set to " & _
					 m_seq.EventValues(chnum, frame) & "," & _
					 m_seq.EventValues(chnum + 1, frame) & "," & _
					 m_seq.EventValues(chnum + 2, frame) & "," & _
					 m_seq.EventValues(chnum + 3, frame))
		End Try
	End Sub

	Private Function BlueChannelOffset() As Integer
		' Five-channel groups put blue at offset 3 (white sits at 2); all other widths put blue at
		' 2.
		Return CInt(MyExt.IIf(m_chwidth = 5, 3, 2))
	End Function

	''' <summary>
	''' The color is read at m_curframe. Clearing m_selectedPalette stops UpdateTimestamp from
	''' replacing this picked color with the palette's color.
	''' </summary>
	Private Sub CopyPixelColor(ByVal chnum As Integer, ByVal frame As Integer)
		Dim c As Color = GetPixelColor(chnum)
		m_selectedPalette = Nothing
		colorToolStripSplitButton.BackColor = c
		colorToolStripSplitButton.ToolTipText = "Current brush: " & ColorName(c, True)
	End Sub
	''' <summary>
	''' Inverts SetPixelColor using the current frame. White written for a gray comes back through
	''' Max: white 100 with zeroed red, green and blue reads as (100, 100, 100).
	''' </summary>
	Private Function GetPixelColor(ByVal chnum As Integer) As Color
		If m_chwidth = 1 Then
			' one color channel has no RGB info, brightness corresponds to color intensity
			Dim intensity As Byte = m_seq.EventValues(chnum, m_curframe)
			Return Color.FromArgb(255, intensity, intensity, intensity)
		Else
			' for regular systems, just look at channels n, n+1, n+2 for R, G, B respectively (blue at n+3 with five channels)
			' if 4 or more channels, the extra channel's intensity raises R, G & B of the picker brush
			Dim r As Byte = m_seq.EventValues(chnum, m_curframe)
			Dim g As Byte = 0
			Dim b As Byte = 0
			If m_chwidth >= 2 Then g = m_seq.EventValues(chnum + 1, m_curframe)
			If m_chwidth >= 3 Then b = m_seq.EventValues(chnum + BlueChannelOffset(), m_curframe)
			If m_chwidth >= 4 Then
				' Reads white from the same offset that SetPixelColor writes.
				Dim i As Byte = m_seq.EventValues(chnum + 5 - BlueChannelOffset(), m_curframe)
				r = Math.Max(r, i)
				g = Math.Max(g, i)
				b = Math.Max(b, i)
			End If
			Return Color.FromArgb(255, r, g, b)
		End If
	End Function
	Private Function ContrastingFillColor(ByVal c As Color) As Color
		' Blue is ignored: pure blue (0, 0, 255) has red and green both at or below 128, so it
		' gets white.
		If c.R <= &H80 And c.G <= &H80 Then Return Color.White
		Return Color.Black
	End Function
	Private Function ContrastingEdgeColor(ByVal c As Color) As Color
		' Black edges go on colors with red or green at 160 or above; all others get white.
		If c.R >= &HA0 Or c.G >= &HA0 Then Return Color.Black
		Return Color.White
	End Function

#End Region

#Region "Color Name"

	''' <summary>
	''' Matching is on the full ARGB value, so a named color must have alpha 255. Pure black is
	''' named "Off". A verbose unnamed color also shows alpha.
	''' </summary>
	Private Function ColorName(ByVal c As Color, ByVal verbose As Boolean) As String
		Dim n As String = String.Empty
		Select Case c.ToArgb
			Case Color.FromArgb(&HFF, &HFF, &HFF, &HFF).ToArgb : n = "White"
			Case Color.FromArgb(&HFF, &H0, &H0, &H0).ToArgb : n = "Off"
			Case Color.FromArgb(&HFF, &H80, &H80, &H80).ToArgb : n = "Dark gray"
			Case Color.FromArgb(&HFF, &HC0, &HC0, &HC0).ToArgb : n = "Light gray"
			Case Color.FromArgb(&HFF, &HFF, &H0, &H0).ToArgb : n = "Bright red"
			Case Color.FromArgb(&HFF, &H80, &H0, &H0).ToArgb : n = "Dark red"
			Case Color.FromArgb(&HFF, &H0, &HFF, &H0).ToArgb : n = "Bright green"
			Case Color.FromArgb(&HFF, &H0, &H80, &H0).ToArgb : n = "Dark green"
			Case Color.FromArgb(&HFF, &H0, &H0, &HFF).ToArgb : n = "Bright blue"
			Case Color.FromArgb(&HFF, &H0, &H0, &H80).ToArgb : n = "Dark blue"
			Case Color.FromArgb(&HFF, &HFF, &HFF, &H0).ToArgb : n = "Bright yellow"
			Case Color.FromArgb(&HFF, &H80, &H80, &H0).ToArgb : n = "Dark yellow"
			Case Color.FromArgb(&HFF, &H0, &HFF, &HFF).ToArgb : n = "Bright cyan"
			Case Color.FromArgb(&HFF, &H0, &H80, &H80).ToArgb : n = "Dark cyan"
			Case Color.FromArgb(&HFF, &HFF, &H0, &HFF).ToArgb : n = "Bright magenta"
			Case Color.FromArgb(&HFF, &H80, &H0, &H80).ToArgb : n = "Dark magenta"
		End Select
		If Not String.IsNullOrEmpty(n) Then
			If verbose Then
				Return String.Format("{0} [{1}, {2}, {3}]", n, c.R, c.G, c.B)
			Else
				Return n
			End If
		Else
			If verbose Then
				Return String.Format("[R={0}, G={1}, B={2}, A={3}]", c.R, c.G, c.B, c.A)
			Else
				Return String.Format("[{0}, {1}, {2}]", c.R, c.G, c.B)
			End If
		End If
	End Function

#End Region

#Region "Misc"

	Private Function StartedRecently() As Boolean
		' The stopwatch halts while paused, so only running time since the last start counts
		' toward the 2500 ms.
		Return (m_stopwatch.ElapsedMilliseconds - m_mostrecentstart) < 2500
	End Function

#End Region
End Class
