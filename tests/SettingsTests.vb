''' <summary>The installation settings file to the registry and back, and the GUI translation.</summary>
Public Class SettingsTests
    <Fact>
    Public Sub SettingsFileRoundTripsThroughTheRegistry()
        TestEnvironment.Reset()
        Dim configFile As New clsIniFile()
        ' SetFileName returns True for the settings file that Reset copied into the common folder.
        Assert.True(configFile.SetFileName(myCommonAppPath & "\midanorSettings.xml", False))
        ' configUserSettings copies the file's values into the registry. readSettings then reads
        ' them back, with showMessages already forced off by Reset.
        configUserSettings(configFile)
        fontSettings.readSettings(Nothing, False)
        Assert.Equal(2, fontSettings.printPictures)
        Assert.True(fontSettings.convertTables)
        Assert.True(fontSettings.convertColorToBlack)
        Assert.False(fontSettings.slideText)
        Assert.False(fontSettings.showMessages)
        Assert.True(fontSettings.showButtons)
    End Sub

    <Fact>
    Public Sub FontEntriesAreReadBackAsFonts()
        TestEnvironment.Reset()
        Dim font As clsFont = UseTestFont()
        font.MidaNorNames.Add("DejaVuSansMidanor.eed")
        ' The first write leaves out the update data, and the second adds only the update number.
        ' The readback expects the values of both.
        font.writeRegistryProperties(True, False)
        font.updateNr = "3"
        font.writeRegistryProperties(False, True)
        fontSettings.readSettings(Nothing, False)
        Assert.Equal(1, mFonts.Count)
        Dim readBack As clsFont = mFonts.getFontObject("EL0001")
        Assert.Equal("DejaVu Sans", readBack.fontName)
        Assert.Equal("DejaVu SansMidanor", readBack.MidaNorName)
        Assert.Equal({"DejaVuSansMidanor.eed"}, readBack.MidaNorNames)
        Assert.Equal(16, readBack.MaxSize)
        Assert.Equal("3", readBack.updateNr)
    End Sub

    <Theory>
    <InlineData("1053", "Svenska", "Inställningar")>
    <InlineData("9999", "English", "Settings")>
    Public Sub DictionaryFollowsOfficeLanguageWithEnglishFallback(ByVal officeLanguage As String, ByVal language As String, ByVal label As String)
        TestEnvironment.Reset(officeLanguage)
        Assert.Equal(language, guiTranslator.dictionaryLanguage)
        Assert.StartsWith(label & "|", guiTranslator.dictionary.GetKeyValue("RibbonAndMenu", "Settings"))
    End Sub

    <Fact>
    Public Sub ChosenLanguageWinsAndForcedLanguageIsDropped()
        TestEnvironment.Reset("1033")
        ' A language chosen in the registry overrides Office language 1033.
        writeRegistryValue("Midanor\UserSettings", clsTranslation.GUILANGUAGE, "Svenska")
        ' Setting an empty string makes the translator resolve the language again, which finds the
        ' registry choice and LP code 20001.
        guiTranslator.dictionaryLanguage = ""
        Assert.Equal("Svenska", guiTranslator.dictionaryLanguage)
        Assert.Equal(20001, guiTranslator.currentLPcode)
        ' Setting a language directly marks it as forced. iniGuiTranslator drops the forced flag
        ' and returns to the registry choice.
        guiTranslator.dictionaryLanguage = "English"
        Assert.True(guiTranslator.forcedGuiLanguage)
        iniGuiTranslator()
        Assert.Equal("Svenska", guiTranslator.dictionaryLanguage)
        Assert.False(guiTranslator.forcedGuiLanguage)
    End Sub

    <Fact>
    Public Sub ComboValueFoundOrDefaulted()
        Using combo As New Windows.Forms.ComboBox()
            combo.Items.AddRange({"English", "Svenska"})
            ' The match ignores case. An unknown value selects the given default and returns
            ' False.
            Assert.True(SetComboValue(combo, "svenska"))
            Assert.Equal(1, combo.SelectedIndex)
            Assert.False(SetComboValue(combo, "Dansk", "English"))
            Assert.Equal(0, combo.SelectedIndex)
        End Using
    End Sub
End Class
