''' <summary>Font archives, font configuration, updates, the trial count and session fonts.</summary>
Public Class FontTests
    ''' <summary>
    ''' This is the file name of the test font in the test data folder. It is also its entry in the
    ''' module's name list.
    ''' </summary>
    Private Const TESTFONT As String = "DejaVuSansMidanor.eed"

    ''' <summary>The test font as module EL0001 in the registry, with the given update number.</summary>
    Private Sub RegisterTestFont(ByVal updateNr As Integer)
        Dim font As clsFont = UseTestFont()
        font.MidaNorNames.Add(TESTFONT)
        font.updateNr = CStr(updateNr)
        ' The registry entry is written first, and readSettings then reloads the settings from it.
        font.writeRegistryProperties(True, True)
        fontSettings.readSettings(Nothing, False)
    End Sub

    Private Function RegisteredUpdate() As String
        Return readRegistryValue(clsFont.REGISTRYKEY & "\EL0001", "updateNr")
    End Function

    <Fact>
    Public Sub FontArchiveIsUnpackedAndDeleted()
        TestEnvironment.Reset()
        PackTestFont(myCommonAppPath & "\Midanors.zip")
        ' Listing the archive does not put the font in the user folder, as the next line shows.
        Assert.Equal({TESTFONT}, FontIO.DeCompressFile(myCommonAppPath & "\Midanors.zip", "", False))
        Assert.False(File.Exists(myUserAppPath & "\" & TESTFONT))
        ' The first call unpacks the archive and deletes it. The second call finds nothing left
        ' and returns False.
        Assert.True(checkAndUnzipFontZipFiles())
        Assert.True(File.Exists(myUserAppPath & "\" & TESTFONT))
        Assert.False(File.Exists(myCommonAppPath & "\Midanors.zip"))
        Assert.False(checkAndUnzipFontZipFiles())
    End Sub

    <Fact>
    Public Sub NewFontTakesItsNamesFromTheFontFile()
        TestEnvironment.Reset()
        File.Copy(Path.Combine(TestDir, "data", TESTFONT), myUserAppDataPath & "\" & TESTFONT)
        ' missing.eed has no file, so only the existing font file stays in the name list. The
        ' names are read from that file.
        Dim font As clsFont = addNewFont("EL0001", New List(Of String) From {TESTFONT, "missing.eed"})
        Assert.Equal("DejaVu Sans", font.fontName)
        Assert.Equal("DejaVu SansMidanor", font.MidaNorName)
        Assert.Equal({TESTFONT}, font.MidaNorNames)
        Assert.True(font.PlainTextMail)
        Assert.Same(font, mFonts.getFontObject("EL0001"))
        ' A module with no font files yields Nothing and is not added, so the count stays at 1.
        Assert.Null(addNewFont("EL0002", New List(Of String)))
        Assert.Equal(1, mFonts.Count)
    End Sub

    <Fact>
    Public Sub OnlyListedFontArchivesAreKept()
        TestEnvironment.Reset()
        ' The lower-case name is kept, so the match against the listed fonts ignores case. EL0009
        ' is not listed and is deleted.
        PackTestFont(myUserAppPath & "\el0001.zip")
        PackTestFont(myUserAppPath & "\EL0009.zip")
        Dim configFile As New clsIniFile()
        configFile.SetFileName(myCommonAppPath & "\midanorSettings.xml", False)
        deleteZipFiles(configFile.GetNodesByXpath("/ROOT/Fonts/Font"), configFile)
        Assert.True(File.Exists(myUserAppPath & "\el0001.zip"))
        Assert.False(File.Exists(myUserAppPath & "\EL0009.zip"))
    End Sub

    <Fact>
    Public Sub DownloadedUpdateIsInstalledAndRecorded()
        TestEnvironment.Reset()
        ' The registered update number starts at 0, so the server's _001 package counts as newer.
        RegisterTestFont(0)
        Dim serverFolder As String = myUserTempFolder & "\server"
        Directory.CreateDirectory(serverFolder)
        PackTestFont(serverFolder & "\EL0001_001.zip")
        Dim server As New UpdateServer.FontUpdateServer(serverFolder, 18765)
        server.Start()
        Try
            ' The update server setting points at the local server started above, on the same
            ' port.
            writeRegistryValue("Midanor", "updateServer", "http://127.0.0.1:18765")
            ' An installed update returns the font name, records update 1 and puts the font file
            ' in place.
            Assert.Equal("DejaVu Sans", processFontUpdate(True))
            Assert.Equal("1", RegisteredUpdate())
            Assert.True(File.Exists(myUserAppDataPath & "\" & TESTFONT))
            ' Nothing newer is on the server, so the call returns an empty string and no _002
            ' archive appears.
            Assert.Equal("", processFontUpdate(True))
            Assert.False(File.Exists(myCommonAppPath & "\EL0001_002.zip"))
        Finally
            ' The server is stopped in Finally so the port is freed even when an assertion fails.
            server.Stop()
        End Try
    End Sub

    <Theory>
    <InlineData(1, "3")>
    <InlineData(5, "5")>
    Public Sub NewerPackageInTheCommonFolderIsInstalled(ByVal installed As Integer, ByVal expected As String)
        TestEnvironment.Reset()
        RegisterTestFont(installed)
        PackTestFont(myCommonAppPath & "\EL0001_003.zip")
        checkForFontUpdates()
        Assert.Equal(expected, RegisteredUpdate())
    End Sub

    <Fact>
    Public Sub TrialLeavesFewerFontsInUse()
        TestEnvironment.Reset()
        For n As Integer = 1 To 6
            mFonts.Add(New clsFont() With {.moduleID = "EL000" & n})
        Next
        Assert.Equal(6, mFonts.ToList().Count)
        ' Setting a start time 25 minutes ago and processValue 2 leads whichFonts to cap the fonts
        ' in use.
        startTime = DateTime.Now.AddMinutes(-25)
        processValue = 2
        whichFonts()
        Assert.Equal(2, mFonts.maxFonts)
        ' Enumeration stops at maxFonts, giving the first two in insertion order, while Count
        ' still reports all six.
        Assert.Equal({"EL0001", "EL0002"}, mFonts.Select(Function(f) f.moduleID))
        Assert.Equal(6, mFonts.Count)
    End Sub

    <Fact>
    Public Sub RefusedLicenceConfiguresNoFonts()
        TestEnvironment.Reset()
        RegisterTestFont(0)
        PackTestFont(myUserAppPath & "\EL0001.zip")
        Dim configFile As New clsIniFile()
        configFile.SetFileName(myCommonAppPath & "\midanorSettings.xml", False)
        ' configUserFonts returns False, leaves the registered font in place, keeps the archive
        ' and unpacks nothing.
        Assert.False(configUserFonts(configFile, True))
        Assert.Equal(1, mFonts.Count)
        Assert.True(File.Exists(myUserAppPath & "\EL0001.zip"))
        Assert.False(File.Exists(myUserAppDataPath & "\" & TESTFONT))
    End Sub

    <Fact>
    Public Sub SessionFontsGoThroughTheFontTableStandIn()
        TestEnvironment.Reset()
        File.Copy(Path.Combine(TestDir, "data", TESTFONT), myUserAppDataPath & "\" & TESTFONT)
        RegisterTestFont(0)
        ' Each of the three calls returns True when a registered font's file is present in the
        ' user data folder.
        Assert.True(mFonts.installMidaNors())
        Assert.True(mFonts.uninstallMidaNors())
        Assert.True(uninstallAllFonts())
    End Sub
End Class
