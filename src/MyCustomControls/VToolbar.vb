' Defines tool strip pieces: a numeric up-down that shows its value as a duration, tool strip
' hosts for that control and for MyLabelledUpDown, a button that repeats while held, and a button
' whose image follows its checked state. Each host creates its control in its constructor and
' exposes pass-through properties that read and write the hosted control, skipping writes that
' change nothing. MyTimeUpDown multiplies its value by Multiplier to get milliseconds and rewrites
' its inner text box as a time when focus leaves it. The repeat button drives a timer from mouse
' events, and the picture button swaps images on CheckedChanged.
Option Compare Text

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Design

Namespace MyCustomControls

    <ComVisible(True), DesignerCategory("code")> Public Class MyTimeUpDown
        Inherits NumericUpDown

        ''' <summary>
        ''' Inner text box of the up-down, taken from the child controls so that its Enter and Leave
        ''' events can be handled here.
        ''' </summary>
        Private WithEvents m_textbox As TextBox = Nothing
        ''' <summary>
        ''' Milliseconds per unit of Value. With the default of 100, a Value of 1 means a tenth of a
        ''' second.
        ''' </summary>
        Private m_multiplier As Integer = 100

        Public Sub New()
            ' Find the UpDown.Controls(1) or throw an exception
            If Me.Controls.Count < 2 Then
                Throw New Exception("Can't find NumericUpDown children " & Me.Controls.Count)
            End If
            If Not TypeOf Me.Controls(1) Is TextBox Then
                Throw New Exception("Can't find TextBox child " & Me.Controls(1).GetType.Name)
            End If
            Me.m_textbox = CType(Me.Controls(1), TextBox)
        End Sub

        <Category(“Behavior”), Description(“Multiplier”)> Public Property Multiplier() As Integer
            Get
                Return Me.m_multiplier
            End Get
            Set(ByVal value As Integer)
                If Value = Me.m_multiplier Then Exit Property
                Me.m_multiplier = value
                ' Only repaints. The text box keeps its old time text until focus next leaves it.
                Me.Invalidate()
            End Set
        End Property

        Private Sub TextEnter(ByVal sender As Object, ByVal ea As EventArgs) Handles m_textbox.Enter
            ' When focus arrives with part of the text selected, the whole text is selected
            ' instead, so typing replaces the displayed time.
            If Me.m_textbox.SelectionLength > 0 Then
                Me.m_textbox.Select(0, Me.m_textbox.TextLength)
            End If
        End Sub

        Private Sub TextLeave(ByVal sender As Object, ByVal ea As EventArgs) Handles m_textbox.Leave
            ' Convert.ToInt32 rounds the product and throws OverflowException beyond the Int32
            ' range. Worked example: Value 12345 and Multiplier 100 give 1234500 ms, which splits
            ' into 0 h, 20 min, 34 s and 500 ms.
            Dim _ms As Integer = Convert.ToInt32(Value * Multiplier)
            Dim _hour As Integer = _ms \ 3600000
            _ms -= _hour * 60 * 60 * 1000
            Dim _min As Integer = _ms \ 60000
            _ms -= _min * 60 * 1000
            Dim _sec As Integer = _ms \ 1000
            _ms -= _sec * 1000

            Dim sb As New System.Text.StringBuilder

            ' Hours appear only when nonzero, and minutes only when hours or minutes are nonzero.
            ' A field that follows a leading one is padded to two digits, so the example becomes
            ' "20:34".
            If _hour <> 0 Then
                sb.Append(_hour & ":")
            End If
            If _hour + _min <> 0 Then
                sb.Append(IIf(_hour <> 0, String.Format("{0:00}:", _min), _min & ":"))
            End If
            sb.Append(IIf(_hour + _min <> 0, String.Format("{0:00}", _sec), _sec.ToString))
            ' The fraction has one, two or three digits depending on whether Multiplier is a
            ' multiple of 100, a multiple of 10, or neither. With Multiplier 100, 500 ms becomes
            ' ".5", and the text ends up as "20:34.5 (12345)".
            If Multiplier Mod 100 = 0 Then
                sb.Append(String.Format(".{0}", _ms \ 100))
            ElseIf Multiplier Mod 10 = 0 Then
                sb.Append(String.Format(".{0:00}", _ms \ 10))
            Else
                sb.Append(String.Format(".{0:000}", _ms))
            End If
            Me.m_textbox.Text = sb.ToString & " (" & Value & ")"
            ' The rewritten text is no user edit, so validating does not parse it back to a number.
            Me.UserEdit = False
        End Sub

    End Class

    <ComVisible(True)> _
    <DesignerCategory("code")> _
    <ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.All)> _
    Public Class ToolStripTimeUpDown
        Inherits ToolStripControlHost

        ''' <summary>
        ''' The hosted MyTimeUpDown is created here, and the properties below reach it through
        ''' Control.
        ''' </summary>
        Sub New()
            MyBase.New(New MyTimeUpDown())
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property MyTimeUpDown() As MyTimeUpDown
            Get
                ' The cast succeeds because the constructor hosts a MyTimeUpDown.
                Return CType(Me.Control, MyTimeUpDown)
            End Get
        End Property
        <Category(“Behavior”), Description(“Multiplier”)> Public Property Multiplier() As Integer
            Get
                Return MyTimeUpDown().Multiplier
            End Get
            Set(ByVal value As Integer)
                If value = MyTimeUpDown().Multiplier Then Exit Property
                MyTimeUpDown().Multiplier = value
            End Set
        End Property

        ''' <summary>
        ''' Like the other pass-through properties, an unchanged value returns before the hosted
        ''' control is touched.
        ''' </summary>
        <Category(“Behavior ToolStripNumericUpDown”), Description(“Maximum”)> _
        Public Overloads Property Maximum() As Decimal
            Get
                Return Me.MyTimeUpDown.Maximum
            End Get
            Set(ByVal value As Decimal)
                If value = Maximum Then Exit Property
                Me.MyTimeUpDown.Maximum = value
            End Set
        End Property
        <Category(“Behavior”), Description(“Minimum”)> _
        Public Overloads Property Minimum() As Decimal
            Get
                Return Me.MyTimeUpDown.Minimum
            End Get
            Set(ByVal value As Decimal)
                If value = Minimum Then Exit Property
                Me.MyTimeUpDown.Minimum = value
            End Set
        End Property
        <Category(“Behavior ToolStripNumericUpDown”), Description(“DecimalPlaces”)> _
        Public Shadows Property DecimalPlaces() As Integer
            Get
                Return Me.MyTimeUpDown.DecimalPlaces
            End Get
            Set(ByVal value As Integer)
                If value = Me.MyTimeUpDown.DecimalPlaces Then Exit Property
                Me.MyTimeUpDown.DecimalPlaces = value
            End Set
        End Property

        <Category(“Behavior ToolStripNumericUpDown”), Description(“Increment”)> _
        Public Overloads Property Increment() As Decimal
            Get
                Return Me.MyTimeUpDown.Increment
            End Get
            Set(ByVal value As Decimal)
                If value = Increment Then Exit Property
                Me.MyTimeUpDown.Increment = value
            End Set
        End Property

        <Category(“Behavior ToolStripNumericUpDown”), Description(“ThousandsSeparator”)> _
        Public Overloads Property ThousandsSeparator() As Boolean
            Get
                Return Me.MyTimeUpDown.ThousandsSeparator
            End Get
            Set(ByVal value As Boolean)
                If value = Me.MyTimeUpDown.ThousandsSeparator Then Exit Property
                Me.MyTimeUpDown.ThousandsSeparator = value
            End Set
        End Property

        <Category(“Behavior”), Description(“Value”)> Public Overloads Property Value() As Decimal
            Get
                Return Me.MyTimeUpDown.Value
            End Get
            Set(ByVal value As Decimal)
                If value = Me.MyTimeUpDown.Value Then Exit Property
                Me.MyTimeUpDown.Value = value
            End Set
        End Property

    End Class

    <ComVisible(True)> _
    <DesignerCategory("code")> _
    <ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.All)> _
    Public Class ToolStripLabelledUpDown
        Inherits ToolStripControlHost

        Private WithEvents m_labelledUpDown As MyLabelledUpDown

        ''' <summary>
        ''' MyBase.New must come first so that Control holds the new MyLabelledUpDown. Storing it in
        ''' the WithEvents field then hooks its ValueChanged to the handler at the end of this
        ''' class.
        ''' </summary>
        Sub New()
            MyBase.New(New MyLabelledUpDown())
            m_labelledUpDown = MyLabelledUpDown()
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property MyLabelledUpDown() As MyLabelledUpDown
            Get
                Return CType(Me.Control, MyLabelledUpDown)
            End Get
        End Property

        <Category(“Appearance”), Description(“LabelText”)> Public Property LabelText() As String
            Get
                Return MyLabelledUpDown().LabelText
            End Get
            Set(ByVal value As String)
                If String.Equals(value, MyLabelledUpDown().LabelText) Then Exit Property
                MyLabelledUpDown().LabelText = value
            End Set
        End Property

        <Category(“Appearance”), Description(“LabelWidth”)> Public Property LabelWidth() As Integer
            Get
                Return MyLabelledUpDown().LabelWidth
            End Get
            Set(ByVal value As Integer)
                If value = MyLabelledUpDown().LabelWidth Then Exit Property
                MyLabelledUpDown().LabelWidth = value
            End Set
        End Property

        <Category(“Behavior”), Description(“Minimum”)> Public Overloads Property Minimum() As Decimal
            Get
                Return MyLabelledUpDown().Minimum
            End Get
            Set(ByVal value As Decimal)
                If value = MyLabelledUpDown().Minimum Then Exit Property
                MyLabelledUpDown().Minimum = value
            End Set
        End Property

        <Category(“Behavior”), Description(“Maximum”)> Public Overloads Property Maximum() As Decimal
            Get
                Return MyLabelledUpDown().Maximum
            End Get
            Set(ByVal value As Decimal)
                If value = MyLabelledUpDown().Maximum Then Exit Property
                MyLabelledUpDown().Maximum = value
            End Set
        End Property

        <Category(“Behavior”), Description(“DecimalPlaces”)> Public Overloads Property DecimalPlaces() As Integer
            Get
                Return MyLabelledUpDown().DecimalPlaces
            End Get
            Set(ByVal value As Integer)
                If value = MyLabelledUpDown().DecimalPlaces Then Exit Property
                MyLabelledUpDown().DecimalPlaces = value
            End Set
        End Property

        <Category(“Behavior”), Description(“ThousandsSeparator”)> Public Overloads Property ThousandsSeparator() As Boolean
            Get
                Return MyLabelledUpDown().ThousandsSeparator
            End Get
            Set(ByVal value As Boolean)
                If value = MyLabelledUpDown().ThousandsSeparator Then Exit Property
                MyLabelledUpDown().ThousandsSeparator = value
            End Set
        End Property

        <Category(“Behavior”), Description(“Increment”)> Public Overloads Property Increment() As Decimal
            Get
                Return MyLabelledUpDown().Increment
            End Get
            Set(ByVal value As Decimal)
                If value = MyLabelledUpDown().Increment Then Exit Property
                MyLabelledUpDown().Increment = value
            End Set
        End Property

        <Category(“Behavior”), Description(“Value”)> Public Overloads Property Value() As Decimal
            Get
                Return MyLabelledUpDown().Value
            End Get
            Set(ByVal value As Decimal)
                If value = MyLabelledUpDown().Value Then Exit Property
                MyLabelledUpDown().Value = value
            End Set
        End Property

        Public Event ValueChanged(ByVal sender As Object, ByVal ea As EventArgs)
        ''' <summary>
        ''' Re-raises the hosted control's event with its sender unchanged, which is the inner
        ''' NumericUpDown.
        ''' </summary>
        Private Sub MyLabelledUpDown_ValueChanged(ByVal sender As Object, ByVal ea As EventArgs) Handles m_labelledUpDown.ValueChanged
            RaiseEvent ValueChanged(sender, ea)
        End Sub

    End Class


    <ComVisible(True)> _
    <DesignerCategory("code")> _
    <ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.All)> _
    Public Class AutoRepeatToolStripButton
        Inherits ToolStripButton

        ''' <summary>
        ''' Timer that produces the repeats. It runs only from a MouseDown until the next MouseUp or
        ''' MouseLeave.
        ''' </summary>
        Private WithEvents m_timer As Timer

        ''' <summary>
        ''' The timer's period in milliseconds. It sets both the delay before the first repeat and
        ''' the gap between later repeats.
        ''' </summary>
        <Category(“Behavior”), Description(“Interval”)> Public Property Interval() As Integer
            Get
                Return Me.m_timer.Interval
            End Get
            Set(ByVal value As Integer)
                If value = Me.m_timer.Interval Then Exit Property
                Me.m_timer.Interval = value
            End Set
        End Property

        ''' <summary>
        ''' Raised on each timer tick while the button is held, separately from the button's own
        ''' Click.
        ''' </summary>
        Public Event AnotherClick(ByVal sender As Object, ByVal e As EventArgs)

        Sub New()
            Me.m_timer = New Timer
        End Sub
        Private Sub autostart(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
            Me.m_timer.Enabled = True
        End Sub
        Private Sub autostop(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseLeave
            Me.m_timer.Enabled = False
        End Sub
        ''' <summary>
        ''' MouseUp is routed to the same stop logic, so either releasing the mouse or moving the
        ''' pointer off the button ends the repeats.
        ''' </summary>
        Private Sub autostop2(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
            autostop(sender, e)
        End Sub
        Private Sub autotick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
            ' Ticks are ignored while the button is disabled, but the timer keeps running until
            ' MouseUp or MouseLeave.
            If Not Me.Enabled Then Exit Sub
            RaiseEvent AnotherClick(Me, e)
        End Sub
    End Class


    <ComVisible(True)> _
    <DesignerCategory("code")> _
    <ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.All)> _
    Public Class TwoPictureToolStripButton
        Inherits ToolStripButton

        Sub New()
            MyBase.New()
            ' Neither image is set at first, so the button shows no image of its own until the
            ' image for its current state is assigned.
            Me.m_checked = Nothing
            Me.m_unchecked = Nothing
        End Sub

        ''' <summary>
        ''' Disposes both stored images along with the button, so an image given to it should not be
        ''' used elsewhere once the button is disposed.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_checked Is Nothing Then Me.m_checked.Dispose()
            If Not Me.m_unchecked Is Nothing Then Me.m_unchecked.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Private m_checked, m_unchecked As Image
        <Category(“Appearance”), Description(“CheckedImage”)> Public Property CheckedImage() As Image
            Get
                Return Me.m_checked
            End Get
            Set(ByVal value As Image)
                ' The shown image changes only when the new image belongs to the current state.
                ' Otherwise it is just stored for the next CheckedChanged.
                If Me.Checked Then MyBase.Image = value
                Me.m_checked = value
            End Set
        End Property
        <Category(“Appearance”), Description(“UncheckedImage”)> Public Property UncheckedImage() As Image
            Get
                Return Me.m_unchecked
            End Get
            Set(ByVal value As Image)
                If Not Me.Checked Then MyBase.Image = value
                Me.m_unchecked = value
            End Set
        End Property

        Private Sub changed( _
          ByVal sender As Object, _
          ByVal e As EventArgs _
        ) Handles Me.CheckedChanged
            ' Runs on every change of Checked and shows the stored image for the new state, which
            ' may be Nothing.
            If Me.Checked Then
                MyBase.Image = Me.m_checked
            Else
                MyBase.Image = Me.m_unchecked
            End If
        End Sub
    End Class
End Namespace
