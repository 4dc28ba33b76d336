Option Compare Text
#Region " Imports "

Imports System.ComponentModel
Imports System.ComponentModel.Design

#End Region
#Region " MyTimeBar "

Namespace MyCustomControls
''' <summary>
''' Two-pointer range bar drawn entirely in OnPaint. Each pointer's value and cached rectangle share
''' an index: 0 for Value1 and 1 for Value2.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), _
 DesignerCategoryAttribute("code")> _
Public Class MyTimeBar
  Inherits Control

#Region " Properties "

#Region " Aux Properties "

  Private m_Debug As Boolean = False                                            ' show Debug info?
  <Category("Behavior"), Description("Debug")>
  Public Property Debug() As Boolean
    Get
      Return m_Debug
    End Get
    Set(ByVal value As Boolean)
      If value = m_Debug Then Return
      m_Debug = value
      Invalidate()
    End Set
  End Property

  Private m_TextColor As Color = Color.Black                                    ' Font color
  <Description("Text Color"), Category("Appearance")>
  Public Property TextColor() As Color
    Get
      Return m_TextColor
    End Get
    Set(ByVal value As Color)
      If value = m_TextColor Then Return
      m_TextColor = value
      Invalidate()
    End Set
  End Property

  Private m_TickColor As Color = Color.Black                                    ' Tick color 
  <Description("Tick Color"), Category("Appearance")>
  Public Property TickColor() As Color
    Get
      Return m_TickColor
    End Get
    Set(ByVal value As Color)
      If value = m_TickColor Then Return
      m_TickColor = value
      Invalidate()
    End Set
  End Property

  ''' <summary>
  ''' Spacing between ticks in value units. When ticks are laid out, zero or a negative number is
  ''' treated as 1.
  ''' </summary>
  Private m_TickFrequency As Integer = 1
  <Description("Tick Frequency"), Category("Appearance")>
  Public Property TickFrequency() As Integer
    Get
      Return m_TickFrequency
    End Get
    Set(ByVal value As Integer)
      If value = m_TickFrequency Then Return
      m_TickFrequency = value
      PlaceSliders()
    End Set
  End Property

  Private m_orient As Orientation
  <Description("Orientation"), Category("Appearance")>
  Public Property Orientation() As Orientation
    Get
      Return m_orient
    End Get
    Set(ByVal value As Orientation)
      If value = m_orient Then Return
      m_orient = value
      PlaceSliders()
    End Set
  End Property

#End Region

#Region " Main Properties "

  ''' <summary>
  ''' Two colors per slider. Slider i uses entries 2*i and 2*i+1 and is drawn as a gradient when
  ''' they differ.
  ''' </summary>
  Private m_SliderColor() As Color = {Color.Green, Color.DarkGreen, Color.Red, Color.DarkRed}
  <Description("Slider1 Color1"), Category("Appearance")>
  Public Property Slider1Color1() As Color                                    ' color of slider
    Get
      Return m_SliderColor(0)
    End Get
    Set(ByVal value As Color)
      If value = m_SliderColor(0) Then Return
      m_SliderColor(0) = value
      Invalidate()
    End Set
  End Property

  <Description("Slider1 Color2"), Category("Appearance")>
  Public Property Slider1Color2() As Color                                    ' color of slider
    Get
      Return m_SliderColor(1)
    End Get
    Set(ByVal value As Color)
      If value = m_SliderColor(1) Then Return
      m_SliderColor(1) = value
      Invalidate()
    End Set
  End Property

  <Description("Slider2 Color1"), Category("Appearance")>
  Public Property Slider2Color1() As Color                                    ' color of slider
    Get
      Return m_SliderColor(2)
    End Get
    Set(ByVal value As Color)
      If value = m_SliderColor(2) Then Return
      m_SliderColor(2) = value
      Invalidate()
    End Set
  End Property

  <Description("Slider2 Color2"), Category("Appearance")>
  Public Property Slider2Color2() As Color                                    ' color of slider
    Get
      Return m_SliderColor(3)
    End Get
    Set(ByVal value As Color)
      If value = m_SliderColor(3) Then Return
      m_SliderColor(3) = value
      Invalidate()
    End Set
  End Property

  Private m_Minimum As Integer = 0                                            ' min value of both sliders
  <Description("Minimum Value"), Category("Behavior")>
  Public Property Minimum() As Integer
    Get
      Return m_Minimum
    End Get
    Set(ByVal value As Integer)
      ' Minimum is capped at Maximum, so Minimum never exceeds Maximum.
      If value > m_Maximum Then value = m_Maximum
      If value = m_Minimum Then Return
      m_Minimum = value
      ' Values are raised through the Value1/Value2 setters, which raise their events, and every
      ' slider is placed again on the new range.
      If m_Value(0) < value Then Value1 = value
      If m_Value(1) < value Then Value2 = value
      PlaceSliders()
    End Set
  End Property

  Private m_Maximum As Integer = 10                                           ' max value of both sliders
  <Description("Maximum Value"), Category("Behavior")>
  Public Property Maximum() As Integer
    Get
      Return m_Maximum
    End Get
    Set(ByVal value As Integer)
      ' Maximum is held at or above Minimum.
      If value < m_Minimum Then value = m_Minimum
      If value = m_Maximum Then Return
      m_Maximum = value
      ' As in Minimum, values are lowered through their setters and the sliders placed again.
      If m_Value(0) > value Then Value1 = value
      If m_Value(1) > value Then Value2 = value
      PlaceSliders()
    End Set
  End Property

  ''' <summary>
  ''' Index 0 is slider 1 and index 1 is slider 2. Nothing keeps Value1 below Value2, so the sliders
  ''' can cross.
  ''' </summary>
  Private m_Value() As Integer = {3, 7}                                        ' current values of slider
  ''' <summary>
  ''' Field initializers run in declaration order, so this must stay below m_Minimum, m_Maximum and
  ''' m_TickFrequency, which ValToRect reads. The rectangles are recomputed in the Value1/Value2
  ''' setters and by PlaceSliders, from the size the control has at that moment.
  ''' </summary>
  Private m_SliderRect() As Rectangle = {ValToRect(3), ValToRect(7)}           ' current Rectangle of sliders

    Public Event Value1Changed(ByVal sender As Object, ByVal ea As EventArgs)
    <Description("Slider1 Value"), Category("Appearance")>
    Public Property Value1() As Integer                                         ' current Value of slider1
        Get
            Return m_Value(0)
        End Get
        Set(ByVal value As Integer)
            ' Clamp first and then compare, so the event fires only when the stored value really
            ' changes.
            If value < m_Minimum Then value = m_Minimum
            If value > m_Maximum Then value = m_Maximum
            If value = m_Value(0) Then Return
            m_SliderRect(0) = ValToRect(value)                    ' recalc mouse pointer
            m_Value(0) = value                                    ' set value
            Invalidate()
            ' Raised after the value and rectangle are stored, so handlers read the new state.
            RaiseEvent Value1Changed(Me, EventArgs.Empty)         ' raise the Event  
        End Set
    End Property

    Public Event Value2Changed(ByVal sender As Object, ByVal ea As EventArgs)
    <Description("Slider2 Value"), Category("Appearance")>
    Public Property Value2() As Integer                                         ' current Value of slider2
        Get
            Return m_Value(1)
        End Get
        Set(ByVal value As Integer)
            If value < m_Minimum Then value = m_Minimum
            If value > m_Maximum Then value = m_Maximum
            If value = m_Value(1) Then Return
            m_SliderRect(1) = ValToRect(value)                    ' recalc mouse pointer
            m_Value(1) = value                                    ' set value
            Invalidate()
            RaiseEvent Value2Changed(Me, EventArgs.Empty)         ' raise the Event  
        End Set
    End Property

