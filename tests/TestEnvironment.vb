<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points the library's folders at a new temporary folder, copies the installation data there,
''' clears HKCU\Software\Midanor and keeps message boxes off, as each test needs.
''' </summary>
Public Module TestEnvironment
    Public ReadOnly TestDir As String = AppDomain.CurrentDomain.BaseDirectory

    Public Sub Reset(Optional ByVal officeLanguage As String = "1033")
        Dim root As String = Path.Combine(Path.GetTempPath(), "midanor-tests", Guid.NewGuid().ToString("N"))
        myCommonAppPath = root & "\common"
        myUserAppPath = myCommonAppPath & "\Data"
        myUserAppDataPath = myUserAppPath
        myUserTempFolder = root & "\temp"
        ' Under Mono the CodeBase path that myAppPath is cut from loses its leading slash.
        myAppPath = TestDir & "\"
        For Each folder As String In {myUserAppPath, myUserTempFolder}
            Directory.CreateDirectory(folder)
        Next
        For Each dataFile As String In Directory.GetFiles(Path.Combine(TestDir, "MidanorData"))
            File.Copy(dataFile, myCommonAppPath & "\" & Path.GetFileName(dataFile))
        Next
        File.WriteAllText(myCommonAppPath & "\midanorSettings.xml", File.ReadAllText(myCommonAppPath & "\midanorSettings.xml").Replace("showMessages=""True""", "showMessages=""False"""))
        Registry.CurrentUser.CreateSubKey("Software").Close()
        If existRegistryKey("Midanor") Then Registry.CurrentUser.DeleteSubKeyTree("Software\Midanor")
        writeRegistryValue("Midanor\UserSettings", "showMessages", "False")
        clearVars()
        officeLanguageID = officeLanguage
        processValue = 1
        validApp = False
        iniGuiTranslator()
        fontSettings = New MidaNorSettings()
        fontSettings.readSettings(Nothing, False)
    End Sub

    ''' <summary>
    ''' Puts one font in use: DejaVu Sans replaced by DejaVu SansMidanor from 6 to 16 points.
    ''' </summary>
    Public Function UseTestFont(Optional ByVal disabled As Boolean = False) As clsFont
        Dim font As New clsFont()
        font.moduleID = "EL0001"
        font.fontName = "DejaVu Sans"
        font.MidaNorName = "DejaVu SansMidanor"
        font.MinSize = 6
        font.MaxSize = 16
        font.Disabled = disabled
        mFonts = New clsFonts()
        mFonts.Add(font)
        startTime = DateTime.Now
        Return font
    End Function

    ''' <summary>
    ''' Runs action and answers every window it opens (message boxes, dialogs) with answer.
    ''' Returns how many it answered.
    ''' </summary>
    Public Function Answering(ByVal answer As Windows.Forms.DialogResult, ByVal action As Action) As Integer
        Dim answered As New HashSet(Of Windows.Forms.Form)
        Using timer As New Windows.Forms.Timer() With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each window As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList()
                                           window.DialogResult = answer
                                           answered.Add(window)
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return answered.Count
    End Function

    ''' <summary>Runs show and, once a dialog of type T is up, hands it to use.</summary>
    Public Sub WhileShown(Of T As Windows.Forms.Form)(ByVal use As Action(Of T), ByVal show As Action)
        Using timer As New Windows.Forms.Timer() With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each dialog As T In Windows.Forms.Application.OpenForms.OfType(Of T)().ToList()
                                           timer.Stop()
                                           use(dialog)
                                       Next
                                   End Sub
            timer.Start()
            show()
        End Using
    End Sub

    ''' <summary>
    ''' The document that convert returns with the test font in use, tables greyed, colour to
    ''' black and the given picture setting.
    ''' </summary>
    Public Function Converted(ByVal convert As Func(Of String), ByVal printPictures As Integer, Optional ByVal disabled As Boolean = False) As XmlDocument
        Reset()
        UseTestFont(disabled)
        fontSettings.printPictures = printPictures
        fontSettings.convertTables = True
        fontSettings.convertColorToBlack = True
        Dim doc As New XmlDocument()
        doc.LoadXml(convert())
        Return doc
    End Function

    ''' <summary>Packs the test font into a font archive.</summary>
    Public Sub PackTestFont(ByVal zipFileName As String)
        Using zip As New Ionic.Zip.ZipFile()
            zip.AddFile(Path.Combine(TestDir, "data", "DejaVuSansMidanor.eed"), "")
            zip.Save(zipFileName)
        End Using
    End Sub

    Public Function NamespacesOf(ByVal doc As XmlDocument) As XmlNamespaceManager
        Dim manager As New XmlNamespaceManager(doc.NameTable)
        manager.AddNamespace("w", "http://schemas.microsoft.com/office/word/2003/wordml")
        manager.AddNamespace("wx", "http://schemas.microsoft.com/office/word/2003/auxHint")
        manager.AddNamespace("v", "urn:schemas-microsoft-com:vml")
        manager.AddNamespace("w7", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        manager.AddNamespace("pkg", "http://schemas.microsoft.com/office/2006/xmlPackage")
        manager.AddNamespace("a", "http://schemas.openxmlformats.org/drawingml/2006/main")
        Return manager
    End Function
End Module
