Option Strict On
Option Explicit On
Option Infer On
Option Compare Text

Namespace ColorChooser

''' <summary>
''' The two forms a colour is carried in by ColorChangedEventArgs.
''' </summary>
Public Class ColorHandler

    ''' <summary>
    ''' Red, green and blue, each 0..255.
    ''' </summary>
    Public Structure RGB
        Public Red As Integer
        Public Green As Integer
        Public Blue As Integer
    End Structure

    ''' <summary>
    ''' Hue 0..359 degrees, saturation and value 0..255.
    ''' </summary>
    Public Structure HSV
        Public Hue As Integer
        Public Saturation As Integer
        Public Value As Integer
    End Structure

End Class

End Namespace
