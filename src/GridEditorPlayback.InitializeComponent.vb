Option Strict On
Option Explicit On
Option Infer Off

Imports Vixen
Imports VixenGridEditor.MyCustomControls

Partial Public Class GridEditorPlayback
    Inherits Vixen.OutputPlugInUIBase

#Region "Component Design"
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridEditorPlayback))
        Me.toolStripContainer1 = New System.Windows.Forms.ToolStripContainer
        Me.playbackToolStrip = New System.Windows.Forms.ToolStrip
        Me.firstFrameToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.recentFrameToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.prevFrameToolStripButton = New VixenGridEditor.MyCustomControls.AutoRepeatToolStripButton
        Me.currentFrameToolStripTextBox = New VixenGridEditor.MyCustomControls.AutoSelectToolStripTextBox
        Me.notesToolStripButton = New VixenGridEditor.MyCustomControls.TwoPictureToolStripButton
        Me.nextFrameToolStripButton = New VixenGridEditor.MyCustomControls.AutoRepeatToolStripButton
        Me.lastFrameToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.playPauseToolStripButton = New VixenGridEditor.MyCustomControls.TwoPictureToolStripButton
        Me.timelineToolStripTrackBar = New VixenGridEditor.MyCustomControls.ToolStripTrackBar
        Me.statusToolStrip = New System.Windows.Forms.ToolStrip
        Me.statusToolStripLabel = New System.Windows.Forms.ToolStripLabel
        Me.notesTextBox = New VixenGridEditor.MyCustomControls.AutoSelectTextBox
        Me.pictureBoxScrollerPanel = New System.Windows.Forms.Panel
        Me.pictureBoxShowGrid = New System.Windows.Forms.PictureBox
        Me.editToolStrip = New System.Windows.Forms.ToolStrip
        Me.newToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.cutToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.copyToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.pasteToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.colorcopyToolStripButton = New VixenGridEditor.MyCustomControls.TwoPictureToolStripButton
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.helpToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.drawToolStrip = New System.Windows.Forms.ToolStrip
        Me.currentColorToolStripLabel = New System.Windows.Forms.ToolStripButton
        Me.colorToolStripSplitButton = New System.Windows.Forms.ToolStripSplitButton
        Me.color00ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color01ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color02ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color03ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color04ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color05ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color06ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color07ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color08ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color09ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color10ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color11ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color12ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color13ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color14ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.color15ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.customColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.shapeToolStripSplitButton = New System.Windows.Forms.ToolStripSplitButton
        Me.rectPaintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ovalPaintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.freePaintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.selectionPaintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.fxToolStripSplitButton = New System.Windows.Forms.ToolStripSplitButton
        Me.fadeFXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.scrollFXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.zoomFXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.rotateFXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.otherFXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.durationFXToolStripLabelledUpDown = New VixenGridEditor.MyCustomControls.ToolStripLabelledUpDown
        Me.gradientFXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.gradientToolStripSplitButton = New System.Windows.Forms.ToolStripSplitButton
        Me.GradStartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GradFinishToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.seqTimer = New System.Windows.Forms.Timer(Me.components)
        Me.GradOnOffToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.toolStripContainer1.BottomToolStripPanel.SuspendLayout()
        Me.toolStripContainer1.ContentPanel.SuspendLayout()
        Me.toolStripContainer1.TopToolStripPanel.SuspendLayout()
        Me.toolStripContainer1.SuspendLayout()
        Me.playbackToolStrip.SuspendLayout()
        Me.statusToolStrip.SuspendLayout()
        Me.pictureBoxScrollerPanel.SuspendLayout()
        CType(Me.pictureBoxShowGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.editToolStrip.SuspendLayout()
        Me.drawToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolStripContainer1
        '
        Me.toolStripContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'toolStripContainer1.BottomToolStripPanel
        '
        Me.toolStripContainer1.BottomToolStripPanel.Controls.Add(Me.statusToolStrip)
        Me.toolStripContainer1.BottomToolStripPanel.Controls.Add(Me.playbackToolStrip)
        '
        'toolStripContainer1.ContentPanel
        '
        Me.toolStripContainer1.ContentPanel.Controls.Add(Me.notesTextBox)
        Me.toolStripContainer1.ContentPanel.Controls.Add(Me.pictureBoxScrollerPanel)
        Me.toolStripContainer1.ContentPanel.Size = New System.Drawing.Size(578, 213)
        Me.toolStripContainer1.Location = New System.Drawing.Point(0, 0)
        Me.toolStripContainer1.Name = "toolStripContainer1"
        Me.toolStripContainer1.Size = New System.Drawing.Size(578, 286)
        Me.toolStripContainer1.TabIndex = 0
        Me.toolStripContainer1.Text = "toolStripContainer1"
        '
        'toolStripContainer1.TopToolStripPanel
        '
        Me.toolStripContainer1.TopToolStripPanel.Controls.Add(Me.drawToolStrip)
        Me.toolStripContainer1.TopToolStripPanel.Controls.Add(Me.editToolStrip)
        '
        'playbackToolStrip
        '
        Me.playbackToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.playbackToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.firstFrameToolStripButton, Me.recentFrameToolStripButton, Me.prevFrameToolStripButton, Me.currentFrameToolStripTextBox, Me.notesToolStripButton, Me.nextFrameToolStripButton, Me.lastFrameToolStripButton, Me.toolStripSeparator1, Me.playPauseToolStripButton, Me.timelineToolStripTrackBar})
        Me.playbackToolStrip.Location = New System.Drawing.Point(6, 0)
        Me.playbackToolStrip.Name = "playbackToolStrip"
        Me.playbackToolStrip.Size = New System.Drawing.Size(365, 25)
        Me.playbackToolStrip.TabIndex = 1
        '
        'firstFrameToolStripButton
        '
        Me.firstFrameToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.firstFrameToolStripButton.Enabled = False
        Me.firstFrameToolStripButton.Image = CType(resources.GetObject("firstFrameToolStripButton.Image"), System.Drawing.Image)
        Me.firstFrameToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.firstFrameToolStripButton.Name = "firstFrameToolStripButton"
        Me.firstFrameToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.firstFrameToolStripButton.Text = "First Frame"
        '
        'recentFrameToolStripButton
        '
        Me.recentFrameToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.recentFrameToolStripButton.Enabled = False
        Me.recentFrameToolStripButton.Image = CType(resources.GetObject("recentFrameToolStripButton.Image"), System.Drawing.Image)
        Me.recentFrameToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.recentFrameToolStripButton.Name = "recentFrameToolStripButton"
        Me.recentFrameToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.recentFrameToolStripButton.Text = "Most Recent Frame"
        '
        'prevFrameToolStripButton
        '
        Me.prevFrameToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.prevFrameToolStripButton.Enabled = False
        Me.prevFrameToolStripButton.Image = CType(resources.GetObject("prevFrameToolStripButton.Image"), System.Drawing.Image)
        Me.prevFrameToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.prevFrameToolStripButton.Interval = 250
        Me.prevFrameToolStripButton.Name = "prevFrameToolStripButton"
        Me.prevFrameToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.prevFrameToolStripButton.Text = "Previous Frame (hold to repeat)"
        '
        'currentFrameToolStripTextBox
        '
        Me.currentFrameToolStripTextBox.Name = "currentFrameToolStripTextBox"
        Me.currentFrameToolStripTextBox.Size = New System.Drawing.Size(84, 22)
        Me.currentFrameToolStripTextBox.Text = "?:??.??? (????)"
        Me.currentFrameToolStripTextBox.TextSilentlyChange = "?:??.??? (????)"
        '
        'notesToolStripButton
        '
        Me.notesToolStripButton.Checked = True
        Me.notesToolStripButton.CheckedImage = CType(resources.GetObject("notesToolStripButton.CheckedImage"), System.Drawing.Image)
        Me.notesToolStripButton.CheckOnClick = True
        Me.notesToolStripButton.CheckState = System.Windows.Forms.CheckState.Checked
        Me.notesToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.notesToolStripButton.Enabled = False
        Me.notesToolStripButton.Image = CType(resources.GetObject("notesToolStripButton.Image"), System.Drawing.Image)
        Me.notesToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.notesToolStripButton.Name = "notesToolStripButton"
        Me.notesToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.notesToolStripButton.Text = "toolStripButton1"
        Me.notesToolStripButton.ToolTipText = "Notes on/off"
        Me.notesToolStripButton.UncheckedImage = CType(resources.GetObject("notesToolStripButton.UncheckedImage"), System.Drawing.Image)
        '
        'nextFrameToolStripButton
        '
        Me.nextFrameToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.nextFrameToolStripButton.Enabled = False
        Me.nextFrameToolStripButton.Image = CType(resources.GetObject("nextFrameToolStripButton.Image"), System.Drawing.Image)
        Me.nextFrameToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.nextFrameToolStripButton.Interval = 250
        Me.nextFrameToolStripButton.Name = "nextFrameToolStripButton"
        Me.nextFrameToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.nextFrameToolStripButton.Text = "Next Frame (hold to repeat)"
        '
        'lastFrameToolStripButton
        '
        Me.lastFrameToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.lastFrameToolStripButton.Enabled = False
        Me.lastFrameToolStripButton.Image = CType(resources.GetObject("lastFrameToolStripButton.Image"), System.Drawing.Image)
        Me.lastFrameToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.lastFrameToolStripButton.Name = "lastFrameToolStripButton"
        Me.lastFrameToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.lastFrameToolStripButton.Text = "Last Frame"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 22)
        '
        'playPauseToolStripButton
        '
        Me.playPauseToolStripButton.Checked = True
        Me.playPauseToolStripButton.CheckedImage = CType(resources.GetObject("playPauseToolStripButton.CheckedImage"), System.Drawing.Image)
        Me.playPauseToolStripButton.CheckOnClick = True
        Me.playPauseToolStripButton.CheckState = System.Windows.Forms.CheckState.Checked
        Me.playPauseToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.playPauseToolStripButton.Image = CType(resources.GetObject("playPauseToolStripButton.Image"), System.Drawing.Image)
        Me.playPauseToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.playPauseToolStripButton.Name = "playPauseToolStripButton"
        Me.playPauseToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.playPauseToolStripButton.Text = "Play/Pause"
        Me.playPauseToolStripButton.UncheckedImage = CType(resources.GetObject("playPauseToolStripButton.UncheckedImage"), System.Drawing.Image)
        '
        'timelineToolStripTrackBar
        '
        Me.timelineToolStripTrackBar.AutoSize = False
        Me.timelineToolStripTrackBar.BackColor = System.Drawing.Color.White
        Me.timelineToolStripTrackBar.LargeChange = 5
        Me.timelineToolStripTrackBar.Maximum = 10
        Me.timelineToolStripTrackBar.Minimum = 0
        Me.timelineToolStripTrackBar.Name = "timelineToolStripTrackBar"
        Me.timelineToolStripTrackBar.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.timelineToolStripTrackBar.Size = New System.Drawing.Size(100, 22)
        Me.timelineToolStripTrackBar.SmallChange = 1
        Me.timelineToolStripTrackBar.Text = "toolStripTrackBar"
        Me.timelineToolStripTrackBar.TickFrequency = 1
        Me.timelineToolStripTrackBar.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.timelineToolStripTrackBar.Value = 0
        '
        'statusToolStrip
        '
        Me.statusToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.statusToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusToolStripLabel})
        Me.statusToolStrip.Location = New System.Drawing.Point(371, 0)
        Me.statusToolStrip.Name = "statusToolStrip"
        Me.statusToolStrip.Size = New System.Drawing.Size(57, 25)
        Me.statusToolStrip.TabIndex = 2
        '
        'statusToolStripLabel
        '
        Me.statusToolStripLabel.Name = "statusToolStripLabel"
        Me.statusToolStripLabel.Size = New System.Drawing.Size(45, 22)
        Me.statusToolStripLabel.Text = "(status)"
        '
        'notesTextBox
        '
        Me.notesTextBox.AcceptsTab = True
        Me.notesTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.notesTextBox.Location = New System.Drawing.Point(0, 189)
        Me.notesTextBox.Multiline = True
        Me.notesTextBox.Name = "notesTextBox"
        Me.notesTextBox.Size = New System.Drawing.Size(576, 24)
        Me.notesTextBox.TabIndex = 17
        Me.notesTextBox.TextSilentlyChange = ""
        '
        'pictureBoxScrollerPanel
        '
        Me.pictureBoxScrollerPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pictureBoxScrollerPanel.AutoScroll = True
        Me.pictureBoxScrollerPanel.BackColor = System.Drawing.Color.Transparent
        Me.pictureBoxScrollerPanel.Controls.Add(Me.pictureBoxShowGrid)
        Me.pictureBoxScrollerPanel.Location = New System.Drawing.Point(0, 0)
        Me.pictureBoxScrollerPanel.Name = "pictureBoxScrollerPanel"
        Me.pictureBoxScrollerPanel.Size = New System.Drawing.Size(576, 209)
        Me.pictureBoxScrollerPanel.TabIndex = 15
        '
        'pictureBoxShowGrid
        '
        Me.pictureBoxShowGrid.BackColor = System.Drawing.Color.Transparent
        Me.pictureBoxShowGrid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pictureBoxShowGrid.Location = New System.Drawing.Point(0, 0)
        Me.pictureBoxShowGrid.Name = "pictureBoxShowGrid"
        Me.pictureBoxShowGrid.Size = New System.Drawing.Size(574, 230)
        Me.pictureBoxShowGrid.TabIndex = 15
        Me.pictureBoxShowGrid.TabStop = False
        '
        'editToolStrip
        '
        Me.editToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.editToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newToolStripButton, Me.toolStripSeparator5, Me.cutToolStripButton, Me.copyToolStripButton, Me.pasteToolStripButton, Me.toolStripSeparator2, Me.helpToolStripButton})
        Me.editToolStrip.Location = New System.Drawing.Point(3, 0)
        Me.editToolStrip.Name = "editToolStrip"
        Me.editToolStrip.Size = New System.Drawing.Size(139, 25)
        Me.editToolStrip.TabIndex = 1
        Me.editToolStrip.Text = "toolStrip1"
        '
        'newToolStripButton
        '
        Me.newToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.newToolStripButton.Image = CType(resources.GetObject("newToolStripButton.Image"), System.Drawing.Image)
        Me.newToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.newToolStripButton.Name = "newToolStripButton"
        Me.newToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.newToolStripButton.Text = "&New"
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(6, 25)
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
        'colorcopyToolStripButton
        '
        Me.colorcopyToolStripButton.CheckedImage = CType(resources.GetObject("colorcopyToolStripButton.CheckedImage"), System.Drawing.Image)
        Me.colorcopyToolStripButton.CheckOnClick = True
        Me.colorcopyToolStripButton.CheckState = System.Windows.Forms.CheckState.Unchecked
        Me.colorcopyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.colorcopyToolStripButton.Image = CType(resources.GetObject("colorcopyToolStripButton.Image"), System.Drawing.Image)
        Me.colorcopyToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.colorcopyToolStripButton.Name = "colorcopyToolStripButton"
        Me.colorcopyToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.colorcopyToolStripButton.Text = "Color Copy"
        Me.colorcopyToolStripButton.ToolTipText = "Color copy on/off"
        Me.colorcopyToolStripButton.UncheckedImage = CType(resources.GetObject("colorcopyToolStripButton.UncheckedImage"), System.Drawing.Image)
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
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'helpToolStripButton
        '
        Me.helpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.helpToolStripButton.Image = CType(resources.GetObject("helpToolStripButton.Image"), System.Drawing.Image)
        Me.helpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.helpToolStripButton.Name = "helpToolStripButton"
        Me.helpToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.helpToolStripButton.Text = "He&lp"
        '
        'drawToolStrip
        '
        Me.drawToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.drawToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.currentColorToolStripLabel, Me.colorToolStripSplitButton, Me.colorcopyToolStripButton, Me.shapeToolStripSplitButton, Me.fxToolStripSplitButton, Me.gradientToolStripSplitButton})
        Me.drawToolStrip.Location = New System.Drawing.Point(142, 0)
        Me.drawToolStrip.Name = "drawToolStrip"
        Me.drawToolStrip.Size = New System.Drawing.Size(194, 25)
        Me.drawToolStrip.TabIndex = 0
        '
        'currentColorToolStripLabel
        '
        Me.currentColorToolStripLabel.Name = "currentColorToolStripLabel"
        Me.currentColorToolStripLabel.Size = New System.Drawing.Size(23, 22)
        Me.currentColorToolStripLabel.Text = " "
        '
        'colorToolStripSplitButton
        '
        Me.colorToolStripSplitButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.colorToolStripSplitButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.color00ToolStripMenuItem, Me.color01ToolStripMenuItem, Me.color02ToolStripMenuItem, Me.color03ToolStripMenuItem, Me.color04ToolStripMenuItem, Me.color05ToolStripMenuItem, Me.color06ToolStripMenuItem, Me.color07ToolStripMenuItem, Me.color08ToolStripMenuItem, Me.color09ToolStripMenuItem, Me.color10ToolStripMenuItem, Me.color11ToolStripMenuItem, Me.color12ToolStripMenuItem, Me.color13ToolStripMenuItem, Me.color14ToolStripMenuItem, Me.color15ToolStripMenuItem, Me.toolStripSeparator3, Me.customColorToolStripMenuItem})
        Me.colorToolStripSplitButton.Image = CType(resources.GetObject("colorToolStripSplitButton.Image"), System.Drawing.Image)
        Me.colorToolStripSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.colorToolStripSplitButton.Name = "colorToolStripSplitButton"
        Me.colorToolStripSplitButton.Size = New System.Drawing.Size(32, 22)
        Me.colorToolStripSplitButton.Text = "toolToolStripSplitButton1"
        '
        'color00ToolStripMenuItem
        '
        Me.color00ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.color00ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color00ToolStripMenuItem.Name = "color00ToolStripMenuItem"
        Me.color00ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color00ToolStripMenuItem.Text = "Black 0,0,0"
        '
        'color01ToolStripMenuItem
        '
        Me.color01ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.color01ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color01ToolStripMenuItem.Name = "color01ToolStripMenuItem"
        Me.color01ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color01ToolStripMenuItem.Text = "White 255,255,255"
        '
        'color02ToolStripMenuItem
        '
        Me.color02ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.color02ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color02ToolStripMenuItem.Name = "color02ToolStripMenuItem"
        Me.color02ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color02ToolStripMenuItem.Text = "Dark gray 128,128,128"
        '
        'color03ToolStripMenuItem
        '
        Me.color03ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.color03ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color03ToolStripMenuItem.Name = "color03ToolStripMenuItem"
        Me.color03ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color03ToolStripMenuItem.Text = "Light gray 192,192,192"
        '
        'color04ToolStripMenuItem
        '
        Me.color04ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.color04ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color04ToolStripMenuItem.Name = "color04ToolStripMenuItem"
        Me.color04ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color04ToolStripMenuItem.Text = "Dark red 128,0,0"
        '
        'color05ToolStripMenuItem
        '
        Me.color05ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.color05ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color05ToolStripMenuItem.Name = "color05ToolStripMenuItem"
        Me.color05ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color05ToolStripMenuItem.Text = "Bright red 255,0,0"
        '
        'color06ToolStripMenuItem
        '
        Me.color06ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.color06ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color06ToolStripMenuItem.Name = "color06ToolStripMenuItem"
        Me.color06ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color06ToolStripMenuItem.Text = "Dark yellow 128,128,0"
        '
        'color07ToolStripMenuItem
        '
        Me.color07ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.color07ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color07ToolStripMenuItem.Name = "color07ToolStripMenuItem"
        Me.color07ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color07ToolStripMenuItem.Text = "Bright yellow 255,255,0"
        '
        'color08ToolStripMenuItem
        '
        Me.color08ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.color08ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color08ToolStripMenuItem.Name = "color08ToolStripMenuItem"
        Me.color08ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color08ToolStripMenuItem.Text = "Dark green 0,128,0"
        '
        'color09ToolStripMenuItem
        '
        Me.color09ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.color09ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color09ToolStripMenuItem.Name = "color09ToolStripMenuItem"
        Me.color09ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color09ToolStripMenuItem.Text = "Bright green 0,255,0"
        '
        'color10ToolStripMenuItem
        '
        Me.color10ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.color10ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color10ToolStripMenuItem.Name = "color10ToolStripMenuItem"
        Me.color10ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color10ToolStripMenuItem.Text = "Dark fuscia 128,0,128"
        '
        'color11ToolStripMenuItem
        '
        Me.color11ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.color11ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color11ToolStripMenuItem.Name = "color11ToolStripMenuItem"
        Me.color11ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color11ToolStripMenuItem.Text = "Bright fuscia 255,0,255"
        '
        'color12ToolStripMenuItem
        '
        Me.color12ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.color12ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color12ToolStripMenuItem.Name = "color12ToolStripMenuItem"
        Me.color12ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color12ToolStripMenuItem.Text = "Dark cyan 0,128,128"
        '
        'color13ToolStripMenuItem
        '
        Me.color13ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.color13ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color13ToolStripMenuItem.Name = "color13ToolStripMenuItem"
        Me.color13ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color13ToolStripMenuItem.Text = "Bright cyan 0,255,255"
        '
        'color14ToolStripMenuItem
        '
        Me.color14ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.color14ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color14ToolStripMenuItem.Name = "color14ToolStripMenuItem"
        Me.color14ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color14ToolStripMenuItem.Text = "Dark blue 0,0,128"
        '
        'color15ToolStripMenuItem
        '
        Me.color15ToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.color15ToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.color15ToolStripMenuItem.Name = "color15ToolStripMenuItem"
        Me.color15ToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.color15ToolStripMenuItem.Text = "Bright blue 0,0,255"
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(196, 6)
        '
        'customColorToolStripMenuItem
        '
        Me.customColorToolStripMenuItem.Name = "customColorToolStripMenuItem"
        Me.customColorToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.customColorToolStripMenuItem.Text = "Choose Color ..."
        '
        'shapeToolStripSplitButton
        '
        Me.shapeToolStripSplitButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.shapeToolStripSplitButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.rectPaintToolStripMenuItem, Me.ovalPaintToolStripMenuItem, Me.freePaintToolStripMenuItem, Me.selectionPaintToolStripMenuItem})
        Me.shapeToolStripSplitButton.Image = CType(resources.GetObject("shapeToolStripSplitButton.Image"), System.Drawing.Image)
        Me.shapeToolStripSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.shapeToolStripSplitButton.Name = "shapeToolStripSplitButton"
        Me.shapeToolStripSplitButton.Size = New System.Drawing.Size(32, 22)
        Me.shapeToolStripSplitButton.Text = "toolStripSplitButton3"
        Me.shapeToolStripSplitButton.Visible = False
        '
        'rectPaintToolStripMenuItem
        '
        Me.rectPaintToolStripMenuItem.Name = "rectPaintToolStripMenuItem"
        Me.rectPaintToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.rectPaintToolStripMenuItem.Text = "Rectangle"
        '
        'ovalPaintToolStripMenuItem
        '
        Me.ovalPaintToolStripMenuItem.Name = "ovalPaintToolStripMenuItem"
        Me.ovalPaintToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.ovalPaintToolStripMenuItem.Text = "Oval"
        '
        'freePaintToolStripMenuItem
        '
        Me.freePaintToolStripMenuItem.Name = "freePaintToolStripMenuItem"
        Me.freePaintToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.freePaintToolStripMenuItem.Text = "Freehand"
        '
        'selectionPaintToolStripMenuItem
        '
        Me.selectionPaintToolStripMenuItem.Name = "selectionPaintToolStripMenuItem"
        Me.selectionPaintToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.selectionPaintToolStripMenuItem.Text = "Select"
        '
        'fxToolStripSplitButton
        '
        Me.fxToolStripSplitButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.fxToolStripSplitButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.fadeFXToolStripMenuItem, Me.scrollFXToolStripMenuItem, Me.zoomFXToolStripMenuItem, Me.rotateFXToolStripMenuItem, Me.otherFXToolStripMenuItem, Me.toolStripSeparator4, Me.durationFXToolStripLabelledUpDown, Me.gradientFXToolStripMenuItem})
        Me.fxToolStripSplitButton.Image = CType(resources.GetObject("fxToolStripSplitButton.Image"), System.Drawing.Image)
        Me.fxToolStripSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.fxToolStripSplitButton.Name = "fxToolStripSplitButton"
        Me.fxToolStripSplitButton.Size = New System.Drawing.Size(32, 22)
        Me.fxToolStripSplitButton.Text = "toolStripSplitButton2"
        Me.fxToolStripSplitButton.Visible = False
        '
        'fadeFXToolStripMenuItem
        '
        Me.fadeFXToolStripMenuItem.CheckOnClick = True
        Me.fadeFXToolStripMenuItem.Name = "fadeFXToolStripMenuItem"
        Me.fadeFXToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.fadeFXToolStripMenuItem.Text = "Fade"
        '
        'scrollFXToolStripMenuItem
        '
        Me.scrollFXToolStripMenuItem.CheckOnClick = True
        Me.scrollFXToolStripMenuItem.Name = "scrollFXToolStripMenuItem"
        Me.scrollFXToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.scrollFXToolStripMenuItem.Text = "Scroll"
        '
        'zoomFXToolStripMenuItem
        '
        Me.zoomFXToolStripMenuItem.CheckOnClick = True
        Me.zoomFXToolStripMenuItem.Name = "zoomFXToolStripMenuItem"
        Me.zoomFXToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.zoomFXToolStripMenuItem.Text = "Zoom"
        '
        'rotateFXToolStripMenuItem
        '
        Me.rotateFXToolStripMenuItem.CheckOnClick = True
        Me.rotateFXToolStripMenuItem.Name = "rotateFXToolStripMenuItem"
        Me.rotateFXToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.rotateFXToolStripMenuItem.Text = "Rotate"
        '
        'otherFXToolStripMenuItem
        '
        Me.otherFXToolStripMenuItem.Name = "otherFXToolStripMenuItem"
        Me.otherFXToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.otherFXToolStripMenuItem.Text = "etc"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(136, 6)
        '
        'durationFXToolStripLabelledUpDown
        '
        Me.durationFXToolStripLabelledUpDown.DecimalPlaces = 0
        Me.durationFXToolStripLabelledUpDown.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.durationFXToolStripLabelledUpDown.LabelText = "label"
        Me.durationFXToolStripLabelledUpDown.LabelWidth = 62
        Me.durationFXToolStripLabelledUpDown.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.durationFXToolStripLabelledUpDown.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.durationFXToolStripLabelledUpDown.Name = "durationFXToolStripLabelledUpDown"
        Me.durationFXToolStripLabelledUpDown.Size = New System.Drawing.Size(79, 153)
        Me.durationFXToolStripLabelledUpDown.Text = "toolStripLabelledUpDown1"
        Me.durationFXToolStripLabelledUpDown.ThousandsSeparator = False
        Me.durationFXToolStripLabelledUpDown.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'gradientFXToolStripMenuItem
        '
        Me.gradientFXToolStripMenuItem.CheckOnClick = True
        Me.gradientFXToolStripMenuItem.Image = CType(resources.GetObject("gradientFXToolStripMenuItem.Image"), System.Drawing.Image)
        Me.gradientFXToolStripMenuItem.Name = "gradientFXToolStripMenuItem"
        Me.gradientFXToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.gradientFXToolStripMenuItem.Text = "Color"
        '
        'gradientToolStripSplitButton
        '
        Me.gradientToolStripSplitButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.gradientToolStripSplitButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GradOnOffToolStripMenuItem, Me.toolStripSeparator6, Me.GradStartToolStripMenuItem, Me.GradFinishToolStripMenuItem})
        Me.gradientToolStripSplitButton.Image = CType(resources.GetObject("gradientToolStripSplitButton.Image"), System.Drawing.Image)
        Me.gradientToolStripSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.gradientToolStripSplitButton.Name = "gradientToolStripSplitButton"
        Me.gradientToolStripSplitButton.Size = New System.Drawing.Size(32, 22)
        Me.gradientToolStripSplitButton.Text = "Gradient"
        '
        'GradStartToolStripMenuItem
        '
        Me.GradStartToolStripMenuItem.Name = "GradStartToolStripMenuItem"
        Me.GradStartToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.GradStartToolStripMenuItem.Text = "Start:"
        '
        'GradFinishToolStripMenuItem
        '
        Me.GradFinishToolStripMenuItem.Name = "GradFinishToolStripMenuItem"
        Me.GradFinishToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.GradFinishToolStripMenuItem.Text = "Finish:"
        '
        'GradOnOffToolStripMenuItem
        '
        Me.GradOnOffToolStripMenuItem.CheckOnClick = True
        Me.GradOnOffToolStripMenuItem.Name = "GradOnOffToolStripMenuItem"
        Me.GradOnOffToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.GradOnOffToolStripMenuItem.Text = "Gradient On/Off"
        '
        'toolStripSeparator6
        '
        Me.toolStripSeparator6.Name = "toolStripSeparator6"
        Me.toolStripSeparator6.Size = New System.Drawing.Size(160, 6)
        '
        'GridEditorPlayback
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(576, 286)
        Me.ControlBox = False
        Me.Controls.Add(Me.toolStripContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(20, 73)
        Me.Name = "GridEditorPlayback"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Grid Editor - Playback"
        Me.toolStripContainer1.BottomToolStripPanel.ResumeLayout(False)
        Me.toolStripContainer1.BottomToolStripPanel.PerformLayout()
        Me.toolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.toolStripContainer1.ContentPanel.PerformLayout()
        Me.toolStripContainer1.TopToolStripPanel.ResumeLayout(False)
        Me.toolStripContainer1.TopToolStripPanel.PerformLayout()
        Me.toolStripContainer1.ResumeLayout(False)
        Me.toolStripContainer1.PerformLayout()
        Me.playbackToolStrip.ResumeLayout(False)
        Me.playbackToolStrip.PerformLayout()
        Me.statusToolStrip.ResumeLayout(False)
        Me.statusToolStrip.PerformLayout()
        Me.pictureBoxScrollerPanel.ResumeLayout(False)
        CType(Me.pictureBoxShowGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.editToolStrip.ResumeLayout(False)
        Me.editToolStrip.PerformLayout()
        Me.drawToolStrip.ResumeLayout(False)
        Me.drawToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class 'Partial Class GridEditorPlayback End Declaration
