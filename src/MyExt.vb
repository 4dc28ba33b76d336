Option Compare Text
Option Strict On
Imports System.Windows.Forms

''' <summary>
''' Shared state for the buffered debug log: the pending text, a line counter, a stopwatch for
''' timestamps and a timer that writes the buffer out.
''' </summary>
Module MyExt
    Dim m_count As Integer = 0
    WithEvents m_autoflush As New Timer
    Dim m_stopwatch As New Stopwatch
    Dim m_buffer As String = String.Empty
    ''' <summary>
    ''' Logging is off while this is empty; DebugMsg then does nothing.
    ''' </summary>
    Public DebugFile As String = String.Empty

    ''' <summary>
    ''' A split button's Tag is checked before the general ToolStripItem case because MakeSticky
    ''' stores the chosen item's name there.
    ''' </summary>
    Function [NameOf](ctl As Object) As String
        If ctl Is Nothing Then Return "unknown"
        If TypeOf (ctl) Is ToolStripSplitButton Then
            If DirectCast(ctl, ToolStripSplitButton).Tag IsNot Nothing Then
                Return DirectCast(ctl, ToolStripSplitButton).Tag.ToString
            End If
        End If
        If TypeOf (ctl) Is ToolStripItem Then Return DirectCast(ctl, ToolStripItem).Name
        If TypeOf (ctl) Is Control Then Return DirectCast(ctl, Control).Name
        If TypeOf (ctl) Is Form Then Return DirectCast(ctl, Form).Name
        Return ctl.ToString
    End Function

    ''' <summary>
    ''' Makes the split button show the last picked item's image, and makes NameOf report that
    ''' item's name.
    ''' </summary>
    Sub MakeSticky(menu As ToolStripSplitButton, item As Object)
        If Not TypeOf (item) Is ToolStripMenuItem Then Exit Sub
        menu.Image = DirectCast(item, ToolStripMenuItem).Image
        menu.Tag = DirectCast(item, ToolStripMenuItem).Name
    End Sub

    Function IsShiftOn() As Boolean
        Return (Control.ModifierKeys And Keys.Shift) <> 0
    End Function

    <System.Runtime.CompilerServices.Extension()> Function Left(ByVal str As System.String, ByVal len As Integer) As String
        ' truncate string to len chars
        Return str.Substring(0, Math.Min(str.Length, len))
    End Function
    ''' <summary>
    ''' Example: "abcdef".Right(2) gives "ef"; a len at or beyond the length gives the whole
    ''' string.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function Right(ByVal str As System.String, ByVal len As Integer) As String
        ' return all text after the first len-th character (len from end)
        Return str.Substring(Math.Max(str.Length - len, 0))
    End Function
    <System.Runtime.CompilerServices.Extension()> Function LeftOf(ByVal str As System.String, ByVal delim As String) As String
        ' return all text before the first occurence of delimeter (or everything if missing)
        Dim idx = str.IndexOf(delim, StringComparison.OrdinalIgnoreCase)
        If idx = -1 Then Return str 'not found, return the entire string
        Return str.Substring(0, idx)
    End Function
    ''' <summary>
    ''' Example: "a=b=c".RightOf("=") gives "b=c", or "=b=c" when wantdelim is set.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function RightOf(ByVal str As System.String, ByVal delim As String, Optional ByVal wantdelim As Boolean = False) As String
        ' return all text after the first occurrence of delimiter (or a blank string)
        Dim idx = str.IndexOf(delim, StringComparison.OrdinalIgnoreCase)
        If idx = -1 Then Return String.Empty 'return empty string if delim not found
        If wantdelim Then Return str.Substring(idx)
        Return str.Substring(idx + delim.Length)
    End Function
    <System.Runtime.CompilerServices.Extension()> Function StrBtwn(ByVal str As System.String, ByVal deliml As String, ByVal delimr As String) As String
        ' return all text after first delim but before second delim.
        ' returns end of string if delimr is missing, or blank string if deliml is missing
        Dim idxl = str.IndexOf(deliml, StringComparison.OrdinalIgnoreCase)
        If idxl = -1 Then Return String.Empty 'return empty string if deliml not found
        ' The right delimiter is searched for only after the left one, so both may be the same
        ' text: "a|b|c" with "|" and "|" gives "b".
        Dim idxr As Integer = str.IndexOf(delimr, idxl + deliml.Length, StringComparison.OrdinalIgnoreCase)
        ' if delimr not found, return all text after deliml
        If idxr = -1 Then Return str.Substring(idxl + deliml.Length)
        Return str.Substring(idxl + deliml.Length, idxr - idxl - deliml.Length)
    End Function
    ''' <summary>
    ''' Both values are evaluated before the call, and the result is an Object that callers must
    ''' convert.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function IIf(ByVal yesno As Boolean, ByVal trueval As Object, ByVal falseval As Object) As Object
        If yesno Then Return trueval
        Return falseval
    End Function
    ''' <summary>
    ''' A whitespace-only string trims to empty, fails to parse and returns errval, not nullval;
    ''' overflow also returns errval.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function SafeInt(ByVal intstr As String, ByVal nullval As Integer, ByVal errval As Integer) As Integer
        ' convert a string into an integer. 
        ' returns "nullval" if the string is empty
        ' returns "errval" if the string can not be converted to an integer
        Dim rval As Integer
        If String.IsNullOrEmpty(intstr) Then Return nullval
        Try
            rval = Integer.Parse(intstr.Trim)
        Catch ex As Exception
            rval = errval
        End Try
        Return rval
    End Function
    <System.Runtime.CompilerServices.Extension()> Function SafeLong(ByVal intstr As String, ByVal nullval As Long, ByVal errval As Long) As Long
        ' convert a string into an integer. 
        ' returns "nullval" if the string is empty
        ' returns "errval" if the string can not be converted to an integer
        Dim rval As Long
        If String.IsNullOrEmpty(intstr) Then Return nullval
        Try
            rval = Long.Parse(intstr.Trim)
        Catch ex As Exception
            rval = errval
        End Try
        Return rval
    End Function
    <System.Runtime.CompilerServices.Extension()> Function toHex(ByVal str As String) As String
        Return String.Concat(str.Select(Function(c) AscW(c).ToString("x2")))
    End Function

    ''' <summary>
    ''' A maxlen of 0 means no limit. Cut text gets " ..." added, so maxlen 5 on "abcdefgh"
    ''' gives "abcde ...".
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function SafeInner(ByVal node As Xml.XmlNode, ByVal defval As String, Optional maxlen As Integer = 0) As String
        If node Is Nothing OrElse node.InnerText Is Nothing Then Return defval
        If maxlen = 0 Or node.InnerText.Length <= maxlen Then Return node.InnerText
        Return node.InnerText.Substring(0, maxlen) & " ..."
    End Function
    <System.Runtime.CompilerServices.Extension()> Function SafeOuter(ByVal node As Xml.XmlNode, ByVal defval As String, Optional maxlen As Integer = 0) As String
        If node Is Nothing OrElse node.OuterXml Is Nothing Then Return defval
        If maxlen = 0 Or node.OuterXml.Length <= maxlen Then Return node.OuterXml
        Return node.OuterXml.Substring(0, maxlen) & " ..."
    End Function
    ''' <summary>
    ''' Both ends are inclusive; if minval exceeds maxval the result is always False.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Function IsBtwn(ByVal cmpval As Integer, ByVal minval As Integer, ByVal maxval As Integer) As Boolean
        Return cmpval >= minval And cmpval <= maxval
    End Function

    ''' <summary>
    ''' Messages are gathered in memory and written by the timer about 100 ms after the first
    ''' one, so a burst costs one file append. The stopwatch starts with the first message, so
    ''' it shows T+0.000; 12345 ms shows as T+12.345.
    ''' </summary>
    Sub DebugMsg(ByVal msg As String)
        If String.IsNullOrEmpty(DebugFile) Then Exit Sub
        m_count += 1
        m_buffer &= String.Format("{0} [T+{1}.{2:D3}] {3}{4}", m_count, m_stopwatch.ElapsedMilliseconds \ 1000, m_stopwatch.ElapsedMilliseconds Mod 1000, msg, vbNewLine)
        If Not m_autoflush.Enabled Then
            m_autoflush.Interval = 100
            m_autoflush.Enabled = True
        End If
        If Not m_stopwatch.IsRunning Then m_stopwatch.Start()
    End Sub
    ''' <summary>
    ''' The timer is disabled first so each batch is written once; the next DebugMsg re-arms it.
    ''' </summary>
    Private Sub DebugFlush(ByVal sender As Object, ByVal ea As EventArgs) Handles m_autoflush.Tick
        On Error GoTo L0
        m_autoflush.Enabled = False
        Dim w As IO.StreamWriter = IO.File.AppendText(DebugFile)
        w.Write(m_buffer)
        m_buffer = String.Empty
        w.Close()
        Exit Sub
L0:
        ' On failure the buffer is kept, so these lines are written again with the next
        ' successful flush.
        MessageBox.Show(m_buffer, "DEBUG", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' Repeats are folded: 05 05 05 05 07 gives "x05 *4 x07", where the count includes the byte
    ''' already printed. A run of two prints the byte twice, and the last byte is always printed
    ''' separately. Each entry is four characters, so output stops after roughly MaxLen entries.
    ''' </summary>
    Function DumpHex(ByRef buf As Byte(), ByVal ActualLen As Integer, ByVal MaxLen As Integer) As String
        ' This function dumps the hex value of the byte array, skipping repeats
        ' It doesn't dump out more than 4*MaxLen characters.
        Dim oBuf As New System.Text.StringBuilder
        Dim lastval As Byte, lastcnt As Integer

        lastval = 0
        lastcnt = 0
        For idx = 1 To ActualLen
            If idx > 1 And idx < ActualLen And buf(idx - 1) = lastval Then
                lastcnt += 1
            Else
                If lastcnt > 2 Then
                    oBuf.AppendFormat("*{0} ", lastcnt)
                ElseIf lastcnt = 2 Then
                    oBuf.AppendFormat("x{0:X2} ", lastval)
                End If
                oBuf.AppendFormat("x{0:X2} ", buf(idx - 1))
                If oBuf.Length > (4 * MaxLen) Then
                    oBuf.Append(" ...")
                    Exit For
                End If
                lastval = buf(idx - 1)
                lastcnt = 1
            End If
        Next
        Return oBuf.ToString
    End Function

    ''' <summary>
    ''' root is a file path. ".\" resolves against its folder and "..\" against that folder's
    ''' parent, so root "C:\a\b\f.xml" with "..\x" gives "C:\a\x". Only one leading "..\" is
    ''' resolved.
    ''' </summary>
    Function Rel2Abs(ByVal path As String, ByVal root As String) As String
        If path.StartsWith("..\") Then
            Return IO.Path.Combine(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(root)), path.Substring(3))
        ElseIf path.StartsWith(".\") Then
            Return IO.Path.Combine(IO.Path.GetDirectoryName(root), path.Substring(2))
        Else
            Return path
        End If
    End Function


End Module
