' Holds the state of a Vixen output plug-in UI form, including designer toolstrip controls, grid
' and background-image buffers, playback timing, notes and an unsaved-changes flag. Dispose tears
' this state down in order: it halts the stopwatch and sequence timer, empties the preview and
' outline dictionaries, drops the playback, notes and settings references, and logs the dirty
' state. It then disposes the component container and the background bitmap before the base form.
Option Compare Text
Option Explicit On
Imports System.Drawing.Bitmap
Imports System.ComponentModel
Imports System.Drawing.Imaging

Partial Public Class GridEditorPlayback
    Inherits Vixen.OutputPlugInUIBase

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The stopwatch is stopped and seqTimer disabled first, so no timer tick fires while the
        ' fields below are being cleared and set to Nothing.
        m_stopwatch.Stop()
        seqTimer.Enabled = False
        m_previewBitmaps.Clear()
        m_outline.Clear()
        m_vixtime = Nothing
        m_vixplay = Nothing
        m_vixstart = Nothing
        m_vixpause = Nothing
        m_vixstop = Nothing
        m_notes = Nothing
        m_seq = Nothing
        m_setupNode = Nothing
        m_notesNode = Nothing
        m_playbackSettings = Nothing
        ' This log shows True when edits are still waiting for a save prompt.
        MyExt.DebugMsg("dispose, dirty? " & (m_dirty = ConfirmChanges) & " " & m_dirtydesc)
        ' components is disposed only on an explicit Dispose call, where disposing is True; when
        ' disposing is False it is left alone.
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        ' The background bitmap is disposed whatever the value of disposing, but only if one was
        ' loaded.
        If Not (m_bkgImageBitmap Is Nothing) Then
            m_bkgImageBitmap.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private toolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Private GradOnOffToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Private toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Private toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Private toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Private durationFXToolStripLabelledUpDown As VixenGridEditor.MyCustomControls.ToolStripLabelledUpDown
    Private editToolStrip As System.Windows.Forms.ToolStrip
    Private drawToolStrip As System.Windows.Forms.ToolStrip
    Private statusToolStripLabel As System.Windows.Forms.ToolStripLabel
    Private currentColorToolStripLabel As System.Windows.Forms.ToolStripButton
    Private statusToolStrip As System.Windows.Forms.ToolStrip
    Private toolStripContainer1 As ToolStripContainer

    Private m_initw As Integer
    Private m_inith As Integer
    Private m_initx As Integer
    Private m_inity As Integer
    Private m_readonly As Boolean
    ' Empty until a Display node gives the grid's size.
    Private m_bkgImageBuffer(-1, -1) As UInteger
    Private m_cellSize As Integer
    Private m_channelBrush As New SolidBrush(Color.Black)
    Private m_channelColors() As Drawing.Color
    Private m_previewBitmaps As New Dictionary(Of Integer, List(Of UInteger))
    Private m_bkgImageBitmap As Image
    Private m_startChannel As Integer
    Private m_endChannel As Integer
    Private m_bkimgScroll() As Integer
    Private m_channelPen As New Pen(Color.Black)
    Private m_outline As New Dictionary(Of UInteger, List(Of Integer))
    Private m_chwidth As Integer

    Private m_vixstate As PlaybackState
    Private m_mostrecentstart As Long
    Private m_adjtime As Long
    Private m_curframe As Integer
    Private m_curempty As Boolean
    Private m_recentframe As Integer
    Private m_notes As FixedupSortedList(Of Integer, String)
    Private m_dirty As DialogResult
    ''' <summary>
    ''' m_dirty reuses DialogResult values as a three-way state: None means changes still need a
    ''' confirmation prompt, Cancel means keep them, and No means there are none. For example, while
    ''' m_dirty is DialogResult.None the dispose log prints True.
    ''' </summary>
    Private Const ConfirmChanges As DialogResult = DialogResult.None
    Private Const KeepChanges As DialogResult = DialogResult.Cancel
    Private Const NoChanges As DialogResult = DialogResult.No
    Private ConfirmCopyPaste As Boolean

    Private m_rdiff As Integer
    Private m_gdiff As Integer
    Private m_bdiff As Integer
    Private m_gradstartframe As Integer
    Private m_gradfinishframe As Integer

    Private m_selectedPalette As ToolStripMenuItem

End Class
