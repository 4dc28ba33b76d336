' Stand-in for the host's XML helpers and setup data store: only what the plug-in calls.

''' <summary>
''' Child-element helpers. A child is the first element of the given name under the node.
''' </summary>
Public NotInheritable Class Xml

    Public Shared Function LoadDocument(fileName As String) As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(fileName)
        Return doc
    End Function

    ''' <summary>
    ''' Returns the child, first adding it with the default text when there is none.
    ''' </summary>
    Public Shared Function GetNodeAlways(node As XmlNode, name As String, Optional defaultValue As String = "") As XmlNode
        Dim child As XmlNode = node.SelectSingleNode(name)
        If child Is Nothing Then child = SetNewValue(node, name, defaultValue)
        Return child
    End Function

    ''' <summary>
    ''' Returns the child with everything inside it removed.
    ''' </summary>
    Public Shared Function GetEmptyNodeAlways(node As XmlNode, name As String) As XmlNode
        Return SetValue(node, name, String.Empty)
    End Function

    ''' <summary>
    ''' Sets the text of the child, adding the child when there is none; the text replaces
    ''' whatever the child held.
    ''' </summary>
    Public Shared Function SetValue(node As XmlNode, name As String, value As String) As XmlNode
        Dim child As XmlNode = GetNodeAlways(node, name)
        child.InnerText = value
        Return child
    End Function

    ''' <summary>
    ''' Always adds a new child with the text, after any others of the same name.
    ''' </summary>
    Public Shared Function SetNewValue(node As XmlNode, name As String, value As String) As XmlNode
        Dim child As XmlNode = node.OwnerDocument.CreateElement(name)
        child.InnerText = value
        Return node.AppendChild(child)
    End Function

    Public Shared Sub SetAttribute(node As XmlNode, name As String, value As String)
        Dim attribute As XmlAttribute = node.OwnerDocument.CreateAttribute(name)
        attribute.Value = value
        node.Attributes.SetNamedItem(attribute)
    End Sub

End Class

''' <summary>
''' Typed settings kept as child elements of a plug-in's setup node. A getter adds the element
''' with the default when it is missing.
''' </summary>
Public Class SetupData

    Public Function GetBytes(node As XmlNode, name As String, defaultValue As Byte()) As Byte()
        Return Convert.FromBase64String(Xml.GetNodeAlways(node, name, Convert.ToBase64String(defaultValue)).InnerText)
    End Function

    Public Function GetBoolean(node As XmlNode, name As String, defaultValue As Boolean) As Boolean
        Return Boolean.Parse(Xml.GetNodeAlways(node, name, defaultValue.ToString).InnerText)
    End Function

    Public Function GetInteger(node As XmlNode, name As String, defaultValue As Integer) As Integer
        Return Integer.Parse(Xml.GetNodeAlways(node, name, defaultValue.ToString).InnerText)
    End Function

    Public Function GetString(node As XmlNode, name As String, defaultValue As String) As String
        Return Xml.GetNodeAlways(node, name, defaultValue).InnerText
    End Function

    Public Sub SetBoolean(node As XmlNode, name As String, value As Boolean)
        Xml.SetValue(node, name, value.ToString)
    End Sub

End Class
