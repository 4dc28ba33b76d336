' Wraps the dual-slider MyTimeBar control so it can sit on a tool strip. The constructor creates
' one instance, and the MyTimeBar property reaches it afterwards. Each exposed property reads
' straight from the hosted control and, on set, skips equal values before forwarding. Clamping,
' slider placement, repainting and the Value1Changed/Value2Changed events therefore all come from
' MyTimeBar itself. Because MyTimeBar caps Minimum at the current Maximum and Maximum at the
' current Minimum, widening the range upward needs Maximum set before Minimum.
Option Compare Text
#Region " Imports "

Imports System.ComponentModel
Imports System.ComponentModel.Design

#End Region
Namespace MyCustomControls
#Region " ToolStripTimeBar "

''' <summary>
''' ToolStripItemDesignerAvailability.All lets the designer offer this item on every kind of tool
''' strip.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), _
  System.Windows.Forms.Design.ToolStripItemDesignerAvailability( _
  System.Windows.Forms.Design.ToolStripItemDesignerAvailability.All), _
  DesignerCategoryAttribute("code")> _
Public Class ToolStripTimeBar
  Inherits ToolStripControlHost

  Public Sub New()
    ' The hosted instance is created here once; every property below reaches this same object
    ' through Control.
    MyBase.New(New MyCustomControls.MyTimeBar)
  End Sub

#Region " Custom Properties "

  ''' <summary>
  ''' Browsable(False) keeps it out of the property grid; the cast in the getter holds because
  ''' Control is the MyTimeBar passed to the base constructor.
  ''' </summary>
  <Browsable(False)> _
  Public ReadOnly Property MyTimeBar() As MyCustomControls.MyTimeBar
    Get
      Return CType(Me.Control, MyCustomControls.MyTimeBar)
    End Get
  End Property

#End Region

#Region " Exposed Properties "

  <Category("Behavior"), Description("Debug")> _
  Public Property Debug() As Boolean
    Get
      Return Me.MyTimeBar.Debug
    End Get
    Set(ByVal value As Boolean)
      If Me.MyTimeBar.Debug = value Then Return
      Me.MyTimeBar.Debug = value
    End Set
  End Property

  <Description("Text Color"), Category("Appearance")> _
  Public Property TextColor() As Color
    Get
      Return Me.MyTimeBar.TextColor
    End Get
    Set(ByVal value As Color)
      If Me.MyTimeBar.TextColor = value Then Return
      Me.MyTimeBar.TextColor = value
    End Set
  End Property

  <Description("Tick Color"), Category("Appearance")> _
  Public Property TickColor() As Color
    Get
      Return Me.MyTimeBar.TickColor
    End Get
    Set(ByVal value As Color)
      If Me.MyTimeBar.TickColor = value Then Return
      Me.MyTimeBar.TickColor = value
    End Set
  End Property

  <Description("Orientation"), Category("Appearance")> _
  Public Property Orientation() As Orientation
    Get
      Return Me.MyTimeBar.Orientation
    End Get
    Set(ByVal value As Orientation)
      If Me.MyTimeBar.Orientation = value Then Return
      Me.MyTimeBar.Orientation = value
    End Set
  End Property

  ''' <summary>
  ''' MyTimeBar stores any value, including zero or negatives, but its drawing and slider sizing
  ''' treat anything under 1 as 1.
  ''' </summary>
  <Description("Tick Frequency"), Category("Appearance")> _
  Public Property TickFrequency() As Integer
    Get
      Return Me.MyTimeBar.TickFrequency
    End Get
    Set(ByVal value As Integer)
      If Me.MyTimeBar.TickFrequency = value Then Return
      Me.MyTimeBar.TickFrequency = value
    End Set
  End Property

  <Description("Slider1 Color1"), Category("Appearance")> _
  Public Property Slider1Color1() As Color
    Get
      Return Me.MyTimeBar.Slider1Color1
    End Get
    Set(ByVal value As Color)
      If Me.MyTimeBar.Slider1Color1 = value Then Return
      Me.MyTimeBar.Slider1Color1 = value
    End Set
  End Property

  <Description("Slider1 Color2"), Category("Appearance")> _
  Public Property Slider1Color2() As Color
    Get
      Return Me.MyTimeBar.Slider1Color2
    End Get
    Set(ByVal value As Color)
      If Me.MyTimeBar.Slider1Color2 = value Then Return
      Me.MyTimeBar.Slider1Color2 = value
    End Set
  End Property

  <Description("Slider2 Color1"), Category("Appearance")> _
  Public Property Slider2Color1() As Color
    Get
      Return Me.MyTimeBar.Slider2Color1
    End Get
    Set(ByVal value As Color)
      If Me.MyTimeBar.Slider2Color1 = value Then Return
      Me.MyTimeBar.Slider2Color1 = value
    End Set
  End Property

  <Description("Slider2 Color2"), Category("Appearance")> _
  Public Property Slider2Color2() As Color
    Get
      Return Me.MyTimeBar.Slider2Color2
    End Get
    Set(ByVal value As Color)
      If Me.MyTimeBar.Slider2Color2 = value Then Return
      Me.MyTimeBar.Slider2Color2 = value
    End Set
  End Property

  ''' <summary>
  ''' Example: with the default range 0..10, setting Minimum to 20 first stores 10, since MyTimeBar
  ''' caps it at Maximum; set Maximum to 30 first to get 20..30.
  ''' </summary>
  <Description("Minimum Value"), Category("Behavior")> _
  Public Property Minimum() As Integer
    Get
      Return MyTimeBar.Minimum
    End Get
    Set(ByVal value As Integer)
      If MyTimeBar.Minimum = value Then Return
      MyTimeBar.Minimum = value
    End Set
  End Property

  ''' <summary>
  ''' Lowering Maximum below a slider value pulls that value down through Value1/Value2, so their
  ''' Changed events fire on the hosted control.
  ''' </summary>
  <Description("Maximum Value"), Category("Behavior")> _
  Public Property Maximum() As Integer
    Get
      Return MyTimeBar.Maximum
    End Get
    Set(ByVal value As Integer)
      If MyTimeBar.Maximum = value Then Return
      MyTimeBar.Maximum = value
    End Set
  End Property

  <Description("Slider1 Value"), Category("Appearance")> _
  Public Property Value1() As Integer
    Get
      Return MyTimeBar.Value1
    End Get
    Set(ByVal value As Integer)
      ' The guard compares against the clamped value. With Maximum 10, assigning 15 twice calls
      ' through both times, but MyTimeBar stores 10 and raises Value1Changed only on the first.
      If MyTimeBar.Value1 = value Then Return
      MyTimeBar.Value1 = value
    End Set
  End Property

  <Description("Slider2 Value"), Category("Appearance")> _
  Public Property Value2() As Integer
    Get
      Return MyTimeBar.Value2
    End Get
    Set(ByVal value As Integer)
      If MyTimeBar.Value2 = value Then Return
      MyTimeBar.Value2 = value
    End Set
  End Property

#End Region

End Class

#End Region
End Namespace
