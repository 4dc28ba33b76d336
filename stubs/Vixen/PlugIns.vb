' Stand-in for the host's plug-in interfaces: only what the grid editor plug-in implements and calls.

Public Interface IPlugIn
    ReadOnly Property Name As String
    ReadOnly Property Description As String
    ReadOnly Property Author As String
    Function ToString() As String
End Interface

Public Interface ISetup
    Sub Setup()
End Interface

Public Interface IHardwarePlugin
    Inherits IPlugIn, ISetup
    ReadOnly Property HardwareMap As HardwareMap()
    Sub Startup()
    Sub Shutdown()
End Interface

''' <summary>
''' An output plug-in that the host initializes with its setup node and then feeds one frame of
''' channel values at a time.
''' </summary>
Public Interface IEventDrivenOutputPlugIn
    Inherits IHardwarePlugin
    Sub Initialize(executableObject As IExecutable, setupData As SetupData, setupNode As XmlNode)
    Sub [Event](channelValues As Byte())
End Interface

''' <summary>
''' One hardware port that a plug-in declares; the grid editor declares none.
''' </summary>
Public Class HardwareMap
End Class

''' <summary>
''' The base of the windows that output plug-ins show inside the host.
''' </summary>
Public Class OutputPlugInUIBase
    Inherits Form
End Class

''' <summary>
''' The host's services to plug-ins.
''' </summary>
Public Interface ISystem
    ''' <summary>
    ''' Builds the form from the constructor and arguments, makes it a child of the host's main
    ''' window and shows it.
    ''' </summary>
    Function InstantiateForm(constructor As Reflection.ConstructorInfo, ParamArray args As Object()) As Form
End Interface

''' <summary>
''' The services that the host registers by name, such as "ISystem".
''' </summary>
Public NotInheritable Class Interfaces
    Public Shared ReadOnly Available As New Dictionary(Of String, Object)
End Class
