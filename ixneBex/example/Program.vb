''' <summary>
''' Example: ConvertExample input.xml output.xml converts a Word 2003 XML or flat XML document
''' with the user's settings and fonts from the registry.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        iniGuiTranslator()
        initializeFontSettings()
        startTime = DateTime.Now
        whichFonts()
        Dim text As String = File.ReadAllText(args(0))
        Dim result As String = If(text.Contains("http://schemas.microsoft.com/office/2006/xmlPackage"), processXML2007(text, args(1)), processXML(text, args(1)))
        Console.WriteLine(If(result Is Nothing, "not converted", mFonts.Count & " font(s), converted into " & args(1)))
    End Sub
End Module
