' Stand-in for the host program: opens a sequence or profile file, loads the grid editor plug-in,
' and plays the sequence to it in a plain window.

Imports System.Reflection

Public Module Program

    ''' <summary>
    ''' Vixen.exe file: opens the file and runs until its window closes.
    ''' </summary>
    <STAThread>
    Public Sub Main(args As String())
        Application.Run(HostWindow.Open(args(0)))
    End Sub

End Module

''' <summary>
''' The main window: an MDI container with a "Setup" menu item and the sequence window.
''' </summary>
Public Class HostWindow
    Inherits Form

    Public ReadOnly Sequence As Profile
    ''' <summary>
    ''' One plug-in for each PlugIn node named as the plug-in, with that node.
    ''' </summary>
    Public ReadOnly PlugIns As New Dictionary(Of IEventDrivenOutputPlugIn, XmlNode)
    Public SequenceWindow As SequenceWindow

    ''' <summary>
    ''' Opens the file (root Program: a sequence; root Profile: a profile), loads the plug-in
    ''' assembly beside this program, initializes a plug-in for each of its PlugIn nodes and shows
    ''' the window. Nothing is started until Play.
    ''' </summary>
    Public Shared Function Open(fileName As String) As HostWindow
        Dim host As New HostWindow(fileName)
        host.Show()
        Return host
    End Function

    Private Sub New(fileName As String)
        fileName = IO.Path.GetFullPath(fileName)
        If Xml.LoadDocument(fileName).DocumentElement.Name = "Profile" Then
            Sequence = New Profile(fileName)
        Else
            Sequence = New EventSequence(fileName)
        End If
        Dim plugInAssembly As Assembly = Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VixenGridEditor.dll"))
        Dim plugInType As Type = plugInAssembly.GetTypes().First(Function(t) GetType(IEventDrivenOutputPlugIn).IsAssignableFrom(t))
        Interfaces.Available("ISystem") = New HostSystem(Me)

        IsMdiContainer = True
        Text = "Vixen (stand-in host) - " & Sequence.Name
        Size = New Size(1000, 700)
        Dim menu As New MenuStrip
        menu.Items.Add("Setup", Nothing, AddressOf SetupPlugIns)
        Controls.Add(menu)
        MainMenuStrip = menu

        For Each node As XmlNode In Sequence.PlugInData.SelectNodes("PlugIn")
            Dim plugIn As IEventDrivenOutputPlugIn = CType(Activator.CreateInstance(plugInType), IEventDrivenOutputPlugIn)
            If node.Attributes("name").Value <> plugIn.Name Then Continue For
            PlugIns.Add(plugIn, node)
        Next
        InitializePlugIns()
    End Sub

    ''' <summary>
    ''' Initializes each plug-in on its node: on opening, before each run and before Setup.
    ''' </summary>
    Public Sub InitializePlugIns()
        For Each plugIn As KeyValuePair(Of IEventDrivenOutputPlugIn, XmlNode) In PlugIns
            plugIn.Key.Initialize(Sequence, New SetupData, plugIn.Value)
        Next
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        SequenceWindow = New SequenceWindow(Me)
        SequenceWindow.Show()
    End Sub

    ''' <summary>
    ''' Runs each plug-in's setup, then saves what the setups wrote into their nodes.
    ''' </summary>
    Private Sub SetupPlugIns(sender As Object, e As EventArgs)
        InitializePlugIns()
        For Each plugIn As IEventDrivenOutputPlugIn In PlugIns.Keys
            plugIn.Setup()
        Next
        Sequence.Save()
    End Sub

    Private Class HostSystem
        Implements ISystem

        Private ReadOnly m_host As HostWindow

        Public Sub New(host As HostWindow)
            m_host = host
        End Sub

        Public Function InstantiateForm(constructor As ConstructorInfo, ParamArray args As Object()) As Form Implements ISystem.InstantiateForm
            Dim form As Form = CType(constructor.Invoke(args), Form)
            form.MdiParent = m_host
            form.Show()
            Return form
        End Function
    End Class

End Class

