' Finds the host's playback buttons and execution-time label on the MDI sibling window that shows
' the same sequence, and wraps an EventSequence so reads and writes survive a missing sequence or
' out-of-range indices. FindVixenControls fills the m_vix* fields, which keep their values between
' calls. MySequence guards every index before it reaches the underlying sequence. MouseTracker
' records the last pointer position and buttons, and the renderer drops the toolstrip border. With
' Option Compare Text, the "=" and "<>" string tests below ignore case.
Option Compare Text
Imports VixenGridEditor.MyExt
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports Vixen
Partial Public Class GridEditorPlayback
    Inherits OutputPlugInUIBase

    Private Class MouseTracker
        Public xy As Point
        Public mb As MouseButtons
        Public Sub Clear()
            ' Setting -1 means any later non-negative position reports as moved.
            xy.X = -1 : xy.Y = -1
        End Sub
        Public Sub Save(ByVal x As Integer, ByVal y As Integer, ByVal mb As MouseButtons)
            xy.X = x : xy.Y = y : Me.mb = mb
        End Sub
        Public Function IsMoved(ByVal x As Integer, ByVal y As Integer, ByVal mb As MouseButtons) As Boolean
            ' Moved means the position differs or the button set changed. Saving (10,5,Left) and
            ' then testing (10,5,Right) returns True.
            Return xy.X <> x Or xy.Y <> y Or mb <> Me.mb
        End Function
    End Class

    ''' <summary>
    ''' These are set only by FindVixenControls and are never cleared, so a partial find from an
    ''' earlier call still counts toward a later success.
    ''' </summary>
    Private WithEvents m_vixplay As ToolStripItem, m_vixstart As ToolStripItem, m_vixpause As ToolStripItem, m_vixstop As ToolStripItem, m_vixtime As ToolStripLabel
    Private Enum PlaybackState
        Running = 0
        Paused = 1
        Stopped = 2
    End Enum

    Public Class myToolstripRenderer
        Inherits ToolStripProfessionalRenderer
        Protected Overrides Sub OnRenderToolStripBorder(e As System.Windows.Forms.ToolStripRenderEventArgs)
            'no border
        End Sub
    End Class

    ''' <summary>
    ''' The search walks MDI children, then ToolStripContainer, then ToolStripPanel, then ToolStrip.
    ''' It returns True as soon as the four buttons and the time label have all been found,
    ''' whichever strip completes them.
    ''' </summary>
    Private Function FindVixenControls() As Boolean
        If Me.MdiParent Is Nothing OrElse Me.MdiParent.MdiChildren Is Nothing Then Return False
        For Each child As Form In Me.MdiParent.MdiChildren
            If child.Controls Is Nothing Then Continue For
            If child.Name <> "StandardSequence" Then Continue For
            ' Only the sequence window whose caption matches this sequence's name is searched, so
            ' windows of other open sequences are skipped.
            If child.Text <> m_seq.Name Then Continue For
            For Each c As Control In child.Controls     'ToolStripContainer has both toolstrips (horiz/vert) & statusbar
                If TypeOf c Is ToolStripContainer Then
                    For Each p As Control In c.Controls     '2 ToolStripPanel
                        If TypeOf p Is ToolStripPanel Then
                            For Each ts As Control In p.Controls
                                If TypeOf ts Is ToolStrip Then
                                    If ts.Name = "ToolStripText" Then
                                        ' The time label has no recognisable text of its own, so
                                        ' it is found by position: it is the label that follows
                                        ' the "Execution point:" label.
                                        Dim timeIsNext As Boolean = False
                                        For Each tsi In CType(ts, ToolStrip).Items
                                            If TypeOf tsi Is ToolStripLabel Then
                                                If timeIsNext Then
                                                    m_vixtime = CType(tsi, ToolStripLabel)
                                                    ' If the buttons are not yet known, scanning of this
                                                    ' strip stops, but the label is kept. If the
                                                    ' execution strip comes later, its check at the end
                                                    ' can then succeed.
                                                    If m_vixplay Is Nothing Or m_vixstart Is Nothing Then Exit For
                                                    If m_vixpause Is Nothing Or m_vixstop Is Nothing Then Exit For
                                                    Return True     'basic stuff found : or added to future needs
                                                Else
                                                    If CType(tsi, ToolStripLabel).Text = "Execution point:" Then
                                                        timeIsNext = True     'next label has time
                                                    End If
                                                End If
                                            End If
                                        Next
                                    ElseIf ts.Name = "toolStripExecutionControl" Then
                                        For Each tsi As ToolStripItem In CType(ts, ToolStrip).Items
                                            ' Buttons are recognised by their function-key hint in
                                            ' the text: F5 play, F6 start, F7 pause, F8 stop. An
                                            ' item whose text holds none of these is skipped.
                                            If tsi.Text.IndexOf("F5") <> -1 Then
                                                m_vixplay = tsi
                                            ElseIf tsi.Text.IndexOf("F6") <> -1 Then
                                                m_vixstart = tsi
                                            ElseIf tsi.Text.IndexOf("F7") <> -1 Then
                                                m_vixpause = tsi
                                            ElseIf tsi.Text.IndexOf("F8") <> -1 Then
                                                m_vixstop = tsi
                                            End If
                                            If m_vixplay Is Nothing Or m_vixstart Is Nothing Then Continue For
                                            If m_vixpause Is Nothing Or m_vixstop Is Nothing Then Continue For
                                            ' All four buttons are known but the label is not, so
                                            ' the strip is left. The search goes on, and the text
                                            ' strip may supply the label later.
                                            If m_vixtime Is Nothing Then Exit For
                                            Return True     'basic stuff found : or added to future needs
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Every member works even when constructed with Nothing, returning fixed defaults instead of
    ''' throwing.
    ''' </summary>
    Private Class MySequence
        Private m_seq As EventSequence = Nothing
        Sub New(ByVal seq As EventSequence)
            m_seq = seq
        End Sub
        Public ReadOnly Property EventPeriod() As Integer
            Get
                If m_seq IsNot Nothing Then Return m_seq.EventPeriod
                ' Default period of 50 when no sequence is attached.
                Return 50
            End Get
        End Property
        Public ReadOnly Property TotalEventPeriods() As Integer
            Get
                If m_seq IsNot Nothing Then Return m_seq.TotalEventPeriods
                ' One frame rather than zero when no sequence is attached.
                Return 1
            End Get
        End Property
        Public ReadOnly Property Name() As String
            Get
                If m_seq IsNot Nothing Then Return m_seq.Name
                Return "dunno"
            End Get
        End Property
        Public ReadOnly Property LoadableData() As LoadableData
            Get
                If m_seq IsNot Nothing Then Return m_seq.LoadableData
                Return New LoadableData
            End Get
        End Property
        Default Public ReadOnly Property Channels(ByVal inx As Integer) As Channel
            Get
                If m_seq IsNot Nothing Then
                    ' A bad index yields a fresh placeholder Channel that is not part of the
                    ' sequence, so changes made to it are lost.
                    If IsBadChannelIndex(inx) Then Return New Channel("bad inx", 0)    'avoid exceptions/aborts
                    Return m_seq.Channels(inx)
                End If
                Return New Channel("nullch", 0)
            End Get
        End Property
        Public Property EventValues(ByVal chofs As Integer, ByVal frame As Integer) As Byte
            Get
                If m_seq IsNot Nothing Then
                    ' For example, with ChannelCount 8, chofs 8 fails the check and logs "bad ch
                    ' inx: 8/8", and the getter returns 0.
                    If IsBadChannelIndex(chofs) Then Return 0                           'avoid exceptions/aborts
                    If IsBadFrameIndex(frame) Then Return 0                             'avoid exceptions/aborts
                    Return m_seq.EventValues(chofs, frame)
                End If
                Return 0
            End Get
            Set(ByVal newval As Byte)
                If m_seq IsNot Nothing Then
                    ' An out-of-range write is dropped without a sign apart from the debug
                    ' message.
                    If IsBadChannelIndex(chofs) Then Return                             'avoid exceptions/aborts
                    If IsBadFrameIndex(frame) Then Return                               'avoid exceptions/aborts
                    m_seq.EventValues(chofs, frame) = newval
                End If
            End Set
        End Property
        ''' <summary>
        ''' This dereferences m_seq, so callers must first check that it is not Nothing, as every
        ''' caller here does.
        ''' </summary>
        Private Function IsBadChannelIndex(ByVal inx As Integer) As Boolean
            If inx >= 0 And inx < m_seq.ChannelCount Then Return False
            DebugMsg(String.Format("bad ch inx: {0}/{1}", inx, m_seq.ChannelCount))
            Return True
        End Function
        Private Function IsBadFrameIndex(ByVal frame As Integer) As Boolean
            ' Valid frames run from 0 to TotalEventPeriods - 1.
            If frame >= 0 And frame < m_seq.TotalEventPeriods Then Return False
            DebugMsg(String.Format("bad fr inx: {0}/{1}", frame, m_seq.TotalEventPeriods))
            Return True
        End Function
        Public Sub Save()
            ' Without a sequence there is nothing to persist, so the call does nothing.
            If m_seq IsNot Nothing Then m_seq.Save()
        End Sub
    End Class
End Class
