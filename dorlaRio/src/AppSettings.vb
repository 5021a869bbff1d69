''' <summary>
''' The settings dialog: the user settings, the GUI language, each font's size range and the
''' licence file. OK writes them to the registry and reads them again; Cancel changes nothing.
''' </summary>
Public Class AppSettings
    ''' <summary>True once a new licence file was copied to Midanor.lic.</summary>
    Public bLicChanged As Boolean = False
    ''' <summary>
    ''' One row per font shown in the dialog: the clsFont and its minimum-size, maximum-size and
    ''' disabled controls. btnOK_Click reads the controls back into the font through this list.
    ''' </summary>
    Private ReadOnly fontRows As New List(Of Tuple(Of clsFont, NumericUpDown, NumericUpDown, CheckBox))

    ''' <summary>
    ''' GetKeyValue returns "" for a missing entry, so an untranslated caption shows its key: with
    ''' no Settings/OK entry, caption("OK") gives "OK".
    ''' </summary>
    Private Function caption(ByVal key As String) As String
        Dim text As String = guiTranslator.dictionary.GetKeyValue("Settings", key)
        Return If(text.Length > 0, text, key)
    End Function

    ''' <summary>Fills the dialog; False when there are no settings to show.</summary>
    Public Function initForm() As Boolean
        ' Both globals must be set before this is called; otherwise it returns False without
        ' touching any control.
        If fontSettings Is Nothing OrElse guiTranslator Is Nothing Then Return False
        Text = caption("Title")
        chkColorToBlack.Text = caption("ColorToBlack")
        chkTables.Text = caption("Tables")
        lblPictures.Text = caption("Pictures")
        chkSlideText.Text = caption("SlideText")
        chkShowMessages.Text = caption("ShowMessages")
        lblLanguage.Text = caption("Language")
        grpFonts.Text = caption("Fonts")
        grpLicence.Text = caption("Licence")
        btnLicence.Text = caption("ChooseLicence")
        btnOK.Text = caption("OK")
        btnCancel.Text = caption("Cancel")

        chkColorToBlack.Checked = fontSettings.convertColorToBlack
        chkTables.Checked = fontSettings.convertTables
        ' printPictures (0, 1 or 2) is shown as text; btnOK_Click writes the combo text back, and
        ' readSettings parses it with Val.
        SetComboValue(cboPictures, CStr(fontSettings.printPictures))
        chkSlideText.Checked = fontSettings.slideText
        chkShowMessages.Checked = fontSettings.showMessages
        ' The language combo is only filled when languages.xml loaded.
        If guiTranslator.languages.fileSet Then
            For Each language As Xml.XmlNode In guiTranslator.languages.GetNodesByXpath("/ROOT/Languages/Language")
                cboLanguage.Items.Add(guiTranslator.languages.getAttributeValue("name", language))
            Next
        End If
        ' Selects the name of the dictionary in use, which is "" when no language entry matched.
        SetComboValue(cboLanguage, guiTranslator.dictionaryLanguage)
        lblCustomer.Text = caption("Customer") & " " & fontSettings.customerName

        ' Rows sit 28 pixels apart from 20, so the third font (index 2) is at 76. For Each on
        ' mFonts yields only the first maxFonts fonts, so fonts beyond the trial limit get no row
        ' and are not written back.
        For Each font As clsFont In mFonts
            Dim top As Integer = 20 + fontRows.Count * 28
            Dim minSize As New NumericUpDown() With {.Left = 200, .Top = top, .Width = 60, .Maximum = 999, .Value = font.MinSize}
            Dim maxSize As New NumericUpDown() With {.Left = 270, .Top = top, .Width = 60, .Maximum = 999, .Value = font.MaxSize}
            Dim disabled As New CheckBox() With {.Left = 340, .Top = top, .Width = 110, .Text = caption("Disabled"), .Checked = font.Disabled}
            grpFonts.Controls.AddRange({New Label() With {.Left = 10, .Top = top + 3, .Width = 185, .Text = font.fontName}, minSize, maxSize, disabled})
            fontRows.Add(Tuple.Create(font, minSize, maxSize, disabled))
        Next
        Return True
    End Function

    ''' <summary>Copies the chosen file to Midanor.lic in the common folder.</summary>
    Public Sub setLicenceFile(ByVal fileName As String)
        ' True overwrites an existing Midanor.lic; when File.Copy throws, bLicChanged stays as it
        ' was.
        File.Copy(fileName, myCommonAppPath & "\Midanor.lic", True)
        bLicChanged = True
    End Sub

    Private Sub btnLicence_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLicence.Click
        ' The first filter entry lists .lic files, the second entry lists all files.
        Using chooser As New OpenFileDialog() With {.Filter = "Midanor licence (*.lic)|*.lic|*.*|*.*"}
            If chooser.ShowDialog(Me) = DialogResult.OK Then setLicenceFile(chooser.FileName)
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' CStr gives "True" or "False", which readBoolean turns back with CBool.
        writeRegistryValue(MidaNorSettings.REGISTRYKEY, "convertColorToBlack", CStr(chkColorToBlack.Checked))
        writeRegistryValue(MidaNorSettings.REGISTRYKEY, "convertTables", CStr(chkTables.Checked))
        writeRegistryValue(MidaNorSettings.REGISTRYKEY, "printPictures", cboPictures.Text)
        writeRegistryValue(MidaNorSettings.REGISTRYKEY, "slideText", CStr(chkSlideText.Checked))
        writeRegistryValue(MidaNorSettings.REGISTRYKEY, "showMessages", CStr(chkShowMessages.Checked))
        writeRegistryValue(MidaNorSettings.REGISTRYKEY, clsTranslation.GUILANGUAGE, cboLanguage.Text)
        ' Copies each row into its clsFont, then writes names and user values; with updateValues
        ' False the update number and install date stay untouched.
        For Each row In fontRows
            row.Item1.MinSize = CInt(row.Item2.Value)
            row.Item1.MaxSize = CInt(row.Item3.Value)
            row.Item1.Disabled = row.Item4.Checked
            row.Item1.writeRegistryProperties(True, False)
        Next
        ' Reloads the settings from the registry just written; this builds a new mFonts, so the
        ' clsFont objects in fontRows are no longer the ones in use.
        fontSettings.readSettings(Nothing, False)
        ' Setting "" clears any forced language and picks the guiLanguage just saved, reloading
        ' the dictionary.
        guiTranslator.dictionaryLanguage = ""
        ' Setting DialogResult closes the modal dialog, and the caller receives OK.
        DialogResult = DialogResult.OK
    End Sub
End Class
