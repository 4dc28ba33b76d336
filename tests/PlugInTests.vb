Imports System.IO

''' <summary>
''' The plug-in as the stand-in host loads and calls it.
''' </summary>
Public Class PlugInTests

    ''' <summary>
    ''' Single throws unless the host holds exactly one plug-in, so these tests depend on the grid
    ''' editor being the only plug-in loaded.
    ''' </summary>
    Private Shared Function PlugInOf(host As HostWindow) As VixenGridEditorPlugin
        Return CType(host.PlugIns.Keys.Single, VixenGridEditorPlugin)
    End Function

    Private Shared Function LogOf(host As HostWindow) As String
        ' The plug-in's log is expected next to the sequence file, under the name grid.log.
        Return Path.Combine(Path.GetDirectoryName(host.Sequence.FileName), "grid.log")
    End Function

    <Fact>
    Public Sub ListsItselfWithNoHardware()
        OnUi(Sub()
                 ' The plug-in is read through IEventDrivenOutputPlugIn, so the checks see the
                 ' members the host sees, and an empty HardwareMap means it reports no hardware.
                 Dim plugIn As IEventDrivenOutputPlugIn = PlugInOf(OpenSample())
                 Assert.Equal("Grid Editor", plugIn.Name)
                 Assert.Equal("Grid Editor", plugIn.ToString)
                 Assert.Equal("Grid editor for Vixen", plugIn.Description)
                 Assert.StartsWith("DIYC::lightfan", plugIn.Author)
                 Assert.Empty(plugIn.HardwareMap)
             End Sub)
    End Sub

    <Fact>
    Public Sub InitializeReadsTheChannelRangeAndAddsTheBackgroundImage()
        OnUi(Sub()
                 Dim host As HostWindow = OpenSample(Sub(doc)
                                                         Dim node As XmlNode = doc.SelectSingleNode("//PlugIn[@name='Grid Editor']")
                                                         node.Attributes("from").Value = "4"
                                                         node.Attributes("to").Value = "9"
                                                         ' With BackgroundImage removed, Initialize puts one
                                                         ' back into the plug-in's node, which the last
                                                         ' assertion finds through host.PlugIns.
                                                         node.RemoveChild(node.SelectSingleNode("BackgroundImage"))
                                                     End Sub)
                 Dim plugIn As VixenGridEditorPlugin = PlugInOf(host)
                 ' m_channels holds all 96 channels of the sequence, not just the six of the
                 ' configured range.
                 Assert.Equal(96, GetField(Of List(Of Channel))(plugIn, "m_channels").Count)
                 ' The attributes are one-based while the fields are zero-based, so from 4 and to
                 ' 9 become m_startChannel 3 and m_endChannel 8.
                 Assert.Equal(3, GetField(Of Integer)(plugIn, "m_startChannel"))
                 Assert.Equal(8, GetField(Of Integer)(plugIn, "m_endChannel"))
                 Pump(300)
                 ' The log line repeats the zero-based range together with the sequence's channel
                 ' count.
                 Assert.Contains("initialize 1: start ch 3, end ch 8, seq ch 96", File.ReadAllText(LogOf(host)))
                 Assert.NotNull(host.PlugIns.Values.Single.SelectSingleNode("BackgroundImage"))
             End Sub)
    End Sub

    <Fact>
    Public Sub InitializeWarnsOfARangePastTheChannelsAndCapsIt()
        OnUi(Sub()
                 ' Once on opening, once on Play.
                 Dialogs.Expect(Reply(DialogResult.OK, "configured to use 97 channels, but there are only 96 available"),
                                Reply(DialogResult.OK, "configured to use 97 channels, but there are only 96 available"))
                 ' A "to" of 97 is one past the sample's 96 channels, so the end is capped at
                 ' index 95 and the window title shows the range 1..96.
                 Dim playback As GridEditorPlayback = OpenPlayback(Sub(doc) doc.SelectSingleNode("//PlugIn[@name='Grid Editor']").Attributes("to").Value = "97")
                 Assert.Equal(95, GetField(Of Integer)(PlugInOf(CType(playback.MdiParent, HostWindow)), "m_endChannel"))
                 Assert.Contains("Matrix [1: 1..96]", playback.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub SetupOpensTheDialogOnTheChannelRangeOfANewGrid()
        OnUi(Sub()
                 Dim caption As String = Nothing
                 ' With no Display node the message shows that the range covers the whole
                 ' sequence, zero-based 0 to 95.
                 Dialogs.Expect(Reply(DialogResult.OK, "start 0, end 95, configured channels 96, available channels 96"),
                                Drive(Of GridEditorSetup)(Sub(dialog)
                                                              caption = dialog.Text
                                                              dialog.Close()
                                                          End Sub))
                 OpenSample(Sub(doc)
                                Dim node As XmlNode = doc.SelectSingleNode("//PlugIn[@name='Grid Editor']")
                                node.RemoveChild(node.SelectSingleNode("Display"))
                            End Sub).MainMenuStrip.Items(0).PerformClick()
                 Assert.Equal("Matrix [1..96] - Setup", caption)
             End Sub)
    End Sub

    <Fact>
    Public Sub SetupRefusesASequenceWithNoChannels()
        OnUi(Sub()
                 ' Setup initializes again, so the warning comes twice.
                 Dialogs.Expect(Reply(DialogResult.OK, "Not enough channels"),
                                Reply(DialogResult.OK, "Not enough channels"),
                                Reply(DialogResult.OK, "The item you are trying to create a preview for has no channels."))
                 Dim host As HostWindow = OpenSample(Sub(doc)
                                                         doc.SelectSingleNode("/Program/Channels").RemoveAll()
                                                         ' EventValues is emptied along with the channels, so
                                                         ' the sequence has no event data for channels it no
                                                         ' longer has.
                                                         doc.SelectSingleNode("/Program/EventValues").InnerText = String.Empty
                                                     End Sub)
                 ' Only replies are expected here and no Drive step, so Setup ends with the
                 ' preview message instead of opening GridEditorSetup.
                 host.MainMenuStrip.Items(0).PerformClick()
             End Sub)
    End Sub

    <Fact>
    Public Sub StartupOpensThePlaybackWindowInTheHost()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenPlayback()
                 Assert.IsType(Of HostWindow)(playback.MdiParent)
                 Assert.True(playback.Visible)
                 Assert.Equal("Matrix [1: 1..96] - Playback", playback.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub StartupOnAProfileOpensAPlaybackWindowWithNoTimeline()
        OnUi(Sub()
                 ' The document element is swapped for a Profile holding the Channels and
                 ' PlugInData nodes moved out of the program, so the host loads a profile rather
                 ' than an EventSequence.
                 Dim playback As GridEditorPlayback = OpenPlayback(Sub(doc)
                                                      Dim profile As XmlNode = doc.CreateElement("Profile")
                                                      For Each part As String In {"Channels", "PlugInData"}
                                                          profile.AppendChild(doc.DocumentElement.SelectSingleNode(part))
                                                      Next
                                                      doc.ReplaceChild(profile, doc.DocumentElement)
                                                  End Sub)
                 Assert.IsNotType(Of EventSequence)(CType(playback.MdiParent, HostWindow).Sequence)
                 Assert.Equal("Matrix [1: 1..96] - Playback", playback.Text)
                 ' A profile has no events to step through, which leaves the timeline track bar's
                 ' Maximum at 0.
                 Assert.Equal(0, GetField(Of MyCustomControls.ToolStripTrackBar)(playback, "timelineToolStripTrackBar").Maximum)
             End Sub)
    End Sub

    <Fact>
    Public Sub EventShowsTheFrameInThePlaybackWindow()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenPlayback()
                 ' The array holds 96 bytes, one per channel of the sample, and pixel n uses bytes
                 ' 3n to 3n+2, so pixel 9 (column 9 mod 8 = 1, row 9 \ 8 = 1) starts at byte 27.
                 Dim values(95) As Byte
                 values(3 * 9) = 200         ' red of the pixel at column 1, row 1
                 values(3 * 9 + 2) = 100     ' its blue
                 PlugInOf(CType(playback.MdiParent, HostWindow)).Event(values)
                 Dim cells As UInteger(,) = GetField(Of UInteger(,))(playback, "m_bkgImageBuffer")
                 ' The expected cell holds 200 (&HC8) in its top two bytes, 0 for green and 100
                 ' (&H64) in its lowest byte, while an unlit cell such as 0,0 stays 0.
                 Assert.Equal(&HC8C80064UI, cells(1, 1))
                 Assert.Equal(0UI, cells(0, 0))
             End Sub)
    End Sub

    <Fact>
    Public Sub StopShutsDownThePlaybackWindowWhichAsksToSave()
        OnUi(Sub()
                 Dim playback As GridEditorPlayback = OpenPlayback()
                 Dim host As HostWindow = CType(playback.MdiParent, HostWindow)
                 Dim before As String = File.ReadAllText(host.Sequence.FileName)
                 ' Changing one event value makes the sequence differ from its file, which is why
                 ' stopping asks to save.
                 CType(host.Sequence, EventSequence).EventValues(0, 50) = 99
                 Dialogs.Expect(Reply(DialogResult.No, "Save"))
                 ' HostItem(host, "F8") is the host's stop item, and stopping disposes the
                 ' playback window, leaving the sequence window as the only MDI child.
                 HostItem(host, "F8").PerformClick()
                 Pump()
                 Assert.True(playback.IsDisposed)
                 Assert.Equal({host.SequenceWindow}, host.MdiChildren)
                 ' No leaves the file as it was.
                 Assert.Equal(before, File.ReadAllText(host.Sequence.FileName))
             End Sub)
    End Sub

    <Fact>
    Public Sub ErrorsAndDebugMessagesGoToTheDebugFile()
        OnUi(Sub()
                 Dialogs.Expect(Reply(DialogResult.OK, "(error 91 in Initialize)"))
                 ' Without the from attribute Initialize fails with a null reference, reported as
                 ' error 91, and the plug-in shows it in a message instead of throwing to the
                 ' host.
                 Dim host As HostWindow = OpenSample(Sub(doc) doc.SelectSingleNode("//PlugIn[@name='Grid Editor']").Attributes.RemoveNamedItem("from"))
                 ' Play initializes again; the node gets no frames and the host plays on.
                 Dialogs.Expect(Reply(DialogResult.OK, "(error 91 in Initialize)"))
                 ' F5 plays the sequence, and m_frame moving past 0 shows that the host kept
                 ' playing after the plug-in failed.
                 HostItem(host, "F5").PerformClick()
                 Pump(300)
                 Assert.InRange(GetField(Of Integer)(host.SequenceWindow, "m_frame"), 1, 59)
                 Dialogs.Expect(Reply(DialogResult.No, "Save"))
                 HostItem(host, "F8").PerformClick()
                 Pump(300)
                 Dim log As String = File.ReadAllText(LogOf(host))
                 ' The log carries the exception message followed by the error number and the
                 ' failing method, and shutdown is logged as well.
                 Assert.Contains("ERROR: Object reference not set to an instance of an object (error 91 in Initialize)", log)
                 Assert.Contains("shutdown 1 at", log)
             End Sub)
    End Sub

End Class
