Partial Public Class PerformanceOptionsWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PerformanceOptionsWindow))
        Me.label1 = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.maxPaletteTextBox = New System.Windows.Forms.TextBox()
        Me.label3 = New System.Windows.Forms.Label()
        Me.maxFrameTextBox = New System.Windows.Forms.TextBox()
        Me.button2 = New System.Windows.Forms.Button()
        Me.okbutton = New System.Windows.Forms.Button()
        Me.qualityTextBox = New System.Windows.Forms.TextBox()
        Me.label5 = New System.Windows.Forms.Label()
        Me.label6 = New System.Windows.Forms.Label()
        Me.minBrightTextBox = New System.Windows.Forms.TextBox()
        Me.maxBrightTextBox = New System.Windows.Forms.TextBox()
        Me.label7 = New System.Windows.Forms.Label()
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.label4 = New System.Windows.Forms.Label()
        Me.sharedPaletteCheckBox = New System.Windows.Forms.CheckBox()
        Me.label8 = New System.Windows.Forms.Label()
        Me.configByteTextBox = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'label1
        '
        Me.label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.ForeColor = System.Drawing.Color.Red
        Me.label1.Location = New System.Drawing.Point(2, 9)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(226, 42)
        Me.label1.TabIndex = 0
        Me.label1.Text = "Note: most hardware plug-ins will ignore these settings."
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(24, 84)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(89, 13)
        Me.label2.TabIndex = 3
        Me.label2.Text = "Max &Palette Size:"
        '
        'maxPaletteTextBox
        '
        Me.maxPaletteTextBox.Location = New System.Drawing.Point(161, 81)
        Me.maxPaletteTextBox.Name = "maxPaletteTextBox"
        Me.maxPaletteTextBox.Size = New System.Drawing.Size(50, 20)
        Me.maxPaletteTextBox.TabIndex = 4
        Me.toolTip1.SetToolTip(Me.maxPaletteTextBox, "Enter the maximum number of simultaneous colors needed.  Lower values result in a " & _
                "smaller data stream or larger possible grid size or refresh rate.")
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Location = New System.Drawing.Point(24, 60)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(85, 13)
        Me.label3.TabIndex = 1
        Me.label3.Text = "Max &Frame Size:"
        '
        'maxFrameTextBox
        '
        Me.maxFrameTextBox.Location = New System.Drawing.Point(161, 57)
        Me.maxFrameTextBox.Name = "maxFrameTextBox"
        Me.maxFrameTextBox.Size = New System.Drawing.Size(50, 20)
        Me.maxFrameTextBox.TabIndex = 2
        Me.toolTip1.SetToolTip(Me.maxFrameTextBox, "Enter the number of bytes to allocate for a frame in the data stream.  Lower value" & _
                "s result in a smaller data stream or larger possible grid size or refresh rate.")
        '
        'button2
        '
        Me.button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.button2.Location = New System.Drawing.Point(124, 235)
        Me.button2.Name = "button2"
        Me.button2.Size = New System.Drawing.Size(66, 23)
        Me.button2.TabIndex = 16
        Me.button2.Text = "&Cancel"
        Me.button2.UseVisualStyleBackColor = True
        '
        'okbutton
        '
        Me.okbutton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okbutton.Location = New System.Drawing.Point(43, 235)
        Me.okbutton.Name = "okbutton"
        Me.okbutton.Size = New System.Drawing.Size(66, 23)
        Me.okbutton.TabIndex = 15
        Me.okbutton.Text = "&Okay"
        Me.okbutton.UseVisualStyleBackColor = True
        '
        'qualityTextBox
        '
        Me.qualityTextBox.Location = New System.Drawing.Point(161, 177)
        Me.qualityTextBox.Name = "qualityTextBox"
        Me.qualityTextBox.Size = New System.Drawing.Size(50, 20)
        Me.qualityTextBox.TabIndex = 12
        Me.toolTip1.SetToolTip(Me.qualityTextBox, "Enter the acceptible level of color variability.  Larger values result in a small" & _
                "er data stream or larger possible grid size or refresh rate.")
        '
        'label5
        '
        Me.label5.AutoSize = True
        Me.label5.Location = New System.Drawing.Point(26, 132)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(79, 13)
        Me.label5.TabIndex = 7
        Me.label5.Text = "Mi&n Brightness:"
        '
        'label6
        '
        Me.label6.AutoSize = True
        Me.label6.Location = New System.Drawing.Point(26, 156)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(82, 13)
        Me.label6.TabIndex = 9
        Me.label6.Text = "Ma&x Brightness:"
        '
        'minBrightTextBox
        '
        Me.minBrightTextBox.Location = New System.Drawing.Point(161, 129)
        Me.minBrightTextBox.Name = "minBrightTextBox"
        Me.minBrightTextBox.Size = New System.Drawing.Size(50, 20)
        Me.minBrightTextBox.TabIndex = 8
        Me.toolTip1.SetToolTip(Me.minBrightTextBox, "Enter the minimum brightness that is discernable when viewing the grid hardware. " & _
                " Higher values result in a smaller data stream or larger possible grid size or " & _
                "refresh rate.")
        '
        'maxBrightTextBox
        '
        Me.maxBrightTextBox.Location = New System.Drawing.Point(161, 153)
        Me.maxBrightTextBox.Name = "maxBrightTextBox"
        Me.maxBrightTextBox.Size = New System.Drawing.Size(50, 20)
        Me.maxBrightTextBox.TabIndex = 10
        Me.toolTip1.SetToolTip(Me.maxBrightTextBox, "Enter the maximum brightness that is discernable when viewing the grid hardware. " & _
                " Lower values result in a smaller data stream or larger possible grid size or re" & _
                "fresh rate.")
        '
        'label7
        '
        Me.label7.AutoSize = True
        Me.label7.Location = New System.Drawing.Point(26, 180)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(105, 13)
        Me.label7.TabIndex = 11
        Me.label7.Text = "Compression &Quality:"
        '
        'toolTip1
        '
        Me.toolTip1.IsBalloon = True
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Location = New System.Drawing.Point(26, 108)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(80, 13)
        Me.label4.TabIndex = 5
        Me.label4.Text = "&Shared Palette:"
        '
        'sharedPaletteCheckBox
        '
        Me.sharedPaletteCheckBox.AutoSize = True
        Me.sharedPaletteCheckBox.Location = New System.Drawing.Point(196, 107)
        Me.sharedPaletteCheckBox.Name = "sharedPaletteCheckBox"
        Me.sharedPaletteCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.sharedPaletteCheckBox.TabIndex = 6
        Me.sharedPaletteCheckBox.UseVisualStyleBackColor = True
        '
        'label8
        '
        Me.label8.AutoSize = True
        Me.label8.Location = New System.Drawing.Point(26, 204)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(72, 13)
        Me.label8.TabIndex = 13
        Me.label8.Text = "Confi&guration:"
        '
        'configByteTextBox
        '
        Me.configByteTextBox.Location = New System.Drawing.Point(161, 201)
        Me.configByteTextBox.Name = "configByteTextBox"
        Me.configByteTextBox.Size = New System.Drawing.Size(50, 20)
        Me.configByteTextBox.TabIndex = 14
        Me.toolTip1.SetToolTip(Me.configByteTextBox, "Enter the acceptible level of color variability.  Larger values result in a small" & _
                "er data stream or larger possible grid size or refresh rate.")
        '
        'PerformanceOptionsWindow
        '
        Me.AcceptButton = Me.okbutton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.button2
        Me.ClientSize = New System.Drawing.Size(229, 270)
        Me.Controls.Add(Me.configByteTextBox)
        Me.Controls.Add(Me.label8)
        Me.Controls.Add(Me.sharedPaletteCheckBox)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label7)
        Me.Controls.Add(Me.maxBrightTextBox)
        Me.Controls.Add(Me.minBrightTextBox)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.qualityTextBox)
        Me.Controls.Add(Me.okbutton)
        Me.Controls.Add(Me.button2)
        Me.Controls.Add(Me.maxFrameTextBox)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.maxPaletteTextBox)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PerformanceOptionsWindow"
        Me.Text = "Performance Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents okbutton As System.Windows.Forms.Button
    Private maxFrameTextBox As System.Windows.Forms.TextBox
    Private maxPaletteTextBox As System.Windows.Forms.TextBox
    Private label3 As System.Windows.Forms.Label
    Private label2 As System.Windows.Forms.Label
    Private label1 As System.Windows.Forms.Label
    Private button2 As System.Windows.Forms.Button
    Private configByteTextBox As System.Windows.Forms.TextBox
    Private label8 As System.Windows.Forms.Label
    Private sharedPaletteCheckBox As System.Windows.Forms.CheckBox
    Private label4 As System.Windows.Forms.Label
    Private toolTip1 As System.Windows.Forms.ToolTip
    Private label7 As System.Windows.Forms.Label
    Private maxBrightTextBox As System.Windows.Forms.TextBox
    Private minBrightTextBox As System.Windows.Forms.TextBox
    Private label6 As System.Windows.Forms.Label
    Private label5 As System.Windows.Forms.Label
    Private qualityTextBox As System.Windows.Forms.TextBox
End Class
