Imports System.Collections.Concurrent
Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs every test body on one UI thread, opens the stand-in host on a copy of the sample,
''' answers the modal dialogs that the code shows, and reaches private members.
''' </summary>
Friend Module Harness

    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private ReadOnly UiThread As Thread = StartUiThread()

    Private Function StartUiThread() As Thread
        Dim thread As New Thread(Sub()
                                     For Each item As Action In Work.GetConsumingEnumerable()
                                         item()
                                     Next
                                 End Sub)
        thread.IsBackground = True
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Return thread
    End Function

    ''' <summary>
    ''' Runs the body on the UI thread; afterwards every dialog it expected must have come, and
    ''' every window it left open is closed.
    ''' </summary>
    Sub OnUi(body As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim
            Work.Add(Sub()
                         Try
                             Dialogs.Start()
                             body()
                             Dialogs.Finish()
                         Catch ex As ThreadAbortException
                             failure = ex
                             Thread.ResetAbort()
                         Catch ex As Exception
                             failure = ex
                         Finally
                             Dialogs.CloseAll()
                             done.Set()
                         End Try
                     End Sub)
            If Not done.Wait(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("The UI thread is stuck, most likely on a dialog that nothing answers.")
        End Using
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Lets the message loop run for a while.
    ''' </summary>
    Sub Pump(Optional milliseconds As Integer = 100)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Thread.Sleep(5)
        Loop While clock.ElapsedMilliseconds < milliseconds
    End Sub

    ''' <summary>
    ''' Writes the sample sequence, changed as given, to a new folder and opens it in the host.
    ''' </summary>
    Function OpenSample(Optional change As Action(Of XmlDocument) = Nothing) As HostWindow
        Return HostWindow.Open(WriteSample(change))
    End Function

    ''' <summary>
    ''' Opens the sample in the host, plays it and returns the playback window that its Startup
    ''' opened.
    ''' </summary>
    Function OpenPlayback(Optional change As Action(Of XmlDocument) = Nothing) As GridEditorPlayback
        Dim host As HostWindow = OpenSample(change)
        Pump()
        HostItem(host, "F5").PerformClick()
        Pump()
        Dim playback As GridEditorPlayback = host.MdiChildren.OfType(Of GridEditorPlayback).Single
        ' The window's timer finds the host's transport buttons and time label within a tick or two.
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do While GetField(Of ToolStripItem)(playback, "m_vixtime") Is Nothing AndAlso clock.ElapsedMilliseconds < 5000
            Pump(20)
        Loop
        Return playback
    End Function

    ''' <summary>
    ''' The item of the host's sequence window whose text holds the key, such as "F5".
    ''' </summary>
    Function HostItem(host As HostWindow, key As String) As ToolStripItem
        Return Descendants(host.SequenceWindow).OfType(Of ToolStrip).SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text.Contains(key))
    End Function

    Function WriteSample(Optional change As Action(Of XmlDocument) = Nothing) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "grid-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Dim doc As New XmlDocument
        doc.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.vix"))
        If change IsNot Nothing Then change(doc)
        Dim file As String = Path.Combine(folder, "sample.vix")
        doc.Save(file)
        Return file
    End Function

    Function Reload(file As String) As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(file)
        Return doc
    End Function

    Function Member(type As Type, name As String) As MemberInfo
        While type IsNot Nothing
            Dim found As MemberInfo() = type.GetMember(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
            If found.Length > 0 Then Return found(0)
            type = type.BaseType
        End While
        Throw New MissingMemberException(name)
    End Function

    ''' <summary>
    ''' Reads a field, or the property that VB makes of a WithEvents field.
    ''' </summary>
    Function GetField(Of T)(target As Object, name As String) As T
        Dim found As MemberInfo = Member(target.GetType, name)
        If TypeOf found Is PropertyInfo Then Return CType(CType(found, PropertyInfo).GetValue(target), T)
        Return CType(CType(found, FieldInfo).GetValue(target), T)
    End Function

    Sub SetField(target As Object, name As String, value As Object)
        CType(Member(target.GetType, name), FieldInfo).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' Calls the method of that name that takes as many arguments as given.
    ''' </summary>
    Function CallMethod(target As Object, name As String, ParamArray args As Object()) As Object
        Dim type As Type = target.GetType
        While type IsNot Nothing
            For Each method As MethodInfo In type.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                If method.Name = name AndAlso method.GetParameters.Length = args.Length Then
                    Try
                        Return method.Invoke(target, args)
                    Catch ex As TargetInvocationException
                        ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                    End Try
                End If
            Next
            type = type.BaseType
        End While
        Throw New MissingMethodException(name)
    End Function

    Sub Mouse(control As Control, handler As String, button As MouseButtons, x As Integer, y As Integer)
        CallMethod(control, handler, New MouseEventArgs(button, 1, x, y, 0))
    End Sub

End Module

''' <summary>
''' Answers the modal dialogs in the order they come. A test says what it expects with Expect;
''' a dialog that no answer is waiting for fails the test and is cancelled.
''' </summary>
Friend Module Dialogs

    Private ReadOnly Answers As New Queue(Of Action(Of Form))
    Private ReadOnly Failures As New List(Of String)
    Private ReadOnly Handled As New HashSet(Of Form)
    Private WithEvents Watcher As System.Windows.Forms.Timer
    Private Dismissing As Boolean
    ''' <summary>
    ''' Caption and message of every dialog seen in this test.
    ''' </summary>
    Public ReadOnly Seen As New List(Of String)

    Sub Start()
        If Watcher Is Nothing Then Watcher = New System.Windows.Forms.Timer With {.Interval = 20}
        Answers.Clear()
        Failures.Clear()
        Handled.Clear()
        Seen.Clear()
        Dismissing = False
        Watcher.Start()
    End Sub

    Sub Expect(ParamArray answers As Action(Of Form)())
        For Each answer As Action(Of Form) In answers
            Dialogs.Answers.Enqueue(answer)
        Next
    End Sub

    ''' <summary>
    ''' Closes the dialog with that result, after checking that its text holds the given words.
    ''' </summary>
    Function Reply(result As DialogResult, Optional containing As String = "") As Action(Of Form)
        Return Sub(form)
                   If Not Describe(form).Contains(containing) Then Failures.Add("expected '" & containing & "' in " & Describe(form))
                   form.DialogResult = result
               End Sub
    End Function

    ''' <summary>
    ''' Types the text into the dialog's text box and presses its OK button.
    ''' </summary>
    Function Enter(text As String) As Action(Of Form)
        Return Sub(form)
                   Descendants(form).OfType(Of TextBox).First.Text = text
                   Descendants(form).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Types the path into a file dialog's name box and presses Open or Save.
    ''' </summary>
    Function ChooseFile(path As String) As Action(Of Form)
        Return Sub(form)
                   Descendants(form).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                   Descendants(form).OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Works the dialog, which must be of type T, through the given steps.
    ''' </summary>
    Function Drive(Of T As Form)(steps As Action(Of T)) As Action(Of Form)
        Return Sub(form) steps(DirectCast(form, T))
    End Function

    Function Descendants(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    Function Describe(form As Form) As String
        Dim text As FieldInfo = form.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If text Is Nothing Then Return form.Text
        Return form.Text & ": " & CStr(text.GetValue(form))
    End Function

    Private Sub Watch(sender As Object, e As EventArgs) Handles Watcher.Tick
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not form.Modal OrElse Not form.Visible OrElse Handled.Contains(form) Then Continue For
            Handled.Add(form)
            Seen.Add(Describe(form))
            Dim answer As Action(Of Form)
            If Dismissing Then
                answer = Reply(DialogResult.No)
            ElseIf Answers.Count = 0 Then
                ' OK, since Cancel on the plug-in's error box aborts the thread.
                Failures.Add("unexpected dialog: " & Describe(form))
                answer = Reply(DialogResult.OK)
            Else
                answer = Answers.Dequeue()
            End If
            ' The answer runs from the message loop, not inside this tick, so the dialogs that it
            ' opens in turn are answered too.
            form.BeginInvoke(Sub()
                                 Try
                                     answer(form)
                                 Catch ex As Exception
                                     Failures.Add(ex.ToString)
                                     form.DialogResult = DialogResult.Cancel
                                 End Try
                             End Sub)
        Next
    End Sub

    ''' <summary>
    ''' Fails the test when an expected dialog never came or an answer went wrong.
    ''' </summary>
    Sub Finish()
        Pump(50)
        If Answers.Count > 0 Then Failures.Add(Answers.Count & " expected dialog(s) never came; seen: " & String.Join(" | ", Seen))
        If Failures.Count > 0 Then Throw New Xunit.Sdk.XunitException(String.Join(Environment.NewLine, Failures))
    End Sub

    ''' <summary>
    ''' Closes what the test left open, answering No to whatever that asks.
    ''' </summary>
    Sub CloseAll()
        Dismissing = True
        For Each form As Form In Application.OpenForms.Cast(Of Form).Reverse.ToList
            If Not form.IsDisposed AndAlso form.MdiParent Is Nothing AndAlso Not form.Modal Then form.Close()
        Next
        Pump(50)
        Watcher.Stop()
    End Sub

End Module
