''' <summary>The settings dialog AppSettings, shown under Xvfb and driven as a user would.</summary>
Public Class SettingsDialogTests
    ''' <summary>
    ''' Loads the settings file into the registry, registers the test font without its update data,
    ''' and then reloads the settings.
    ''' </summary>
    Private Sub Prepare()
        TestEnvironment.Reset()
        Dim configFile As New clsIniFile()
        configFile.SetFileName(myCommonAppPath & "\midanorSettings.xml", False)
        configUserSettings(configFile)
        Dim font As clsFont = UseTestFont()
        font.writeRegistryProperties(True, False)
        fontSettings.readSettings(Nothing, False)
    End Sub

    Private Function FontSizes(ByVal dialog As dorlaRio.AppSettings) As List(Of Windows.Forms.NumericUpDown)
        ' The size boxes come in the group's control order, which the tests expect to be minimum
        ' first and maximum second.
        Return dialog.grpFonts.Controls.OfType(Of Windows.Forms.NumericUpDown)().ToList()
    End Function

    <Fact>
    Public Sub InitFormShowsTheRegistrySettings()
        Prepare()
        Using dialog As New dorlaRio.AppSettings()
            Assert.True(dialog.initForm())
            Assert.True(dialog.chkTables.Checked)
            Assert.Equal("2", dialog.cboPictures.Text)
            Assert.Equal("English", dialog.cboLanguage.Text)
            Assert.Equal("Print tables in grey", dialog.chkTables.Text)
            ' The two boxes show the test font's 6 to 16 point range.
            Assert.Equal({6D, 16D}, FontSizes(dialog).Select(Function(n) n.Value))
        End Using
        ' With no settings object, initForm returns False.
        fontSettings = Nothing
        Using dialog As New dorlaRio.AppSettings()
            Assert.False(dialog.initForm())
        End Using
    End Sub

    <Fact>
    Public Sub OKWritesTheChangesAndCancelNothing()
        Prepare()
        Dim dialog As New dorlaRio.AppSettings()
        dialog.initForm()
        ' WhileShown acts on the modal dialog from a timer while ShowDialog blocks.
        WhileShown(Of dorlaRio.AppSettings)(Sub(shown)
                       shown.chkTables.Checked = False
                       shown.btnCancel.PerformClick()
                   End Sub, Sub() dialog.ShowDialog())
        ' Cancel leaves the registry value as it was, even though the box was unchecked.
        Assert.Equal("True", readRegistryValue("Midanor\UserSettings", "convertTables"))

        dialog = New dorlaRio.AppSettings()
        dialog.initForm()
        WhileShown(Of dorlaRio.AppSettings)(Sub(shown)
                       shown.chkTables.Checked = False
                       ' The second size box is the maximum, so 20 lands on MaxSize.
                       FontSizes(shown)(1).Value = 20
                       SetComboValue(shown.cboLanguage, "Svenska")
                       shown.btnOK.PerformClick()
                   End Sub, Sub() Assert.Equal(Windows.Forms.DialogResult.OK, dialog.ShowDialog()))
        ' OK applies all three changes: the tables flag, the font's maximum size and the GUI
        ' language.
        Assert.False(fontSettings.convertTables)
        Assert.Equal(20, mFonts.getFontObject("EL0001").MaxSize)
        Assert.Equal("Svenska", guiTranslator.dictionaryLanguage)
    End Sub

    <Fact>
    Public Sub NewLicenceIsCopiedAndReruns()
        Prepare()
        File.WriteAllText(myUserTempFolder & "\new.lic", "licence")
        Dim dialog As New dorlaRio.AppSettings()
        ' setLicenceFile copies the chosen file over the licence in the common folder and flags
        ' the change.
        dialog.setLicenceFile(myUserTempFolder & "\new.lic")
        Assert.True(dialog.bLicChanged)
        Assert.Equal("licence", File.ReadAllText(myCommonAppPath & "\Midanor.lic"))
        Assert.False(validAppRun())
    End Sub
End Class
