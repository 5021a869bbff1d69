''' <summary>processXML2007 on a small flat OPC package.</summary>
Public Class FlatXmlTests
    ''' <summary>
    ''' This is the WordprocessingML 2006 namespace declaration, spliced into the root element of
    ''' each part.
    ''' </summary>
    Private Const W As String = "xmlns:w='http://schemas.openxmlformats.org/wordprocessingml/2006/main'"

    ''' <summary>
    ''' Wraps xml as one flat OPC part. Both arguments are concatenated unescaped, so xml must be
    ''' well-formed and name must not contain an apostrophe.
    ''' </summary>
    Private Shared Function Part(ByVal name As String, ByVal xml As String) As String
        Return "<pkg:part pkg:name='" & name & "'><pkg:xmlData>" & xml & "</pkg:xmlData></pkg:part>"
    End Function

    ''' <summary>
    ''' The theme run takes minorHAnsi, which the theme maps to the test font, and its size of 20
    ''' half-points (10 pt) comes from docDefaults. chain gets its font from Parent through basedOn
    ''' but its size from Child: 24, which is 12 pt, overriding Parent's 40. tooBig is 40, which is
    ''' 20 pt. The list item's numId 1 leads to abstractNum 0, level 0, with 22 half-points (11 pt).
    ''' The header run has no size of its own.
    ''' </summary>
    Private Shared ReadOnly Package As String = "<pkg:package xmlns:pkg='http://schemas.microsoft.com/office/2006/xmlPackage'>" &
        Part("/word/document.xml", "<w:document " & W & " xmlns:a='http://schemas.openxmlformats.org/drawingml/2006/main'><w:body>" &
            "<w:p><w:r><w:rPr><w:rFonts w:asciiTheme='minorHAnsi' w:hAnsiTheme='minorHAnsi'/></w:rPr><w:t>theme</w:t></w:r></w:p>" &
            "<w:p><w:r><w:rPr><w:rFonts w:ascii='DejaVu Sans'/><w:sz w:val='40'/><w:color w:val='FF0000'/></w:rPr><w:t>tooBig</w:t></w:r></w:p>" &
            "<w:p><w:pPr><w:pStyle w:val='Child'/></w:pPr><w:r><w:t>chain</w:t></w:r></w:p>" &
            "<w:p><w:pPr><w:numPr><w:ilvl w:val='0'/><w:numId w:val='1'/></w:numPr></w:pPr><w:r><w:rPr><w:rFonts w:ascii='Other'/></w:rPr><w:t>listItem</w:t></w:r></w:p>" &
            "<w:p><w:r><w:drawing><a:blip><a:lum/></a:blip></w:drawing></w:r></w:p>" &
            "<w:tbl><w:tr><w:tc><w:tcPr><w:shd w:fill='FF0000' w:themeFill='accent1'/></w:tcPr><w:p/></w:tc></w:tr></w:tbl>" &
            "</w:body></w:document>") &
        Part("/word/styles.xml", "<w:styles " & W & "><w:docDefaults><w:rPrDefault><w:rPr><w:rFonts w:asciiTheme='minorHAnsi'/><w:sz w:val='20'/></w:rPr></w:rPrDefault></w:docDefaults>" &
            "<w:style w:type='paragraph' w:default='1' w:styleId='Normal'><w:name w:val='Normal'/></w:style>" &
            "<w:style w:type='paragraph' w:styleId='Parent'><w:rPr><w:rFonts w:ascii='DejaVu Sans'/><w:sz w:val='40'/></w:rPr></w:style>" &
            "<w:style w:type='paragraph' w:styleId='Child'><w:basedOn w:val='Parent'/><w:rPr><w:sz w:val='24'/></w:rPr></w:style></w:styles>") &
        Part("/word/numbering.xml", "<w:numbering " & W & "><w:abstractNum w:abstractNumId='0'><w:lvl w:ilvl='0'><w:rPr><w:rFonts w:ascii='DejaVu Sans'/><w:color w:val='FF0000'/><w:sz w:val='22'/></w:rPr></w:lvl></w:abstractNum><w:num w:numId='1'><w:abstractNumId w:val='0'/></w:num></w:numbering>") &
        Part("/word/header1.xml", "<w:hdr " & W & "><w:p><w:r><w:rPr><w:rFonts w:ascii='DejaVu Sans'/></w:rPr><w:t>header</w:t></w:r></w:p></w:hdr>") &
        Part("/word/theme/theme1.xml", "<a:theme xmlns:a='http://schemas.openxmlformats.org/drawingml/2006/main'><a:themeElements><a:fontScheme>" &
            "<a:majorFont><a:latin typeface='Other'/><a:ea typeface=''/><a:cs typeface=''/></a:majorFont>" &
            "<a:minorFont><a:latin typeface='DejaVu Sans'/><a:ea typeface=''/><a:cs typeface=''/><a:font script='Jpan' typeface='X'/></a:minorFont></a:fontScheme></a:themeElements></a:theme>") &
        Part("/word/_rels/document.xml.rels", "<Relationships xmlns='http://schemas.openxmlformats.org/package/2006/relationships'><Relationship Id='rId1' Type='http://schemas.openxmlformats.org/officeDocument/2006/relationships/image' Target='media/image1.png'/></Relationships>") &
        "<pkg:part pkg:name='/word/media/image1.png'><pkg:binaryData>iVBORw0KGgoAAAANSUhEUgAAAAIAAAADCAIAAAA2iEnWAAAAEElEQVR4nGP4z8AARAwoFABE0AX7pM/egAAAAABJRU5ErkJggg==</pkg:binaryData></pkg:part>" &
        "</pkg:package>"

    ''' <summary>
    ''' Every call goes through Converted, so it resets the environment and puts the test font in
    ''' use first.
    ''' </summary>
    Private Function Convert(ByVal printPictures As Integer) As XmlDocument
        Return Converted(Function() processXML2007(Package, ""), printPictures)
    End Function

    ''' <summary>
    ''' The w7 prefix is used because NamespacesOf binds w to the 2003 namespace.
    ''' </summary>
    Private Function Ascii(ByVal doc As XmlDocument, ByVal text As String) As String
        Return doc.SelectSingleNode("//w7:r[w7:t='" & text & "']/w7:rPr/w7:rFonts/@w7:ascii", NamespacesOf(doc)).Value
    End Function

    <Fact>
    Public Sub FontsFromThemeStylesNumberingAndHeadersAreSwapped()
        ' printPictures 2 is the greying setting, which is what the blip assertions below depend
        ' on.
        Dim doc As XmlDocument = Convert(2)
        Dim ns As XmlNamespaceManager = NamespacesOf(doc)
        ' The theme reference is resolved to an explicit ascii font, replaced, and the asciiTheme
        ' attribute is dropped.
        Assert.Equal("DejaVu SansMidanor", Ascii(doc, "theme"))
        Assert.Null(doc.SelectSingleNode("//w7:r[w7:t='theme']/w7:rPr/w7:rFonts/@w7:asciiTheme", ns))
        ' The font is out of range at 20 pt, yet its colour still becomes auto, so the colour
        ' change does not depend on the size range.
        Assert.Equal("DejaVu Sans", Ascii(doc, "tooBig"))
        Assert.Equal("auto", doc.SelectSingleNode("//w7:r[w7:t='tooBig']/w7:rPr/w7:color/@w7:val", ns).Value)
        ' The font inherited from Parent is replaced because Child's own size of 12 pt is the one
        ' that counts.
        Assert.Equal("DejaVu SansMidanor", Ascii(doc, "chain"))
        ' Header parts are processed as well as the main document.
        Assert.Equal("DejaVu SansMidanor", Ascii(doc, "header"))
        ' For a list item, the replacement is written into the paragraph's own pPr/rPr.
        Assert.Equal("DejaVu SansMidanor", doc.SelectSingleNode("//w7:p[w7:r/w7:t='listItem']/w7:pPr/w7:rPr/w7:rFonts/@w7:ascii", ns).Value)
        ' In the numbering part, the level's run properties are emptied altogether.
        Assert.Equal(0, doc.SelectNodes("//w7:lvl/w7:rPr/*", ns).Count)
        ' The script-specific font entry under minorFont is removed.
        Assert.Null(doc.SelectSingleNode("//a:minorFont/a:font", ns))
        ' a:lum is swapped for a:grayscl in the picture's blip.
        Assert.NotNull(doc.SelectSingleNode("//a:blip/a:grayscl", ns))
        Assert.Null(doc.SelectSingleNode("//a:blip/a:lum", ns))
        ' The fixed fill value replaces the colour, and themeFill is removed so it cannot override
        ' it.
        Assert.Equal("4C4C4C", doc.SelectSingleNode("//w7:shd/@w7:fill", ns).Value)
        Assert.Null(doc.SelectSingleNode("//w7:shd/@w7:themeFill", ns))
    End Sub

    <Fact>
    Public Sub ImagesAreBlankedAtTheirSize()
        ' printPictures 1 rewrites the image part's binary data.
        Dim doc As XmlDocument = Convert(1)
        Dim png As Byte() = System.Convert.FromBase64String(doc.SelectSingleNode("//pkg:part[@pkg:name='/word/media/image1.png']/pkg:binaryData", NamespacesOf(doc)).InnerText)
        Using picture As New Drawing.Bitmap(New MemoryStream(png))
            ' The rewritten PNG is expected to be 2 by 3 and transparent at the pixel checked.
            Assert.Equal(2, picture.Width)
            Assert.Equal(3, picture.Height)
            Assert.Equal(0, picture.GetPixel(1, 1).A)
        End Using
    End Sub
End Class
