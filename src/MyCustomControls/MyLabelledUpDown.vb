' Combines a label and a numeric up-down in one user control, with the up-down placed to the right
' of the label. The properties pass straight through to the two child controls, and each setter
' returns early when the value is unchanged. All layout is done in OnResize, which runs at
' construction, on every resize, and whenever the label's text, size, font or auto-size changes,
' so the up-down fills the width the label leaves. Value and text changes of the inner up-down are
' re-raised as this control's ValueChanged.
Option Compare Text

Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace MyCustomControls

    <ComVisible(True), DesignerCategory("code")> Partial Public Class MyLabelledUpDown
        Inherits UserControl

        ''' <summary>
        ''' InitializeComponent must run first because it creates label1 and numericUpDown1, which
        ''' OnResize positions. Passing Nothing means Resize subscribers get a null argument from
        ''' this call.
        ''' </summary>
        Sub New()
            MyBase.New()
            Me.InitializeComponent()
            Me.OnResize(Nothing)
        End Sub

        <Category(“Appearance”), Description(“LabelText”)> Public Property LabelText() As String
            Get
                Return Me.label1.Text
            End Get
            Set(ByVal value As String)
                ' Compared as written, so a change of letter case is kept.
                If String.Equals(value, Me.label1.Text) Then Exit Property
                Me.label1.Text = value
            End Set
        End Property

        ''' <summary>
        ''' A width of 0 stands for auto-sizing. The getter reports 0 while the label auto-sizes,
        ''' and setting 0 turns AutoSize back on rather than giving the label zero width.
        ''' </summary>
        <Category(“Appearance”), Description(“LabelWidth”)> Public Property LabelWidth() As Integer
            Get
                If Me.label1.AutoSize Then Return 0
                Return Me.label1.Width
            End Get
            Set(ByVal value As Integer)
                If value = Me.LabelWidth Then Exit Property
                If value = 0 Then
                    Me.label1.AutoSize = True
                Else
                    Me.label1.AutoSize = False
                    Me.label1.Width = value
                End If
            End Set
        End Property

        <Category(“Behavior”), Description(“Minimum”)> Public Property Minimum() As Decimal
            Get
                Return Me.numericUpDown1.Minimum
            End Get
            Set(ByVal value As Decimal)
                If Me.numericUpDown1.Minimum = value Then Exit Property
                Me.numericUpDown1.Minimum = value
            End Set
        End Property
        <Category(“Behavior”), Description(“Maximum”)> Public Property Maximum() As Decimal
            Get
                Return Me.numericUpDown1.Maximum
            End Get
            Set(ByVal value As Decimal)
                If Me.numericUpDown1.Maximum = value Then Exit Property
                Me.numericUpDown1.Maximum = value
            End Set
        End Property
        <Category(“Behavior”), Description(“DecimalPlaces”)> Public Property DecimalPlaces() As Integer
            Get
                Return Me.numericUpDown1.DecimalPlaces
            End Get
            Set(ByVal value As Integer)
                If Me.numericUpDown1.DecimalPlaces = value Then Exit Property
                Me.numericUpDown1.DecimalPlaces = value
            End Set
        End Property
        <Category(“Behavior”), Description(“ThousandsSeparator”)> Public Property ThousandsSeparator() As Boolean
            Get
                Return Me.numericUpDown1.ThousandsSeparator
            End Get
            Set(ByVal value As Boolean)
                If Me.numericUpDown1.ThousandsSeparator = value Then Exit Property
                Me.numericUpDown1.ThousandsSeparator = value
            End Set
        End Property
        <Category(“Behavior”), Description(“Increment”)> Public Property Increment() As Decimal
            Get
                Return Me.numericUpDown1.Increment
            End Get
            Set(ByVal value As Decimal)
                If Me.numericUpDown1.Increment = value Then Exit Property
                Me.numericUpDown1.Increment = value
            End Set
        End Property
        <Category(“Behavior”), Description(“Value”)> Public Property Value() As Decimal
            Get
                Return Me.numericUpDown1.Value
            End Get
            Set(ByVal value As Decimal)
                If Me.numericUpDown1.Value = value Then Exit Property
                ' NumericUpDown rejects values outside Minimum..Maximum with
                ' ArgumentOutOfRangeException, so the range must be set before the value.
                Me.numericUpDown1.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Guards OnResize against re-entry, because setting Me.Width below raises Resize again
        ''' while this layout is still running.
        ''' </summary>
        Private doing_resize As Boolean = False
        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            If Me.doing_resize Then Exit Sub
            Me.doing_resize = True

            ' Holds the control to at most 75 pixels wide. A wider size is cut back here, which
            ' triggers a nested resize that the guard ignores.
            If Me.ClientRectangle.Width > 75 Then
                Me.Width = 75
            End If
            ' The up-down starts one pixel right of the label and is sized to the client width
            ' minus the label width. A client 75 wide with a label 30 wide gives Left 31 and Width
            ' 45. When the label is at least as wide as the client, the up-down keeps its previous
            ' width.
            Me.numericUpDown1.Left = Me.label1.Width + 1
            If Me.ClientRectangle.Width > Me.label1.Width Then
                Me.numericUpDown1.Width = Me.ClientRectangle.Width - Me.label1.Width
            End If
            Me.numericUpDown1.Height = Me.ClientRectangle.Height
            Me.label1.Height = Me.ClientRectangle.Height
            ' Raises Resize for the control's subscribers.
            MyBase.OnResize(e)

            Me.doing_resize = False
        End Sub

        Private Sub LabelChanged(ByVal sender As Object, ByVal ea As EventArgs) Handles label1.TextChanged, label1.ClientSizeChanged, label1.FontChanged, label1.AutoSizeChanged
            OnResize(Nothing)
        End Sub
        Public Event ValueChanged(ByVal sender As Object, ByVal ea As EventArgs)
        ''' <summary>
        ''' Both ValueChanged and TextChanged of the inner up-down are forwarded, so typing raises
        ''' ValueChanged on each text change before the value is committed. The sender is the inner
        ''' NumericUpDown, not this control.
        ''' </summary>
        Private Sub MyLabelledUpDown_ValueChanged(ByVal sender As Object, ByVal ea As EventArgs) Handles numericUpDown1.ValueChanged, numericUpDown1.TextChanged
            RaiseEvent ValueChanged(sender, ea)
        End Sub
    End Class
End Namespace
