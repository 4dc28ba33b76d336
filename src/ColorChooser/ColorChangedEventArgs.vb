' Carries one color change as an RGB value and an HSV value, both fixed at construction and read
' back through read-only properties.
Option Strict On
Option Explicit On
Option Infer On
Option Compare Text

Namespace ColorChooser

Public Class ColorChangedEventArgs
    Inherits EventArgs

    Private mRGB As ColorHandler.RGB
    Private mHSV As ColorHandler.HSV

    ''' <summary>
    ''' Both values are stored as given; nothing checks that the two describe the same color.
    ''' </summary>
    Public Sub New(ByVal RGB As ColorHandler.RGB, ByVal HSV As ColorHandler.HSV)
        mRGB = RGB
        mHSV = HSV
    End Sub


    Public ReadOnly Property RGB() As ColorHandler.RGB
        Get
            Return mRGB
        End Get
    End Property

    Public ReadOnly Property HSV() As ColorHandler.HSV
        Get
            Return mHSV
        End Get
    End Property
End Class

End Namespace
