''' <summary>
''' Reads an XML settings file: the installation settings, the language list or a dictionary,
''' whose sections are elements below ROOT and whose keys are the elements of a section.
''' </summary>
Public Class clsIniFile
    Private xmlDoc As XmlDocument = Nothing

    ''' <summary>
    ''' Loads the file. With createIfMissing an absent file starts as an empty ROOT; otherwise an
    ''' absent or unreadable file leaves nothing set and returns False.
    ''' </summary>
    Public Function SetFileName(ByVal fileName As String, ByVal createIfMissing As Boolean) As Boolean
        xmlDoc = Nothing
        Try
            Dim newDoc As New XmlDocument()
            If File.Exists(fileName) Then
                newDoc.Load(fileName)
            ElseIf createIfMissing Then
                newDoc.LoadXml("<ROOT/>")
            Else
                Return False
            End If
            xmlDoc = newDoc
        Catch
        End Try
        Return fileSet
    End Function

    Public ReadOnly Property fileSet As Boolean
        Get
            Return Not xmlDoc Is Nothing
        End Get
    End Property

    Public Function GetNodeByXpath(ByVal xPath As String) As XmlNode
        If xmlDoc Is Nothing Then Return Nothing
        Return xmlDoc.SelectSingleNode(xPath)
    End Function

    Public Function GetNodesByXpath(ByVal xPath As String) As XmlNodeList
        If xmlDoc Is Nothing Then Return Nothing
        Return xmlDoc.SelectNodes(xPath)
    End Function

    ''' <summary>
    ''' The attribute's value, or an empty string when the node or the attribute is missing.
    ''' </summary>
    Public Function getAttributeValue(ByVal name As String, ByVal node As XmlNode) As String
        If node Is Nothing OrElse node.Attributes Is Nothing Then Return ""
        Dim attr As XmlNode = node.Attributes.GetNamedItem(name)
        If attr Is Nothing Then Return ""
        Return attr.Value
    End Function

    ''' <summary>
    ''' The text of /ROOT/section/key, or an empty string when it is missing.
    ''' </summary>
    Public Function GetKeyValue(ByVal section As String, ByVal key As String) As String
        Try
            Dim node As XmlNode = GetNodeByXpath("/ROOT/" & section & "/" & key)
            If Not node Is Nothing Then Return node.InnerText
        Catch
        End Try
        Return ""
    End Function
End Class