#End Region

#End Region

#Region " Constructor "

  ''' <summary>
  ''' DoubleBuffer only takes effect together with UserPaint and AllPaintingInWmPaint. The three
  ''' together keep repaints from flickering while dragging.
  ''' </summary>
  Sub New()
    ' turn on required ControlStyles
    SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    SetStyle(ControlStyles.UserPaint, True)
    SetStyle(ControlStyles.DoubleBuffer, True)
  End Sub

  ''' <summary>
  ''' Computes both slider rectangles again and repaints, after the size, orientation, tick
  ''' frequency or range changed.
  ''' </summary>
  Private Sub PlaceSliders() Handles Me.Resize
    m_SliderRect(0) = ValToRect(m_Value(0))
    m_SliderRect(1) = ValToRect(m_Value(1))
    Invalidate()
  End Sub


#End Region

#Region " Mouse Events "

    ''' <summary>
    ''' Horizontal: pixels from the slider's left edge to the mouse. Vertical: pixels from the mouse
    ''' up to the slider's bottom edge, because vertical values grow upward. Keeping it stops the
    ''' slider jumping to the cursor on the first move.
    ''' </summary>
    Private m_mouseOfs As Integer                                           ' offset between slider and mouse 
    ''' <summary>
    ''' 0 means no drag, 1 means slider 1 and 2 means slider 2.
    ''' </summary>
    Private m_mouseActive As Integer = 0                                    ' active mouse

  ' mouse down
  Private Sub MyTimeBar_MouseDown(ByVal sender As Object, ByVal ea As MouseEventArgs) Handles MyBase.MouseDown
        Dim ix As Integer                                ' loop variables
    ' 
    m_mouseActive = 0
    '
    ' calc Value and Direction of 1st loop
    Dim PointerMiddle As Integer = CInt(IIf(Orientation = Orientation.Horizontal, Width / 2.0R, Height / 2.0R))
    Dim PointerValue As Integer = CInt(IIf(Orientation = Orientation.Horizontal, ea.Location.X, ea.Location.Y))
    ' The clicked half decides which slider is tested first. The first half tries slider 1 then 2
    ' (0 To 1 Step 1), and the second half tries slider 2 then 1 (1 To 0 Step -1). When stacked
    ' sliders both contain the point, the one tested first wins, so they can still be pulled
    ' apart.
    Dim firstSlider As Integer = CInt(IIf(PointerValue <= PointerMiddle, 0, 1))
    Dim lastSlider As Integer = CInt(IIf(PointerValue <= PointerMiddle, 1, 0))
    Dim iDirection As Integer = CInt(IIf(PointerValue <= PointerMiddle, 1, -1))
    '
    ' loop through pointers
    For ix = firstSlider To lastSlider Step iDirection
      If m_SliderRect(ix).Contains(ea.Location) Then      ' is mouse inside slider?
        m_mouseOfs = CType(IIf(Orientation = Orientation.Horizontal, _
                               ea.Location.X - m_SliderRect(ix).Left, _
                               m_SliderRect(ix).Top + m_SliderRect(ix).Height - ea.Location.Y), Integer)
                ' store offset value
        m_mouseActive = ix + 1                              ' store active mouse
        Exit For                                            ' get out of loop
      End If
    Next
  End Sub

  ' mouse move
  Private Sub MyTimeBar_MouseMove(ByVal sender As Object, ByVal ea As MouseEventArgs) Handles MyBase.MouseMove
        ' Runs on every mouse move, with or without a button held. The value is applied only while
        ' a slider is active.
        Dim val As Integer = PointToValue(ea.Location)                 ' calc current value 
        val = Math.Min(Math.Max(val, Minimum), Maximum)      ' constrain to Min/Max

    ' set Value
    Select Case m_mouseActive
      Case 1 : Value1 = val
      Case 2 : Value2 = val
    End Select
  End Sub

  ' mouse up
  Private Sub MyTimeBar_MouseUp(ByVal sender As Object, ByVal ea As MouseEventArgs) Handles MyBase.MouseUp
    ' simulate a last MouseMove
    MyTimeBar_MouseMove(sender, ea)
    ' clean mouse Active
    m_mouseActive = 0
  End Sub

