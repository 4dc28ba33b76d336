Option Compare Text

Imports System.Windows.Forms.Design

Namespace MyCustomControls

    ''' <summary>
    ''' Text box that selects all its text on entry and raises TextChangedAndLostFocus on leaving
    ''' only when the text differs from what it held on entry.
    ''' </summary>
    <ComponentModel.DesignerCategory("code")> _
    <System.Runtime.InteropServices.ComVisible(True)> _
    <ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.All)> _
    Public Class AutoSelectTextBox
        Inherits TextBox
        Public Event TextChangedAndLostFocus(sender As Object, e As EventArgs)
        Dim m_savedtext As String
        ''' <summary>
        ''' Set while a handler runs, so the focus events raised again by Focus() or by clearing
        ''' ActiveControl are ignored instead of recursing.
        ''' </summary>
        Dim m_busy As Boolean = False

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property TextSilentlyChange As String ' no evemt raised
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                Enabled = False
                MyBase.Text = value
                ' Saving the new text as the baseline means the next leave sees no change and
                ' raises no event.
                m_savedtext = value
                ' The control is left enabled afterwards even if it was disabled before.
                Enabled = True
            End Set
        End Property

        Private Sub start_edit(sender As Object, e As EventArgs) Handles Me.Enter, Me.GotFocus
            If m_busy Then Exit Sub
            m_busy = True
            If FindForm.ActiveControl Is Nothing OrElse FindForm.ActiveControl.Name <> Name Then Focus() ' just in case this wasn't initiated by the tab key, or keyboard (only) 
            m_savedtext = Me.Text
            If CanSelect Then
                HideSelection = False
                SelectAll()
            End If
            m_busy = False
        End Sub

        Private Sub edit(sender As Object, e As EventArgs) Handles Me.Click
            If m_busy Then Exit Sub
            m_busy = True
            ' A click that leaves a selection widens it to the whole text; a click that only
            ' places the caret keeps it.
            If CanSelect AndAlso SelectionLength > 0 Then
                SelectAll()
            End If
            m_busy = False
        End Sub

        Private Sub finish_edit(sender As Object, e As EventArgs) Handles Me.Leave, Me.LostFocus
            If m_busy Then Exit Sub
            m_busy = True
            ' Clearing ActiveControl fires Leave and LostFocus again; m_busy stops that re-entry.
            If FindForm.ActiveControl IsNot Nothing AndAlso FindForm.ActiveControl.Name = Name Then ' just knock it off the parent form
                FindForm.ActiveControl = Nothing
            End If
            If CanSelect Then
                HideSelection = True
            End If
            ' Option Compare Text makes this comparison case-insensitive, so an edit that only
            ' changes letter case raises no event.
            If Text <> m_savedtext Then
                m_savedtext = Text
                RaiseEvent TextChangedAndLostFocus(sender:=sender, e:=e)
            End If
            m_busy = False
        End Sub

        Private Sub oncr(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
            ' Only a carriage return in a box with AcceptsReturn False goes on; running the leave
            ' logic then the entry logic commits the edit as if focus had moved, and the key is
            ' handled so that the box does not replace the selected text with it.
            If Not (CStr(e.KeyChar) = ControlChars.Cr) Or AcceptsReturn Then Exit Sub
            ' we need to leave the field or else it beeps (annoyingly)
            finish_edit(sender:=sender, e:=e)
            start_edit(sender:=sender, e:=e)
            e.Handled = True
        End Sub
    End Class

    ''' <summary>
    ''' Same behaviour as AutoSelectTextBox for a ToolStrip; a ToolStripItem is not a Control, so
    ''' the form is reached through the hosted Control.
    ''' </summary>
    <ComponentModel.DesignerCategory("code")> _
    <System.Runtime.InteropServices.ComVisible(True)> _
    <ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.All)> _
    Public Class AutoSelectToolStripTextBox
        Inherits ToolStripTextBox
        Public Event TextChangedAndLostFocus(sender As Object, e As EventArgs)
        Dim m_savedtext As String
        Dim m_busy As Boolean = False

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property TextSilentlyChange As String ' no evemt raised
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                Enabled = False
                MyBase.Text = value
                m_savedtext = value
                Enabled = True
            End Set
        End Property

        Private Sub start_edit(sender As Object, e As EventArgs) Handles MyBase.Enter, MyBase.GotFocus
            If m_busy Then Exit Sub
            m_busy = True
            If Control.FindForm.ActiveControl Is Nothing OrElse Control.FindForm.ActiveControl.Name <> Name Then Control.FindForm.ActiveControl = Control ' just in case this wasn't initiated by the tab key, or keyboard (only) 
            m_savedtext = MyBase.Text
            If MyBase.CanSelect Then
                HideSelection = False
                SelectAll()
            End If
            m_busy = False
        End Sub

        Private Sub edit(sender As Object, e As EventArgs) Handles MyBase.Click
            If m_busy Then Exit Sub
            m_busy = True
            If MyBase.CanSelect AndAlso SelectionLength > 0 Then
                SelectAll()
            End If
            m_busy = False
        End Sub

        Private Sub finish_edit(sender As Object, e As EventArgs) Handles MyBase.Leave, MyBase.LostFocus
            If m_busy Then Exit Sub
            m_busy = True
            If Control.FindForm.ActiveControl IsNot Nothing AndAlso Control.FindForm.ActiveControl.Name = Name Then ' just knock it off the parent form
                Control.FindForm.ActiveControl = Nothing
            End If
            If CanSelect Then
                HideSelection = True
            End If
            ' This comparison is case-insensitive too, under Option Compare Text.
            If Text <> m_savedtext Then
                m_savedtext = Text
                RaiseEvent TextChangedAndLostFocus(sender:=sender, e:=e)
            End If
            m_busy = False
        End Sub

        Private Sub oncr(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
            If Not (CStr(e.KeyChar) = ControlChars.Cr) Or AcceptsReturn Then Exit Sub
            ' we need to leave the field or else it beeps (annoyingly)
            finish_edit(sender:=sender, e:=e)
            start_edit(sender:=sender, e:=e)
        End Sub
    End Class
End Namespace
