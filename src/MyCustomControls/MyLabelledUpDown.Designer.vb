Namespace MyCustomControls

    Partial Class MyLabelledUpDown
        Inherits System.Windows.Forms.UserControl

        ' UserControl overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        ' Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        ' NOTE: The following procedure is required by the Windows Form Designer
        ' It can be modified using the Windows Form Designer.  
        ' Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Me.label1 = New System.Windows.Forms.Label
            Me.numericUpDown1 = New System.Windows.Forms.NumericUpDown
            CType(Me.numericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'label1
            '
            Me.label1.Location = New System.Drawing.Point(0, 4)
            Me.label1.Name = "label"
            Me.label1.Size = New System.Drawing.Size(62, 22)
            Me.label1.TabIndex = 0
            Me.label1.Text = "label"
            '
            'numericUpDown1
            '
            Me.numericUpDown1.Location = New System.Drawing.Point(41, 2)
            Me.numericUpDown1.Name = "numericUpDown"
            Me.numericUpDown1.Size = New System.Drawing.Size(81, 20)
            Me.numericUpDown1.TabIndex = 1
            '
            'MyLabelledUpDown
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.numericUpDown1)
            Me.Controls.Add(Me.label1)
            Me.Name = "MyLabelledUpDown"
            Me.Size = New System.Drawing.Size(121, 19)
            CType(Me.numericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

        Private WithEvents numericUpDown1 As System.Windows.Forms.NumericUpDown
        Private WithEvents label1 As System.Windows.Forms.Label

    End Class
End Namespace
