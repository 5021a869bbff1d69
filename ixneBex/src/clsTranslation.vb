''' <summary>
''' The GUI texts. The language list (languages.xml in the common folder) names each language's
''' dictionary; the user's chosen language wins over Office's, and English is the fallback.
''' </summary>
Public Class clsTranslation
    ''' <summary>Registry value under HKCU\Software\Midanor\UserSettings with the chosen language.</summary>
    Public Const GUILANGUAGE As String = "guiLanguage"
    Public Const DEFAULTLANGUAGE As String = "English"

    Public dictionary As New clsIniFile()
    ''' <summary>True while a language set through dictionaryLanguage overrides the usual choice.</summary>
    Public forcedGuiLanguage As Boolean = False
    ''' <summary>The language pack code of the dictionary, handed to the licence manager.</summary>
    Public currentLPcode As Integer = 0
    Public languages As New clsIniFile()
    Private cDictionaryLanguage As String = ""

    Public Sub New()
        languages.SetFileName(myCommonAppPath & "\languages.xml", False)
        dictionaryLanguage = ""
    End Sub

    ''' <summary>
    ''' The name of the language in use. Setting a name forces that language; setting "" picks the
    ''' user's language, else Office's (officeLanguageID), else English.
    ''' </summary>
    Public Property dictionaryLanguage As String
        Get
            Return cDictionaryLanguage
        End Get
        Set(ByVal value As String)
            Dim language As Xml.XmlNode = getLanguage(value, languageIdentifiers.BYNAME)
            forcedGuiLanguage = Not language Is Nothing
            If language Is Nothing Then language = getLanguage(readRegistryValue(MidaNorSettings.REGISTRYKEY, GUILANGUAGE), languageIdentifiers.BYNAME)
            If language Is Nothing Then language = getLanguage(officeLanguageID, languageIdentifiers.BYID)
            If language Is Nothing Then language = getLanguage(DEFAULTLANGUAGE, languageIdentifiers.BYNAME)
            dictionary = New clsIniFile()
            If Not language Is Nothing Then
                cDictionaryLanguage = languages.getAttributeValue("name", language)
                currentLPcode = CInt(Val(languages.getAttributeValue("lpCode", language)))
                dictionary.SetFileName(myCommonAppPath & "\" & languages.getAttributeValue("dictionary", language), False)
            End If
        End Set
    End Property

    ''' <summary>The Language entry whose name, code, LCID or dictionary file is value.</summary>
    Public Function getLanguage(ByVal value As String, ByVal identifier As languageIdentifiers) As Xml.XmlNode
        If String.IsNullOrEmpty(value) OrElse Not languages.fileSet Then Return Nothing
        Dim attribute As String = Choose(identifier, "name", "code", "id", "dictionary")
        For Each language As Xml.XmlNode In languages.GetNodesByXpath("/ROOT/Languages/Language")
            If languages.getAttributeValue(attribute, language).Equals(value, StringComparison.OrdinalIgnoreCase) Then Return language
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Shows the message of the Messages section named key (the key itself when it has none) with
    ''' text and text2 appended; style takes MsgBoxStyle or MessageBoxIcon values.
    ''' </summary>
    Public Function displayMsg(ByVal key As String, ByVal style As Integer, ByVal title As String, ByVal text As String, ByVal text2 As String) As MsgBoxResult
        Dim message As String = dictionary.GetKeyValue("Messages", key)
        If message.Length = 0 Then message = key
        Return MsgBox(message & text & text2, CType(style, MsgBoxStyle), title)
    End Function
End Class
