' Shared helpers for grid setup nodes. They derive a display name from a raw grid name. They find
' a sibling "Adjustable preview" plug-in node, read the Playback node for this setup from the
' sequence file saved on disk, and load a bitmap that no longer needs its source stream.
Imports System.Xml

Public Class GridHelpers

    ''' <summary>
    ''' Removes the "[...]" text that StrBtwn finds, then the "#" suffix when SafeInt reads it as a
    ''' number of 0 or more. If nothing is left, the name falls back to "Grid " plus the setup
    ''' node's id attribute.
    ''' </summary>
    Public Shared Function GetGridName(ByRef setupNode As XmlNode, grname As String) As String
        Dim gn As String = grname.StrBtwn("[", "]")

        If Not String.IsNullOrEmpty(gn) Then
            grname = grname.Replace("[" & gn & "]", String.Empty).Trim
        End If
        gn = grname.RightOf("#", False)
        If gn.SafeInt(-1, -1) >= 0 Then
            grname = grname.Replace("#" & gn, String.Empty).Trim
        End If
        If String.IsNullOrEmpty(grname) Then grname = "Grid " & setupNode.Attributes("id").Value
        Return grname
    End Function

    Public Shared Function FindAdjustablePreview(ByRef setupNode As XmlNode) As XmlNode
        Dim needsImage As Boolean = False ' note:  we only use a preview if it has a background image
        Dim bestPossible As XmlNode = Nothing
        For Each preview As XmlNode In setupNode.ParentNode.SelectNodes("PlugIn[@name='Adjustable preview']")
            If bestPossible Is Nothing Then
                bestPossible = preview
            End If
            ' needsImage is False, so OrElse short-circuits and the first matching preview is
            ' returned at once. bestPossible is only reached when there is no match, and then it
            ' is Nothing.
            If Not needsImage OrElse preview.SelectSingleNode("BackgroundImage").InnerText.Length > 0 Then
                Return preview
            End If
        Next
        Return bestPossible
    End Function

    Public Shared Function xGetSequenceNode(ByRef seq As Vixen.EventSequence, ByRef setupNode As XmlNode, name As String, Optional always As Boolean = True) As XmlNode
        ' The file is loaded from disk on every call, so the result reflects the saved sequence,
        ' not unsaved edits. Item(0) is Nothing when no plug-in has this id.
        Dim plugInNode As XmlNode = Vixen.Xml.LoadDocument(seq.FileName).DocumentElement.SelectNodes(String.Format("/Program/PlugInData/PlugIn[@id='{0}']", setupNode.Attributes("id").Value)).Item(0)
        If always Then
            Return Vixen.Xml.GetNodeAlways(plugInNode, "Playback")
        Else
            Return plugInNode.SelectSingleNode("Playback")
        End If
    End Function

    ''' <summary>
    ''' A bitmap read from a stream needs the stream for as long as it lives, so this returns a
    ''' copy that does not.
    ''' </summary>
    Public Shared Function LoadBitmap(data As Byte()) As Bitmap
        ' The copy is made while ms and src are still open. Both are disposed on leaving the
        ' block.
        Using ms As New IO.MemoryStream(data), src As New Bitmap(ms)
            Return New Bitmap(src)
        End Using
    End Function

End Class
