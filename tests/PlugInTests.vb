''' <summary>
''' Jobs 1-7: the plug-in as the host calls it.
''' </summary>
Public Class PlugInTests

    <Fact>
    Public Sub ListsItselfWithNoHardware()
        OnUi(Sub()
                 Dim plugIn As IEventDrivenOutputPlugIn = New VixenGridEditorPlugin
                 Assert.Equal("Grid Editor", plugIn.Name)
                 Assert.Equal("Grid Editor", plugIn.ToString)
                 Assert.Equal("Grid editor for Vixen", plugIn.Description)
                 Assert.StartsWith("DIYC::lightfan", plugIn.Author)
                 Assert.Empty(plugIn.HardwareMap)
             End Sub)
    End Sub

End Class
