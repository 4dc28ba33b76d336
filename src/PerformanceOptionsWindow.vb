' Edits performance settings kept as child elements of an XML setup node, for a given channel
' count. The constructor copies each element's inner text into a control, and IsDirty re-reads the
' same elements to spot edits. okButton_Click validates the text and writes it back through
' Vixen.Xml.SetValue. The closing handler asks about unsaved changes and uses m_dontExit, set by a
' failed validation, to cancel one close.
Option Compare Text
Option Strict On

Public Class PerformanceOptionsWindow
	Private m_setup As Xml.XmlNode
	Private m_numch As Integer
	''' <summary>
	''' Set when validation fails; the closing handler consumes it to cancel exactly one close, then
	''' clears it.
	''' </summary>
	Private m_dontExit As Boolean = False

    Public Sub New(ByRef setupNode As Xml.XmlNode, ByVal numChannels As Integer)
        ' This call is required by the designer.
        InitializeComponent()

        m_setup = setupNode
        m_numch = numChannels
        minBrightTextBox.Text = setupNode.SelectSingleNode("MinBright").SafeInner(String.Empty)
        maxBrightTextBox.Text = setupNode.SelectSingleNode("MaxBright").SafeInner(String.Empty)
        maxPaletteTextBox.Text = setupNode.SelectSingleNode("MaxPalette").SafeInner(String.Empty)
        ' A missing SharedPalette element reads as "False" and an empty one as unchecked, matching
        ' how okButton_Click saves it as "True" or empty.
        Dim sharedPalette As String = setupNode.SelectSingleNode("SharedPalette").SafeInner("False")
        sharedPaletteCheckBox.Checked = sharedPalette <> String.Empty AndAlso CBool(sharedPalette)
        maxFrameTextBox.Text = setupNode.SelectSingleNode("MaxFrame").SafeInner(String.Empty)
        qualityTextBox.Text = setupNode.SelectSingleNode("Quality").SafeInner(String.Empty)
        configByteTextBox.Text = setupNode.SelectSingleNode("ConfigByte").SafeInner(String.Empty)
    End Sub

	Private Sub myFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
		If Not IsDirty() Then Exit Sub
		If m_dontExit Then
			m_dontExit = False
			e.Cancel = True
			Exit Sub
		End If
		Select Case MessageBox.Show("There are unsaved changes.  Do you want to keep them?", Me.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
			Case Windows.Forms.DialogResult.Cancel
				e.Cancel = True
			Case Windows.Forms.DialogResult.Yes
				' Saving through the OK handler means a validation failure sets m_dontExit, which
				' here keeps the form open so the edits are not lost.
				okButton_Click(sender, e)
				If m_dontExit Then
					m_dontExit = False
					e.Cancel = True
				End If
		End Select
	End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles okbutton.Click
		Dim msg As String = String.Empty

		' Empty fields validate as their default (16 here), while unparseable text becomes -1,
		' which is outside every range checked below. The literal \n separators become real line
		' breaks only when the message is shown.
		If Not MyExt.SafeInt(maxPaletteTextBox.Text, 16, -1).IsBtwn(1, 255) Then msg &= "\nMax Palette Size is out of range (1..255)"
		' The frame limit scales with channel count: with 10 channels, 0..40 is accepted and an
		' empty field counts as 10.
		If Not MyExt.SafeInt(maxFrameTextBox.Text, m_numch, -1).IsBtwn(0, 4 * m_numch) Then msg &= "\nMax Frame Size is out of range (0.." & 4 * m_numch & ")"
		If Not MyExt.SafeInt(minBrightTextBox.Text, 1, -1).IsBtwn(1, 255) Then msg &= "\nMin Brightness is out of range (1..255)"
		' The lower bound is the parsed minimum brightness, so a minimum of 50 rejects a maximum
		' of 40.
		If Not MyExt.SafeInt(maxBrightTextBox.Text, 255, -1).IsBtwn(MyExt.SafeInt(minBrightTextBox.Text, 1, -1), 255) Then msg &= "\nMax Brightness is out of range (min brightness..255)"
		If Not MyExt.SafeInt(qualityTextBox.Text, 4, -1).IsBtwn(0, 128) Then msg &= "\nCompression Quality is out of range (0..128)"
		If Not MyExt.SafeInt(configByteTextBox.Text, 0, -1).IsBtwn(0, 255) Then msg &= "\nConfig Byte is out of range (0..255)"

		If Not String.IsNullOrEmpty(msg) Then
			MessageBox.Show("Please correct the following errors: " & msg.Replace("\n", vbNewLine), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Hand)
			m_dontExit = True
			Exit Sub
		End If

		' The raw text is stored, not the parsed value, so an empty field stays empty rather than
		' taking its validation default.
		Vixen.Xml.SetValue(m_setup, "MaxPalette", maxPaletteTextBox.Text)
		Vixen.Xml.SetValue(m_setup, "SharedPalette", MyExt.IIf(sharedPaletteCheckBox.Checked, "True", String.Empty).ToString)
		Vixen.Xml.SetValue(m_setup, "MaxFrame", maxFrameTextBox.Text)
		Vixen.Xml.SetValue(m_setup, "MinBright", minBrightTextBox.Text)
		Vixen.Xml.SetValue(m_setup, "MaxBright", maxBrightTextBox.Text)
		Vixen.Xml.SetValue(m_setup, "Quality", qualityTextBox.Text)
		Vixen.Xml.SetValue(m_setup, "ConfigByte", configByteTextBox.Text)
	End Sub

	Private Function IsDirty() As Boolean
		' Reads values the same way as the constructor, so any text change, even added spaces,
		' counts as unsaved until it is saved.
		If minBrightTextBox.Text <> m_setup.SelectSingleNode("MinBright").SafeInner(String.Empty) Then Return True
		If maxBrightTextBox.Text <> m_setup.SelectSingleNode("MaxBright").SafeInner(String.Empty) Then Return True
		If maxPaletteTextBox.Text <> m_setup.SelectSingleNode("MaxPalette").SafeInner(String.Empty) Then Return True
		Dim sharedPalette As String = m_setup.SelectSingleNode("SharedPalette").SafeInner("False")
		If sharedPaletteCheckBox.Checked <> (sharedPalette <> String.Empty AndAlso CBool(sharedPalette)) Then Return True
		If maxFrameTextBox.Text <> m_setup.SelectSingleNode("MaxFrame").SafeInner(String.Empty) Then Return True
		If qualityTextBox.Text <> m_setup.SelectSingleNode("Quality").SafeInner(String.Empty) Then Return True
		If configByteTextBox.Text <> m_setup.SelectSingleNode("ConfigByte").SafeInner(String.Empty) Then Return True
		Return False
	End Function
End Class
