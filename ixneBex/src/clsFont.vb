''' <summary>
''' One eco font module: the original font it replaces, the Midanor family and files that replace
''' it, and the user's size range. Kept per user under HKCU\Software\Midanor\Fonts\moduleID.
''' </summary>
Public Class clsFont
    ''' <summary>Registry key below HKCU\Software that holds one entry per module.</summary>
    Public Const REGISTRYKEY As String = MSGTITLE & "\Fonts"

    Public fontName As String = ""
    Public MidaNorName As String = ""
    Public MidaNorNames As New List(Of String)
    Public moduleID As String = ""
    Public collectionID As String = ""
    Public updateNr As String = "0"
    Public installDate As Date
    Public MinSize As Integer = 0
    Public MaxSize As Integer = 0
    Public Disabled As Boolean = False
    Public PlainTextMail As Boolean = False
    Public Parent As clsFonts = Nothing

    ''' <summary>
    ''' Writes the font's names and files; userValues adds the size range and flags, updateValues
    ''' the update number and install date.
    ''' </summary>
    Public Sub writeRegistryProperties(ByVal userValues As Boolean, ByVal updateValues As Boolean)
        Dim key As String = REGISTRYKEY & "\" & moduleID
        writeRegistryValue(key, "moduleID", moduleID)
        writeRegistryValue(key, "fontName", fontName)
        writeRegistryValue(key, "MidaNorName", MidaNorName)
        writeRegistryMultiValue(key, "MidaNorNames", MidaNorNames.ToArray())
        writeRegistryValue(key, "collectionID", collectionID)
        If userValues Then
            writeRegistryValue(key, "MinSize", CStr(MinSize))
            writeRegistryValue(key, "MaxSize", CStr(MaxSize))
            writeRegistryValue(key, "Disabled", CStr(Disabled))
            writeRegistryValue(key, "PlainTextMail", CStr(PlainTextMail))
        End If
        If updateValues Then
            writeRegistryValue(key, "updateNr", updateNr)
            writeRegistryValue(key, "installDate", CStr(installDate.Ticks))
        End If
    End Sub

    ''' <summary>
    ''' The entry that writeRegistryProperties wrote; absent values keep their defaults. The id is
    ''' read from its value, as Mono's registry keeps key names in lower case.
    ''' </summary>
    Public Sub readRegistryProperties(ByVal fontModuleID As String)
        Dim key As String = REGISTRYKEY & "\" & fontModuleID
        moduleID = readRegistryValue(key, "moduleID")
        If moduleID.Length = 0 Then moduleID = fontModuleID
        fontName = readRegistryValue(key, "fontName")
        MidaNorName = readRegistryValue(key, "MidaNorName")
        Dim names As String() = readRegistryMultiValue(key, "MidaNorNames")
        If Not names Is Nothing Then MidaNorNames.AddRange(names)
        collectionID = readRegistryValue(key, "collectionID")
        MinSize = CInt(Val(readRegistryValue(key, "MinSize")))
        MaxSize = CInt(Val(readRegistryValue(key, "MaxSize")))
        Disabled = readRegistryValue(key, "Disabled").Equals("True", StringComparison.OrdinalIgnoreCase)
        PlainTextMail = readRegistryValue(key, "PlainTextMail").Equals("True", StringComparison.OrdinalIgnoreCase)
        updateNr = CStr(CInt(Val(readRegistryValue(key, "updateNr"))))
        installDate = New Date(CLng(Val(readRegistryValue(key, "installDate"))))
    End Sub
End Class
