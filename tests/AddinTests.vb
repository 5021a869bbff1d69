''' <summary>The add-in dorlaRio.Connect in the Word stand-in, started as Word starts it.</summary>
Public Class AddinTests
    Private Const FLATDOC As String = "<pkg:package xmlns:pkg='http://schemas.microsoft.com/office/2006/xmlPackage'><pkg:part pkg:name='/word/document.xml'><pkg:xmlData><w:document xmlns:w='http://schemas.openxmlformats.org/wordprocessingml/2006/main'><w:body><w:p><w:r><w:rPr><w:rFonts w:ascii='DejaVu Sans'/><w:sz w:val='24'/></w:rPr><w:t>Hello</w:t></w:r></w:p></w:body></w:document></pkg:xmlData></pkg:part><pkg:part pkg:name='/word/styles.xml'><pkg:xmlData><w:styles xmlns:w='http://schemas.openxmlformats.org/wordprocessingml/2006/main'><w:docDefaults><w:rPrDefault><w:rPr><w:sz w:val='20'/></w:rPr></w:rPrDefault></w:docDefaults></w:styles></pkg:xmlData></pkg:part></pkg:package>"
    Private Const DOC2003 As String = "<w:wordDocument xmlns:w='http://schemas.microsoft.com/office/word/2003/wordml' xmlns:wx='http://schemas.microsoft.com/office/word/2003/auxHint'><w:styles><w:style w:type='paragraph' w:styleId='Normal'><w:name w:val='Normal'/><w:rPr><wx:font wx:val='DejaVu Sans'/><w:sz w:val='22'/></w:rPr></w:style></w:styles><w:body><w:p><w:r><w:t>Hello</w:t></w:r></w:p></w:body></w:wordDocument>"

    Private app As Interop.Word.Application
    Private addin As dorlaRio.Connect

    ''' <summary>Opens the document in a hidden Word of that version and starts the add-in as Word does.</summary>
    Private Sub StartWord(ByVal version As String, ByVal document As String, Optional ByVal overwriteDefault As Boolean = False)
        TestEnvironment.Reset()
        If overwriteDefault Then writeRegistryValue("Midanor\UserSettings", "overwriteDefault", "True")
        app = New Interop.Word.Application(version, 1033) With {.PrintFolder = myUserTempFolder & "\printed"}
        File.WriteAllText(myUserTempFolder & "\document.xml", document)
        app.Documents.Open(myUserTempFolder & "\document.xml")
        addin = New dorlaRio.Connect()
        Dim custom As Array = New Object() {}
        addin.OnConnection(app, ext_ConnectMode.ext_cm_Startup, New COMAddIn(), custom)
        addin.OnStartupComplete(custom)
    End Sub

    ''' <summary>What the licence would grant: the test's own call, behind the licence.</summary>
    Private Sub GrantLicenceAndFonts()
        validApp = True
        mFonts = New clsFonts()
        mFonts.Add(New clsFont() With {.moduleID = "EL0001", .fontName = "DejaVu Sans", .MidaNorName = "DejaVu SansMidanor", .MinSize = 6, .MaxSize = 16})
    End Sub

    Private Function Printed() As String()
        If Not Directory.Exists(app.PrintFolder) Then Return New String() {}
        Return Directory.GetFiles(app.PrintFolder).Select(Function(f) File.ReadAllText(f)).ToArray()
    End Function

    <Fact>
    Public Sub StartupRunsTheBackgroundWorkWithTheLicenceRefused()
        StartWord("14.0", FLATDOC)
        Assert.True(addin.bStartupCompleted)
        Assert.False(validApp)
        Assert.NotEqual("", readRegistryValue("Midanor", "lastConfigDate"))
        Assert.Equal("2", readRegistryValue("Midanor\UserSettings", "printPictures"))
        Assert.Same(addin, dorlaRio.Globals.ThisAddin)
        ' Bit &H200 of the trust state turns off revocation checks for signed code.
        Assert.Equal(0, CInt(Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\WinTrust\Trust Providers\Software Publishing", "State", 0)) And &H200)
        Dim custom As Array = New Object() {}
        addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        Assert.Null(fontSettings)
        Assert.Null(mFonts)
    End Sub

    <Theory>
    <InlineData("14.0", True, "2009/07/customui")>
    <InlineData("14.0", False, "2006/01/customui")>
    <InlineData("12.0", True, "2006/01/customui")>
    Public Sub CustomUIFollowsVersionAndOverwriteDefault(ByVal version As String, ByVal overwriteDefault As Boolean, ByVal schema As String)
        StartWord(version, FLATDOC, overwriteDefault)
        Dim markup As String = addin.GetCustomUI("Microsoft.Word.Document")
        Assert.Contains(schema, markup)
        Assert.Contains("onLoad=""ribbonLoaded""", markup)
    End Sub

    <Fact>
    Public Sub RibbonTextsComeFromTheDictionaryOrTheId()
        StartWord("14.0", FLATDOC)
        Assert.Equal("Eco Print", addin.getLabel(New RibbonControl("Print")))
        Assert.Equal("Prints the document with ink-saving fonts", addin.getScreenTip(New RibbonControl("Print")))
        Assert.Equal("Unknown", addin.getLabel(New RibbonControl("Unknown")))
        Assert.Equal("Print", addin.getLabel2(New RibbonControl("ecoFilePrint")))
        Assert.False(addin.getGroupVisibility(New RibbonControl("Midanor")))
        Assert.True(addin.getVisibility(New RibbonControl("Settings")))
        Assert.Null(addin.LoadRibbonImage("Print"))
    End Sub

    <Theory>
    <InlineData("14.0", FLATDOC)>
    <InlineData("11.0", DOC2003)>
    Public Sub EcoPrintPrintsAConvertedCopyAndCleansUp(ByVal version As String, ByVal document As String)
        StartWord(version, document)
        GrantLicenceAndFonts()
        app.ActiveDocument.WordOpenXML = document.Replace("Hello", "Edited")
        app.ActiveDocument.Saved = False
        addin.ActionHandler(New RibbonControl("Print"))
        Assert.Contains("DejaVu SansMidanor", Assert.Single(Printed()))
        Assert.Contains("Edited", app.ActiveDocument.WordOpenXML)
        Assert.Empty(Directory.GetFiles(myUserTempFolder, "*.xml").Where(Function(f) Not f.EndsWith("document.xml")))
        Assert.Empty(Directory.GetFiles(myUserAppPath))
        Assert.Equal("document.xml", app.ActiveDocument.Name)
        Assert.Equal(1, app.Documents.Count)
        Assert.Equal(1, app.RecentFiles.Count)
    End Sub

    <Fact>
    Public Sub ToolbarButtonsPrintAndSayProcessed()
        StartWord("11.0", DOC2003)
        GrantLicenceAndFonts()
        Dim bar As CommandBar = app.CommandBars.Cast(Of CommandBar)().Single(Function(b) b.Name = "Midanor")
        Dim buttons As List(Of CommandBarButton) = bar.Controls.Cast(Of CommandBarButton)().ToList()
        Assert.Equal({"Eco Print", "Eco Print...", "Settings"}, buttons.Select(Function(b) b.Caption))
        buttons(0).Execute()
        Assert.Equal("Processed", buttons(0).Parameter)
        Assert.Single(Printed())
    End Sub

    <Fact>
    Public Sub PrintWithDialogPrintsOnlyAfterOK()
        StartWord("14.0", FLATDOC)
        GrantLicenceAndFonts()
        Assert.Equal(1, Answering(Windows.Forms.DialogResult.Cancel, Sub() addin.ActionHandler(New RibbonControl("PrintWithDialog"))))
        Assert.Empty(Printed())
        Assert.Equal(1, Answering(Windows.Forms.DialogResult.OK, Sub() addin.ActionHandler(New RibbonControl("PrintWithDialog"))))
        Assert.Single(Printed())
    End Sub

    <Fact>
    Public Sub NoFontsPrintsNothing()
        StartWord("14.0", FLATDOC)
        GrantLicenceAndFonts()
        mFonts.clearCollection()
        addin.ActionHandler(New RibbonControl("Print"))
        Assert.Empty(Printed())
    End Sub

    <Theory>
    <InlineData(True, "DejaVu SansMidanor")>
    <InlineData(False, Nothing)>
    Public Sub WordsPrintCommandIsTakenOverOnlyWhenOverriding(ByVal overwriteDefault As Boolean, ByVal printedFont As String)
        StartWord("14.0", FLATDOC, overwriteDefault)
        GrantLicenceAndFonts()
        Dim cancelDefault As Boolean = False
        addin.CommandHandler(New RibbonControl("FilePrintQuick"), cancelDefault)
        Assert.Equal(overwriteDefault, cancelDefault)
        If printedFont Is Nothing Then
            Assert.Empty(Printed())
        Else
            Assert.Contains(printedFont, Assert.Single(Printed()))
        End If
    End Sub

    <Fact>
    Public Sub EcoControlsForwardToWordsOwnCommands()
        StartWord("14.0", FLATDOC)
        GrantLicenceAndFonts()
        addin.ActionHandler(New RibbonControl("ecoFilePrintQuick"))
        Dim copy As String = Assert.Single(Printed())
        Assert.DoesNotContain("Midanor", copy)
        Assert.Contains("DejaVu Sans", copy)
    End Sub

    <Fact>
    Public Sub ChangedLicenceInTheSettingsDialogRerunsTheBackgroundWork()
        StartWord("14.0", FLATDOC)
        Registry.CurrentUser.OpenSubKey("Software\Midanor", True).DeleteValue("lastConfigDate")
        File.WriteAllText(myUserTempFolder & "\new.lic", "licence")
        ' Mono's WinForms context posts to the thread that first used it, which need not be this
        ' test's thread, so the worker reports back through a plain context here.
        Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Try
            WhileShown(Of dorlaRio.AppSettings)(Sub(dialog)
                                                     addin.bStartupCompleted = False
                                                     dialog.setLicenceFile(myUserTempFolder & "\new.lic")
                                                     dialog.btnOK.PerformClick()
                                                 End Sub, Sub() addin.ActionHandler(New RibbonControl("Settings")))
        Finally
            Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = True
        End Try
        ' Mono 6.8 at times misses waking its finalizer thread for the worker's
        ' GC.WaitForPendingFinalizers; a thread that ends wakes it again.
        Dim waited As Integer = 0
        While Not addin.bStartupCompleted AndAlso waited < 100
            Windows.Forms.Application.DoEvents()
            Dim wakeFinalizer As New Threading.Thread(Sub() Return)
            wakeFinalizer.Start()
            wakeFinalizer.Join()
            Threading.Thread.Sleep(100)
            waited += 1
        End While
        Assert.True(addin.bStartupCompleted)
        Assert.NotEqual("", readRegistryValue("Midanor", "lastConfigDate"))
        Assert.False(validApp)
    End Sub
End Class
