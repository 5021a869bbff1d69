''' <summary>
''' Font updates found on the file system: packages moduleID_NNN.zip in the common folder.
''' </summary>
Public Class clsUpdateManager
    ''' <summary>
    ''' For each font in use, installs the newest package in the common folder that is newer than
    ''' the font's update number, as processFontUpdate installs a downloaded one.
    ''' </summary>
    Public Sub getFileSystemUpdates()
        If Not initializeFontSettings() Then Return
        For Each mFont As clsFont In mFonts
            Dim latest As Integer = getLatestModuleNumber(mFont.moduleID)
            If latest <= CInt(mFont.updateNr) Then Continue For
            Dim newFontLib As clsFont = addNewFont(mFont.moduleID, FontIO.DeCompressFile(myCommonAppPath & "\" & mFont.moduleID & Format(latest, "_0##") & ".zip", myUserAppDataPath, True), False)
            If Not newFontLib Is Nothing Then
                newFontLib.updateNr = CStr(latest)
                newFontLib.installDate = Now
                newFontLib.writeRegistryProperties(False, True)
            End If
        Next
    End Sub
End Class
