Imports VixenGridEditor.MyCustomControls

''' <summary>
''' The custom controls that the windows use, or that only need to work when placed on a form.
''' </summary>
Public Class ControlsTests

    ''' <summary>
    ''' Showing the form and pumping messages lets handles and layout exist before the test acts;
    ''' the caller disposes the form through Using.
    ''' </summary>
    Private Shared Function OnAForm(ParamArray controls As Control()) As Form
        Dim form As New Form With {.ClientSize = New Size(400, 300)}
        form.Controls.AddRange(controls)
        form.Show()
        Pump()
        Return form
    End Function

    ''' <summary>
    ''' Calls the protected mouse handlers by reflection: a left press, one move and a release. No
    ''' real mouse input is involved.
    ''' </summary>
    Private Shared Sub Drag(bar As MyTimeBar, from As Point, [to] As Point)
        CallMethod(bar, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, from.X, from.Y, 0))
        CallMethod(bar, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, [to].X, [to].Y, 0))
        CallMethod(bar, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, [to].X, [to].Y, 0))
    End Sub

    <Fact>
    Public Sub LabelledUpDownKeepsTheLabelsCaseAndRaisesResize()
        OnUi(Sub()
                 Dim upDown As New MyLabelledUpDown With {.LabelText = "pixels:"}
                 Dim resized As Integer = 0
                 AddHandler upDown.Resize, Sub() resized += 1
                 Using OnAForm(upDown)
                     ' The label was set as lower-case "pixels:", so this checks that the new
                     ' capital is kept.
                     upDown.LabelText = "Pixels:"
                     Assert.Equal("Pixels:", upDown.LabelText)
                     upDown.Height = 30
                     Assert.True(resized > 0)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub TimeBarSlidersFollowTheSizeOrientationAndRange()
        OnUi(Sub()
                 ' 220 px wide, range 0..10: a 22 px pointer, value 3 at 59 px and 5 at 99 px.
                 Dim bar As New MyTimeBar
                 Using OnAForm(bar)
                     bar.Size = New Size(220, 40)
                     ' The press at 70 px falls on value 3's pointer (59 to 81 px), and the
                     ' release at 110 px falls inside value 5's span.
                     Drag(bar, New Point(70, 20), New Point(110, 20))
                     Assert.Equal(5, bar.Value1)
                     ' A click that does not move keeps the value.
                     Drag(bar, New Point(110, 20), New Point(110, 20))
                     Assert.Equal(5, bar.Value1)
                     ' Upright, value 5 spans 99 to 121 px above the bottom.
                     bar.Size = New Size(40, 220)
                     bar.Orientation = Orientation.Vertical
                     ' Y 110 is 110 px above the bottom, which is on value 5. Y 70 is 150 px above
                     ' it, inside value 7's span of 139 to 161 px, since each step is 20 px.
                     Drag(bar, New Point(20, 110), New Point(20, 70))
                     Assert.Equal(7, bar.Value1)
                     Dim changed As Integer = 0
                     AddHandler bar.Value2Changed, Sub() changed += 1
                     ' The assertions require both values to end at the new maximum of 6, with
                     ' Value2Changed raised exactly once.
                     bar.Maximum = 6
                     Assert.Equal({6, 6}, {bar.Value1, bar.Value2})
                     Assert.Equal(1, changed)
                     ' A tick frequency larger than the whole range must not snap the value.
                     bar.TickFrequency = 25
                     bar.Value1 = 2
                     Assert.Equal(2, bar.Value1)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub TimeUpDownShowsTheTimeAfterLeaving()
        OnUi(Sub()
                 Dim time As New MyTimeUpDown With {.Maximum = 10000}
                 Dim other As New TextBox With {.Top = 50}
                 Using OnAForm(time, other)
                     ' The text is checked only after focus moves away, and Pump lets the focus
                     ' messages run. 754 appears as 1:15.4, which is 75.4 seconds, followed by the
                     ' raw value.
                     time.Focus()
                     time.Value = 754
                     other.Focus()
                     Pump()
                     Assert.Equal("1:15.4 (754)", time.Text)
                 End Using
             End Sub)
    End Sub

End Class
