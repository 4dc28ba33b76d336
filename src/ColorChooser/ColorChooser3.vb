Option Strict On
Option Explicit On
Option Infer On
Option Compare Text

Namespace ColorChooser

''' <summary>
''' Colour dialog: red, green and blue boxes and a swatch of the colour they make. It starts from
''' Color, and after OK Color holds the chosen colour.
''' </summary>
Public Class ColorChooser3
    Inherits Form

    Private ReadOnly m_red As New NumericUpDown
    Private ReadOnly m_green As New NumericUpDown
    Private ReadOnly m_blue As New NumericUpDown
    Private ReadOnly m_swatch As New Panel

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(250, 130)
        Dim row As Integer = 10
        ' Builds one label and box per channel in red, green, blue order, 30 pixels apart, so rows
        ' sit at y 10, 40 and 70, with each label 3 pixels lower to line up with its box's text.
        For Each box In New NumericUpDown() {m_red, m_green, m_blue}
            Dim label As New Label With {.Location = New Point(10, row + 3), .AutoSize = True}
            label.Text = If(box Is m_red, "Red", If(box Is m_green, "Green", "Blue"))
            ' With the default minimum of 0 the box holds 0..255, which matches a colour byte, so
            ' the setter's values always fit.
            box.Maximum = 255
            box.Location = New Point(60, row)
            box.Width = 60
            ' Every change to any box repaints the swatch.
            AddHandler box.ValueChanged, AddressOf ShowSwatch
            Me.Controls.Add(label)
            Me.Controls.Add(box)
            row += 30
        Next
        m_swatch.BorderStyle = BorderStyle.FixedSingle
        m_swatch.SetBounds(140, 10, 100, 80)
        ' Each button's DialogResult closes the modal dialog and becomes the ShowDialog result.
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(84, 100)}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(165, 100)}
        Me.Controls.AddRange(New Control() {m_swatch, ok, cancel})
        Me.AcceptButton = ok
        Me.CancelButton = cancel
    End Sub

    Public Property Color() As Color
        Get
            ' Alpha is fixed at 255, so the chosen colour is always opaque.
            Return Color.FromArgb(255, CInt(m_red.Value), CInt(m_green.Value), CInt(m_blue.Value))
        End Get
        Set(ByVal value As Color)
            ' Alpha in the incoming colour is dropped.
            m_red.Value = value.R
            m_green.Value = value.G
            m_blue.Value = value.B
        End Set
    End Property

    Private Sub ShowSwatch(ByVal sender As Object, ByVal e As EventArgs)
        ' Reads the getter, so the swatch always shows all three boxes combined.
        m_swatch.BackColor = Me.Color
    End Sub

End Class

End Namespace