#End Region

#Region " OnPaint and aux functions "

  ' drawing 
  Protected Overrides Sub OnPaint(ByVal ea As PaintEventArgs)
    Dim g As Graphics = ea.Graphics                    ' Graphics object
    g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

    ' draw aux shapes and lines 
    Dim br As Brush = New SolidBrush(TextColor)                      ' Solid Brush
    Dim pn As Pen = New Pen(br, 1.0F)                                ' Pen
    Dim tickBrush As Brush = New SolidBrush(TickColor)               ' Solid Brush
    Dim tickPen As Pen = New Pen(tickBrush, 1.0F)                    ' Solid Pen
    Dim sf As StringFormat                                           ' StringFormat object
        ' Twice the number of ticks, giving half-step slots so each tick sits centered in its
        ' cell. Example: Minimum 0, Maximum 10 and TickFrequency 1 give 2 * (10 + 1) = 22.
        Dim tickCount As Integer = 2 * CInt(Math.Round(CDbl(Maximum - Minimum) / CDbl(Math.Max(TickFrequency, 1)) + 1))

    ' draw main body
    Dim i As Integer
    Dim slen As Integer
    Dim tickLength As Integer
    Dim tickPos As Integer
    If (Orientation = Orientation.Horizontal) Then

            ' Slot width in tenths of a pixel, keeping one decimal in an Integer. Example: an
            ' inner width of 220 with 22 slots gives 100, so odd slots 1, 3 ... 21 put 11 ticks at
            ' 10, 30 ... 210 px.
            slen = CInt(Math.Round(10 * (Width - Padding.Left - Padding.Right) / CDbl(tickCount)))
            tickLength = Height - Padding.Top - Padding.Bottom

      For i = 1 To tickCount Step 2
                tickPos = CInt(Math.Round((i * slen) / 10.0R))
                g.DrawLine(tickPen, Padding.Left + tickPos, Padding.Top, Padding.Left + tickPos, Padding.Top + tickLength)
      Next
        g.DrawLine(pn, Padding.Left, CInt(Math.Round(Height / 2.0R)), Width - Padding.Right, CInt(Math.Round(Height / 2.0R)))
    Else
            ' Vertical ticks are measured up from the bottom edge, matching values that grow
            ' upward.
            slen = CInt(Math.Round((10 * (Height - Padding.Top - Padding.Bottom)) / CDbl(tickCount)))
            tickLength = Width - Padding.Left - Padding.Right
      For i = 1 To tickCount Step 2
                tickPos = CInt(Math.Round((i * slen) / 10.0R))
                g.DrawLine(tickPen, Padding.Left, Height - Padding.Bottom - tickPos, Padding.Left + tickLength, Height - Padding.Bottom - tickPos)
            Next
            g.DrawLine(pn, CInt(Math.Round(Width / 2.0R)), Padding.Top, CInt(Math.Round(Width / 2.0R)), Height - Padding.Bottom)
    End If

        ' The tick pen and brush are finished. pn and br stay alive for slider outlines and debug
        ' text.
        tickPen.Dispose()
    tickBrush.Dispose()

    ' draw pointers
    For i = 0 To 2 - 1
      If (m_SliderRect(i).Width > 0) And (m_SliderRect(i).Height > 0) Then    ' need anything ?
        ' The gradient runs across the pointer's thickness: top to bottom for a horizontal bar,
        ' left to right for a vertical one.
        Dim gradientMode = CType(IIf(Orientation = Orientation.Horizontal, _
                           Drawing2D.LinearGradientMode.Vertical, _
                           Drawing2D.LinearGradientMode.Horizontal), Drawing2D.LinearGradientMode)
        ' create appropriate Brush
        Dim sliderBrush As Brush                            ' Brush for the slider
        ' Equal colors need no gradient, so a solid brush is used.
        If m_SliderColor(2 * i) = m_SliderColor(2 * i + 1) Then
          sliderBrush = New SolidBrush(m_SliderColor(2 * i))
        Else
          sliderBrush = New Drawing2D.LinearGradientBrush(m_SliderRect(i), _
                                                  m_SliderColor(2 * i), _
                                                  m_SliderColor(2 * i + 1), _
                                                  gradientMode)
        End If
        ' create vertices
        Dim vertices() As Point
        If (Orientation = Orientation.Horizontal) Then      ' Orientation ->
          ' Triangle with its base on the rectangle's bottom edge and its tip centered one third
          ' down from the top, pointing up.
          vertices = New Point() {New Point(m_SliderRect(i).Left, m_SliderRect(i).Top + m_SliderRect(i).Height), _
                                  New Point(m_SliderRect(i).Left + m_SliderRect(i).Width, m_SliderRect(i).Top + m_SliderRect(i).Height), _
                                  New Point(m_SliderRect(i).Left + CInt(Math.Round(m_SliderRect(i).Width / 2.0R)), m_SliderRect(i).Top + CInt(Math.Round(m_SliderRect(i).Height / 3.0R)))}
        Else                                                ' Orientation <-
          ' Triangle with its base on the rectangle's right edge and its tip one third in from the
          ' left at mid height, pointing left.
          vertices = New Point() {New Point(m_SliderRect(i).Left + CInt(Math.Round(m_SliderRect(i).Width / 3.0R)), m_SliderRect(i).Top + CInt(Math.Round(m_SliderRect(i).Height / 2.0R))), _
                                  New Point(m_SliderRect(i).Left + m_SliderRect(i).Width, m_SliderRect(i).Top), _
                                  New Point(m_SliderRect(i).Left + m_SliderRect(i).Width, m_SliderRect(i).Top + m_SliderRect(i).Height)}
        End If
        ' draw polygon and dispose of Brush
        g.FillPolygon(sliderBrush, vertices)
        g.DrawPolygon(pn, vertices)
        sliderBrush.Dispose()                               ' Dispose of Brush
      End If
    Next

    ' build a StringFormat object 
    sf = New StringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip)
    sf.Alignment = StringAlignment.Center
    ' draw debug info if required
    If m_Debug = True Then
      ' Debug text spans several lines, so wrapping is turned back on.
      sf.FormatFlags = sf.FormatFlags And Not StringFormatFlags.NoWrap
      Dim sb As New System.Text.StringBuilder
      sb.Append(Value1.ToString & "@ " & m_SliderRect(0).Left & "," & m_SliderRect(0).Top & " +" & m_SliderRect(0).Width & "x" & m_SliderRect(0).Height & vbCrLf)
      sb.Append(Value2.ToString & "@ " & m_SliderRect(1).Left & "," & m_SliderRect(1).Top & " +" & m_SliderRect(1).Width & "x" & m_SliderRect(1).Height & vbCrLf)
      ' Left and Top are the control's position in its parent. The size shown is the inner area
      ' inside Padding.
      sb.Append(" of " & Left & "," & Top & " +" & Width - Padding.Left - Padding.Right & "x" & Height - Padding.Top - Padding.Bottom)
      g.DrawString(sb.ToString, Font, br, New Rectangle(Padding.Left, Padding.Top, Width - Padding.Left - Padding.Right, Height - Padding.Top - Padding.Bottom), sf)
    End If

    ' dispose all
    pn.Dispose()
    br.Dispose()
    sf.Dispose()
  End Sub

  ' DOES create a Value from a Point
  Private Function PointToValue(ByVal xy As Point) As Integer
    ' Maps a mouse point to a value. edge is the slider's leading edge measured from the track
    ' start and track is the track length less one pointer; a zero range or track counts as 1.
    ' Example: inner width 220 with a 22 px pointer, range 0..10 and a leading edge at 99 px give
    ' Round(99 * 10 / 198) + 0 = 5.
    Dim edge As Integer                                         ' leading edge
    Dim track As Integer                                        ' track length
    ' checks based on orientation
    If (Orientation = Orientation.Horizontal) Then
      edge = xy.X - m_mouseOfs - Padding.Left
            ' The track less one pointer, as ValToRect places the sliders.
            track = Width - Padding.Left - Padding.Right - m_SliderRect(0).Width

    Else
            ' Measured up from the inner bottom, less the grab offset, so the slider's bottom edge
            ' follows the mouse.
            edge = Height - Padding.Bottom - xy.Y - m_mouseOfs
            track = Height - Padding.Top - Padding.Bottom - m_SliderRect(0).Height
    End If

    Return CInt(Math.Round((edge * Math.Max(Maximum - Minimum, 1)) / CDbl(Math.Max(track, 1)) + Minimum))
  End Function

  ' DOES create a Rectangle for a Value
  Private Function ValToRect(ByVal val As Integer) As Rectangle
    ' based on orientation
        Dim tickCount As Integer = 2 * CInt(Math.Round(CDbl(Maximum - Minimum) / CDbl(Math.Max(TickFrequency, 1)) + 1))
        Dim innerWidth As Integer = Width - Padding.Left - Padding.Right
        Dim innerHeight As Integer = Height - Padding.Top - Padding.Bottom
        Dim slen As Integer
        Dim p As Integer, d As Integer
    If (Orientation = Orientation.Horizontal) Then
      ' Slider thickness in tenths of a pixel: the track is split into tickCount - 2 slots, at least
      ' two, and the pointer is two slots wide. Example: inner width 220 with 22 slots gives 110, a
      ' 22 px pointer, never under 10 px.
      slen = CInt(Math.Round((10 * innerWidth) / CDbl(Math.Max(tickCount - 2, 2))))
      p = Padding.Left
            ' The value, clamped to Minimum..Maximum, is spread over the track less one pointer
            ' width, so at Maximum the pointer ends at the right inner edge. Example: (220 - 22) *
            ' 5 / 10 = 99 px for value 5.
            p += CInt(Math.Round(((innerWidth - 2 * slen / 10) * (Math.Max(Math.Min(val, Maximum), Minimum) - Minimum)) / CDbl(Math.Max(Maximum - Minimum, 1))))
      ' The pointer leaves a tenth of the inner height above it and fills four fifths of that
      ' height.
      Return New Rectangle(p, _
                           CInt(Math.Round(Padding.Top + innerHeight / 10.0R)), _
                           CInt(Math.Round(Math.Max((2 * slen) / 10.0R, 10.0R))), _
                           CInt(Math.Round(Math.Max((4 * innerHeight) / 5.0R, 10.0R))))
    Else
            slen = CInt(Math.Round((10 * innerHeight) / CDbl(Math.Max(tickCount - 2, 2))))
            ' d is the pointer's bottom edge, moved up from the inner bottom as the value grows.
            ' The top sits one pointer thickness above it.
            d = Height - Padding.Bottom
            d -= CInt(Math.Round(((innerHeight - (2 * slen / 10)) * (Math.Max(Math.Min(val, Maximum), Minimum) - Minimum)) / CDbl(Math.Max(Maximum - Minimum, 1))))
            Return New Rectangle(CInt(Math.Round(Padding.Left + innerWidth / 10.0R)), _
                    CInt(Math.Round(d - 2 * slen / 10.0R)), _
                CInt(Math.Round(Math.Max((4 * innerWidth) / 5.0R, 10.0R))), _
                CInt(Math.Round(Math.Max((2 * slen) / 10.0R, 10.0R))))
    End If
  End Function

#End Region

End Class

End Namespace
#End Region
