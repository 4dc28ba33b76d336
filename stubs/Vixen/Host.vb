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
    ''' the window.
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
            plugIn.Initialize(Sequence, New SetupData, node)
            PlugIns.Add(plugIn, node)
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
''' the execution point as m:ss. Playing sends each frame to the plug-ins on a UI-thread timer.
''' Opening it starts the plug-ins; closing it shuts them down and saves the file.
''' </summary>
Public Class SequenceWindow
    Inherits Form

    Private ReadOnly m_host As HostWindow
    Private ReadOnly m_timer As New Timer
    Private ReadOnly m_time As New ToolStripLabel("0:00")
    Private m_frame As Integer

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
        execution.Items.Add("Stop (F8)", Nothing, AddressOf [Stop])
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

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        For Each plugIn As IEventDrivenOutputPlugIn In m_host.PlugIns.Keys
            plugIn.Startup()
        Next
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        m_timer.Stop()
        For Each plugIn As IEventDrivenOutputPlugIn In m_host.PlugIns.Keys
            plugIn.Shutdown()
        Next
        m_host.Sequence.Save()
    End Sub

    Private Sub Play(sender As Object, e As EventArgs)
        If TypeOf m_host.Sequence Is EventSequence Then m_timer.Start()
    End Sub

    Private Sub Pause(sender As Object, e As EventArgs)
        m_timer.Stop()
    End Sub

    Private Sub [Stop](sender As Object, e As EventArgs)
        m_timer.Stop()
        ShowFrame(0)
    End Sub

    ''' <summary>
    ''' Sends the current frame's values of each plug-in's from..to channels (1-based, capped at
    ''' the channel count), then moves on a frame; after the last frame it stops.
    ''' </summary>
    Private Sub SendFrame(sender As Object, e As EventArgs)
        Dim sequence As EventSequence = CType(m_host.Sequence, EventSequence)
        If m_frame >= sequence.TotalEventPeriods Then
            [Stop](sender, e)
            Return
        End If
        For Each plugIn As KeyValuePair(Of IEventDrivenOutputPlugIn, XmlNode) In m_host.PlugIns
            Dim first As Integer = Integer.Parse(plugIn.Value.Attributes("from").Value) - 1
            Dim last As Integer = Math.Min(Integer.Parse(plugIn.Value.Attributes("to").Value), sequence.ChannelCount) - 1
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
