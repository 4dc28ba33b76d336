Partial Class GridEditorSetup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        If m_bkgImageBitmap IsNot Nothing Then
            m_bkgImageBitmap.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridEditorSetup))
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.brightnessTrackBar = New System.Windows.Forms.TrackBar()
        Me.labelBrightness = New System.Windows.Forms.Label()
        Me.labelChannel = New System.Windows.Forms.Label()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.buttonOK = New System.Windows.Forms.Button()
        Me.toolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.newToolStripSplitButton = New System.Windows.Forms.ToolStripSplitButton()
        Me.clearImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.clearSelectedChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.clearAllChannelsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.openToolStripSplitButton = New System.Windows.Forms.ToolStripSplitButton()
        Me.fromFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.fromPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.saveToolStripSplitButton = New System.Windows.Forms.ToolStripSplitButton()
        Me.savetoFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.savetoPluginToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.savetoPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.saveBitmapsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.saveChannelsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.saveImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.gridToolStripDropDownButton = New System.Windows.Forms.ToolStripDropDownButton()
        Me.polyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.rectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.starToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.monoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.rgToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.rgbToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.rgbwToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.rgwbToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.respectOrderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.perfToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pixelToolStripDropDownButton = New System.Windows.Forms.ToolStripDropDownButton()
        Me.pixelSizeToolStripLabelledUpDown = New VixenGridEditor.MyCustomControls.ToolStripLabelledUpDown()
        Me.resolutionToolStripTextBox = New System.Windows.Forms.ToolStripTextBox()
        Me.autoResizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.resetSizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cutToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.copyToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.pasteToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.moveToolStripButton = New VixenGridEditor.MyCustomControls.TwoPictureToolStripButton()
        Me.channelsToolStripComboBox = New System.Windows.Forms.ToolStripComboBox()
        Me.reorderToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.helpToolStripDropDownButton = New System.Windows.Forms.ToolStripDropDownButton()
        Me.helpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.aboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.panelPictureBoxContainer = New System.Windows.Forms.Panel()
        Me.pictureBoxSetupGrid = New System.Windows.Forms.PictureBox()
        Me.saveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.openFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.statusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.msgToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.toolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.lrtbToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tblrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BottomPanel.SuspendLayout()
        CType(Me.brightnessTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.toolStrip1.SuspendLayout()
        Me.panelPictureBoxContainer.SuspendLayout()
        CType(Me.pictureBoxSetupGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.statusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BottomPanel
        '
        Me.BottomPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BottomPanel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.BottomPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BottomPanel.Controls.Add(Me.brightnessTrackBar)
        Me.BottomPanel.Controls.Add(Me.labelBrightness)
        Me.BottomPanel.Controls.Add(Me.labelChannel)
        Me.BottomPanel.Controls.Add(Me.buttonCancel)
        Me.BottomPanel.Controls.Add(Me.buttonOK)
        Me.BottomPanel.Location = New System.Drawing.Point(0, 322)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(676, 63)
        Me.BottomPanel.TabIndex = 15
        '
        'brightnessTrackBar
        '
        Me.brightnessTrackBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.brightnessTrackBar.AutoSize = False
        Me.brightnessTrackBar.LargeChange = 1
        Me.brightnessTrackBar.Location = New System.Drawing.Point(236, 22)
        Me.brightnessTrackBar.Maximum = 20
        Me.brightnessTrackBar.Name = "brightnessTrackBar"
        Me.brightnessTrackBar.Size = New System.Drawing.Size(144, 25)
        Me.brightnessTrackBar.TabIndex = 8
        Me.brightnessTrackBar.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.brightnessTrackBar.Value = 10
        Me.brightnessTrackBar.Visible = False
        '
        'labelBrightness
        '
        Me.labelBrightness.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.labelBrightness.BackColor = System.Drawing.Color.Transparent
        Me.labelBrightness.Location = New System.Drawing.Point(155, 46)
        Me.labelBrightness.Name = "labelBrightness"
        Me.labelBrightness.Size = New System.Drawing.Size(144, 12)
        Me.labelBrightness.TabIndex = 7
        Me.labelBrightness.Text = "Image brightness"
        Me.labelBrightness.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.labelBrightness.Visible = False
        '
        'labelChannel
        '
        Me.labelChannel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labelChannel.AutoSize = True
        Me.labelChannel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labelChannel.Location = New System.Drawing.Point(8, 28)
        Me.labelChannel.Name = "labelChannel"
        Me.labelChannel.Size = New System.Drawing.Size(51, 13)
        Me.labelChannel.TabIndex = 6
        Me.labelChannel.Text = "(channel)"
        '
        'buttonCancel
        '
        Me.buttonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.Location = New System.Drawing.Point(587, 26)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(75, 23)
        Me.buttonCancel.TabIndex = 5
        Me.buttonCancel.Text = "Cancel"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'buttonOK
        '
        Me.buttonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonOK.Location = New System.Drawing.Point(506, 26)
        Me.buttonOK.Name = "buttonOK"
        Me.buttonOK.Size = New System.Drawing.Size(75, 23)
        Me.buttonOK.TabIndex = 4
        Me.buttonOK.Text = "OK"
        Me.buttonOK.UseVisualStyleBackColor = True
        '
        'toolStrip1
        '
        Me.toolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newToolStripSplitButton, Me.openToolStripSplitButton, Me.saveToolStripSplitButton, Me.toolStripSeparator1, Me.gridToolStripDropDownButton, Me.pixelToolStripDropDownButton, Me.toolStripSeparator3, Me.cutToolStripButton, Me.copyToolStripButton, Me.pasteToolStripButton, Me.moveToolStripButton, Me.channelsToolStripComboBox, Me.reorderToolStripButton, Me.toolStripSeparator5, Me.helpToolStripDropDownButton})
        Me.toolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.toolStrip1.Name = "toolStrip1"
        Me.toolStrip1.Size = New System.Drawing.Size(676, 25)
        Me.toolStrip1.TabIndex = 16
        Me.toolStrip1.Text = "toolStrip1"
        '
        'newToolStripSplitButton
        '
        Me.newToolStripSplitButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.newToolStripSplitButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.clearImageToolStripMenuItem, Me.toolStripSeparator6, Me.clearSelectedChannelToolStripMenuItem, Me.clearAllChannelsToolStripMenuItem})
        Me.newToolStripSplitButton.Image = CType(resources.GetObject("newToolStripSplitButton.Image"), System.Drawing.Image)
        Me.newToolStripSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newToolStripSplitButton.Name = "newToolStripSplitButton"
        Me.newToolStripSplitButton.Size = New System.Drawing.Size(32, 22)
        Me.newToolStripSplitButton.Text = "&New"
        Me.newToolStripSplitButton.ToolTipText = "New/Clear"
        '
        'clearImageToolStripMenuItem
        '
        Me.clearImageToolStripMenuItem.Image = CType(resources.GetObject("clearImageToolStripMenuItem.Image"), System.Drawing.Image)
        Me.clearImageToolStripMenuItem.Name = "clearImageToolStripMenuItem"
        Me.clearImageToolStripMenuItem.Size = New System.Drawing.Size(201, 22)
        Me.clearImageToolStripMenuItem.Text = "Clear Image"
        '
        'toolStripSeparator6
        '
        Me.toolStripSeparator6.Name = "toolStripSeparator6"
        Me.toolStripSeparator6.Size = New System.Drawing.Size(198, 6)
        '
        'clearSelectedChannelToolStripMenuItem
        '
        Me.clearSelectedChannelToolStripMenuItem.Image = CType(resources.GetObject("clearSelectedChannelToolStripMenuItem.Image"), System.Drawing.Image)
        Me.clearSelectedChannelToolStripMenuItem.Name = "clearSelectedChannelToolStripMenuItem"
        Me.clearSelectedChannelToolStripMenuItem.Size = New System.Drawing.Size(201, 22)
        Me.clearSelectedChannelToolStripMenuItem.Text = "Clear Selected Grid Pixel"
        '
        'clearAllChannelsToolStripMenuItem
        '
        Me.clearAllChannelsToolStripMenuItem.Image = CType(resources.GetObject("clearAllChannelsToolStripMenuItem.Image"), System.Drawing.Image)
        Me.clearAllChannelsToolStripMenuItem.Name = "clearAllChannelsToolStripMenuItem"
        Me.clearAllChannelsToolStripMenuItem.Size = New System.Drawing.Size(201, 22)
        Me.clearAllChannelsToolStripMenuItem.Text = "Clear All Grid Pixels"
        '
        'openToolStripSplitButton
        '
        Me.openToolStripSplitButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.openToolStripSplitButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.fromFileToolStripMenuItem, Me.fromPreviewToolStripMenuItem})
        Me.openToolStripSplitButton.Image = CType(resources.GetObject("openToolStripSplitButton.Image"), System.Drawing.Image)
        Me.openToolStripSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.openToolStripSplitButton.Name = "openToolStripSplitButton"
        Me.openToolStripSplitButton.Size = New System.Drawing.Size(32, 22)
        Me.openToolStripSplitButton.Text = "Load Image"
        '
        'fromFileToolStripMenuItem
        '
        Me.fromFileToolStripMenuItem.Image = CType(resources.GetObject("fromFileToolStripMenuItem.Image"), System.Drawing.Image)
        Me.fromFileToolStripMenuItem.Name = "fromFileToolStripMenuItem"
        Me.fromFileToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.fromFileToolStripMenuItem.Text = "From File ..."
        '
        'fromPreviewToolStripMenuItem
        '
        Me.fromPreviewToolStripMenuItem.Image = CType(resources.GetObject("fromPreviewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.fromPreviewToolStripMenuItem.Name = "fromPreviewToolStripMenuItem"
        Me.fromPreviewToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.fromPreviewToolStripMenuItem.Text = "From Preview"
        '
        'saveToolStripSplitButton
        '
        Me.saveToolStripSplitButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.saveToolStripSplitButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.savetoFileToolStripMenuItem, Me.savetoPluginToolStripMenuItem, Me.savetoPreviewToolStripMenuItem, Me.toolStripSeparator4, Me.saveBitmapsToolStripMenuItem, Me.saveChannelsToolStripMenuItem, Me.saveImageToolStripMenuItem})
        Me.saveToolStripSplitButton.Image = CType(resources.GetObject("saveToolStripSplitButton.Image"), System.Drawing.Image)
        Me.saveToolStripSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.saveToolStripSplitButton.Name = "saveToolStripSplitButton"
        Me.saveToolStripSplitButton.Size = New System.Drawing.Size(32, 22)
        Me.saveToolStripSplitButton.Text = "&Save"
        '
        'savetoFileToolStripMenuItem
        '
        Me.savetoFileToolStripMenuItem.Image = CType(resources.GetObject("savetoFileToolStripMenuItem.Image"), System.Drawing.Image)
        Me.savetoFileToolStripMenuItem.Name = "savetoFileToolStripMenuItem"
        Me.savetoFileToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.savetoFileToolStripMenuItem.Text = "Save to File ..."
        '
        'savetoPluginToolStripMenuItem
        '
        Me.savetoPluginToolStripMenuItem.Image = CType(resources.GetObject("savetoPluginToolStripMenuItem.Image"), System.Drawing.Image)
        Me.savetoPluginToolStripMenuItem.Name = "savetoPluginToolStripMenuItem"
        Me.savetoPluginToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.savetoPluginToolStripMenuItem.Text = "Save to Plug-in"
        '
        'savetoPreviewToolStripMenuItem
        '
        Me.savetoPreviewToolStripMenuItem.Image = CType(resources.GetObject("savetoPreviewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.savetoPreviewToolStripMenuItem.Name = "savetoPreviewToolStripMenuItem"
        Me.savetoPreviewToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.savetoPreviewToolStripMenuItem.Text = "Save to Preview"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(160, 6)
        '
        'saveBitmapsToolStripMenuItem
        '
        Me.saveBitmapsToolStripMenuItem.Checked = True
        Me.saveBitmapsToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.saveBitmapsToolStripMenuItem.Name = "saveBitmapsToolStripMenuItem"
        Me.saveBitmapsToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.saveBitmapsToolStripMenuItem.Text = "Save Bitmaps"
        '
        'saveChannelsToolStripMenuItem
        '
        Me.saveChannelsToolStripMenuItem.Checked = True
        Me.saveChannelsToolStripMenuItem.CheckOnClick = True
        Me.saveChannelsToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.saveChannelsToolStripMenuItem.Name = "saveChannelsToolStripMenuItem"
        Me.saveChannelsToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.saveChannelsToolStripMenuItem.Text = "Save Channels"
        '
        'saveImageToolStripMenuItem
        '
        Me.saveImageToolStripMenuItem.Checked = True
        Me.saveImageToolStripMenuItem.CheckOnClick = True
        Me.saveImageToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.saveImageToolStripMenuItem.Name = "saveImageToolStripMenuItem"
        Me.saveImageToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.saveImageToolStripMenuItem.Text = "Save Image"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'gridToolStripDropDownButton
        '
        Me.gridToolStripDropDownButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.gridToolStripDropDownButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.polyToolStripMenuItem, Me.rectToolStripMenuItem, Me.starToolStripMenuItem, Me.lineToolStripMenuItem, Me.toolStripSeparator7, Me.monoToolStripMenuItem, Me.rgToolStripMenuItem, Me.rgbToolStripMenuItem, Me.rgbwToolStripMenuItem, Me.rgwbToolStripMenuItem, Me.toolStripSeparator8, Me.lrtbToolStripMenuItem, Me.tblrToolStripMenuItem, Me.toolStripSeparator2, Me.respectOrderToolStripMenuItem, Me.perfToolStripMenuItem})
        Me.gridToolStripDropDownButton.Image = CType(resources.GetObject("gridToolStripDropDownButton.Image"), System.Drawing.Image)
        Me.gridToolStripDropDownButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.gridToolStripDropDownButton.Name = "gridToolStripDropDownButton"
        Me.gridToolStripDropDownButton.Size = New System.Drawing.Size(29, 22)
        Me.gridToolStripDropDownButton.Text = "&Grid"
        '
        'polyToolStripMenuItem
        '
        Me.polyToolStripMenuItem.Name = "polyToolStripMenuItem"
        Me.polyToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.polyToolStripMenuItem.Text = "Polygon"
        '
        'rectToolStripMenuItem
        '
        Me.rectToolStripMenuItem.Checked = True
        Me.rectToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.rectToolStripMenuItem.Name = "rectToolStripMenuItem"
        Me.rectToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.rectToolStripMenuItem.Text = "Rectangle"
        '
        'starToolStripMenuItem
        '
        Me.starToolStripMenuItem.Name = "starToolStripMenuItem"
        Me.starToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.starToolStripMenuItem.Text = "Star"
        '
        'toolStripSeparator7
        '
        Me.toolStripSeparator7.Name = "toolStripSeparator7"
        Me.toolStripSeparator7.Size = New System.Drawing.Size(166, 6)
        '
        'monoToolStripMenuItem
        '
        Me.monoToolStripMenuItem.Checked = True
        Me.monoToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.monoToolStripMenuItem.Name = "monoToolStripMenuItem"
        Me.monoToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.monoToolStripMenuItem.Text = "Monochrome"
        '
        'rgToolStripMenuItem
        '
        Me.rgToolStripMenuItem.Name = "rgToolStripMenuItem"
        Me.rgToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.rgToolStripMenuItem.Text = "R/G"
        '
        'rgbToolStripMenuItem
        '
        Me.rgbToolStripMenuItem.Name = "rgbToolStripMenuItem"
        Me.rgbToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.rgbToolStripMenuItem.Text = "RGB"
        '
        'rgbwToolStripMenuItem
        '
        Me.rgbwToolStripMenuItem.Name = "rgbwToolStripMenuItem"
        Me.rgbwToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.rgbwToolStripMenuItem.Text = "RGBW"
        '
        'rgwbToolStripMenuItem
        '
        Me.rgwbToolStripMenuItem.Name = "rgwbToolStripMenuItem"
        Me.rgwbToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.rgwbToolStripMenuItem.Text = "RGWB"
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(166, 6)
        '
        'respectOrderToolStripMenuItem
        '
        Me.respectOrderToolStripMenuItem.CheckOnClick = True
        Me.respectOrderToolStripMenuItem.Name = "respectOrderToolStripMenuItem"
        Me.respectOrderToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.respectOrderToolStripMenuItem.Text = "Playback Reorder"
        '
        'perfToolStripMenuItem
        '
        Me.perfToolStripMenuItem.Name = "perfToolStripMenuItem"
        Me.perfToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.perfToolStripMenuItem.Text = "Performance ..."
        '
        'pixelToolStripDropDownButton
        '
        Me.pixelToolStripDropDownButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.pixelToolStripDropDownButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.pixelSizeToolStripLabelledUpDown, Me.resolutionToolStripTextBox, Me.autoResizeToolStripMenuItem, Me.resetSizeToolStripMenuItem})
        Me.pixelToolStripDropDownButton.Image = CType(resources.GetObject("pixelToolStripDropDownButton.Image"), System.Drawing.Image)
        Me.pixelToolStripDropDownButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.pixelToolStripDropDownButton.Name = "pixelToolStripDropDownButton"
        Me.pixelToolStripDropDownButton.Size = New System.Drawing.Size(29, 22)
        Me.pixelToolStripDropDownButton.Text = "Pi&xels"
        '
        'pixelSizeToolStripLabelledUpDown
        '
        Me.pixelSizeToolStripLabelledUpDown.DecimalPlaces = 0
        Me.pixelSizeToolStripLabelledUpDown.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.pixelSizeToolStripLabelledUpDown.LabelText = "Pixels:"
        Me.pixelSizeToolStripLabelledUpDown.LabelWidth = 0
        Me.pixelSizeToolStripLabelledUpDown.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.pixelSizeToolStripLabelledUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.pixelSizeToolStripLabelledUpDown.Name = "pixelSizeToolStripLabelledUpDown"
        Me.pixelSizeToolStripLabelledUpDown.Size = New System.Drawing.Size(79, 25)
        Me.pixelSizeToolStripLabelledUpDown.Text = "Pixels:"
        Me.pixelSizeToolStripLabelledUpDown.ThousandsSeparator = False
        Me.pixelSizeToolStripLabelledUpDown.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'resolutionToolStripTextBox
        '
        Me.resolutionToolStripTextBox.Name = "resolutionToolStripTextBox"
        Me.resolutionToolStripTextBox.Size = New System.Drawing.Size(75, 21)
        '
        'autoResizeToolStripMenuItem
        '
        Me.autoResizeToolStripMenuItem.Checked = True
        Me.autoResizeToolStripMenuItem.CheckOnClick = True
        Me.autoResizeToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.autoResizeToolStripMenuItem.Name = "autoResizeToolStripMenuItem"
        Me.autoResizeToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.autoResizeToolStripMenuItem.Text = "Auto-resize"
        '
        'resetSizeToolStripMenuItem
        '
        Me.resetSizeToolStripMenuItem.Enabled = False
        Me.resetSizeToolStripMenuItem.Name = "resetSizeToolStripMenuItem"
        Me.resetSizeToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.resetSizeToolStripMenuItem.Text = "Reset size"
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'cutToolStripButton
        '
        Me.cutToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cutToolStripButton.Image = CType(resources.GetObject("cutToolStripButton.Image"), System.Drawing.Image)
        Me.cutToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cutToolStripButton.Name = "cutToolStripButton"
        Me.cutToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.cutToolStripButton.Text = "C&ut"
        '
        'copyToolStripButton
        '
        Me.copyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.copyToolStripButton.Image = CType(resources.GetObject("copyToolStripButton.Image"), System.Drawing.Image)
        Me.copyToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.copyToolStripButton.Name = "copyToolStripButton"
        Me.copyToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.copyToolStripButton.Text = "&Copy"
        '
        'pasteToolStripButton
        '
        Me.pasteToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.pasteToolStripButton.Image = CType(resources.GetObject("pasteToolStripButton.Image"), System.Drawing.Image)
        Me.pasteToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.pasteToolStripButton.Name = "pasteToolStripButton"
        Me.pasteToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.pasteToolStripButton.Text = "&Paste"
        '
        'moveToolStripButton
        '
        Me.moveToolStripButton.CheckedImage = CType(resources.GetObject("moveToolStripButton.CheckedImage"), System.Drawing.Image)
        Me.moveToolStripButton.CheckOnClick = True
        Me.moveToolStripButton.CheckState = System.Windows.Forms.CheckState.Unchecked
        Me.moveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.moveToolStripButton.Image = CType(resources.GetObject("moveToolStripButton.Image"), System.Drawing.Image)
        Me.moveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.moveToolStripButton.Name = "moveToolStripButton"
        Me.moveToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.moveToolStripButton.Text = "Move pixels"
        Me.moveToolStripButton.ToolTipText = "Move pixels"
        Me.moveToolStripButton.UncheckedImage = CType(resources.GetObject("moveToolStripButton.UncheckedImage"), System.Drawing.Image)
        '
        'channelsToolStripComboBox
        '
        Me.channelsToolStripComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.channelsToolStripComboBox.Name = "channelsToolStripComboBox"
        Me.channelsToolStripComboBox.Size = New System.Drawing.Size(240, 25)
        '
        'reorderToolStripButton
        '
        Me.reorderToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.reorderToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.reorderToolStripButton.Name = "reorderToolStripButton"
        Me.reorderToolStripButton.Size = New System.Drawing.Size(59, 22)
        Me.reorderToolStripButton.Text = "Copy cells"
        Me.reorderToolStripButton.Visible = False
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'helpToolStripDropDownButton
        '
        Me.helpToolStripDropDownButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.helpToolStripDropDownButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.helpToolStripMenuItem, Me.aboutToolStripMenuItem})
        Me.helpToolStripDropDownButton.Image = CType(resources.GetObject("helpToolStripDropDownButton.Image"), System.Drawing.Image)
        Me.helpToolStripDropDownButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.helpToolStripDropDownButton.Name = "helpToolStripDropDownButton"
        Me.helpToolStripDropDownButton.Size = New System.Drawing.Size(29, 22)
        Me.helpToolStripDropDownButton.Text = "&Help"
        '
        'helpToolStripMenuItem
        '
        Me.helpToolStripMenuItem.Name = "helpToolStripMenuItem"
        Me.helpToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.helpToolStripMenuItem.Text = "Contents ..."
        '
        'aboutToolStripMenuItem
        '
        Me.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem"
        Me.aboutToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.aboutToolStripMenuItem.Text = "About ..."
        '
        'panelPictureBoxContainer
        '
        Me.panelPictureBoxContainer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelPictureBoxContainer.AutoScroll = True
        Me.panelPictureBoxContainer.Controls.Add(Me.pictureBoxSetupGrid)
        Me.panelPictureBoxContainer.Location = New System.Drawing.Point(0, 25)
        Me.panelPictureBoxContainer.Name = "panelPictureBoxContainer"
        Me.panelPictureBoxContainer.Size = New System.Drawing.Size(676, 319)
        Me.panelPictureBoxContainer.TabIndex = 17
        '
        'pictureBoxSetupGrid
        '
        Me.pictureBoxSetupGrid.BackColor = System.Drawing.Color.Transparent
        Me.pictureBoxSetupGrid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pictureBoxSetupGrid.Location = New System.Drawing.Point(21, 23)
        Me.pictureBoxSetupGrid.Name = "pictureBoxSetupGrid"
        Me.pictureBoxSetupGrid.Size = New System.Drawing.Size(234, 151)
        Me.pictureBoxSetupGrid.TabIndex = 13
        Me.pictureBoxSetupGrid.TabStop = False
        '
        'saveFileDialog
        '
        Me.saveFileDialog.AddExtension = False
        '
        'statusStrip1
        '
        Me.statusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msgToolStripStatusLabel})
        Me.statusStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.statusStrip1.Location = New System.Drawing.Point(0, 385)
        Me.statusStrip1.Name = "statusStrip1"
        Me.statusStrip1.Size = New System.Drawing.Size(676, 22)
        Me.statusStrip1.TabIndex = 18
        Me.statusStrip1.Text = "statusStrip1"
        '
        'msgToolStripStatusLabel
        '
        Me.msgToolStripStatusLabel.Name = "msgToolStripStatusLabel"
        Me.msgToolStripStatusLabel.Size = New System.Drawing.Size(109, 17)
        Me.msgToolStripStatusLabel.Text = "toolStripStatusLabel1"
        '
        'toolStripSeparator8
        '
        Me.toolStripSeparator8.Name = "toolStripSeparator8"
        Me.toolStripSeparator8.Size = New System.Drawing.Size(166, 6)
        '
        'lrtbToolStripMenuItem
        '
        Me.lrtbToolStripMenuItem.Checked = True
        Me.lrtbToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.lrtbToolStripMenuItem.Name = "lrtbToolStripMenuItem"
        Me.lrtbToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.lrtbToolStripMenuItem.Text = "L-R, T-B"
        '
        'tblrToolStripMenuItem
        '
        Me.tblrToolStripMenuItem.Name = "tblrToolStripMenuItem"
        Me.tblrToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.tblrToolStripMenuItem.Text = "T-B, L-R"
        '
        'lineToolStripMenuItem
        '
        Me.lineToolStripMenuItem.Name = "lineToolStripMenuItem"
        Me.lineToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.lineToolStripMenuItem.Text = "Straight Line"
        '
        'GridEditorSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(676, 407)
        Me.Controls.Add(Me.statusStrip1)
        Me.Controls.Add(Me.panelPictureBoxContainer)
        Me.Controls.Add(Me.toolStrip1)
        Me.Controls.Add(Me.BottomPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(20, 73)
        Me.Name = "GridEditorSetup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Grid Editor - Setup"
        Me.BottomPanel.ResumeLayout(False)
        Me.BottomPanel.PerformLayout()
        CType(Me.brightnessTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.toolStrip1.ResumeLayout(False)
        Me.toolStrip1.PerformLayout()
        Me.panelPictureBoxContainer.ResumeLayout(False)
        CType(Me.pictureBoxSetupGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.statusStrip1.ResumeLayout(False)
        Me.statusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents tblrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents lrtbToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private toolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents lineToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private msgToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Private statusStrip1 As System.Windows.Forms.StatusStrip
    Private respectOrderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents savetoFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents aboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents helpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private helpToolStripDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Private WithEvents fromFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents starToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents savetoPluginToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private saveChannelsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private saveBitmapsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents fromPreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents openToolStripSplitButton As System.Windows.Forms.ToolStripSplitButton
    Private WithEvents perfToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Private toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Private toolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents resetSizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents savetoPreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private saveImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents saveToolStripSplitButton As System.Windows.Forms.ToolStripSplitButton
    Private gridToolStripDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Private pixelToolStripDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Private WithEvents polyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents rectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private openFileDialog As System.Windows.Forms.OpenFileDialog
    Private saveFileDialog As System.Windows.Forms.SaveFileDialog
    Private WithEvents reorderToolStripButton As System.Windows.Forms.ToolStripButton
    Private WithEvents channelsToolStripComboBox As System.Windows.Forms.ToolStripComboBox
    Private WithEvents pasteToolStripButton As System.Windows.Forms.ToolStripButton
    Private WithEvents copyToolStripButton As System.Windows.Forms.ToolStripButton
    Private WithEvents cutToolStripButton As System.Windows.Forms.ToolStripButton
    Private WithEvents moveToolStripButton As MyCustomControls.TwoPictureToolStripButton
    Private toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents rgbwToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents rgwbToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents rgbToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents rgToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents monoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private toolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents autoResizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents resolutionToolStripTextBox As System.Windows.Forms.ToolStripTextBox
    Private WithEvents pixelSizeToolStripLabelledUpDown As MyCustomControls.ToolStripLabelledUpDown
    Private toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents clearImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents clearSelectedChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents clearAllChannelsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents newToolStripSplitButton As System.Windows.Forms.ToolStripSplitButton
    Private WithEvents pictureBoxSetupGrid As System.Windows.Forms.PictureBox
    Private panelPictureBoxContainer As System.Windows.Forms.Panel
    Private toolStrip1 As System.Windows.Forms.ToolStrip
    Private WithEvents buttonOK As System.Windows.Forms.Button
    Private buttonCancel As System.Windows.Forms.Button
    Private labelChannel As System.Windows.Forms.Label
    Private labelBrightness As System.Windows.Forms.Label
    Private WithEvents brightnessTrackBar As System.Windows.Forms.TrackBar
    Private BottomPanel As System.Windows.Forms.Panel
End Class