''' <summary>
''' The sequence window: transport buttons (F5 play, F6 play from here, F7 pause, F8 stop) and
''' the execution point as m:ss. Play while stopped initializes and starts the plug-ins, then
''' sends each frame to them on a UI-thread timer; Stop, the end of the sequence or closing the
''' window shuts them down.
''' </summary>
Public Class SequenceWindow
    Inherits Form

    Private ReadOnly m_host As HostWindow
    Private ReadOnly m_timer As New Timer
    Private ReadOnly m_time As New ToolStripLabel("0:00")
    Private ReadOnly m_stop As ToolStripItem
    Private m_frame As Integer
    ''' <summary>
    ''' True from Play while stopped until the plug-ins are shut down.
    ''' </summary>
    Private m_running As Boolean

    Public Sub New(host As HostWindow)
        m_host = host
        MdiParent = host
        Name = "StandardSequence"
        Text = host.Sequence.Name
        StartPosition = FormStartPosition.Manual
        SetBounds(0, 400, 420, 120)

        Dim container As New ToolStripContainer With {.Dock = DockStyle.Fill}
        Dim execution As New ToolStrip With {.Name = "toolStripExecutionControl"}
        execution.Items.Add("Play (F5)", Nothing, AddressOf Play)
        execution.Items.Add("Play from here (F6)", Nothing, AddressOf Play)
        execution.Items.Add("Pause (F7)", Nothing, AddressOf Pause)
        m_stop = execution.Items.Add("Stop (F8)", Nothing, AddressOf [Stop])
        Dim position As New ToolStrip With {.Name = "ToolStripText"}
        position.Items.Add(New ToolStripLabel("Execution point:"))
        position.Items.Add(m_time)
        container.BottomToolStripPanel.Join(position)
        container.TopToolStripPanel.Join(execution)
        Controls.Add(container)

        Dim sequence As EventSequence = TryCast(host.Sequence, EventSequence)
        If sequence IsNot Nothing Then m_timer.Interval = sequence.EventPeriod
        AddHandler m_timer.Tick, AddressOf SendFrame
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        m_timer.Stop()
        Shutdown()
    End Sub

    ''' <summary>
    ''' While stopped, initializes and starts each plug-in; then plays on (or resumes).
    ''' </summary>
    Private Sub Play(sender As Object, e As EventArgs)
        If Not m_running Then
            m_running = True
            m_host.InitializePlugIns()
            For Each plugIn As IEventDrivenOutputPlugIn In m_host.PlugIns.Keys
                plugIn.Startup()
            Next
        End If
        If TypeOf m_host.Sequence Is EventSequence Then m_timer.Start()
    End Sub

    Private Sub Pause(sender As Object, e As EventArgs)
        m_timer.Stop()
    End Sub

    ''' <summary>
    ''' Stops the frames and goes back to 0:00; the plug-ins are shut down once every handler of
    ''' this click has run, since the playback window handles it too.
    ''' </summary>
    Private Sub [Stop](sender As Object, e As EventArgs)
        m_timer.Stop()
        ShowFrame(0)
        If m_running Then BeginInvoke(New MethodInvoker(AddressOf Shutdown))
    End Sub

    Private Sub Shutdown()
        If Not m_running Then Return
        m_running = False
        For Each plugIn As IEventDrivenOutputPlugIn In m_host.PlugIns.Keys
            plugIn.Shutdown()
        Next
    End Sub

    ''' <summary>
    ''' Sends the current frame's values of each plug-in's from..to channels (1-based, capped at
    ''' the channel count; none where they are unreadable), then moves on a frame; after the last
    ''' frame it clicks Stop.
    ''' </summary>
    Private Sub SendFrame(sender As Object, e As EventArgs)
        Dim sequence As EventSequence = CType(m_host.Sequence, EventSequence)
        If m_frame >= sequence.TotalEventPeriods Then
            m_stop.PerformClick()
            Return
        End If
        For Each plugIn As KeyValuePair(Of IEventDrivenOutputPlugIn, XmlNode) In m_host.PlugIns
            Dim first, last As Integer
            If Not Integer.TryParse(plugIn.Value.Attributes("from")?.Value, first) OrElse Not Integer.TryParse(plugIn.Value.Attributes("to")?.Value, last) Then Continue For
            first -= 1
            last = Math.Min(last, sequence.ChannelCount) - 1
            Dim values(Math.Max(last - first, -1)) As Byte
            For ch As Integer = first To last
                values(ch - first) = sequence.EventValues(ch, m_frame)
            Next
            plugIn.Key.Event(values)
        Next
        ShowFrame(m_frame + 1)
    End Sub

    Private Sub ShowFrame(frame As Integer)
        m_frame = frame
        Dim seconds As Integer = frame * m_timer.Interval \ 1000
        Dim text As String = String.Format("{0}:{1:00}", seconds \ 60, seconds Mod 60)
        If m_time.Text <> text Then m_time.Text = text
    End Sub

End Class
