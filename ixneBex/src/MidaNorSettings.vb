''' <summary>
''' The user's settings, read from HKCU\Software\Midanor\UserSettings where configUserSettings
''' writes them, and the user's fonts from HKCU\Software\Midanor\Fonts.
''' </summary>
Public Class MidaNorSettings
    ''' <summary>Registry key below HKCU\Software of the user settings.</summary>
    Public Const REGISTRYKEY As String = MSGTITLE & "\UserSettings"

    ''' <summary>0 prints pictures as they are, 1 blanks them, 2 greys them.</summary>
    Public printPictures As Integer = 0
    Public slideText As Boolean = False
    Public convertTables As Boolean = False
    Public convertColorToBlack As Boolean = False
    Public showMessages As Boolean = True
    Public showButtons As Boolean = True
    Public showSettingsOption As Boolean = True
    Public customerName As String = ""

    ''' <summary>
    ''' Loads the settings, with the defaults above where a value is absent, and rebuilds mFonts
    ''' from the font entries. Both arguments are kept for the callers, which pass Nothing and False.
    ''' </summary>
    Public Sub readSettings(ByVal configFile As clsIniFile, ByVal reload As Boolean)
        printPictures = CInt(Val(readRegistryValue(REGISTRYKEY, "printPictures")))
        slideText = readBoolean("slideText", False)
        convertTables = readBoolean("convertTables", False)
        convertColorToBlack = readBoolean("convertColorToBlack", False)
        showMessages = readBoolean("showMessages", True)
        showButtons = readBoolean("showButtons", True)
        showSettingsOption = readBoolean("showSettingsOption", True)

        mFonts = New clsFonts()
        Dim moduleIDs As String() = getRegistrySubKey(clsFont.REGISTRYKEY)
        If Not moduleIDs Is Nothing Then
            For Each moduleID As String In moduleIDs
                Dim mFont As New clsFont()
                mFont.readRegistryProperties(moduleID)
                mFonts.Add(mFont)
            Next
        End If
    End Sub

    ''' <summary>"True", "False" or a number as written from the settings file.</summary>
    Private Function readBoolean(ByVal name As String, ByVal defaultValue As Boolean) As Boolean
        Try
            Return CBool(readRegistryValue(REGISTRYKEY, name))
        Catch
            Return defaultValue
        End Try
    End Function
End Class
