' Hosts a WinForms TrackBar as a ToolStrip item. The constructor hands a new TrackBar to
' ToolStripControlHost, and the TrackBar property recovers it from Control. Each designer-visible
' property forwards to that hosted control. m_trackBar is a second reference to the same control,
' so its ValueChanged can be relayed as this item's own event.
Imports System.Windows.Forms.Design

Namespace MyCustomControls

    <ComponentModel.DesignerCategory("code")> _
    <System.Runtime.InteropServices.ComVisible(True)> _
    <ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.All)> _
    Public Class ToolStripTrackBar
        Inherits ToolStripControlHost

        Public Sub New()
            ' The hosted control is passed to the base constructor, so Control is set before any
            ' property or field initializer reads it.
            MyBase.New(New TrackBar())
        End Sub

        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property TrackBar() As TrackBar
            Get
                ' This cast holds because Control is always the TrackBar created in New. Browsable
                ' False keeps this raw reference out of the property grid.
                Return DirectCast(Control, TrackBar)
            End Get
        End Property

        <ComponentModel.Description("Height"), ComponentModel.Category("Appearance")> _
        Public Shadows Property Height() As Integer
            Get
                Return TrackBar.Height
            End Get
            Set(value As Integer)
                ' Equal values are skipped, so setting the current value does nothing to the
                ' TrackBar.
                If TrackBar.Height = value Then Exit Property
                TrackBar.Height = value
            End Set
        End Property

        <ComponentModel.Description("AutoSize"), ComponentModel.Category("Behavior")> _
        Public Shadows Property AutoSize() As Boolean
            Get
                Return TrackBar.AutoSize
            End Get
            Set(value As Boolean)
                If TrackBar.AutoSize = value Then Exit Property
                TrackBar.AutoSize = value
            End Set
        End Property

        ' trackbars
        <ComponentModel.Description("Orientation"), ComponentModel.Category("Appearance")> _
        Public Property Orientation() As Orientation
            Get
                Return TrackBar.Orientation
            End Get
            Set(value As Orientation)
                If TrackBar.Orientation = value Then Exit Property
                TrackBar.Orientation = value
            End Set
        End Property

        <ComponentModel.Description("Tick Frequency"), ComponentModel.Category("Appearance")> _
        Public Property TickFrequency() As Integer
            Get
                Return TrackBar.TickFrequency
            End Get
            Set(value As Integer)
                If TrackBar.TickFrequency = value Then Exit Property
                TrackBar.TickFrequency = value
            End Set
        End Property

        <ComponentModel.Description("Tick Style"), ComponentModel.Category("Appearance")> _
        Public Property TickStyle() As TickStyle
            Get
                Return TrackBar.TickStyle
            End Get
            Set(value As TickStyle)
                If TrackBar.TickStyle = value Then Exit Property
                TrackBar.TickStyle = value
            End Set
        End Property

        <ComponentModel.Description("Small Change"), ComponentModel.Category("Behavior")> _
        Public Property SmallChange() As Integer
            Get
                Return TrackBar.SmallChange
            End Get
            Set(value As Integer)
                If TrackBar.SmallChange = value Then Exit Property
                TrackBar.SmallChange = value
            End Set
        End Property

        <ComponentModel.Description("Large Change"), ComponentModel.Category("Behavior")> _
        Public Property LargeChange() As Integer
            Get
                Return TrackBar.LargeChange
            End Get
            Set(value As Integer)
                If TrackBar.LargeChange = value Then Exit Property
                TrackBar.LargeChange = value
            End Set
        End Property

        <ComponentModel.Description("Minimum Value"), ComponentModel.Category("Behavior")> _
        Public Property Minimum() As Integer
            Get
                Return TrackBar.Minimum
            End Get
            Set(value As Integer)
                If TrackBar.Minimum = value Then Exit Property
                ' The TrackBar keeps Minimum at or below Maximum and clamps Value. For example,
                ' with a range of 0 to 10, setting Minimum to 20 also moves Maximum and Value to
                ' 20.
                TrackBar.Minimum = value
            End Set
        End Property

        <ComponentModel.Description("Maximum Value"), ComponentModel.Category("Behavior")> _
        Public Property Maximum() As Integer
            Get
                Return TrackBar.Maximum
            End Get
            Set(value As Integer)
                If TrackBar.Maximum = value Then Exit Property
                TrackBar.Maximum = value
            End Set
        End Property

        <ComponentModel.Description("Slider Value"), ComponentModel.Category("Appearance")> _
        Public Property Value() As Integer
            Get
                Return TrackBar.Value
            End Get
            Set(value As Integer)
                If TrackBar.Value = value Then Exit Property
                ' The TrackBar throws ArgumentOutOfRangeException if value is outside Minimum to
                ' Maximum, so set the range first.
                TrackBar.Value = value
            End Set
        End Property

        ''' <summary>
        ''' VB runs field initializers after the base constructor call, so TrackBar already returns
        ''' the hosted control here. WithEvents then attaches the handler below to it.
        ''' </summary>
        Private WithEvents m_trackBar As TrackBar = TrackBar

        Public Event ValueChanged(sender As Object, e As EventArgs)

        Private Sub TrackBar_ValueChanged(sender As Object, e As EventArgs) Handles m_trackBar.ValueChanged
            ' Me is the sender, so subscribers receive this ToolStrip item rather than the inner
            ' TrackBar.
            RaiseEvent ValueChanged(Me, e)
        End Sub

    End Class

End Namespace
