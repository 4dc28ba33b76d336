' Connects the Vixen event-driven output plug-in interface to a GridEditorPlayback form that
' displays channel values. Initialize copies the sequence's channels and reads the channel range
' and log path from the setup node. Startup then has the host's ISystem create the playback form,
' Event forwards each frame of channel bytes to that form, and Shutdown disposes it and releases
' the setup state. Setup opens a modal GridEditorSetup dialog over the same channels and range.
' Errors in each entry point go through ReportError, which logs the error and lets the user abort
' the calling thread.
Option Strict On
Option Explicit On
Option Infer On
Option Compare Text

Imports Vixen
Imports System.Xml

''' <summary>
''' Provides preview functionality.
''' </summary>
Public Class VixenGridEditorPlugin
    Implements Vixen.IEventDrivenOutputPlugIn

    ''' <summary>
    ''' The collection of channels.
    ''' </summary>
    Private m_channels As List(Of Vixen.Channel) = Nothing

    ''' <summary>
    ''' The list of dialogs.
    ''' </summary>
    Private m_dialogList As List(Of System.Windows.Forms.Form)

    ''' <summary>
    ''' The primary playback form.
    ''' </summary>
    Private m_editorPlayback As GridEditorPlayback = Nothing

    ''' <summary>
    ''' The object with which to save and load info.
    ''' </summary>
    Private m_setupData As Vixen.SetupData

    ''' <summary>
    ''' The setup form.
    ''' </summary>
    Private m_setupDialog As GridEditorSetup = Nothing

    ''' <summary>
    ''' The xml node containing the plug-in's setup.
    ''' </summary>
    Private m_setupNode As XmlNode

    ''' <summary>
    ''' The first channel of the preview.
    ''' </summary>
    Private m_startChannel As Int32

    ''' <summary>
    ''' The last channel of the preview.
    ''' </summary>
    Private m_endChannel As Int32

    ''' <summary>
    ''' Path of the log file, taken from the DebugFile setting during Initialize; when it is empty,
    ''' LogMsg writes nothing.
    ''' </summary>
    Private m_logfile As String = String.Empty
    ''' <summary>
    ''' Lock object that serializes appends to the log file when several threads call LogMsg.
    ''' </summary>
    Private ReadOnly LogFileContention As New Object
    ''' <summary>
    ''' Set when Startup runs; LogMsg stamps each entry with the time elapsed since then.
    ''' </summary>
    Private m_starttime As Date

    Private Const m_vixver As String = "2.5.x"

    Public Sub Startup() Implements Vixen.IHardwarePlugin.Startup
        Startup_any()
    End Sub

    Public Sub New()
        ' A failure while creating the lists goes to ReportError instead of propagating out of the
        ' constructor.
        On Error GoTo ErrorHandler
        m_channels = New List(Of Vixen.Channel)
        m_dialogList = New List(Of System.Windows.Forms.Form)
        Return
ErrorHandler:
        ReportError("ctor")
    End Sub

    Public Sub Initialize(ByVal executableObject As Vixen.IExecutable, ByVal setupData As SetupData, ByVal setupNode As System.Xml.XmlNode) Implements Vixen.IEventDrivenOutputPlugIn.Initialize
        On Error GoTo ErrorHandler
        m_seq = executableObject
        m_channels.Clear()
        m_channels.AddRange(executableObject.Channels)

        m_setupData = setupData
        m_setupNode = setupNode
        DebugFile = Rel2Abs(SafeInner(setupNode.SelectSingleNode("DebugFile"), String.Empty, 0), executableObject.FileName)
        m_logfile = DebugFile
        ' The from and to attributes are 1-based; subtracting 1 gives 0-based indices, so from=1
        ' and to=16 give channels 0 through 15.
        m_startChannel = Convert.ToInt32(m_setupNode.Attributes("from").Value) - 1
        m_endChannel = Convert.ToInt32(m_setupNode.Attributes("to").Value) - 1
        DebugMsg("initialize " & m_setupNode.Attributes("id").Value & ": start ch " & m_startChannel & ", end ch " & m_endChannel & ", seq ch " & executableObject.Channels.Count)
        ' Example: with that range and a 10-channel sequence, 15 >= 10, so the message reports 16
        ' channels configured and 10 available, and the end index is capped to 9.
        If m_endChannel >= executableObject.Channels.Count Then ' check for not enough channels
            Dim fewer As String = IIf(m_endChannel - m_startChannel + 1 = 1, "channel", "channels").ToString
            Dim is_are As String = IIf(executableObject.Channels.Count - m_startChannel = 1, "is", "are").ToString
            MessageBox.Show(String.Format("Not enough channels: plug-in is configured to use {0} {1}, but there {3} only {2} available.  Plug-in will continue, but with fewer channels.", m_endChannel - m_startChannel + 1, fewer, executableObject.Channels.Count - m_startChannel, is_are), Me.Name, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Playback continues with the range capped to the sequence's last channel.
            m_endChannel = executableObject.Channels.Count - 1
        End If

        m_setupData.GetBytes(m_setupNode, "BackgroundImage", New Byte() {})
        Return
ErrorHandler:
        ReportError("Initialize")
    End Sub

    Public ReadOnly Property Name() As String Implements Vixen.IPlugIn.Name
        Get
            Return "Grid Editor"
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements Vixen.IPlugIn.Description
        Get
            Return "Grid editor for Vixen"
        End Get
    End Property

    Public ReadOnly Property Author() As String Implements Vixen.IPlugIn.Author
        Get
            Return "DIYC::lightfan (based on Adjustable Preview code by J.Q. Sample)"
        End Get
    End Property

    Public ReadOnly Property HardwareMap() As Vixen.HardwareMap() Implements Vixen.IHardwarePlugin.HardwareMap
        Get
            On Error GoTo ErrorHandler
            ' Returns an empty map, so the plug-in declares no hardware mapping.
            Return New Vixen.HardwareMap() {}
ErrorHandler:
            ReportError("HWMap")
        End Get
    End Property

    Shadows Function ToString() As String Implements Vixen.IPlugIn.ToString
        Return Me.Name
    End Function

    Public Sub Setup() Implements Vixen.ISetup.Setup
        On Error GoTo ErrorHandler
        ' With no channels there is nothing to configure, so the dialog is not shown.
        If m_channels.Count = 0 Then
            MessageBox.Show("The item you are trying to create a preview for has no channels.", "Preview", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' The dialog receives the current 0-based range; it is shown modally and disposed as soon
        ' as it closes.
        m_setupDialog = New GridEditorSetup(Me, m_setupData, m_setupNode, m_channels, m_startChannel, m_endChannel)
        m_setupDialog.ShowDialog()
        m_setupDialog.Dispose()
        Return
ErrorHandler:
        ReportError("Setup")
    End Sub

    Private m_seq As IExecutable = Nothing

    ''' <summary>
    ''' Initialize must run first, because this reads m_setupNode's id attribute and the channel
    ''' list copied there. With no channels no form is created, and Event then ignores every frame.
    ''' </summary>
    Private Sub Startup_any()
        On Error GoTo ErrorHandler
        m_starttime = Date.Now
        DebugMsg("startup " & m_setupNode.Attributes("id").Value & " at " & Date.Now & ", channels: " & m_channels.Count)
        If m_channels.Count = 0 Then
            Return
        End If
10:
        ' The numeric labels before these steps let Erl in ReportError tell which of the three
        ' steps failed.
        Dim sys As ISystem = CType(Vixen.Interfaces.Available("ISystem"), ISystem)
20:
        ' Looks up the five-argument GridEditorPlayback constructor so the host can build the form
        ' through InstantiateForm with the sequence, setup node, channels and range.
        Dim ctor = GetType(GridEditorPlayback).GetConstructor({GetType(IExecutable), GetType(XmlNode), GetType(List(Of Channel)), GetType(Int32), GetType(Int32)})
        DebugMsg("grid startup: seq is a '" & ctor.Name & "'")
30:
        m_editorPlayback = CType(sys.InstantiateForm(ctor, m_seq, m_setupNode, m_channels, m_startChannel, m_endChannel), GridEditorPlayback)
        Return
ErrorHandler:
        ReportError("Startup ")
    End Sub

    Public Sub [Event](ByVal channelValues As Byte()) Implements Vixen.IEventDrivenOutputPlugIn.Event
        On Error GoTo ErrorHandler
        ' Drops frames that arrive before Startup, after Shutdown, or while the form is closing,
        ' so a disposed form is never touched.
        If m_editorPlayback Is Nothing OrElse m_editorPlayback.Disposing OrElse m_editorPlayback.IsDisposed Then Return
        m_editorPlayback.UpdateWith(channelValues)
        Return
ErrorHandler:
        ReportError("Event")
    End Sub


    Public Sub ReportError(where As String)
        ' When the failing code had passed a numeric label, that number is appended to the
        ' location, for example "Startup  at 20".
        If Erl() <> 0 Then where &= " at " & Erl()
        Dim msg As String = Err.Description & String.Format(" (error {0} in {1})", Err.Number, where)
        LogMsg("ERROR: " & msg)
        ' Cancel aborts the current thread, which stops whatever host operation called in; OK
        ' returns, and the calling entry point then exits after its handler.
        If MsgBox(msg & vbCrLf & "Continue execution?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, Me.Name & " ERROR") <> MsgBoxResult.Ok Then Threading.Thread.CurrentThread.Abort()
    End Sub

    Public Sub Shutdown() Implements Vixen.IHardwarePlugin.Shutdown
        On Error GoTo ErrorHandler
        DebugMsg("shutdown " & m_setupNode.Attributes("id").Value & " at " & Date.Now)
        If m_editorPlayback IsNot Nothing Then
            ' Shutdown may be called from a thread other than the form's own; Invoke runs
            ' HideAndDispose on the form's UI thread, as Windows Forms requires.
            If m_editorPlayback.InvokeRequired Then
                m_editorPlayback.Invoke(New MethodInvoker(AddressOf HideAndDispose))
            Else
                HideAndDispose()
            End If
            ' Clearing the field makes any later Event call return early.
            m_editorPlayback = Nothing
        End If
        m_channels.Clear()
        m_setupData = Nothing
        m_setupNode = Nothing
        Return
ErrorHandler:
        ReportError("Shutdown")
    End Sub

    Private Sub HideAndDispose()
        m_editorPlayback.Hide()
        m_editorPlayback.Dispose()
    End Sub

    Public Sub LogMsg(ByRef buf As String)
        On Error Resume Next 'don't want logging to crash the app
        If String.IsNullOrEmpty(m_logfile) Then Return
        Dim now As Date = Date.Now
        Dim elapsed As TimeSpan = now.Subtract(m_starttime)
        ' Example: 65.25 seconds after startup gives "[T+0:01:05.250] " followed by the message
        ' and CRLF.
        Dim outbuf As String = String.Format("[T+{0:D}:{1:D2}:{2:D2}.{3:D3}] {4}{5}", elapsed.Hours, elapsed.Minutes, elapsed.Seconds, elapsed.Milliseconds, buf, vbCrLf)
        SyncLock LogFileContention
            IO.File.AppendAllText(m_logfile, outbuf)
        End SyncLock
    End Sub

End Class
