''' <summary>processXML (Word 2003 XML) and processXML2007 (flat OPC) on small documents.</summary>
Public Class ConversionTests
    ''' <summary>
    ''' The runs are sized in half-points against the test font's 6 to 16 point range. inRange has
    ''' 24, which is 12 pt, and tooBig has 40, which is 20 pt. byNormal has no run formatting and
    ''' inherits Normal's 20, which is 10 pt. byBig inherits Big's 48, which is 24 pt. The list
    ''' level carries 20, which is 10 pt. The red colour, the picture and the shaded cell are there
    ''' for the colour, picture and table settings.
    ''' </summary>
    Private Const W2003 As String = "<w:wordDocument xmlns:w='http://schemas.microsoft.com/office/word/2003/wordml' xmlns:wx='http://schemas.microsoft.com/office/word/2003/auxHint' xmlns:v='urn:schemas-microsoft-com:vml' xmlns:o='urn:schemas-microsoft-com:office:office'>" &
        "<w:lists><w:listDef w:listDefId='0'><w:lsid w:val='1'/><w:lvl w:ilvl='0'><w:rPr><wx:font wx:val='DejaVu Sans'/><w:sz w:val='20'/></w:rPr></w:lvl></w:listDef></w:lists>" &
        "<w:styles><w:style w:type='paragraph' w:styleId='Normal'><w:name w:val='Normal'/><w:rPr><wx:font wx:val='DejaVu Sans'/><w:sz w:val='20'/></w:rPr></w:style>" &
        "<w:style w:type='paragraph' w:styleId='Big'><w:name w:val='Big'/><w:rPr><wx:font wx:val='DejaVu Sans'/><w:sz w:val='48'/></w:rPr></w:style></w:styles>" &
        "<w:body>" &
        "<w:p><w:r><w:rPr><w:rFonts w:ascii='DejaVu Sans' w:h-ansi='DejaVu Sans' w:fareast='DejaVu Sans' w:cs='DejaVu Sans'/><wx:font wx:val='DejaVu Sans'/><w:sz w:val='24'/><w:color w:val='FF0000'/></w:rPr><w:t>inRange</w:t></w:r></w:p>" &
        "<w:p><w:r><w:rPr><w:rFonts w:ascii='DejaVu Sans' w:h-ansi='DejaVu Sans' w:fareast='DejaVu Sans' w:cs='DejaVu Sans'/><wx:font wx:val='DejaVu Sans'/><w:sz w:val='40'/></w:rPr><w:t>tooBig</w:t></w:r></w:p>" &
        "<w:p><w:r><w:t>byNormal</w:t></w:r></w:p>" &
        "<w:p><w:pPr><w:pStyle w:val='Big'/></w:pPr><w:r><w:t>byBig</w:t></w:r></w:p>" &
        "<w:p><w:r><w:pict><v:shape id='s1' type='#_x0000_t75' fillcolor='#FF0000'><v:imagedata src='wordml://1.png' bilevel='t'/></v:shape><w:binData w:name='wordml://1.png'>AAAA</w:binData></w:pict></w:r></w:p>" &
        "<w:tbl><w:tr><w:tc><w:tcPr><w:shd w:fill='FF0000' w:color='00FF00'/></w:tcPr><w:p/></w:tc></w:tr></w:tbl>" &
        "</w:body></w:wordDocument>"

    ''' <summary>
    ''' Converted resets the environment and puts the test font in use, so each call starts from an
    ''' empty registry. disabled is passed on to UseTestFont.
    ''' </summary>
    Private Function Convert2003(ByVal printPictures As Integer, Optional ByVal disabled As Boolean = False) As XmlDocument
        Return Converted(Function() processXML(W2003, ""), printPictures, disabled)
    End Function

    ''' <summary>
    ''' Takes the last wx:font of the run in case more than one is present. The text is pasted into
    ''' the XPath, so it must not contain an apostrophe.
    ''' </summary>
    Private Function RunFont(ByVal doc As XmlDocument, ByVal text As String) As String
        Return doc.SelectSingleNode("//w:r[w:t='" & text & "']/w:rPr/wx:font[last()]/@wx:val", NamespacesOf(doc)).Value
    End Function

    <Fact>
    Public Sub Word2003FontsSwappedInsideTheirSizeRangeOnly()
        Dim doc As XmlDocument = Convert2003(0)
        Dim ns As XmlNamespaceManager = NamespacesOf(doc)
        ' 24 half-points is 12 pt, which is inside 6 to 16, so the ascii font is replaced.
        Assert.Equal("DejaVu SansMidanor", doc.SelectSingleNode("//w:r[w:t='inRange']/w:rPr/w:rFonts/@w:ascii", ns).Value)
        ' 40 half-points is 20 pt, above the 16 pt maximum, so the font stays.
        Assert.Equal("DejaVu Sans", doc.SelectSingleNode("//w:r[w:t='tooBig']/w:rPr/w:rFonts/@w:ascii", ns).Value)
        ' The run had no rPr at all. Its size comes from the Normal style (20, which is 10 pt), so
        ' the conversion adds a wx:font with the replacement.
        Assert.Equal("DejaVu SansMidanor", RunFont(doc, "byNormal"))
        ' Big gives 48 half-points, which is 24 pt, so nothing is added to this run.
        Assert.Null(doc.SelectSingleNode("//w:r[w:t='byBig']/w:rPr/wx:font", ns))
        Assert.Equal("DejaVu SansMidanor", doc.SelectSingleNode("//w:listDef/w:lvl/w:rPr/wx:font/@wx:val", ns).Value)
        ' Converted turns convertColorToBlack on, so the explicit FF0000 becomes auto.
        Assert.Equal("auto", doc.SelectSingleNode("//w:r[w:t='inRange']/w:rPr/w:color/@w:val", ns).Value)
        ' With convertTables on, both the shading fill and its colour are overwritten with fixed
        ' values.
        Assert.Equal("4C4C4C", doc.SelectSingleNode("//w:tbl//w:shd/@w:fill", ns).Value)
        Assert.Equal("969696", doc.SelectSingleNode("//w:tbl//w:shd/@w:color", ns).Value)
    End Sub

    <Fact>
    Public Sub Word2003DisabledFontStays()
        ' With the font disabled, nothing is swapped or added, even for the in-range run.
        Dim doc As XmlDocument = Convert2003(0, True)
        Assert.Equal("DejaVu Sans", doc.SelectSingleNode("//w:r[w:t='inRange']/w:rPr/w:rFonts/@w:ascii", NamespacesOf(doc)).Value)
        Assert.Null(doc.SelectSingleNode("//w:r[w:t='byNormal']/w:rPr/wx:font", NamespacesOf(doc)))
    End Sub

    <Fact>
    Public Sub Word2003PicturesBlankedAndShapesHidden()
        ' printPictures 1 removes the shape's fill, stroke and type. It also replaces the embedded
        ' picture data.
        Dim doc As XmlDocument = Convert2003(1)
        Dim ns As XmlNamespaceManager = NamespacesOf(doc)
        Dim shape As XmlNode = doc.SelectSingleNode("//v:shape", ns)
        Assert.Equal("f", shape.Attributes("filled").Value)
        Assert.Equal("f", shape.Attributes("stroked").Value)
        Assert.Null(shape.Attributes("type"))
        ' The replacement binData is read back as a base64 PNG.
        Dim png As Byte() = Convert.FromBase64String(doc.SelectSingleNode("//w:binData", ns).InnerText)
        Using picture As New Drawing.Bitmap(New MemoryStream(png))
            Assert.Equal(500, picture.Width)
            ' Alpha 0 at the centre means the replacement picture is transparent there.
            Assert.Equal(0, picture.GetPixel(250, 250).A)
        End Using
    End Sub

    <Fact>
    Public Sub Word2003PicturesGreyed()
        ' printPictures 2 makes the picture greyscale rather than bilevel and overwrites the shape
        ' fill, keeping the leading #.
        Dim doc As XmlDocument = Convert2003(2)
        Dim ns As XmlNamespaceManager = NamespacesOf(doc)
        Dim imagedata As XmlNode = doc.SelectSingleNode("//v:imagedata", ns)
        Assert.Equal("t", imagedata.Attributes("grayscale").Value)
        Assert.Null(imagedata.Attributes("bilevel"))
        Assert.Equal("#4C4C4C", doc.SelectSingleNode("//v:shape/@fillcolor", ns).Value)
    End Sub

    <Fact>
    Public Sub ParagraphWithoutRunFormattingGetsItInsideTheRun()
        ' The function here returns the string unchanged, so no conversion runs. The color checked
        ' below can only come from constructing clsParNode while convertColorToBlack is on.
        Dim doc As XmlDocument = Converted(Function() "<w:p xmlns:w='http://schemas.microsoft.com/office/word/2003/wordml'><w:r><w:t>x</w:t></w:r></w:p>", 0)
        ' nsmgr is assigned before the clsParNode is built from the root paragraph.
        nsmgr = NamespacesOf(doc)
        Dim paragraph As New clsParNode(doc.DocumentElement)
        Assert.Equal("auto", doc.SelectSingleNode("/w:p/w:r/w:rPr/w:color/@w:val", nsmgr).Value)
    End Sub
End Class
