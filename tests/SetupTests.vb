Imports System.IO

''' <summary>
''' The setup dialog and the performance options as the host's Setup menu item opens
''' them, and the rules they rest on. The sample's grid is 8 x 4 RGB pixels at cell size 8; pixel
''' n (channels 3n+1..3n+3) lights the cell (n mod 8, n \ 8).
''' </summary>
Public Class SetupTests

    ''' <summary>
    ''' Opens the sample in the host and runs Setup from its menu, working the dialog through the
    ''' steps (which close it); the host then saves the file.
    ''' </summary>
    Private Shared Function RunSetup(steps As Action(Of GridEditorSetup), Optional change As Action(Of XmlDocument) = Nothing) As XmlDocument
        ' change edits the sample's XML before the host loads it, and Nothing leaves the sample as
        ' it is.
        Dim host As HostWindow = OpenSample(change)
        ' The message starting "start " (the channel range) comes before the dialog opens, and
        ' Drive then hands the open dialog to steps.
        Dialogs.Expect(Reply(DialogResult.OK, "start "), Drive(steps))
        host.MainMenuStrip.Items(0).PerformClick()
        ' The file is read back from disk, so the result shows only what the host saved after the
        ' dialog closed.
        Return Reload(host.Sequence.FileName)
    End Function

    Private Shared Sub Click(dialog As Form, item As String)
        ' Menu items and tool buttons are private fields of the dialog, fetched by name and
        ' clicked directly.
        GetField(Of ToolStripItem)(dialog, item).PerformClick()
    End Sub

    ''' <summary>
    ''' Raises the mouse event on the centre of the cell.
    ''' </summary>
    Private Shared Sub MouseAt(dialog As GridEditorSetup, handler As String, button As MouseButtons, column As Integer, row As Integer)
        ' Each cell takes 9 pixels of the picture (72 x 36 for the 8 x 4 sample), so column * 9 +
        ' 4 hits the middle of a cell; cell 6,3 is at 58,31.
        Mouse(GetField(Of PictureBox)(dialog, "pictureBoxSetupGrid"), handler, button, column * 9 + 4, row * 9 + 4)
    End Sub

    ''' <summary>
    ''' Presses the left button on the first cell, drags through the others, releases it there and
    ''' moves on without a button, which ends the shape.
    ''' </summary>
    Private Shared Sub Drag(dialog As GridEditorSetup, ParamArray cells As Point())
        ' The first cell gets the mouse-down, and each later cell gets a move with the left button
        ' still held.
        MouseAt(dialog, "OnMouseDown", MouseButtons.Left, cells(0).X, cells(0).Y)
        For Each cell As Point In cells.Skip(1)
            MouseAt(dialog, "OnMouseMove", MouseButtons.Left, cell.X, cell.Y)
        Next
        MouseAt(dialog, "OnMouseUp", MouseButtons.Left, cells.Last.X, cells.Last.Y)
        MouseAt(dialog, "OnMouseMove", MouseButtons.None, cells.Last.X, cells.Last.Y)
    End Sub

    Private Shared Function Map(dialog As GridEditorSetup) As Dictionary(Of Integer, List(Of UInteger))
        ' m_previewBitmaps maps a pixel index to its list of cells, with each cell packed into one
        ' UInteger.
        Return GetField(Of Dictionary(Of Integer, List(Of UInteger)))(dialog, "m_previewBitmaps")
    End Function

    ''' <summary>
    ''' The cells of each grid pixel in turn, as "x,y" with ";" between cells and " | " between
    ''' pixels, for the first count pixels.
    ''' </summary>
    Private Shared Function Cells(dialog As GridEditorSetup, count As Integer) As String
        ' A key holds x in its upper 16 bits and y in its lower 16, so &H60003 reads as "6,3". A
        ' pixel missing from the map, or with no cells, gives an empty entry, which is why
        ' expected strings hold " |  | ".
        Return String.Join(" | ", Enumerable.Range(0, count).Select(Function(p) If(Map(dialog).ContainsKey(p), String.Join(";", Map(dialog)(p).Select(Function(k) (k >> 16) & "," & (k And &HFFFFUI))), "")))
    End Function

    Private Shared Function Combo(dialog As GridEditorSetup) As ToolStripComboBox
        ' The combo lists one entry per whole pixel in the range, and its SelectedIndex picks the
        ' pixel that clear, copy and cut act on.
        Return GetField(Of ToolStripComboBox)(dialog, "channelsToolStripComboBox")
    End Function

    Private Shared Function Picture(dialog As GridEditorSetup) As PictureBox
        Return GetField(Of PictureBox)(dialog, "pictureBoxSetupGrid")
    End Function

    Private Shared Sub CancelWithoutSaving(dialog As GridEditorSetup)
        ' Once something has changed, Cancel asks about unsaved changes, and answering No closes
        ' the dialog without saving.
        Dialogs.Expect(Reply(DialogResult.No, "There are unsaved changes."))
        GetField(Of Button)(dialog, "buttonCancel").PerformClick()
    End Sub

    Private Shared Sub UsePreviewImage(doc As XmlDocument)
        ' Copies the preview plug-in's background image into the grid editor's node, so both
        ' plug-ins start from the same picture.
        doc.SelectSingleNode("//PlugIn[@name='Grid Editor']/BackgroundImage").InnerText = doc.SelectSingleNode("//PlugIn[@name='Adjustable preview']/BackgroundImage").InnerText
    End Sub

    <Fact>
    Public Sub LoadsTheStoredSetup()
        RunSetupOnUi(Sub(dialog)
                         ' 8 x 4 cells at 9 pixels each give the 72 x 36 picture, and the dialog's
                         ' client size is checked separately.
                         Assert.Equal("8 x 4", GetField(Of ToolStripItem)(dialog, "resolutionToolStripTextBox").Text)
                         Assert.Equal(New Size(72, 36), Picture(dialog).Size)
                         Assert.Equal(New Size(700, 420), dialog.ClientSize)
                         Assert.True(GetField(Of ToolStripMenuItem)(dialog, "rgbToolStripMenuItem").Checked)
                         ' RedirectOutputs set to True in the file shows up as a checked
                         ' respectOrderToolStripMenuItem, and the stored Brightness 12 shows up as
                         ' the track bar's value.
                         Assert.True(GetField(Of ToolStripMenuItem)(dialog, "respectOrderToolStripMenuItem").Checked)
                         Assert.Equal(12, GetField(Of TrackBar)(dialog, "brightnessTrackBar").Value)
                         Assert.NotNull(Picture(dialog).BackgroundImage)
                         Assert.Equal(32, Combo(dialog).Items.Count)
                         ' Item 9 is pixel 9: column 9 mod 8 = 1, row 9 \ 8 = 1, and channels 3 *
                         ' 9 + 1 = 28 to 30.
                         Assert.Equal("Matrix [1,1 R, G, B] #28-30", Combo(dialog).Items(9))
                         ' Split("|"c) leaves the spaces around each entry, hence the Trim.
                         Assert.Equal("1,1", Cells(dialog, 32).Split("|"c)(9).Trim)
                         GetField(Of Button)(dialog, "buttonCancel").PerformClick()
                     End Sub,
                     Sub(doc)
                         UsePreviewImage(doc)
                         doc.SelectSingleNode("//PlugIn[@name='Grid Editor']/Display/Brightness").InnerText = "12"
                         doc.SelectSingleNode("//PlugIn[@name='Grid Editor']/RedirectOutputs").InnerText = "True"
                     End Sub)
    End Sub

    ''' <summary>
    ''' Runs RunSetup on the UI thread.
    ''' </summary>
    Private Shared Function RunSetupOnUi(steps As Action(Of GridEditorSetup), Optional change As Action(Of XmlDocument) = Nothing) As XmlDocument
        Dim saved As XmlDocument = Nothing
        ' The lambda assigns saved, so the document returned is the one RunSetup read back after
        ' the dialog closed.
        OnUi(Sub() saved = RunSetup(steps, change))
        Return saved
    End Function

    <Fact>
    Public Sub MapsCellsWithTheMouse()
        RunSetupOnUi(Sub(dialog)
                         Click(dialog, "rectToolStripMenuItem")
                         ' Index 4 selects pixel 4, whose stored cell is 4,0.
                         Combo(dialog).SelectedIndex = 4
                         ' Column 8 is past the grid's last: nothing is mapped there.
                         MouseAt(dialog, "OnMouseDown", MouseButtons.Left, 8, 0)
                         ' Cell 6,3 belongs to pixel 6 + 3 * 8 = 30 (channels 91 to 93), and after
                         ' the move the label names the selected pixel followed by the pixel under
                         ' the mouse.
                         MouseAt(dialog, "OnMouseDown", MouseButtons.Left, 6, 3)
                         MouseAt(dialog, "OnMouseMove", MouseButtons.None, 6, 3)
                         Assert.Equal("Matrix [4,0 R, G, B] #13-15, Matrix [6,3 R, G, B] #91-93", GetField(Of Label)(dialog, "labelChannel").Text)
                         ' Without Control held, the right click changes neither pixel 4's cell
                         ' nor pixel 30's key &H60003.
                         MouseAt(dialog, "OnMouseDown", MouseButtons.Right, 6, 3)
                         Assert.Equal("4,0", Cells(dialog, 5).Split("|"c)(4).Trim)
                         Assert.Contains(&H60003UI, Map(dialog)(30))
                         ' Keys.ControlKey with the Control modifier marks Control as held, so the
                         ' next right click empties the selected pixel 4's list.
                         CallMethod(dialog, "OnKeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
                         MouseAt(dialog, "OnMouseDown", MouseButtons.Right, 4, 0)
                         Assert.Empty(Map(dialog)(4))
                         CancelWithoutSaving(dialog)
                     End Sub)
    End Sub

    <Theory>
    <InlineData("rectToolStripMenuItem", "lrtbToolStripMenuItem", "1,1 | 2,1 | 3,1 | 1,2 | 2,2 | 3,2 | ", "Matrix [1,0 R, G, B] #4-6")>
    <InlineData("rectToolStripMenuItem", "tblrToolStripMenuItem", "1,1 | 1,2 | 2,1 | 2,2 | 3,1 | 3,2 | ", "Matrix [0,1 R, G, B] #4-6")>
    <InlineData("starToolStripMenuItem", "lrtbToolStripMenuItem", "3,3 | 3,4 | 3,5 | 3,1 | 3,0 | 3,0 | ", "Matrix [1@0 R, G, B] #4-6")>
    <InlineData("starToolStripMenuItem", "tblrToolStripMenuItem", "3,3 | 3,1 | 3,4 | 3,0 | 3,5 | 3,0 | ", "Matrix [0@1 R, G, B] #4-6")>
    <InlineData("polyToolStripMenuItem", "lrtbToolStripMenuItem", "4,2 | 5,3 | 4,3 |  |  |  | ", "Matrix [1 R, G, B] #4-6")>
    <InlineData("lineToolStripMenuItem", "lrtbToolStripMenuItem", "4,2 | 5,2 | 4,2 |  |  |  | ", "Matrix [1 R, G, B] #4-6")>
    <InlineData("lineToolStripMenuItem", "tblrToolStripMenuItem", "3,3 |  |  |  |  |  | ", "Matrix [extra R, G, B] #4-6")>
    Public Sub DrawsShapesInEitherOrder(shape As String, order As String, expected As String, secondName As String)
        RunSetupOnUi(Sub(dialog)
                         ' Each item is clicked only when it is not already checked, so the test
                         ' starts from the given shape and order whatever the sample stored.
                         If Not GetField(Of ToolStripMenuItem)(dialog, shape).Checked Then Click(dialog, shape)
                         If Not GetField(Of ToolStripMenuItem)(dialog, order).Checked Then Click(dialog, order)
                         If shape.StartsWith("rect") Then
                             ' The rectangle from 1,1 to 3,2 covers six cells, which go to pixels
                             ' 0 to 5 row by row for lrtb and column by column for tblr.
                             Drag(dialog, New Point(1, 1), New Point(3, 2))
                         ElseIf shape.StartsWith("star") Then
                             Drag(dialog, New Point(3, 2), New Point(5, 3))
                         Else
                             ' The line and polygon get four points, and the expected strings show
                             ' how many pixels each shape fills before the entries turn empty.
                             Drag(dialog, New Point(3, 2), New Point(4, 2), New Point(5, 3), New Point(4, 3))
                         End If
                         ' Only the leading part is compared, as far as the expected string
                         ' reaches, so pixels after the shape are not checked.
                         Assert.Equal(expected, Cells(dialog, 7).Substring(0, expected.Length))
                         ' Pixel 1's name gives its place within the shape, not within the grid.
                         ' In the lrtb rectangle it sits at 2,1, one column right of the corner
                         ' 1,1, hence "1,0", while tblr puts it at 1,2, hence "0,1".
                         Assert.Equal(secondName, Combo(dialog).Items(1))
                         CancelWithoutSaving(dialog)
                     End Sub)
    End Sub

    <Fact>
    Public Sub MovesTheCellsAndOffersToShiftThemAfterAResize()
        RunSetupOnUi(Sub(dialog)
                         Combo(dialog).SelectedIndex = 0
                         Click(dialog, "moveToolStripButton")
                         Drag(dialog, New Point(3, 1), New Point(4, 1), New Point(5, 2))
                         ' With the move button on, the drag from 3,1 to 5,2 shifts cells by 2
                         ' columns and 1 row. Pixels 0 and 1 go from 0,0 and 1,0 to 2,1 and 3,1,
                         ' so more than the selected pixel 0 moves.
                         Assert.Equal("2,1 | 3,1", Cells(dialog, 2))
                         ' On a resize the offset is entered as the text "1, 0", and a report of
                         ' the shift follows.
                         Dialogs.Expect(Enter("1, 0"), Reply(DialogResult.OK, "32 pixels in all channels Preview bitmap shifted by x +1, y +0"))
                         Dim resolution As ToolStripItem = GetField(Of ToolStripItem)(dialog, "resolutionToolStripTextBox")
                         resolution.Text = "10 x 6"
                         ' The resolution is read when the box loses focus. 10 x 6 cells at 9
                         ' pixels give 90 x 54, and the offset 1, 0 takes pixels 0 and 1 on to 3,1
                         ' and 4,1.
                         CallMethod(resolution, "OnLostFocus", EventArgs.Empty)
                         Assert.Equal(New Size(90, 54), Picture(dialog).Size)
                         Assert.Equal("3,1 | 4,1", Cells(dialog, 2))
                         ' Unreadable text keeps the size, and the box shows it again.
                         Dialogs.Expect(Enter("0, 0"), Reply(DialogResult.OK, "Preview bitmaps NOT shifted."))
                         resolution.Text = "abc"
                         CallMethod(resolution, "OnLostFocus", EventArgs.Empty)
                         Assert.Equal(New Size(90, 54), Picture(dialog).Size)
                         Assert.Equal("10 x 6", resolution.Text)
                         GetField(Of Button)(dialog, "buttonCancel").PerformClick()
                     End Sub)
    End Sub

    <Fact>
    Public Sub ChangingThePixelTypeRebuildsThePixelList()
        RunSetupOnUi(Sub(dialog)
                         ' Each change of pixel type asks first. Cancel keeps the RGB list of 32,
                         ' while OK rebuilds it for four channels a pixel, 96 / 4 = 24.
                         Dialogs.Expect(Reply(DialogResult.Cancel, "from 32 to 96 mono"))
                         Click(dialog, "monoToolStripMenuItem")
                         Assert.Equal(32, Combo(dialog).Items.Count)
                         Dialogs.Expect(Reply(DialogResult.OK, "from 32 to 24 rgbw"))
                         Click(dialog, "rgbwToolStripMenuItem")
                         Assert.Equal(24, Combo(dialog).Items.Count)
                         Assert.Equal("Matrix [0,0 R, G, B, W] #1-4", Combo(dialog).Items(0))
                         ' After the rebuild the map holds exactly the keys 0 to 23, one per new
                         ' pixel.
                         Assert.Equal(Enumerable.Range(0, 24), Map(dialog).Keys.OrderBy(Function(k) k))
                         Assert.True(GetField(Of ToolStripMenuItem)(dialog, "rgbwToolStripMenuItem").Checked)
                         Assert.False(GetField(Of ToolStripMenuItem)(dialog, "rgbToolStripMenuItem").Checked)
                         CancelWithoutSaving(dialog)
                     End Sub)
    End Sub

    <Theory>
    <InlineData("Mono", 96, "Matrix [0,0] #1", "Matrix [0,0 G] #2")>
    <InlineData("R/G", 48, "Matrix [0,0 R, G] #1-2", "Matrix [0,0 B R, G] #3-4")>
    <InlineData("RGB", 32, "Matrix [0,0 R, G, B] #1-3", "Matrix [1,0 R, G, B] #4-6")>
    <InlineData("RGWB", 24, "Matrix [0,0 R, G, W, B] #1-4", "Matrix [1,0 G R, G, W, B] #5-8")>
    Public Sub ListsOnePixelPerChannelGroup(type As String, count As Integer, first As String, second As String)
        RunSetupOnUi(Sub(dialog)
                         ' The count is the sample's 96 channels divided by the channels per
                         ' pixel: 1 for Mono, 2 for R/G, 3 for RGB and 4 for RGWB.
                         Assert.Equal(count, Combo(dialog).Items.Count)
                         Assert.Equal(first, Combo(dialog).Items(0))
                         Assert.Equal(second, Combo(dialog).Items(1))
                         GetField(Of Button)(dialog, "buttonCancel").PerformClick()
                     End Sub,
                     Sub(doc) doc.SelectSingleNode("//PlugIn[@name='Grid Editor']/PixelType").InnerText = type)
    End Sub

    <Fact>
    Public Sub ListsOnlyWholePixelsOfTheRange()
        RunSetupOnUi(Sub(dialog)
                         ' A range of 4 to 14 gives pixels 1 to 3 on channels 4 to 12, and
                         ' channels 13 and 14 make only part of pixel 4, so that pixel is not
                         ' listed.
                         Assert.Equal({"Matrix [1,0 R, G, B] #4-6", "Matrix [2,0 R, G, B] #7-9", "Matrix [3,0 R, G, B] #10-12"}, Combo(dialog).Items.Cast(Of String))
                         ' The cells of the partial pixel (channels 13 and 14) do not stop OK from saving.
                         Dialogs.Expect(Reply(DialogResult.OK, "channel names/colors updated."))
                         GetField(Of Button)(dialog, "buttonOK").PerformClick()
                     End Sub,
                     Sub(doc)
                         doc.SelectSingleNode("//PlugIn[@name='Grid Editor']").Attributes("from").Value = "4"
                         doc.SelectSingleNode("//PlugIn[@name='Grid Editor']").Attributes("to").Value = "14"
                     End Sub)
    End Sub

    <Fact>
    Public Sub TakesTheBackgroundImageFromThePreviewAndSetsItsBrightness()
        RunSetupOnUi(Sub(dialog)
                         Click(dialog, "fromPreviewToolStripMenuItem")
                         ' The shown colour is read from the picture's background image at pixel
                         ' 1,1, fresh after each change.
                         Dim shown As Func(Of Color) = Function() CType(Picture(dialog).BackgroundImage, Bitmap).GetPixel(1, 1)
                         ' At the loaded brightness the preview's image shows 20, 20, 60 there,
                         ' and raising the track bar to 15 lifts red past 140.
                         Assert.Equal(Color.FromArgb(20, 20, 60).ToArgb, shown().ToArgb)
                         Assert.True(GetField(Of TrackBar)(dialog, "brightnessTrackBar").Visible)
                         GetField(Of TrackBar)(dialog, "brightnessTrackBar").Value = 15
                         Assert.True(shown().R > 140)
                         ' Clearing the image also hides the brightness track bar.
                         Click(dialog, "clearImageToolStripMenuItem")
                         Assert.Null(Picture(dialog).BackgroundImage)
                         Assert.False(GetField(Of TrackBar)(dialog, "brightnessTrackBar").Visible)
                         CancelWithoutSaving(dialog)
                     End Sub)
    End Sub

    <Fact>
    Public Sub FindsAPreviewThatHasNoImage()
        RunSetupOnUi(Sub(dialog)
                         ' Save to preview stays enabled even when the preview plug-in's node has
                         ' no BackgroundImage.
                         Assert.True(GetField(Of ToolStripItem)(dialog, "savetoPreviewToolStripMenuItem").Enabled)
                         GetField(Of Button)(dialog, "buttonCancel").PerformClick()
                     End Sub,
                     Sub(doc)
                         Dim preview As XmlNode = doc.SelectSingleNode("//PlugIn[@name='Adjustable preview']")
                         preview.RemoveChild(preview.SelectSingleNode("BackgroundImage"))
                     End Sub)
    End Sub

    <Fact>
    Public Sub OpensAnImageFileSavesItAsJpegAndResetsTheSize()
        ' A fresh folder under the temp path keeps this run's input and saved images apart.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "grid-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Using image As New Bitmap(45, 27)
            image.Save(Path.Combine(folder, "in.png"), Imaging.ImageFormat.Png)
        End Using
        RunSetupOnUi(Sub(dialog)
                         Dialogs.Expect(ChooseFile(Path.Combine(folder, "in.png")))
                         Click(dialog, "fromFileToolStripMenuItem")
                         ' The picture takes the image's own size, and the grid follows at 9
                         ' pixels a cell: 45 / 9 = 5 columns and 27 / 9 = 3 rows.
                         Assert.Equal(New Size(45, 27), Picture(dialog).Size)
                         Assert.Equal("5 x 3", GetField(Of ToolStripItem)(dialog, "resolutionToolStripTextBox").Text)
                         ' The save is given "out" with no extension, and the file is written as
                         ' out.jpg.
                         Dialogs.Expect(ChooseFile(Path.Combine(folder, "out")), Reply(DialogResult.OK, "File saved."))
                         Click(dialog, "savetoFileToolStripMenuItem")
                         Assert.True(File.Exists(Path.Combine(folder, "out.jpg")))
                         ' With auto resize on, reset size brings the picture back to the image's
                         ' 45 x 27 after it was forced to 20 x 20.
                         Click(dialog, "autoResizeToolStripMenuItem")
                         Assert.True(GetField(Of ToolStripItem)(dialog, "resetSizeToolStripMenuItem").Enabled)
                         Picture(dialog).Size = New Size(20, 20)
                         Click(dialog, "resetSizeToolStripMenuItem")
                         Assert.Equal(New Size(45, 27), Picture(dialog).Size)
                         CancelWithoutSaving(dialog)
                     End Sub)
    End Sub

    <Fact>
    Public Sub CutsCopiesAndClearsCellMaps()
        RunSetupOnUi(Sub(dialog)
                         Combo(dialog).SelectedIndex = 3
                         ' Copy and cut each report one pixel copied, and cut then removes pixel 3
                         ' from the map.
                         Dialogs.Expect(Reply(DialogResult.OK, "1 grid pixel copied to clipboard."), Reply(DialogResult.OK, "1 grid pixel copied to clipboard."))
                         Click(dialog, "copyToolStripButton")
                         Click(dialog, "cutToolStripButton")
                         Assert.False(Map(dialog).ContainsKey(3))
                         ' With the clipboard emptied, paste finds no bitmap and leaves the map as
                         ' it was.
                         Clipboard.Clear()
                         Dialogs.Expect(Reply(DialogResult.OK, "No bitmap found on clipboard."))
                         Click(dialog, "pasteToolStripButton")
                         Combo(dialog).SelectedIndex = 5
                         Click(dialog, "clearSelectedChannelToolStripMenuItem")
                         Assert.False(Map(dialog).ContainsKey(5))
                         ' The 32 pixels, less pixel 3 (cut) and pixel 5 (cleared), leave 30.
                         Assert.Equal(30, Map(dialog).Count)
                         Click(dialog, "clearAllChannelsToolStripMenuItem")
                         Assert.Empty(Map(dialog))
                         CancelWithoutSaving(dialog)
                     End Sub)
    End Sub

    <Fact>
    Public Sub OkSavesTheSetupIntoTheSequence()
        Dim saved As XmlDocument = RunSetupOnUi(Sub(dialog)
                                                    Click(dialog, "rectToolStripMenuItem")
                                                    Combo(dialog).SelectedIndex = 0
                                                    ' In rectangle mode a single click at 7,3 gives the
                                                    ' selected pixel 0 that cell, which is saved below
                                                    ' as &H70003 (x 7, y 3).
                                                    MouseAt(dialog, "OnMouseDown", MouseButtons.Left, 7, 3)
                                                    Click(dialog, "respectOrderToolStripMenuItem")
                                                    Click(dialog, "fromPreviewToolStripMenuItem")
                                                    ' Mono closes a modal form as soon as a button sets its DialogResult, before
                                                    ' the button's Click handler runs, so OK first meets the question on closing.
                                                    Dialogs.Expect(Reply(DialogResult.Yes, "There are unsaved changes."),
                                                                   Reply(DialogResult.OK, "Background image/display info and preview bitmaps saved, channel names/colors updated."),
                                                                   Reply(DialogResult.OK, "Background image/display info and preview bitmaps saved, channel names/colors updated."))
                                                    GetField(Of Button)(dialog, "buttonOK").PerformClick()
                                                End Sub,
                                                Sub(doc)
                                                    doc.SelectNodes("/Program/Channels/Channel")(1).InnerText = "renamed"
                                                    ' The second sequence channel gets a new name and
                                                    ' the colour -1, both of which OK overwrites from
                                                    ' the setup.
                                                    doc.SelectNodes("/Program/Channels/Channel")(1).Attributes("color").Value = "-1"
                                                End Sub)
        Dim grid As XmlNode = saved.SelectSingleNode("//PlugIn[@name='Grid Editor']")
        ' Width, height and pixel size keep the sample's 8 x 4 grid at cell size 8.
        Assert.Equal("8|4|8|10", String.Join("|", {"Width", "Height", "PixelSize", "Brightness"}.Select(Function(n) grid.SelectSingleNode("Display/" & n).InnerText)))
        Assert.Equal("RGB", grid.SelectSingleNode("PixelType").InnerText)
        ' respectOrderToolStripMenuItem is saved as RedirectOutputs, which the click above leaves
        ' True.
        Assert.Equal("True", grid.SelectSingleNode("RedirectOutputs").InnerText)
        Assert.Equal(saved.SelectSingleNode("//PlugIn[@name='Adjustable preview']/BackgroundImage").InnerText, grid.SelectSingleNode("BackgroundImage").InnerText)
        ' The grid's node keeps one Channel entry per sequence channel, 96 in all.
        Assert.Equal(96, grid.SelectNodes("Channels/Channel").Count)
        ' Channel 2's entry is Base64 text, read here as two UInt32 values with BitConverter, and
        ' the second, &H70003, is the cell 7,3 clicked above.
        Dim first As Byte() = Convert.FromBase64String(grid.SelectSingleNode("Channels/Channel[@number='2']").InnerText)
        Assert.Equal({0UI, &H70003UI}, {BitConverter.ToUInt32(first, 0), BitConverter.ToUInt32(first, 4)})
        Dim channel As XmlNode = saved.SelectNodes("/Program/Channels/Channel")(1)
        ' OK rewrites the second sequence channel from the setup, replacing "renamed" and -1 with
        ' "Matrix [0,0 G] #2" in Lime, the green channel of pixel 0.
        Assert.Equal("Matrix [0,0 G] #2", channel.InnerText)
        Assert.Equal(Color.Lime.ToArgb.ToString, channel.Attributes("color").Value)
    End Sub

    <Fact>
    Public Sub SavesToThePreviewAndAsksBeforeLosingChanges()
        Dim saved As XmlDocument = RunSetupOnUi(Sub(dialog)
                                                    Dialogs.Expect(Reply(DialogResult.OK, "Background image/display info and preview bitmaps saved, channel names/colors updated."))
                                                    ' Save to preview writes into the preview plug-in's
                                                    ' node, which the host then saves with the file.
                                                    Click(dialog, "savetoPreviewToolStripMenuItem")
                                                    Click(dialog, "clearSelectedChannelToolStripMenuItem")
                                                    Combo(dialog).SelectedIndex = 1
                                                    Click(dialog, "clearSelectedChannelToolStripMenuItem")
                                                    ' Cancel on the question keeps the dialog open, and
                                                    ' Yes on the second try saves before closing.
                                                    Dialogs.Expect(Reply(DialogResult.Cancel, "There are unsaved changes."))
                                                    GetField(Of Button)(dialog, "buttonCancel").PerformClick()
                                                    Assert.True(dialog.Visible)
                                                    Dialogs.Expect(Reply(DialogResult.Yes, "There are unsaved changes."), Reply(DialogResult.OK, "saved"))
                                                    GetField(Of Button)(dialog, "buttonCancel").PerformClick()
                                                End Sub)
        Dim preview As XmlNode = saved.SelectSingleNode("//PlugIn[@name='Adjustable preview']")
        ' The preview receives a Channel entry per sequence channel and the grid's width of 8.
        Assert.Equal(96, preview.SelectNodes("Channels/Channel").Count)
        Assert.Equal("8", preview.SelectSingleNode("Display/Width").InnerText)
        Assert.Equal(93, saved.SelectNodes("//PlugIn[@name='Grid Editor']/Channels/Channel").Count)
    End Sub

    <Fact>
    Public Sub EditsThePerformanceOptions()
        Dim saved As XmlDocument = RunSetupOnUi(Sub(dialog)
                                                    ' The performance options open as a dialog of their
                                                    ' own from the setup's menu, and their steps run
                                                    ' while the setup stays open.
                                                    Dialogs.Expect(Drive(Of PerformanceOptionsWindow)(Sub(options)
                                                                                                          GetField(Of TextBox)(options, "maxPaletteTextBox").Text = "300"
                                                                                                          GetField(Of TextBox)(options, "maxFrameTextBox").Text = "200"
                                                                                                          ' As with the setup's OK, Mono asks on closing before the Click handler checks.
                                                                                                          Dialogs.Expect(Reply(DialogResult.Yes, "There are unsaved changes."),
                                                                                                                         Reply(DialogResult.OK, "Max Palette Size is out of range (1..255)"),
                                                                                                                         Reply(DialogResult.OK, "Max Palette Size is out of range (1..255)"))
                                                                                                          options.AcceptButton.PerformClick()
                                                                                                          Assert.True(options.Visible)
                                                                                                          GetField(Of TextBox)(options, "maxPaletteTextBox").Text = "16"
                                                                                                          GetField(Of CheckBox)(options, "sharedPaletteCheckBox").Checked = True
                                                                                                          ' The refusal left the close cancelled once more, so the valid values are
                                                                                                          ' saved by this OK and the next one closes.
                                                                                                          options.AcceptButton.PerformClick()
                                                                                                          options.AcceptButton.PerformClick()
                                                                                                      End Sub))
                                                    Click(dialog, "perfToolStripMenuItem")
                                                    GetField(Of Button)(dialog, "buttonCancel").PerformClick()
                                                End Sub)
        Dim performance As XmlNode = saved.SelectSingleNode("//PlugIn[@name='Grid Editor']/Performance")
        ' Only the second set of values (16, 200 and the shared palette) reaches the file, and the
        ' refused palette size 300 is not saved.
        Assert.Equal("16", performance.SelectSingleNode("MaxPalette").InnerText)
        Assert.Equal("200", performance.SelectSingleNode("MaxFrame").InnerText)
        Assert.Equal("True", performance.SelectSingleNode("SharedPalette").InnerText)
    End Sub

    <Theory>
    <InlineData("maxPaletteTextBox", "0", "Max Palette Size is out of range (1..255)")>
    <InlineData("maxFrameTextBox", "385", "Max Frame Size is out of range (0..384)")>
    <InlineData("minBrightTextBox", "x", "Min Brightness is out of range (1..255)")>
    <InlineData("maxBrightTextBox", "4", "Max Brightness is out of range (min brightness..255)")>
    <InlineData("qualityTextBox", "129", "Compression Quality is out of range (0..128)")>
    <InlineData("configByteTextBox", "-1", "Config Byte is out of range (0..255)")>
    Public Sub RefusesOutOfRangePerformanceOptions(box As String, value As String, message As String)
        OnUi(Sub()
                 Dim doc As New XmlDocument
                 Dim node As XmlNode = doc.AppendChild(doc.CreateElement("Performance"))
                 ' A bare Performance element is passed in, so anything the window writes would
                 ' show up as child nodes.
                 Using options As New PerformanceOptionsWindow(node, 96)
                     ' minBright is set to 5 so that a max brightness of 4 breaks the rule max >=
                     ' min. Text that is not a number, such as "x", is refused like an
                     ' out-of-range value.
                     GetField(Of TextBox)(options, "minBrightTextBox").Text = "5"
                     GetField(Of TextBox)(options, box).Text = value
                     Dialogs.Expect(Reply(DialogResult.OK, "Please correct the following errors: " & vbNewLine & message))
                     ' okButton_Click is called directly, and a refusal writes nothing into the
                     ' node.
                     CallMethod(options, "okButton_Click", Nothing, EventArgs.Empty)
                 End Using
                 Assert.Empty(node.ChildNodes)
             End Sub)
    End Sub

    <Fact>
    Public Sub ShiftingClampsCellsAtTheEdges()
        RunSetupOnUi(Sub(dialog)
                         ' A first argument of -1 shifts every pixel. x -3 puts pixels 0 to 3 at
                         ' column 0 and pixel 4 at column 1, and y +100 stops at the last row, 3.
                         Dim report As String = CStr(CallMethod(dialog, "ShiftBitmaps", -1, -3, 100))
                         Assert.Equal("32 pixels in all channels Preview bitmap shifted by x -3, y +100", report)
                         Assert.Equal("0,3 | 0,3 | 0,3 | 0,3 | 1,3", Cells(dialog, 5))
                         ' Shifting by +100 and -100 pins x to the last column, 7, and y to row 0.
                         CallMethod(dialog, "ShiftBitmaps", -1, 100, -100)
                         Assert.Equal("7,0 | 7,0", Cells(dialog, 2))
                         GetField(Of Button)(dialog, "buttonCancel").PerformClick()
                     End Sub)
    End Sub

End Class
