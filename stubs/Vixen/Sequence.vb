' Stand-in for the host's channels, profiles, sequences and their files: only what the plug-in
' calls, plus what the stand-in host needs to load and save them.

Public Class Channel

    Public Sub New(name As String, outputChannel As Integer)
        Me.Name = name
        Me.OutputChannel = outputChannel
    End Sub

    Public Property Name As String
    Public Property Color As Color = Color.White
    ''' <summary>
    ''' The 0-based position of this channel in the playback order.
    ''' </summary>
    Public Property OutputChannel As Integer

End Class

''' <summary>
''' What the host runs: a profile or a sequence, with its channels and the file it came from.
''' </summary>
Public Interface IExecutable
    ReadOnly Property Channels As List(Of Channel)
    ReadOnly Property FileName As String
End Interface

''' <summary>
''' Channels and plug-in setups, kept in an XML file:
''' Channels/Channel (name as text, attributes color as ARGB and output) and
''' PlugInData/PlugIn (attributes name, id, from and to; the plug-in's setup inside).
''' </summary>
Public Class Profile
    Implements IExecutable

    Protected ReadOnly Document As XmlDocument

    Public Sub New(fileName As String)
        Me.FileName = fileName
        Document = Xml.LoadDocument(fileName)
        For Each node As XmlNode In Document.DocumentElement.SelectNodes("Channels/Channel")
            Dim ch As New Channel(node.InnerText, Integer.Parse(node.Attributes("output").Value))
            ch.Color = Color.FromArgb(Integer.Parse(node.Attributes("color").Value))
            Channels.Add(ch)
        Next
    End Sub

    Public ReadOnly Property Channels As New List(Of Channel) Implements IExecutable.Channels
    Public ReadOnly Property FileName As String Implements IExecutable.FileName

    Public ReadOnly Property Name As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(FileName)
        End Get
    End Property

    Public ReadOnly Property ChannelCount As Integer
        Get
            Return Channels.Count
        End Get
    End Property

    Public ReadOnly Property PlugInData As XmlNode
        Get
            Return Xml.GetNodeAlways(Document.DocumentElement, "PlugInData")
        End Get
    End Property

    ''' <summary>
    ''' Writes the channels back, with the plug-in setups as the plug-ins left them.
    ''' </summary>
    Public Overridable Sub Save()
        Dim list As XmlNode = Xml.GetEmptyNodeAlways(Document.DocumentElement, "Channels")
        For Each ch As Channel In Channels
            Dim node As XmlNode = Xml.SetNewValue(list, "Channel", ch.Name)
            Xml.SetAttribute(node, "color", ch.Color.ToArgb.ToString)
            Xml.SetAttribute(node, "output", ch.OutputChannel.ToString)
        Next
        Document.Save(FileName)
    End Sub

End Class

''' <summary>
''' A profile with a timeline: EventPeriod (ms per frame), TotalEventPeriods (frames),
''' EventValues (base64 of every frame of channel 0, then of channel 1, and so on) and
''' LoadableData (data that plug-ins keep in the sequence).
''' </summary>
Public Class EventSequence
    Inherits Profile

    Public Sub New(fileName As String)
        MyBase.New(fileName)
        Dim root As XmlNode = Document.DocumentElement
        EventPeriod = Integer.Parse(root.SelectSingleNode("EventPeriod").InnerText)
        TotalEventPeriods = Integer.Parse(root.SelectSingleNode("TotalEventPeriods").InnerText)
        EventValues = New Byte(ChannelCount - 1, TotalEventPeriods - 1) {}
        Dim bytes As Byte() = Convert.FromBase64String(Xml.GetNodeAlways(root, "EventValues").InnerText)
        Buffer.BlockCopy(bytes, 0, EventValues, 0, Math.Min(bytes.Length, EventValues.Length))
        LoadableData = New LoadableData(Xml.GetNodeAlways(root, "LoadableData"))
    End Sub

    Public ReadOnly Property EventPeriod As Integer
    Public ReadOnly Property TotalEventPeriods As Integer
    ''' <summary>
    ''' Indexed (channel, frame).
    ''' </summary>
    Public ReadOnly Property EventValues As Byte(,)
    Public ReadOnly Property LoadableData As LoadableData

    Public Overrides Sub Save()
        Dim bytes(EventValues.Length - 1) As Byte
        Buffer.BlockCopy(EventValues, 0, bytes, 0, bytes.Length)
        Xml.SetValue(Document.DocumentElement, "EventValues", Convert.ToBase64String(bytes))
        MyBase.Save()
    End Sub

End Class

''' <summary>
''' Data that plug-ins keep in a sequence, one element per type and name under LoadableData.
''' </summary>
Public Class LoadableData

    Private ReadOnly m_root As XmlNode

    ''' <summary>
    ''' Data that belongs to no file and is never saved.
    ''' </summary>
    Public Sub New()
        Dim doc As New XmlDocument
        m_root = doc.AppendChild(doc.CreateElement("LoadableData"))
    End Sub

    Friend Sub New(root As XmlNode)
        m_root = root
    End Sub

    ''' <summary>
    ''' Returns the element for this type and name, adding it when missing.
    ''' </summary>
    Public Function GetLoadableData(type As String, name As String) As XmlNode
        Return Xml.GetNodeAlways(Xml.GetNodeAlways(m_root, type), name)
    End Function

End Class
