Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports Ionic.Zip
Imports System.Drawing
Imports System.Threading
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Net

''' <summary>
''' Våra globala variabler och deklarationer
''' </summary>
Public Module LibCommon
    ''' <summary>
    ''' Besides titling message boxes, this text is the registry key name under Software for the
    ''' readRegistryValue and writeRegistryValue calls here, and addNewFont cuts a font family name
    ''' at its first occurrence to get the original font name.
    ''' </summary>
    Public Const MSGTITLE As String = "Midanor"
    Public Const doCryptKey As String = "YOUR_CRYPT_KEY"
    Public readMyGlobalAddress As String = "v1Uy3wP1Ca0qB0YtuNj204IkV24wuVD2cGwjr1R1foj17wY4j"
    ''' <summary>
    ''' Registered substitute fonts. processText2007 scans this collection in order and stops at the
    ''' first entry whose fontName matches, so for duplicate names the earlier entry decides.
    ''' whichFonts writes its maxFonts value.
    ''' </summary>
    Public mFonts As clsFonts = Nothing
    Public oFont As clsFont = Nothing
    Public fontSettings As MidaNorSettings = Nothing
    Public guiTranslator As clsTranslation = Nothing
    ''' <summary>
    ''' Machine-wide data folder; the license file, the .dat checksum text, the settings XML, the
    ''' font bundle zip and downloaded update packages are all looked up directly in it.
    ''' </summary>
    Public myCommonAppPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Midanor"
    Public Enum languageIdentifiers
        BYNAME = 1
        BYCODE = 2
        BYID = 3
        BYDICTNAME = 4
    End Enum
    Public myAppPath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase).Substring(6) & "\"
    Public officeLanguageID As String
    ''' <summary>
    ''' Fills lpLCData with at most cchData characters of the requested locale field for the given
    ''' LCID; only getScriptsFromCultureName calls it.
    ''' </summary>
    Private Declare Unicode Function GetLocaleInfo Lib "kernel32" Alias "GetLocaleInfoW" (ByVal Locale As Integer, ByVal LCType As Integer, ByVal lpLCData As StringBuilder, ByVal cchData As Integer) As Integer

    ' Remove fonts
    Private Declare Function RemoveFontResource Lib "gdi32" Alias "RemoveFontResourceA" (ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' uninstallAllFonts calls this with FR_NOT_ENUM; the flags passed when removing a font
    ''' resource have to match those it was added with, or the removal fails and returns 0.
    ''' </summary>
    Friend Declare Function RemoveFontResourceEx Lib "gdi32" Alias "RemoveFontResourceExA" (ByVal lpcstr As String, ByVal dword As Integer, ByVal dv As IntPtr) As Integer
    ' Notify all windows that a font has been removed from the
    ' system. Uses the SendMessage API and the constants defined
    ' below to do this.
    Private Const FR_PRIVATE = &H10
    Friend Const FR_NOT_ENUM = &H20
    ' See SDK documentation
    Private Const HWND_BROADCAST = &HFFFF
    ' See SDK documentation
    Private Const WM_FONTCHANGE = &H1D
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    ''' <summary>
    ''' Only one window can be locked at a time; lockUnlockWindow passes the active window to lock
    ''' it and IntPtr.Zero to release the lock.
    ''' </summary>
    Private Declare Function LockWindowUpdate Lib "user32" Alias "LockWindowUpdate" (ByVal hwndLock As IntPtr) As Integer

    Private Declare Function GetActiveWindow Lib "user32.dll" Alias "GetActiveWindow" () As IntPtr
    ''' <summary>
    ''' Both paths name the same Data folder: it holds the font module .zip and .bak packages as
    ''' well as the extracted font files that addNewFont reads and uninstallAllFonts unloads.
    ''' </summary>
    Public myUserAppPath As String = myCommonAppPath & "\Data"
    Public myUserAppDataPath As String = myUserAppPath
    Public myUserTempFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\MidaNor"

    ''' <summary>
    ''' Multiplier used by whichFonts when shrinking maxFonts over time; getProcessValue overwrites
    ''' the default of 1 with the value from a ready license.
    ''' </summary>
    Public processValue As Integer = 1
    Public validApp As Boolean = False
    ''' <summary>
    ''' Set at the start of each conversion and cleared in its Finally block; every XML helper below
    ''' reads this field directly, so they only work while a conversion is running.
    ''' </summary>
    Public oXMLDOC As XmlDocument = Nothing
    ''' <summary>
    ''' processSubNodes sets processPar to a clsParNode for the current run and clears it again in
    ''' its Finally block, so it never outlives the handling of one node.
    ''' </summary>
    Public processPar As clsParNode = Nothing
    ''' <summary>
    ''' Style in force for the paragraph being walked; processSubNodes reassigns it on each
    ''' paragraph and pStyle element and leaves it set for the nodes visited after that.
    ''' </summary>
    Public processStyle As clsStyle = Nothing
    ''' <summary>
    ''' When processStyle is assigned normalStyle the two share one object, so size defaults written
    ''' through processStyle change normalStyle itself.
    ''' </summary>
    Public normalStyle As clsStyle = Nothing
    ''' <summary>
    ''' Run properties from the package's docDefaults, with theme fonts already resolved;
    ''' processText2007 puts it first in every inheritance chain, so every other level overrides it.
    ''' </summary>
    Private normalStyle2007 As clsRPr = Nothing
    ''' <summary>
    ''' Fallback for sizeSz when the Normal style or a paragraph style has none; sizeKern and
    ''' sizeSzcs then fall back to sizeSz.
    ''' </summary>
    Public normalStyleSize As Integer = 0
    ''' <summary>
    ''' Rebuilt by each conversion with different bindings: the prefix "w" means the 2003 namespace
    ''' in processXML and the 2006 main namespace in processXML2007, so helper XPath resolves
    ''' against whichever conversion set it last.
    ''' </summary>
    Public nsmgr As XmlNamespaceManager = Nothing
    ''' <summary>
    ''' Uppercase digits, so ColorToHexString always yields uppercase text such as "4C4C4C".
    ''' </summary>
    Private hexDigits As Char() = New Char() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F"}

    ''' <summary>
    ''' Rensa nodtext från genomstryk 
    ''' </summary>
    ''' <param name="xmlText">
    ''' XML-dokumentets fulla text
    ''' </param>
    ''' <param name="xmlFileName">
    ''' (Valfri) Sökväg och namn för om anropat program vill använda och även spara temporär fil
    ''' </param>
    ''' <returns>
    ''' xml-fil som text utan genomstrykning
    ''' </returns>
    ''' <remarks></remarks>
    Public Function processXML(ByVal xmlText As String, ByVal xmlFileName As String) As String
        Dim xNodeList As XmlNodeList
        Dim xNode As XmlNode, xNode2 As XmlNode, xNode3 As XmlNode
        Dim xAttr As XmlAttribute
        Dim Builder As StringBuilder = Nothing
        Dim SW As StringWriter = Nothing
        Dim xmlW As XmlTextWriter = Nothing
        Try
            ' LoadXml throws on malformed text; the outer Catch then shows the error and the
            ' function ends by returning Nothing.
            oXMLDOC = New XmlDocument()
            oXMLDOC.LoadXml(xmlText)
            ' This first serialization is overwritten later; the text returned comes from the
            ' second serialization, made after all edits.
            Builder = New StringBuilder()
            SW = New StringWriter(Builder)
            xmlW = New XmlTextWriter(SW)
            xmlW.Formatting = Formatting.Indented
            xmlW.Indentation = 2
            oXMLDOC.Save(xmlW)
            xmlW.Close()
            SW.Close()
            ' Prefixes used by every XPath in this conversion and in processSubNodes,
            ' processElementGroup and getNormalStyle.
            nsmgr = New XmlNamespaceManager(oXMLDOC.NameTable)
            nsmgr.AddNamespace("w", "http://schemas.microsoft.com/office/word/2003/wordml")
            nsmgr.AddNamespace("wx", "http://schemas.microsoft.com/office/word/2003/auxHint")
            nsmgr.AddNamespace("v", "urn:schemas-microsoft-com:vml")
            nsmgr.AddNamespace("o", "urn:schemas-microsoft-com:office:office")
            ' List definitions and list instances are handled before the body so that numbering
            ' data is processed ahead of the paragraphs that use it.
            processElementGroup("//w:listDef")
            processElementGroup("//w:list")
            ' With no style named Normal, font substitution for the body is skipped entirely, but
            ' the picture and table steps below still run.
            If getNormalStyle() Then
                processStyle = normalStyle
                ' Example: a Normal style with sz 24 and no kern or szcs ends with sizeKern 24 and
                ' sizeSzcs 24; with sz 0 all three take normalStyleSize.
                If processStyle.sizeSz = 0 Then processStyle.sizeSz = normalStyleSize
                If processStyle.sizeKern = 0 Then processStyle.sizeKern = processStyle.sizeSz
                If processStyle.sizeSzcs = 0 Then processStyle.sizeSzcs = processStyle.sizeSz

                processSubNodes(oXMLDOC.SelectSingleNode("//w:body", nsmgr))
            End If
            ' The picture and table queries below are relative to this node, so a document without
            ' w:body makes them throw and the conversion returns Nothing.
            xNode = oXMLDOC.SelectSingleNode("//w:body", nsmgr)
            ' printPictures 1 without slideText blanks pictures but keeps their place; 1 with
            ' slideText removes every w:pict; 2 grays pictures and shapes; any other value leaves
            ' them untouched.
            If fontSettings.printPictures = 1 And Not fontSettings.slideText Then
                'Ta bort bilder
                xNode3 = oXMLDOC.SelectSingleNode("/w:wordDocument", nsmgr)
                ' The root's embedded-object flag and the docOleData block are removed together,
                ' so the document no longer announces or carries OLE storage.
                xNode3.Attributes.RemoveNamedItem("w:embeddedObjPresent")
                xNode2 = oXMLDOC.SelectSingleNode("/w:wordDocument/w:docOleData", nsmgr)
                If Not xNode2 Is Nothing Then
                    xNode2.ParentNode.RemoveChild(xNode2)
                End If

                ' Each image's grandparent element is inspected; an o:OLEObject sibling marks an
                ' embedded object, otherwise it is a plain picture.
                xNodeList = xNode.SelectNodes(".//v:imagedata", nsmgr)
                For Each pXNode As XmlNode In xNodeList
                    Try
                        ' For an OLE object the OLEObject element is dropped and its preview
                        ' binData is overwritten with a 500 by 500 transparent PNG, whatever the
                        ' original size was.
                        xNode2 = pXNode.ParentNode.ParentNode.SelectSingleNode("o:OLEObject", nsmgr)
                        ' texten under bilden är en smiley OLEObject
                        If Not xNode2 Is Nothing Then
                            xNode2.ParentNode.RemoveChild(xNode2)
                            xNode3 = pXNode.ParentNode.ParentNode.SelectSingleNode("w:binData", nsmgr)
                            If Not xNode3 Is Nothing Then
                                'Skapa tom bild
                                Dim newBmp As Bitmap = New Bitmap(500, 500)
                                'Skapa en ny bild-ritare
                                Dim newG As Graphics = System.Drawing.Graphics.FromImage(newBmp)
                                ' göm bilden helt
                                newG.Clear(Color.Transparent)
                                newG.Save()
                                newBmp.MakeTransparent()
                                Dim imageStream As New MemoryStream()
                                ' PNG keeps the alpha channel, so the image written back is fully
                                ' transparent; the binData element and its position stay, only the
                                ' picture content disappears.
                                newBmp.Save(imageStream, System.Drawing.Imaging.ImageFormat.Png)
                                newG.Dispose()
                                newBmp.Dispose()
                                xNode3.InnerText = Convert.ToBase64String(imageStream.ToArray())
                            End If
                        Else
                            'OLE-objekt
                            xNode2 = pXNode.ParentNode.ParentNode.SelectSingleNode("w:binData", nsmgr)
                            ' The original is decoded only to read its width and height, so the
                            ' blank replacement keeps the picture's layout size; data that does
                            ' not decode as an image falls back to 500 by 500.
                            If Not xNode2 Is Nothing Then
                                Dim imageStream As New MemoryStream
                                Dim ms As New MemoryStream(Convert.FromBase64String(xNode2.InnerText))
                                Dim width As Integer = 0
                                Dim height As Integer = 0
                                Try
                                    Dim orgImage As Image = Image.FromStream(ms)
                                    width = orgImage.Width
                                    height = orgImage.Height
                                    orgImage.Dispose()
                                Catch ex As Exception
                                    width = 500
                                    height = 500
                                End Try

                                'Skapa tom bild
                                Dim newBmp As Bitmap = New Bitmap(width, height)
                                'Skapa en ny bild-ritare
                                Dim newG As Graphics = System.Drawing.Graphics.FromImage(newBmp)
                                ' göm bilden helt
                                newG.Clear(Color.Transparent)
                                newG.Save()
                                newBmp.MakeTransparent()
                                imageStream = New MemoryStream()
                                newBmp.Save(imageStream, System.Drawing.Imaging.ImageFormat.Png)
                                newG.Dispose()
                                newBmp.Dispose()
                                xNode2.InnerText = Convert.ToBase64String(imageStream.ToArray())
                            End If
                        End If
                    Catch ex As Exception
                        ' Errors are caught per image, so one bad picture shows a message and the
                        ' loop continues with the next.
                        MessageBox.Show(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, "ixnebex.LibCommon.processXML", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Next
                ' ta bort alla shapes
                xNodeList = xNode.SelectNodes(".//v:shape | .//v:rect | .//v:roundrect | .//v:line | .//v:polyline | .//v:oval | .//v:image | .//v:curve | .//v:arc", nsmgr)
                ' Dropping path and type detaches each shape from its drawn outline and from any
                ' shapetype template, and filled="f" and stroked="f" turn off fill and outline;
                ' the templates themselves are deleted just after.
                For Each pXNode As XmlNode In xNodeList
                    pXNode.Attributes.RemoveNamedItem("path")
                    pXNode.Attributes.RemoveNamedItem("type")
                    pXNode.Attributes.RemoveNamedItem("filled")
                    pXNode.Attributes.RemoveNamedItem("stroked")
                    xAttr = oXMLDOC.CreateAttribute("filled")
                    xAttr.Value = "f"
                    pXNode.Attributes.Append(xAttr)
                    xAttr = oXMLDOC.CreateAttribute("stroked")
                    xAttr.Value = "f"
                    pXNode.Attributes.Append(xAttr)
                Next
                xNodeList = xNode.SelectNodes(".//v:shapetype", nsmgr)
                ' The live node list is copied to a List first so that deleting nodes does not
                ' shift the enumeration and skip entries.
                For Each pXNode As XmlNode In xNodeList.Cast(Of XmlNode)().ToList()
                    pXNode.ParentNode.RemoveChild(pXNode)
                Next
            ElseIf fontSettings.printPictures = 1 And fontSettings.slideText Then
                ' ta bort alla picts
                xNodeList = xNode.SelectNodes(".//w:pict", nsmgr)
                ' Picture elements are removed outright here, so the text flows without any gap
                ' where pictures were.
                For Each pXNode As XmlNode In xNodeList.Cast(Of XmlNode)().ToList()
                    pXNode.ParentNode.RemoveChild(pXNode)
                Next
            ElseIf fontSettings.printPictures = 2 Then
                ' Every picture is marked grayscale="t"; an existing bilevel attribute is removed
                ' first so a black-and-white rendering cannot override it.
                xNodeList = xNode.SelectNodes(".//v:imagedata", nsmgr)
                For Each pXNode As XmlNode In xNodeList
                    pXNode.Attributes.RemoveNamedItem("bilevel")
                    pXNode.Attributes.RemoveNamedItem("grayscale")
                    xAttr = oXMLDOC.CreateAttribute("grayscale")
                    xAttr.Value = "t"
                    pXNode.Attributes.Append(xAttr)
                Next
                xNodeList = xNode.SelectNodes(".//v:shape | .//v:rect | .//v:roundrect | .//v:line | .//v:polyline | .//v:oval | .//v:image | .//v:curve | .//v:arc", nsmgr)
                Dim xAttributes As XmlNodeList
                Dim xGrayColor As Color
                Dim iByte As Integer
                For Each pXNode As XmlNode In xNodeList
                    ' Collects colour values on the shape itself and on its fill, shadow and
                    ' stroke children; values HexStringToColor cannot parse return Color.Empty and
                    ' are left as they are.
                    xAttributes = pXNode.SelectNodes("@fillcolor | @strokecolor | v:fill/@color | v:fill/@color2 | v:shadow/@color | v:shadow/@color2 | v:stroke/@color | v:stroke/@color2", nsmgr)
                    For Each cAttr As XmlAttribute In xAttributes
                        xGrayColor = HexStringToColor(cAttr.Value)
                        If xGrayColor <> Color.Empty Then
                            ' Weighted luminance: for "#FF0000", 255 × 0.3 = 76.5, truncated to
                            ' 76, so the attribute becomes "#4C4C4C".
                            iByte = Math.Truncate(xGrayColor.R * 0.3 + xGrayColor.G * 0.59 + xGrayColor.B * 0.11)
                            cAttr.Value = "#" & ColorToHexString(Color.FromArgb(iByte, iByte, iByte))
                        End If
                    Next
                    ' Det verkar som om Word12 inte använder dessa attribut
                    xAttributes = pXNode.SelectNodes("v:fill[@colors]", nsmgr)
                    ' The colors attribute holds a list of gradient stops rather than one colour,
                    ' which HexStringToColor cannot convert, so it is removed to keep the original
                    ' colours out of the gradient.
                    For Each cAttr As XmlNode In xAttributes
                        cAttr.Attributes.RemoveNamedItem("colors")
                    Next
                Next
            End If
            If fontSettings.convertTables Then
                ' Gråfärga tabeller
                xNodeList = xNode.SelectNodes(".//w:tbl//@w:color | .//w:tbl//@w:fill", nsmgr)
                Dim xGrayColor As Color
                Dim iByte As Integer
                For Each pXNode As XmlAttribute In xNodeList
                    xGrayColor = HexStringToColor(pXNode.Value)
                    If xGrayColor <> Color.Empty Then
                        iByte = Math.Truncate(xGrayColor.R * 0.3 + xGrayColor.G * 0.59 + xGrayColor.B * 0.11)
                        pXNode.Value = ColorToHexString(Color.FromArgb(iByte, iByte, iByte))
                    End If
                Next

            End If
            ' Final serialization of the edited document; this is the text returned.
            Builder = New StringBuilder()
            SW = New StringWriter(Builder)
            xmlW = New XmlTextWriter(SW)
            xmlW.Formatting = Formatting.Indented
            xmlW.Indentation = 2
            oXMLDOC.Save(xmlW)
            xmlW.Close()
            SW.Close()
            ' The optional file copy is written after the text is built; if that save throws, the
            ' Catch runs and the caller gets Nothing even though the conversion itself succeeded.
            If Not String.IsNullOrEmpty(xmlFileName) Then oXMLDOC.Save(xmlFileName)
            Return Builder.ToString()
        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & ex.StackTrace, MSGTITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Finally runs after the Return expression above has been evaluated, so the returned
            ' text is complete before the shared document is released.
            oXMLDOC = Nothing
        End Try
        ' Reached only when an exception was shown above, so callers receive Nothing as no converted
        ' document.
        Return Nothing
    End Function
    ''' <summary>
    ''' Rensa nodtext från genomstryk för winword 12
    ''' </summary>
    ''' <param name="xmlText">
    ''' XML-dokumentets fulla text
    ''' </param>
    ''' <param name="xmlFileName">
    ''' (Valfri) Sökväg och namn för om anropat program vill använda och även spara temporär fil
    ''' </param>
    ''' <returns>
    ''' xml-fil som text utan genomstrykning
    ''' </returns>
    ''' <remarks></remarks>
    Public Function processXML2007(ByVal xmlText As String, ByVal xmlFileName As String) As String
        Try
            ' Expects a single flat package document with pkg:package as root; every part path
            ' below is addressed by its pkg:name.
            oXMLDOC = New XmlDocument()
            oXMLDOC.LoadXml(xmlText)
            Dim Builder As StringBuilder = Nothing
            Dim SW As StringWriter = Nothing
            Dim xmlW As XmlTextWriter = Nothing
            Builder = New StringBuilder()
            SW = New StringWriter(Builder)
            xmlW = New XmlTextWriter(SW)
            xmlW.Formatting = Formatting.Indented
            xmlW.Indentation = 2
            oXMLDOC.Save(xmlW)
            xmlW.Close()
            SW.Close()
            ' A fresh manager replaces the one from any earlier conversion; "w" is now bound to
            ' the 2006 main namespace, and "a" and "rel" are added for theme, drawing and
            ' relationship parts.
            nsmgr = New XmlNamespaceManager(oXMLDOC.NameTable)
            nsmgr.AddNamespace("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
            nsmgr.AddNamespace("v", "urn:schemas-microsoft-com:vml")
            nsmgr.AddNamespace("o", "urn:schemas-microsoft-com:office:office")
            nsmgr.AddNamespace("pkg", "http://schemas.microsoft.com/office/2006/xmlPackage")
            nsmgr.AddNamespace("a", "http://schemas.openxmlformats.org/drawingml/2006/main")
            nsmgr.AddNamespace("rel", "http://schemas.openxmlformats.org/package/2006/relationships")

            ' Themes run first: they fill empty latin, ea and cs typefaces, and
            ' GetFontNameFromTheme, used by the docDefaults and run processing below, reads
            ' exactly those attributes.
            processThemes2007(oXMLDOC.SelectNodes("/pkg:package/pkg:part/pkg:xmlData/a:theme/a:themeElements/a:fontScheme/a:majorFont | /pkg:package/pkg:part/pkg:xmlData/a:theme/a:themeElements/a:fontScheme/a:minorFont", nsmgr))

            Dim xNode As XmlNode

            ' The document defaults must be resolved before any part is walked, since
            ' processText2007 starts every chain with normalStyle2007.
            xNode = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/styles.xml']/pkg:xmlData/w:styles/w:docDefaults/w:rPrDefault", nsmgr)
            ProcessNormalStyle2007(xNode)

            xNode = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/document.xml']/pkg:xmlData/w:document/w:body", nsmgr)
            ' Body, footnotes, endnotes and each header and footer are walked separately;
            ' processPart2007 returns at once for a part that is missing.
            processPart2007(xNode)
            xNode = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/footnotes.xml']/pkg:xmlData/w:footnotes", nsmgr)
            processPart2007(xNode)
            xNode = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/endnotes.xml']/pkg:xmlData/w:endnotes", nsmgr)
            processPart2007(xNode)
            For Each xNode In oXMLDOC.SelectNodes("/pkg:package/pkg:part/pkg:xmlData/w:hdr | /pkg:package/pkg:part/pkg:xmlData/w:ftr", nsmgr)
                processPart2007(xNode)
            Next
            ' Stripping fonts, colour and sizes from the numbering levels happens only after all
            ' parts were walked, so the numPr handling in processSubNodes2007 still read each
            ' level's original run properties. Afterwards the level definitions carry no font,
            ' colour or size of their own.
            For Each xNode In oXMLDOC.SelectNodes("/pkg:package/pkg:part[@pkg:name='/word/numbering.xml']/pkg:xmlData/w:numbering/w:abstractNum/w:lvl", nsmgr)
                Dim xNode2 As XmlNode
                Dim xNode3 As XmlNode
                xNode2 = xNode.SelectSingleNode("w:rPr", nsmgr)
                If Not xNode2 Is Nothing Then
                    xNode3 = xNode2.SelectSingleNode("w:rFonts", nsmgr)
                    If Not xNode3 Is Nothing Then xNode2.RemoveChild(xNode3)
                    xNode3 = xNode2.SelectSingleNode("w:color", nsmgr)
                    If Not xNode3 Is Nothing Then xNode2.RemoveChild(xNode3)
                    xNode3 = xNode2.SelectSingleNode("w:sz", nsmgr)
                    If Not xNode3 Is Nothing Then xNode2.RemoveChild(xNode3)
                    xNode3 = xNode2.SelectSingleNode("w:szcs", nsmgr)
                    If Not xNode3 Is Nothing Then xNode2.RemoveChild(xNode3)
                End If
            Next

            ' The same as printPictures = 1 and slideText off: blank the images in place.
            If Not (fontSettings.printPictures <> 1 OrElse fontSettings.slideText) Then
                Dim xNode2 As XmlNode
                ' Image relationships from every relationships part in the package are processed,
                ' including those of headers and footers.
                For Each xNode In oXMLDOC.SelectNodes("/pkg:package/pkg:part/pkg:xmlData/rel:Relationships/rel:Relationship[@Type='http://schemas.openxmlformats.org/officeDocument/2006/relationships/image']", nsmgr)
                    Try
                        Dim xAttr As XmlAttribute = TryCast(xNode.SelectSingleNode(".//@Target", nsmgr), XmlAttribute)
                        Dim xAttr2 As XmlAttribute = TryCast(xNode.SelectSingleNode(".//@TargetMode", nsmgr), XmlAttribute)
                        ' An external target has no binary part inside the package, so there is
                        ' nothing to blank.
                        If (xAttr2 IsNot Nothing AndAlso xAttr2.Value.Equals("External", StringComparison.CurrentCultureIgnoreCase)) Then
                            Continue For
                        End If

                        ' Targets are resolved to part names: "../media/x.png" loses its leading
                        ' ".." and becomes "/media/x.png", while "media/image1.png" becomes
                        ' "/word/media/image1.png".
                        Dim targetPath As String = xAttr.Value
                        If targetPath.StartsWith("../") Then
                            targetPath = targetPath.Substring(2)
                        Else
                            targetPath = "/word/" & targetPath
                        End If

                        ' If no part has that name this is Nothing, the next line throws, and the
                        ' per-image Catch shows the error before moving on to the next
                        ' relationship.
                        xNode2 = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='" & targetPath & "']/pkg:binaryData", nsmgr)
                        Dim imageStream As MemoryStream = Nothing
                        Dim ms As MemoryStream = New MemoryStream(Convert.FromBase64String(xNode2.InnerText))
                        Dim width As Integer = 0
                        Dim height As Integer = 0
                        Try
                            ' Only the original's width and height are used; content that cannot
                            ' be decoded, for example a vector format GDI+ rejects, gets a 500 by
                            ' 500 blank.
                            Dim orgImage As Image = Image.FromStream(ms)
                            width = orgImage.Width
                            height = orgImage.Height
                            orgImage.Dispose()
                        Catch ex As Exception
                            width = 500
                            height = 500
                        End Try

                        'Skapa tom bild
                        Dim newBmp As Bitmap = New Bitmap(width, height)
                        'Skapa en ny bild-ritare
                        Dim newG As Graphics = System.Drawing.Graphics.FromImage(newBmp)
                        ' göm bilden helt
                        newG.Clear(Color.Transparent)
                        newG.Save()
                        newBmp.MakeTransparent()
                        imageStream = New MemoryStream()
                        newBmp.Save(imageStream, System.Drawing.Imaging.ImageFormat.Png)
                        newG.Dispose()
                        newBmp.Dispose()
                        xNode2.InnerText = Convert.ToBase64String(imageStream.ToArray())
                    Catch ex As Exception
                        If ex.InnerException IsNot Nothing Then
                            MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & ex.InnerException.Message & Environment.NewLine & Environment.NewLine & ex.InnerException.StackTrace, MSGTITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Else
                            MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & ex.StackTrace, MSGTITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End Try
                Next
            End If

            ' Final serialization after all edits; the first one made after loading is discarded.
            Builder = New StringBuilder()
            SW = New StringWriter(Builder)
            xmlW = New XmlTextWriter(SW)
            xmlW.Formatting = Formatting.Indented
            xmlW.Indentation = 2
            oXMLDOC.Save(xmlW)
            xmlW.Close()
            SW.Close()
            If Not String.IsNullOrEmpty(xmlFileName) Then oXMLDOC.Save(xmlFileName)
            Return Builder.ToString()
        Catch ex As Exception
            If ex.InnerException IsNot Nothing Then
                MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & ex.InnerException.Message & Environment.NewLine & Environment.NewLine & ex.InnerException.StackTrace, MSGTITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & ex.StackTrace, MSGTITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            oXMLDOC = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The clsParNode constructor is called only for its effect on each matched node with more than
    ''' one child; the instance is not kept.
    ''' </summary>
    Private Sub processElementGroup(ByVal xPathQuery As String)
        Dim pList As clsParNode = Nothing
        For Each pNode As XmlNode In oXMLDOC.SelectNodes(xPathQuery, nsmgr)
            If pNode.ChildNodes.Count > 1 Then
                pList = New clsParNode(pNode)
            End If
        Next
        pList = Nothing
    End Sub
    ''' <summary>
    ''' Rekursiv sökmetod i XML träd. Letar efter node med "r"/"p" anslutna fonter.
    ''' </summary>
    ''' <param name="checkNode"></param>
    ''' <remarks></remarks>
    Private Sub processSubNodes(ByVal checkNode As XmlNode)
        ' Visits nodes depth-first in document order, so a paragraph's pStyle inside its
        ' properties is handled before the text runs that follow it.
        Dim pStyle As XmlNode = Nothing
        If Not checkNode Is Nothing Then
            Try
                ' Each paragraph starts again from the Normal style and its size defaults.
                If checkNode.LocalName.ToUpper() = "P" Then
                    processStyle = normalStyle
                    checkSizesProcessStyle()
                ElseIf checkNode.LocalName.IndexOf("pStyle") = 0 Then
                    ' The style is looked up by id; if none matches, the previous processStyle
                    ' stays in force. A pStyle without w:val throws here and the empty Catch
                    ' ignores it, but the children are still walked.
                    pStyle = oXMLDOC.SelectSingleNode("//w:styles/w:style[@w:styleId='" & checkNode.Attributes.GetNamedItem("w:val").Value & "']", nsmgr)
                    If Not pStyle Is Nothing Then
                        processStyle = New clsStyle(pStyle)
                    End If
                    checkSizesProcessStyle()
                ElseIf checkNode.LocalName = "t" Then
                    ' Text and field-instruction nodes are handled through their parent run, so a
                    ' run holding several such nodes is processed once for each of them.
                    processPar = New clsParNode(checkNode.ParentNode)
                ElseIf checkNode.LocalName = "instrText" Then
                    processPar = New clsParNode(checkNode.ParentNode)
                End If
            Catch
            Finally
                ' Exceptions from any branch are swallowed, and the per-node state is cleared
                ' whether or not the branch succeeded.
                pStyle = Nothing
                processPar = Nothing
            End Try
            If checkNode.HasChildNodes Then
                For cnt As Integer = 0 To checkNode.ChildNodes.Count - 1
                    processSubNodes(checkNode.ChildNodes(cnt))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the script codes for a culture name, or an empty array when none are found.
    ''' </summary>
    Private Function getScriptsFromCultureName(ByVal cultureName As String) As String()
        Dim scripts(-1) As String
        Dim scriptsBuilder As StringBuilder = New StringBuilder(1024)

        Try
            ' The reply is a semicolon-separated list with a trailing separator, and
            ' RemoveEmptyEntries drops the empty last piece; if the call fails the builder stays
            ' empty and the array is empty too.
            GetLocaleInfo(System.Globalization.CultureInfo.GetCultureInfo(cultureName).LCID, &H6C, scriptsBuilder, 1024)
            scripts = scriptsBuilder.ToString().Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        Catch ae As ArgumentException
            ' invariant culture ej kompatibel med GetLocaleInfo
            Dim cultureNamesSplit As String() = cultureName.Split("-".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            Dim scriptsList As List(Of String) = New List(Of String)()
            ' hitta endast kulturer som har fyra tecken (skript)
            For Each str As String In cultureNamesSplit
                If (str.Length = 4) Then
                    scriptsList.Add(str)
                End If
            Next
            scripts = scriptsList.ToArray()
        End Try

        Return scripts
    End Function

    ''' <summary>
    ''' Runs for each majorFont and minorFont. An empty latin, cs or ea typeface is filled from the
    ''' first script, derived from the document's theme font languages, that has an a:font entry;
    ''' then every a:font is deleted. Each scheme must contain a:latin, a:ea and a:cs with a
    ''' typeface attribute, otherwise a NullReferenceException ends the whole conversion.
    ''' </summary>
    Private Sub processThemes2007(ByVal nodes As XmlNodeList)
        Dim fontFound As Boolean
        For Each fontScheme As XmlNode In nodes
            Dim latin As XmlAttribute = TryCast(fontScheme.SelectSingleNode(".//a:latin/@typeface", nsmgr), XmlAttribute)
            Dim eastAsia As XmlAttribute = TryCast(fontScheme.SelectSingleNode(".//a:ea/@typeface", nsmgr), XmlAttribute)
            Dim cs As XmlAttribute = TryCast(fontScheme.SelectSingleNode(".//a:cs/@typeface", nsmgr), XmlAttribute)

            ' kulturella scripts som läses in i settings-parten
            Dim parNode As XmlNode = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/settings.xml']/pkg:xmlData/w:settings/w:themeFontLang", nsmgr)
            Dim themeFontLang As XmlAttribute = Nothing, themeFontEastAsia As XmlAttribute = Nothing, themeFontBidi As XmlAttribute = Nothing
            If Not parNode Is Nothing Then
                themeFontLang = TryCast(parNode.Attributes.GetNamedItem("w:val"), XmlAttribute)
                themeFontEastAsia = TryCast(parNode.Attributes.GetNamedItem("w:eastAsia"), XmlAttribute)
                themeFontBidi = TryCast(parNode.Attributes.GetNamedItem("w:bidi"), XmlAttribute)
            End If

            fontFound = False
            ' latin is filled from the w:val language, cs from w:bidi and ea from w:eastAsia; the
            ' inner Exit For takes only the first typeface for a script, and the outer one stops
            ' at the first script that had a font.
            If (String.IsNullOrEmpty(latin.Value) AndAlso themeFontLang IsNot Nothing) Then
                Dim themeComplexScriptsList As String() = getScriptsFromCultureName(themeFontLang.Value)
                fontFound = False
                For Each themeComplexScripts As String In themeComplexScriptsList
                    For Each font As XmlAttribute In fontScheme.SelectNodes(".//a:font[@script='" & themeComplexScripts & "']/@typeface", nsmgr)
                        latin.Value = font.Value
                        fontFound = True
                        Exit For
                    Next
                    If (fontFound) Then Exit For
                Next
            End If

            If (String.IsNullOrEmpty(cs.Value) AndAlso themeFontBidi IsNot Nothing) Then
                Dim themeBidiScriptsList As String() = getScriptsFromCultureName(themeFontBidi.Value)
                fontFound = False
                For Each themeBidiScripts As String In themeBidiScriptsList
                    For Each font As XmlAttribute In fontScheme.SelectNodes(".//a:font[@script='" & themeBidiScripts & "']/@typeface", nsmgr)
                        cs.Value = font.Value
                        fontFound = True
                        Exit For
                    Next
                    If (fontFound) Then Exit For
                Next
            End If
            If (String.IsNullOrEmpty(eastAsia.Value) AndAlso themeFontEastAsia IsNot Nothing) Then
                Dim themeEastAsiaScriptsList As String() = getScriptsFromCultureName(themeFontEastAsia.Value)
                fontFound = False
                For Each themeEastAsiaScripts As String In themeEastAsiaScriptsList
                    For Each font As XmlAttribute In fontScheme.SelectNodes(".//a:font[@script='" & themeEastAsiaScripts & "']/@typeface", nsmgr)
                        eastAsia.Value = font.Value
                        fontFound = True
                        Exit For
                    Next
                    If (fontFound) Then Exit For
                Next
            End If

            ' Skapa en lista på noderna som ska tas bort.
            ' Detta måste göras eftersom de listor som returneras enligt nodes = oXMLDOC.SelectNodes() är dynamiska,
            ' d.v.s, de uppdateras automatiskt vartefter noder tas bort. Detta medför att alla noder tas bort från listan
            ' och for each loopen avslutas.
            Dim nodesList As List(Of XmlNode) = New List(Of XmlNode)()
            ' After this only the latin, ea and cs entries remain, so the empty slots filled above
            ' are the sole source for theme font lookups.
            For Each font As XmlNode In fontScheme.SelectNodes(".//a:font", nsmgr)
                nodesList.Add(font)
            Next

            For Each fontToRemove As XmlNode In nodesList
                fontToRemove.ParentNode.RemoveChild(fontToRemove)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Maps a theme font reference to a typeface from the theme: Ascii and HAnsi both use latin,
    ''' EastAsia uses ea and Bidi uses cs. Any other value returns an empty string; a missing
    ''' typeface attribute throws.
    ''' </summary>
    Private Function GetFontNameFromTheme(ByVal themeType As String) As String
        Select Case themeType
            Case "majorAscii", "majorHAnsi"
                Return oXMLDOC.SelectSingleNode("/pkg:package/pkg:part/pkg:xmlData/a:theme/a:themeElements/a:fontScheme/a:majorFont/a:latin/@typeface", nsmgr).Value
            Case "majorEastAsia"
                Return oXMLDOC.SelectSingleNode("/pkg:package/pkg:part/pkg:xmlData/a:theme/a:themeElements/a:fontScheme/a:majorFont/a:ea/@typeface", nsmgr).Value
            Case "majorBidi"
                Return oXMLDOC.SelectSingleNode("/pkg:package/pkg:part/pkg:xmlData/a:theme/a:themeElements/a:fontScheme/a:majorFont/a:cs/@typeface", nsmgr).Value
            Case "minorAscii", "minorHAnsi"
                Return oXMLDOC.SelectSingleNode("/pkg:package/pkg:part/pkg:xmlData/a:theme/a:themeElements/a:fontScheme/a:minorFont/a:latin/@typeface", nsmgr).Value
            Case "minorEastAsia"
                Return oXMLDOC.SelectSingleNode("/pkg:package/pkg:part/pkg:xmlData/a:theme/a:themeElements/a:fontScheme/a:minorFont/a:ea/@typeface", nsmgr).Value
            Case "minorBidi"
                Return oXMLDOC.SelectSingleNode("/pkg:package/pkg:part/pkg:xmlData/a:theme/a:themeElements/a:fontScheme/a:minorFont/a:cs/@typeface", nsmgr).Value
        End Select
        Return String.Empty
    End Function

    Private Sub ProcessNormalStyle2007(ByRef checkNode As XmlNode)
        Dim currentRPr = New clsRPr(checkNode)
        ' Ersätt tema med kanonisk font vid sparandet
        If Not String.IsNullOrEmpty(currentRPr.fontThemeAscii) Then
            Dim themeFont As String = GetFontNameFromTheme(currentRPr.fontThemeAscii)
            If Not String.IsNullOrEmpty(themeFont) Then
                currentRPr.fontNameAscii = themeFont
            Else
                currentRPr.fontNameAscii = String.Empty
            End If
            currentRPr.fontThemeAscii = Nothing
        End If

        If Not String.IsNullOrEmpty(currentRPr.fontThemeEastAsia) Then
            Dim themeFont As String = GetFontNameFromTheme(currentRPr.fontThemeEastAsia)
            If Not String.IsNullOrEmpty(themeFont) Then
                currentRPr.fontNameEastAsia = themeFont
            Else
                currentRPr.fontNameEastAsia = String.Empty
            End If
            currentRPr.fontThemeEastAsia = Nothing
        End If

        If Not String.IsNullOrEmpty(currentRPr.fontThemeCs) Then
            Dim themeFont As String = GetFontNameFromTheme(currentRPr.fontThemeCs)
            If Not String.IsNullOrEmpty(themeFont) Then
                currentRPr.fontNameCs = themeFont
            Else
                currentRPr.fontNameCs = String.Empty
            End If
            currentRPr.fontThemeCs = Nothing
        End If

        If Not String.IsNullOrEmpty(currentRPr.fontThemeHAnsi) Then
            Dim themeFont As String = GetFontNameFromTheme(currentRPr.fontThemeHAnsi)
            If Not String.IsNullOrEmpty(themeFont) Then
                currentRPr.fontNameHAnsi = themeFont
            Else
                currentRPr.fontNameHAnsi = String.Empty
            End If
            currentRPr.fontThemeHAnsi = Nothing
        End If

        ' sätter default font size (docDefaults - normal stil förutsätts ha en default font size)
        If currentRPr.fontSize = 0 Then currentRPr.fontSize = 20
        If currentRPr.fontSizeCs = 0 Then currentRPr.fontSizeCs = 20

        ' Sizes are in half-points, so the default of 20 means 10 pt. The result is kept for
        ' processText2007, which puts it first in every chain.
        normalStyle2007 = currentRPr
    End Sub

    ''' <summary>
    ''' checkNode is a run. The effective font names and sizes are computed from the style chain and
    ''' written to the run, and each script's font is then swapped for a matching mFonts entry when
    ''' the size fits that entry's range. nStyle carries a numbering level's run properties and
    ''' overrides everything else.
    ''' </summary>
    Private Sub processText2007(ByRef checkNode As XmlNode, ByRef pStyle As clsRPr, Optional ByRef nStyle As clsRPr = Nothing)
        Dim pList As List(Of clsRPr) = New List(Of clsRPr)()
        Dim rStyle As clsRPr = New clsRPr(checkNode)
        Dim xStyle As clsStyle2007 = New clsStyle2007()
        Dim pTmp As clsRPr
        Dim newstyle As XmlNode

        Dim hasDefaultParagraphStyle As Boolean = False
        ' The chain is built root first: each basedOn ancestor is inserted at the front, so
        ' Heading1 based on Normal gives Normal, Heading1.
        If (Not pStyle Is Nothing) Then
            If (pStyle.isDefaultParagraphStyle) Then
                hasDefaultParagraphStyle = True
            End If

            pList.Add(pStyle)
            pTmp = pStyle.styleBasedOn
            While Not pTmp Is Nothing
                If (pTmp.isDefaultParagraphStyle) Then
                    hasDefaultParagraphStyle = True
                End If

                pList.Insert(0, pTmp)
                pTmp = pTmp.styleBasedOn
            End While
        End If

        ' The document's default paragraph style is added in front only if no style in the chain
        ' is already marked as the default.
        If (Not hasDefaultParagraphStyle) Then
            newstyle = Nothing

            newstyle = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/styles.xml']/pkg:xmlData/w:styles/w:style[@w:type='paragraph' and @w:default='1']", nsmgr)

            If (Not newstyle Is Nothing) Then
                pList.Insert(0, New clsRPr(newstyle))
            End If
        End If

        ' Final order: docDefaults, default paragraph style, basedOn ancestors, paragraph style,
        ' the run itself, numbering level.
        pList.Insert(0, normalStyle2007)
        pList.Add(rStyle)
        If Not nStyle Is Nothing Then pList.Add(nStyle)

        ' Later entries override earlier ones only with non-empty names and positive sizes.
        ' Example: docDefaults 20, paragraph style 24, run 0 gives fontSize 24; a run with sz 28
        ' would give 28.
        For Each pR As clsRPr In pList
            If Not String.IsNullOrEmpty(pR.fontNameAscii) Then xStyle.fontNameAscii = pR.fontNameAscii
            If Not String.IsNullOrEmpty(pR.fontNameCs) Then xStyle.fontNameCs = pR.fontNameCs
            If Not String.IsNullOrEmpty(pR.fontNameEastAsia) Then xStyle.fontNameEastAsia = pR.fontNameEastAsia
            If Not String.IsNullOrEmpty(pR.fontNameHAnsi) Then xStyle.fontNameHAnsi = pR.fontNameHAnsi

            If Not String.IsNullOrEmpty(pR.fontThemeAscii) Then
                Dim themeFont As String = GetFontNameFromTheme(pR.fontThemeAscii)
                If Not String.IsNullOrEmpty(themeFont) Then
                    xStyle.fontNameAscii = themeFont
                End If
            End If

            If Not String.IsNullOrEmpty(pR.fontThemeCs) Then
                Dim themeFont As String = GetFontNameFromTheme(pR.fontThemeCs)
                If Not String.IsNullOrEmpty(themeFont) Then
                    xStyle.fontNameCs = themeFont
                End If
            End If

            If Not String.IsNullOrEmpty(pR.fontThemeEastAsia) Then
                Dim themeFont As String = GetFontNameFromTheme(pR.fontThemeEastAsia)
                If Not String.IsNullOrEmpty(themeFont) Then
                    xStyle.fontNameEastAsia = themeFont
                End If
            End If

            If Not String.IsNullOrEmpty(pR.fontThemeHAnsi) Then
                Dim themeFont As String = GetFontNameFromTheme(pR.fontThemeHAnsi)
                If Not String.IsNullOrEmpty(themeFont) Then
                    xStyle.fontNameHAnsi = themeFont
                End If
            End If

            If pR.fontSize > 0 Then xStyle.fontSize = pR.fontSize
            If pR.fontSizeCs > 0 Then xStyle.fontSizeCs = pR.fontSizeCs
        Next

        ' Ersätt tema med kanonisk font vid sparandet
        If Not String.IsNullOrEmpty(xStyle.fontNameAscii) Then rStyle.fontNameAscii = xStyle.fontNameAscii
        ' The run receives the effective names explicitly, so it no longer depends on styles or
        ' themes for its fonts.
        If Not String.IsNullOrEmpty(xStyle.fontNameCs) Then rStyle.fontNameCs = xStyle.fontNameCs
        If Not String.IsNullOrEmpty(xStyle.fontNameEastAsia) Then rStyle.fontNameEastAsia = xStyle.fontNameEastAsia
        If Not String.IsNullOrEmpty(xStyle.fontNameHAnsi) Then rStyle.fontNameHAnsi = xStyle.fontNameHAnsi

        ' Theme references on the run are cleared after the concrete names are written; otherwise
        ' a theme reference could take precedence over the name set here.
        If Not String.IsNullOrEmpty(rStyle.fontThemeAscii) Then
            rStyle.fontThemeAscii = Nothing
        End If

        If Not String.IsNullOrEmpty(rStyle.fontThemeCs) Then
            rStyle.fontThemeCs = Nothing
        End If

        If Not String.IsNullOrEmpty(rStyle.fontThemeEastAsia) Then
            rStyle.fontThemeEastAsia = Nothing
        End If

        If Not String.IsNullOrEmpty(rStyle.fontThemeHAnsi) Then
            rStyle.fontThemeHAnsi = Nothing
        End If

        ' "auto" is the automatic text colour, which replaces any explicit colour on the run.
        If fontSettings.convertColorToBlack Then
            rStyle.fontColor = "auto"
        End If

        'Latin
        If Not String.IsNullOrEmpty(xStyle.fontNameAscii) AndAlso xStyle.fontSize > 0 Then
            ' Sizes are in half-points while MinSize and MaxSize are in points, hence the × 2.
            ' Example: MinSize 8 and MaxSize 14 accept 16 to 28; a 12 pt run (24) gets
            ' MidaNorName, a 16 pt run (32) keeps its font.
            For Each fName As clsFont In mFonts
                If xStyle.fontNameAscii.Equals(fName.fontName, StringComparison.CurrentCultureIgnoreCase) Then

                    ' A disabled entry ends the search without substitution; later entries with
                    ' the same name are never checked, because the scan also stops after the first
                    ' name match.
                    If fName.Disabled Then Exit For

                    ' Hitta rätt fonts storlek
                    If xStyle.fontSize >= (fName.MinSize * 2) AndAlso xStyle.fontSize <= (fName.MaxSize * 2) Then
                        rStyle.fontNameAscii = fName.MidaNorName
                    End If
                    Exit For
                End If
            Next
        End If

        'complex scripts, ex arabic
        If Not String.IsNullOrEmpty(xStyle.fontNameCs) AndAlso xStyle.fontSizeCs > 0 Then
            ' Complex-script text is checked against fontSizeCs, since its size is kept separately
            ' from the other scripts.
            For Each fName As clsFont In mFonts
                If xStyle.fontNameCs.Equals(fName.fontName, StringComparison.CurrentCultureIgnoreCase) Then

                    If fName.Disabled Then Exit For

                    If xStyle.fontSizeCs >= (fName.MinSize * 2) AndAlso xStyle.fontSizeCs <= (fName.MaxSize * 2) Then
                        rStyle.fontNameCs = fName.MidaNorName
                    End If
                    Exit For

                End If
            Next
        End If

        'East asia
        If Not String.IsNullOrEmpty(xStyle.fontNameEastAsia) AndAlso xStyle.fontSize > 0 Then
            ' East Asian and high-ANSI fonts are checked against fontSize, the same size used for
            ' Latin text.
            For Each fName As clsFont In mFonts
                If xStyle.fontNameEastAsia.Equals(fName.fontName, StringComparison.CurrentCultureIgnoreCase) Then

                    If fName.Disabled Then Exit For
                    ' Hitta rätt fonts storlek
                    If xStyle.fontSize >= (fName.MinSize * 2) AndAlso xStyle.fontSize <= (fName.MaxSize * 2) Then
                        rStyle.fontNameEastAsia = fName.MidaNorName
                    End If

                    Exit For
                End If
            Next
        End If

        'High ANSI
        If Not String.IsNullOrEmpty(xStyle.fontNameHAnsi) AndAlso xStyle.fontSize > 0 Then
            For Each fName As clsFont In mFonts
                If xStyle.fontNameHAnsi.Equals(fName.fontName, StringComparison.CurrentCultureIgnoreCase) Then

                    If fName.Disabled Then Exit For

                    ' Hitta rätt fonts storlek
                    If xStyle.fontSize >= (fName.MinSize * 2) AndAlso xStyle.fontSize <= (fName.MaxSize * 2) Then
                        rStyle.fontNameHAnsi = fName.MidaNorName
                    End If
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Fonts are substituted before the picture and table steps, which then work only inside this
    ''' part.
    ''' </summary>
    Private Sub processPart2007(ByRef partNode As XmlNode)
        If partNode Is Nothing Then Return

        processSubNodes2007(partNode, Nothing)

        If fontSettings.printPictures = 1 And Not fontSettings.slideText Then
            Dim xAttr As XmlAttribute
            ' ta bort alla shapes
            For Each pXNode As XmlNode In partNode.SelectNodes(".//v:shape | .//v:rect | .//v:roundrect | .//v:line | .//v:polyline | .//v:oval | .//v:image | .//v:curve | .//v:arc", nsmgr)
                pXNode.Attributes.RemoveNamedItem("path")
                pXNode.Attributes.RemoveNamedItem("type")
                pXNode.Attributes.RemoveNamedItem("filled")
                pXNode.Attributes.RemoveNamedItem("stroked")
                xAttr = oXMLDOC.CreateAttribute("filled")
                xAttr.Value = "f"
                pXNode.Attributes.Append(xAttr)
                xAttr = oXMLDOC.CreateAttribute("stroked")
                xAttr.Value = "f"
                pXNode.Attributes.Append(xAttr)
            Next
            ' The shape templates are copied to a List before removal so that deleting does not
            ' disturb the enumeration.
            For Each pXNode As XmlNode In partNode.SelectNodes(".//v:shapetype", nsmgr).Cast(Of XmlNode)().ToList()
                pXNode.ParentNode.RemoveChild(pXNode)
            Next
        ElseIf fontSettings.printPictures = 1 And fontSettings.slideText Then
            ' ta bort alla picts
            For Each pXNode As XmlNode In partNode.SelectNodes(".//w:pict | .//w:drawing", nsmgr).Cast(Of XmlNode)().ToList()
                pXNode.ParentNode.RemoveChild(pXNode)
            Next
        ElseIf fontSettings.printPictures = 2 Then
            Dim xAttributes As XmlNodeList
            Dim xGrayColor As Color
            Dim iByte As Integer
            For Each pXNode As XmlNode In partNode.SelectNodes(".//v:shape | .//v:rect | .//v:roundrect | .//v:line | .//v:polyline | .//v:oval | .//v:image | .//v:curve | .//v:arc", nsmgr)
                xAttributes = pXNode.SelectNodes("@fillcolor | @strokecolor | v:fill/@color | v:fill/@color2 | v:shadow/@color | v:shadow/@color2 | v:stroke/@color | v:stroke/@color2", nsmgr)
                For Each cAttr As XmlAttribute In xAttributes
                    xGrayColor = HexStringToColor(cAttr.Value)
                    If xGrayColor <> Color.Empty Then
                        iByte = Math.Truncate(xGrayColor.R * 0.3 + xGrayColor.G * 0.59 + xGrayColor.B * 0.11)
                        cAttr.Value = "#" & ColorToHexString(Color.FromArgb(iByte, iByte, iByte))
                    End If
                Next
                ' Det verkar som om Word12 inte använder dessa attribut
                xAttributes = pXNode.SelectNodes("v:fill[@colors]", nsmgr)
                For Each cAttr As XmlNode In xAttributes
                    cAttr.Attributes.RemoveNamedItem("colors")
                Next
            Next

            ' Any existing grayscale or bilevel attribute is removed first, so each picture ends
            ' with exactly one grayscale marker set to true.
            For Each pXNode As XmlNode In partNode.SelectNodes(".//v:imagedata", nsmgr)
                For Each cAttr As XmlAttribute In pXNode.SelectNodes("@grayscale | @bilevel", nsmgr).Cast(Of XmlAttribute)().ToList()
                    pXNode.Attributes.Remove(cAttr)
                Next
                Dim xGrayScaleAttr As XmlAttribute
                xGrayScaleAttr = oXMLDOC.CreateAttribute("v:grayscale")
                xGrayScaleAttr.Value = "t"
                pXNode.Attributes.Append(xGrayScaleAttr)

            Next
            ' Existing colour effects on a DrawingML picture are replaced by a single grayscl
            ' element in the drawing namespace, which renders the picture in gray.
            For Each pXNode As XmlNode In partNode.SelectNodes(".//a:blip", nsmgr)
                For Each cNode As XmlNode In pXNode.SelectNodes("a:duotone | a:lum | a:biLevel | a:grayscl", nsmgr).Cast(Of XmlNode)().ToList()
                    cNode.ParentNode.RemoveChild(cNode)
                Next
                pXNode.AppendChild(oXMLDOC.CreateElement("a:grayscl", nsmgr.LookupNamespace("a")))
            Next
        End If

        ' Explicit table colours are grayed with the same weights as shapes and written without
        ' "#", the form WordprocessingML uses.
        If fontSettings.convertTables Then
            ' Gråfärga txt i tabeller
            Dim xGrayColor As Color
            Dim iByte As Integer
            For Each pXNode As XmlAttribute In partNode.SelectNodes(".//w:tbl//@w:color | .//w:tbl//@w:fill", nsmgr)
                xGrayColor = HexStringToColor(pXNode.Value)
                If xGrayColor <> Color.Empty Then
                    iByte = Math.Truncate(xGrayColor.R * 0.3 + xGrayColor.G * 0.59 + xGrayColor.B * 0.11)
                    pXNode.Value = ColorToHexString(Color.FromArgb(iByte, iByte, iByte))
                End If
            Next

            ' Theme colour, tint and shade references are removed so that the grayed explicit
            ' values are the only colours left in tables.
            For Each pXNode As XmlAttribute In partNode.SelectNodes(".//w:tbl//@w:themeColor | .//w:tbl//@w:themeColorTint | .//w:tbl//@w:themeColorShade | .//w:tbl//@w:themeFill | .//w:tbl//@w:themeFillTint | .//w:tbl//@w:themeFillShade", nsmgr).Cast(Of XmlAttribute)().ToList()
                pXNode.OwnerElement.Attributes.Remove(pXNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' checkNode is the paragraph properties holding a pStyle. A numPr inherited from the style or
    ''' its ancestors is copied in, so the paragraph carries its numbering explicitly.
    ''' </summary>
    Private Sub CopyNumPr(ByRef checkNode As XmlNode, styleNode As XmlNode)
        Dim numPr As XmlNode = Nothing
        numPr = checkNode.SelectSingleNode("w:numPr", nsmgr)
        ' Numbering already set on the paragraph wins and is never replaced.
        If (Not numPr Is Nothing) Then
            Return
        End If

        Dim numPrList As List(Of XmlNode) = New List(Of XmlNode)()
        ' Entries are added from the nearest style outward, so index 0 is always the closest
        ' definition.
        numPr = styleNode.SelectSingleNode(".//w:pPr/w:numPr", nsmgr)
        If (Not numPr Is Nothing) Then
            numPrList.Add(numPr)
        End If

        Dim basedOn As XmlNode = Nothing
        Dim basedOnStyle As XmlNode = Nothing
        basedOn = styleNode.SelectSingleNode(".//w:basedOn", nsmgr)
        ' Follows basedOn by style id until a style has no basedOn or the id matches no style.
        While (Not basedOn Is Nothing)
            basedOnStyle = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/styles.xml']/pkg:xmlData/w:styles/w:style[@w:styleId='" & basedOn.Attributes.GetNamedItem("w:val").Value & "']", nsmgr)
            If Not (basedOnStyle Is Nothing) Then
                numPr = basedOnStyle.SelectSingleNode(".//w:pPr/w:numPr", nsmgr)
                If (Not numPr Is Nothing) Then
                    numPrList.Add(numPr)
                End If
                basedOn = basedOnStyle.SelectSingleNode(".//w:basedOn", nsmgr)
            Else
                basedOn = Nothing
            End If
        End While

        If (numPrList.Count > 0) Then
            ' Only the nearest numbering is copied; a deep clone is used so the style's own
            ' element stays in the styles part.
            checkNode.AppendChild(numPrList(0).CloneNode(True))
        End If
    End Sub

    ''' <summary>
    ''' pStyle is passed ByRef through every level, so a style set on a w:pStyle deep inside w:pPr
    ''' changes the variable of the enclosing w:p call, and the runs after it in the same paragraph
    ''' see it. The next w:p resets it.
    ''' </summary>
    Private Sub processSubNodes2007(ByRef checkNode As XmlNode, ByRef pStyle As clsRPr)
        If checkNode Is Nothing Then Return

        Dim pStyleNode As XmlNode, xNode As XmlNode, xNode2 As XmlNode, xNode3 As XmlNode
        Dim paragraphStyleName As String, packageRef As String, abstractNumID As String

        ' Each paragraph starts with no paragraph style; the default styles are supplied by
        ' processText2007.
        If checkNode.Name.Equals("w:p", StringComparison.CurrentCultureIgnoreCase) Then
            pStyle = Nothing
        ElseIf checkNode.Name.Equals("w:pStyle", StringComparison.CurrentCultureIgnoreCase) Then
            pStyleNode = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/styles.xml']/pkg:xmlData/w:styles/w:style[@w:styleId='" & checkNode.Attributes.GetNamedItem("w:val").Value & "']", nsmgr)
            If Not (pStyleNode Is Nothing) Then
                pStyle = New clsRPr(pStyleNode)
                ' The parent is the paragraph properties, so any numbering copied there belongs to
                ' this paragraph.
                CopyNumPr(checkNode.ParentNode, pStyleNode)
            End If
        ElseIf checkNode.Name.Equals("w:t", StringComparison.CurrentCultureIgnoreCase) Then
            ' The run containing the text is processed; a run with several text nodes is processed
            ' once for each.
            processText2007(checkNode.ParentNode, pStyle)
        ElseIf checkNode.Name.Equals("w:numPr", StringComparison.CurrentCultureIgnoreCase) Then
            ' Numbering resolves in two steps: numId selects a w:num, whose abstractNumId selects
            ' the abstract definition, and ilvl selects the level. Example: numId "3" without ilvl
            ' uses level "0" of the abstract definition that num 3 names.
            xNode = checkNode.SelectSingleNode("w:numId/@w:val", nsmgr)
            xNode2 = checkNode.SelectSingleNode("w:ilvl/@w:val", nsmgr)
            If Not xNode Is Nothing Then
                packageRef = xNode.Value
                paragraphStyleName = If(xNode2 IsNot Nothing, xNode2.Value, "0")
                xNode3 = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/numbering.xml']/pkg:xmlData/w:numbering/w:num[@w:numId='" & packageRef & "']/w:abstractNumId/@w:val", nsmgr)
                If Not xNode3 Is Nothing Then
                    abstractNumID = xNode3.Value
                    Dim xNodeLvl As XmlNode = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/numbering.xml']/pkg:xmlData/w:numbering/w:abstractNum[@w:abstractNumId='" & abstractNumID & "']/w:lvl[@w:ilvl='" & paragraphStyleName & "']", nsmgr)
                    Dim pNumStyle As clsRPr = Nothing
                    If Not (xNodeLvl Is Nothing) Then
                        pNumStyle = New clsRPr(xNodeLvl)
                        ' The level's run properties are passed as nStyle, so they override the
                        ' run's own fonts; here checkNode.ParentNode is the paragraph properties
                        ' rather than a run.
                        processText2007(checkNode.ParentNode, pStyle, pNumStyle)
                    End If
                End If
            End If
        ElseIf checkNode.Name.Equals("w:instrText", StringComparison.CurrentCultureIgnoreCase) Then
            processText2007(checkNode.ParentNode, pStyle)
        End If

        ' Siblings are fetched one at a time through NextSibling, so a numPr appended by CopyNumPr
        ' after the pStyle is still visited in this same pass.
        If checkNode.HasChildNodes Then
            xNode = checkNode.FirstChild
            While Not xNode Is Nothing
                processSubNodes2007(xNode, pStyle)
                xNode = xNode.NextSibling
            End While
        End If
    End Sub

    ''' <summary>
    ''' Same defaulting as in processXML: sz falls back to normalStyleSize, and kern and szcs fall
    ''' back to sz.
    ''' </summary>
    Private Sub checkSizesProcessStyle()
        If processStyle.sizeSz = 0 Then processStyle.sizeSz = normalStyleSize
        If processStyle.sizeKern = 0 Then processStyle.sizeKern = processStyle.sizeSz
        If processStyle.sizeSzcs = 0 Then processStyle.sizeSzcs = processStyle.sizeSz
    End Sub

    Private Function getNormalStyle() As Boolean
        If Not oXMLDOC Is Nothing Then
            Dim xNode As XmlNode
            ' The style is found by its display name "Normal", not by its id. The module-level
            ' normalStyle is cleared first, so a document without one never reuses the last one's.
            normalStyle = Nothing
            xNode = oXMLDOC.SelectSingleNode("//w:styles/w:style/w:name[@w:val='Normal']", nsmgr)
            If Not xNode Is Nothing Then
                normalStyle = New clsStyle(xNode.ParentNode)
                If normalStyle.sizeSz = 0 Then normalStyle.sizeSz = normalStyleSize
                If normalStyle.sizeSzcs = 0 Then normalStyle.sizeSzcs = normalStyle.sizeSz
                If normalStyle.sizeKern = 0 Then normalStyle.sizeKern = normalStyle.sizeSz
            End If
            xNode = Nothing
        End If
        ' When oXMLDOC is Nothing nothing is cleared, so the result reports whatever normalStyle
        ' was already holding.
        Return Not normalStyle Is Nothing
    End Function
    ''' <summary>
    ''' Se till att inga objekt finns kvar i minnet innan program stängs
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub clearVars()
        ' References are dropped before collecting; the second Collect reclaims objects released
        ' only once their finalizers had run.
        fontSettings = Nothing
        oFont = Nothing
        mFonts = Nothing
        guiTranslator = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
    ''' <summary>
    ''' Ta bort alla installerade midanors från användarsession
    ''' </summary>
    ''' <remarks></remarks>
    Public Function uninstallAllFonts() As Boolean
        Dim result As Long
        ' Starts at True and turns False on the first removal that returns 0, but the remaining
        ' files are still processed; an exception shows a message and keeps the value reached so
        ' far.
        uninstallAllFonts = True
        Try
            For Each fName As String In Directory.GetFiles(myUserAppDataPath, "*.eed")
                result = RemoveFontResourceEx(fName, FR_NOT_ENUM, IntPtr.Zero)
                If result = 0 And uninstallAllFonts Then uninstallAllFonts = False
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MSGTITLE)
        End Try

    End Function
    ''' <summary>
    ''' Hantera CRC32 checksumma
    ''' </summary>
    ''' <param name="sFileName">
    ''' filen att beräkna
    ''' </param>
    ''' <returns>
    ''' checksumman
    ''' </returns>
    ''' <remarks></remarks>
    Public Function GetCRC32(ByVal sFileName As String) As String
        Dim FS As System.IO.FileStream = Nothing
        Try
            ' Standard CRC-32: start value all ones (-1 as Int32), reflected polynomial
            ' &HEDB88320, final inversion. The ASCII bytes of "123456789" give "CBF43926".
            Dim lngVal As Int32 = &HFFFFFFFF
            ' VB array bounds are inclusive, so this buffer has 4097 bytes while only 4096 are
            ' read per pass.
            Dim vBuffer(4096) As Byte
            Dim lngOffset As Int32
            Dim lBuffLen As Int32
            Dim lLookupTable(256) As Int32

            Dim Temp1 As Int32 = &HEDB88320
            Dim Temp2 As Int32
            Dim bNotAvailable As Boolean

            Dim readBytes As Int32
            readBytes = 4096

            ' Builds the 256-entry table anew on every call by eight shift-and-conditional-XOR
            ' steps per byte value.
            For intCtr As Int32 = 0 To 255
                Temp2 = intCtr
                For lBuff As Int32 = 8 To 1 Step -1
                    bNotAvailable = (Temp2 And &H1) <> 0
                    If bNotAvailable Then
                        ' // pointless but ensures the div is ok
                        Temp2 = ((Temp2 And &HFFFFFFFE) \ 2) And &H7FFFFFFF
                        ' // now the XOR
                        Temp2 = Temp2 Xor Temp1
                    Else
                        ' Int32 has no unsigned shift: clearing bit 0 makes the division by 2
                        ' exact, and masking with &H7FFFFFFF clears the copied sign bit, giving a
                        ' logical right shift by one.
                        Temp2 = ((Temp2 And &HFFFFFFFE) \ 2) And &H7FFFFFFF
                    End If
                Next
                lLookupTable(intCtr) = Temp2
            Next

            FS = New System.IO.FileStream(sFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, 8192)

            lBuffLen = FS.Read(vBuffer, 0, readBytes)
            Do While lBuffLen > 0
                For lngCtr As Int32 = 0 To lBuffLen - 1
                    ' The low byte of the running value XOR the data byte picks the table entry.
                    lngOffset = (lngVal And &HFF) Xor vBuffer(lngCtr)
                    ' Logical shift right by 8: the low byte is cleared so division by 256 is
                    ' exact, and the mask removes sign bits carried down from a negative value.
                    lngVal = ((lngVal And &HFFFFFF00) \ &H100) And &HFFFFFF
                    lngVal = lngVal Xor lLookupTable(lngOffset)
                Next
                lBuffLen = FS.Read(vBuffer, 0, readBytes)
            Loop
            ' Hex writes uppercase without leading zeros, so a checksum of &H0000ABCD comes out as
            ' "ABCD"; stored values compared with this must use the same form.
            Return Hex(Not (lngVal))
        Catch
            ' A missing or unreadable file returns an empty string rather than throwing.
            Return String.Empty
        Finally
            If Not FS Is Nothing Then
                FS.Close()
                FS.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same CRC-32 over an in-memory array. An empty array gives "0"; Nothing throws inside the Try
    ''' and returns an empty string.
    ''' </summary>
    Public Function GetCRC32(ByVal Buffer As Byte()) As String
        Dim i As Integer
        Dim lngVal As Int32
        Dim lngOffset As Int32
        Dim lngBuffLen As Integer
        Dim lLookupTable(256) As Int32
        Try
            Dim Temp1 As Int32 = &HEDB88320
            Dim Temp2 As Int32
            Dim lngBuff As Integer
            Dim bNotAvailable As Boolean

            lngVal = &HFFFFFFFF

            Dim readBytes As Int32
            readBytes = 4096
            'First prepare the lookup table.
            For i = 0 To 255
                Temp2 = i
                For lngBuff = 8 To 1 Step -1
                    bNotAvailable = (Temp2 And &H1) <> 0
                    If bNotAvailable Then
                        ' // pointless but ensures the div is ok
                        Temp2 = ((Temp2 And &HFFFFFFFE) \ 2) And &H7FFFFFFF
                        ' // now the XOR
                        Temp2 = Temp2 Xor Temp1
                    Else
                        Temp2 = ((Temp2 And &HFFFFFFFE) \ 2) And &H7FFFFFFF
                    End If
                Next
                lLookupTable(i) = Temp2
            Next

            'Now calculate the CRC32 on the passed bytes array.

            lngBuffLen = Buffer.Length
            If lngBuffLen > 0 Then
                For i = 0 To lngBuffLen - 1
                    lngOffset = (lngVal And &HFF) Xor Buffer(i)
                    lngVal = ((lngVal And &HFFFFFF00) \ &H100) And &HFFFFFF
                    lngVal = lngVal Xor lLookupTable(lngOffset)
                Next
            End If
            GetCRC32 = Hex(Not (lngVal))
        Catch
            GetCRC32 = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Kontrollera licens med eftanken att Outlook interop har manipulerats
    ''' </summary>
    ''' <returns>
    ''' boolean som anger om den går bra
    ''' </returns>
    ''' <remarks></remarks>
    Public Function CheckOutlook() As Boolean
        ' Returns True when the DLL checksum, the license preparation or the main module check
        ' fails. With the checks passed, it returns False if OUTL01 is absent, validates above 1,
        ' or validates as 1 with no trial days left, and True otherwise.
        Dim lResult As Int32 = -1
        Dim lLock As cLicManager = Nothing
        ' Language code 20000 is used when no translator exists or its code is 0; the same choice
        ' is repeated in CheckLicense and PrepareAdvanced.
        If guiTranslator Is Nothing Then
            lLock = New cLicManager(myCommonAppPath & "\Midanor.lic", 20000)
        ElseIf guiTranslator.currentLPcode = 0 Then
            lLock = New cLicManager(myCommonAppPath & "\Midanor.lic", 20000)
        Else
            lLock = New cLicManager(myCommonAppPath & "\Midanor.lic", guiTranslator.currentLPcode)
        End If
        ' The .dat file must hold exactly the checksum text, with no trailing newline or other
        ' whitespace, because the whole file content is compared.
        If IO.File.ReadAllText(myCommonAppPath & "\Midanor.dat") <> GetCRC32(myAppPath & "IxneBex.dll") Then Return True
        lResult = lLock.PrepareAdvanced()
        If lResult <> 0 Then Return True
        If lLock.validateModule(lLock.softwareModuleID, False) <> 0 Then Return True
        If lLock.existModule("OUTL01") Then
            lResult = lLock.validateModule("OUTL01", False)
            If lResult > 1 Then
                Return False
            ElseIf lResult = 1 And lLock.getModuleTrialDaysLeft("OUTL01") = 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Kontrollera licens
    ''' </summary>
    ''' <returns>
    ''' Instansen av cLicManager
    ''' </returns>
    ''' <remarks></remarks>
    Public Function CheckLicense() As cLicManager
        ' Unlike CheckOutlook, failures here throw; fontSettings must already exist, since the
        ' customer name is stored on it.
        Dim lTrack As Int32
        Dim lLock As cLicManager = Nothing
        If guiTranslator Is Nothing Then
            lLock = New cLicManager(myCommonAppPath & "\Midanor.lic", 20000)
        ElseIf guiTranslator.currentLPcode = 0 Then
            lLock = New cLicManager(myCommonAppPath & "\Midanor.lic", 20000)
        Else
            lLock = New cLicManager(myCommonAppPath & "\Midanor.lic", guiTranslator.currentLPcode)
        End If
        If IO.File.ReadAllText(myCommonAppPath & "\Midanor.dat") <> GetCRC32(myAppPath & "IxneBex.dll") Then Throw New Exception("CRC32 check fault")
        lTrack = lLock.PrepareAdvanced()
        If lTrack <> 0 Then Throw New Exception("PrepareAdvanced returned " & lTrack.ToString())
        fontSettings.customerName = lLock.getCustomer()
        Return lLock
    End Function

    ''' <summary>
    ''' Kontrollera licensen för hemversionen och visa nag-skärmar vid behov.
    ''' </summary>
    Public Function CheckLicenseHome(ByRef oLic As cLicManager, ComponentModuleID As String) As Boolean
        Dim lTrack As Int32

        ' Registers license transfer with fixed settings before validation; the next line removes
        ' the software module's items so PrepareAndCheck can add them again.
        oLic.SetRegisterLicTransfer(True, "default", "YOUR_LICENSE_PASSWORD")
        oLic.RemoveAllItems(oLic.softwareModuleID) 'Detta rensar som kommer att läggas till PrepareAndCheck ()

        'Make sure Software Module Key is expired
        If oLic.validateModule(oLic.softwareModuleID, False) = 16 Then
            oLic.SetValue(oLic.softwareModuleID, "WST", "0")
            writeRegistryValue(MSGTITLE, "checkRegistered", "0")
        End If
        ' Full license: the demo counter is cleared and the license pages are shown through
        ' PrepareAndCheck.
        If oLic.validateModule(oLic.softwareModuleID, False) = 0 Then
            writeRegistryValue(MSGTITLE, "DemoScreenCounter", "")

            oLic.displayWAPages(True)
            lTrack = oLic.PrepareAndCheck()
            If lTrack <> 0 Then Return False
        Else
            ' Trial: the screen is shown once when the counter is empty (counter becomes "1"),
            ' once more when fewer than 7 days remain and the counter is "1" (becomes "2"), and
            ' then never again.
            If oLic.validateModule(oLic.softwareModuleID, False) = 1 Then ' Modulen är i provperiod med utgångsdatum
                If readRegistryValue(MSGTITLE, "DemoScreenCounter") = "" Then
                    writeRegistryValue(MSGTITLE, "DemoScreenCounter", "1")
                    oLic.displayWAPages(True)
                    lTrack = oLic.PrepareAndCheck()
                    If lTrack <> 0 Then Return False
                ElseIf oLic.NoOfDays(oLic.softwareModuleID) < 7 And readRegistryValue(MSGTITLE, "DemoScreenCounter") = "1" Then
                    writeRegistryValue(MSGTITLE, "DemoScreenCounter", "2")
                    oLic.displayWAPages(True)
                    lTrack = oLic.PrepareAndCheck()
                    If lTrack <> 0 Then Return False
                Else
                    ' Nag-skärmen kommer inte att visas igen.
                End If
            Else
                writeRegistryValue(MSGTITLE, "DemoScreenCounter", "")
                oLic.displayWAPages(True)
                lTrack = oLic.PrepareAndCheck()
                If lTrack <> 0 Then Return False
            End If
        End If

        ' Kontrollera licensstatus för modulen
        Select Case oLic.validateModule(oLic.softwareModuleID, False)
            Case 0, 1
                If Not oLic.isModuleActvated(ComponentModuleID) Then Return False
                getProcessValue(oLic)
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Registreringen i offline-läge
    ''' </summary>
    Public Function CheckLicenseHome2(ByRef oLic As cLicManager) As Boolean
        ' Kontrollera licensstatus för modulen
        If oLic.validateModule(oLic.softwareModuleID, False) <> 0 Then
            Return True
        Else
            ' The license pages are switched off during the silent upload and check, and switched
            ' back on in both outcomes.
            oLic.displayWAPages(False)
            ' The upload is made only until it has once returned 0, which is recorded in the
            ' registry flag.
            If readRegistryValue(MSGTITLE, "checkRegistered") <> "1" Then
                oLic.SetRegisterLicTransfer(True, "default", "YOUR_LICENSE_PASSWORD")
                If oLic.UploadLicense(MSGTITLE, oLic.softwareModuleID, oLic.getSerial(oLic.softwareModuleID), "default", "YOUR_LICENSE_PASSWORD", True) = 0 Then
                    writeRegistryValue(MSGTITLE, "checkRegistered", "1")
                End If
            End If
            Select Case CInt(oLic.CheckModule(MSGTITLE, oLic.softwareModuleID, oLic.getSerial(oLic.softwareModuleID), False, True, "default", "YOUR_LICENSE_PASSWORD", True))
                ' These three result codes reject the license; every other code, successes and
                ' unlisted errors alike, is accepted.
                Case 3010, 3014, 3018
                    oLic.displayWAPages(True)
                    Return False
                Case Else
                    oLic.displayWAPages(True)
                    Return True
            End Select
        End If
    End Function
    ''' <summary>
    ''' Registreringen på Enterprise uppsättningen
    ''' </summary>
    Public Function CheckLicenseEnterprise(ByRef oLic As cLicManager, ComponentModuleID As String) As Boolean
        ' Code 0 is a full license, which is checked against the machine's domain when it names
        ' one; code 1 is a demo license, which must not report tampering; any other code throws.
        Dim lResult As Integer = oLic.validateModule(oLic.softwareModuleID, False)
        Select Case lResult
            Case 0
                If Not String.IsNullOrEmpty(oLic.getConfigData("domain")) Then
                    Dim lCurrentDomain As String = getDomainName()
                    Dim lLicDomain As String = oLic.getConfigData("domain")
                    If String.IsNullOrEmpty(lLicDomain) Then
                        Throw New Exception("Module: " & oLic.getModuleName(oLic.softwareModuleID) & ControlChars.CrLf & _
                                        "Full licence: no domainname in licence")
                    ElseIf Not lLicDomain.Equals(lCurrentDomain, StringComparison.CurrentCultureIgnoreCase) Then
                        Throw New Exception("Module: " & oLic.getModuleName(oLic.softwareModuleID) & ControlChars.CrLf & _
                                        "Full licence: licence domain name '" & lLicDomain & "' doesn't match computer domain name '" & lCurrentDomain & "'")
                    End If
                End If
            Case 1
                If oLic.isTampered() Then
                    Throw New Exception("Module: " & oLic.getModuleName(oLic.softwareModuleID) & ControlChars.CrLf & _
                                    "Demo licence: Tampered")
                End If
            Case Else
                Throw New Exception("Module: " & oLic.getModuleName(oLic.softwareModuleID) & ControlChars.CrLf & _
                                               "Validate returned " & lResult.ToString())
        End Select

        If Not oLic.isModuleActvated(ComponentModuleID) Then
            Throw New Exception("Module: " & oLic.getModuleName(ComponentModuleID) & ControlChars.CrLf & _
                           "Not activated")
        End If

        ' kontrollera om licensdatan har laddats upp till servern eller inte
        If Not oLic.getConfigData("NrCheck") Is Nothing And oLic.getConfigData("NrCheck") = "1" Then
            Dim strText As String = "install1=" & oLic.getInstallCode(1) & "&install8=" & oLic.getInstallCode(8) & "&licnr=" & oLic.getLicFileID().ToString()
            Dim postData() As Byte = Encoding.UTF8.GetBytes(strText)
            ' The CRC of the posted data is stored after the server accepts it, so the request
            ' repeats only when the install codes or license number change.
            If readRegistryValue(MSGTITLE, "currentKey") <> GetCRC32(postData) Then
                'Skicka datan till webserver
                Try
                    Dim request As WebRequest = WebRequest.Create("http://enterprise.example")
                    ' Set the Method property of the request to POST.
                    request.Method = "POST"
                    ' Set the ContentType property of the WebRequest. 
                    request.ContentType = "application/x-www-form-urlencoded"
                    ' Set the ContentLength property of the WebRequest.
                    request.ContentLength = postData.Length
                    ' Get the request stream.
                    Dim dataStream As Stream = request.GetRequestStream()
                    ' Write the data to the request stream.
                    dataStream.Write(postData, 0, postData.Length)
                    ' Close the Stream object.
                    dataStream.Close()
                    ' Get the response.
                    Dim response As WebResponse = request.GetResponse()

                    ' Verify that there was no error on the server
                    If CType(response, HttpWebResponse).StatusCode = HttpStatusCode.OK Then

                        ' Get the stream containing content returned by the server.
                        dataStream = response.GetResponseStream()
                        ' Open the stream using a StreamReader for easy access.
                        Dim reader As New StreamReader(dataStream)
                        ' Read the content.
                        Dim responseFromServer As String = reader.ReadToEnd()
                        ' Clean up the streams.
                        reader.Close()
                        dataStream.Close()
                        response.Close()
                        ' Only the body "1" counts as accepted; any other body throws the limit
                        ' error, which the Catch below passes on to the caller.
                        If responseFromServer = "1" Then
                            writeRegistryValue(MSGTITLE, "currentKey", GetCRC32(postData))
                        Else
                            Throw New Exception("The maximum number of licenses has been exceeded!")
                        End If

                    End If

                Catch ex As Exception
                    ' Every other failure, such as no network or a non-OK status, is ignored and
                    ' nothing is stored, so the check runs again on the next call.
                    If ex.Message = "The maximum number of licenses has been exceeded!" Then
                        Throw ex
                    End If
                End Try
            End If
        End If

        getProcessValue(oLic)
        Return True
    End Function

    ''' <summary>
    ''' Returns the DNS suffix of the local host, or an empty string when the lookup fails or there
    ''' is none.
    ''' </summary>
    Public Function getDomainName() As String

        Dim domainName As String = String.Empty
        Try
            Dim computerName As String = Environment.MachineName
            Dim fullName As String = Dns.GetHostEntry("localhost").HostName
            If fullName.Length > computerName.Length Then
                ' The machine name plus the dot is cut from the front: host "pc01.corp.local" with
                ' machine name "PC01" gives "corp.local".
                domainName = fullName.Substring(computerName.Length + 1)
            End If
        Catch ex As Exception
        End Try

        Return domainName
    End Function

    ''' <summary>
    ''' Kontrollera om vi har midanors
    ''' </summary>
    ''' <param name="withMessage">Om true visas ett meddelande om det inte finns några midanors på systemet.</param>
    ''' <returns>Boolean värde som anger om det finns minst en midanor</returns>
    ''' <remarks></remarks>
    Public Function MidaNorsPresent(Optional withMessage As Boolean = True) As Boolean
        ' whichFonts adjusts maxFonts before this test, but the test itself looks at the number of
        ' registered fonts, not at maxFonts.
        whichFonts()
        If mFonts.Count > 0 Then
            Return True
        Else
            ' The message is shown only when both the caller and the user settings allow it; the
            ' translator is created first if it is still missing.
            If withMessage And fontSettings.showMessages Then
                iniGuiTranslator()
                guiTranslator.displayMsg("NO_FONTSAVAILABLE", MessageBoxIcon.Exclamation, MSGTITLE, "", "")
            End If

            Return False
        End If

    End Function
    ''' <summary>
    ''' Kontrollera om användarinställningar finns i Registry och om det är nödvändigt att uppdatera dem
    ''' </summary>
    ''' <param name="configFile">Installationskonfigurationsfilen</param>
    ''' <remarks></remarks>
    Public Sub checkUserAppConfiguration(ByVal configFile As clsIniFile)
        Dim lastDate As New DateTime()

        ' Ticks of the settings file's write time as last applied; an empty value leaves
        ' DateTime's minimum, so the first run always applies.
        Dim regValue As String = readRegistryValue(MSGTITLE, "lastConfigDate")
        If regValue.Length > 0 Then
            lastDate = New DateTime(CLng(regValue))
        End If

        Dim configLastUpdate As FileInfo = New FileInfo(myCommonAppPath & "\MidanorSettings.xml")

        ' Applied only when the settings XML was written after the stored time; the user's own
        ' font sizes are not kept in this case.
        If DateTime.Compare(configLastUpdate.LastWriteTime, lastDate) > 0 Then
            ' Gör uppdateringen
            configUserSettings(configFile)
            configUserFonts(configFile, False)

            writeRegistryValue(MSGTITLE, "lastConfigDate", CStr(configLastUpdate.LastWriteTime.Ticks))
        End If

        configLastUpdate = Nothing
    End Sub
    ''' <summary>
    ''' Update font settings
    ''' </summary>
    ''' <param name="configFile"></param>
    ''' <param name="keepUserFontsSettings"></param>
    ''' <remarks>
    ''' Returns if font settings has been changed by installation defaults
    ''' </remarks>
    Public Function configUserFonts(ByVal configFile As clsIniFile, ByVal keepUserFontsSettings As Boolean) As Boolean
        Dim userFontsInReg As Boolean = False
        Dim mOldFonts As clsFonts = Nothing
        Dim mFont, mOldFont As clsFont
        Dim hasBeenUpdated As Boolean = False
        mFont = Nothing
        mOldFont = Nothing
        Try
            ' The whole Fonts subtree is deleted when it has subkeys, so registry entries are
            ' rebuilt from scratch for the fonts found below.
            Dim userFonts As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Midanor\Fonts", True)
            If Not userFonts Is Nothing Then
                userFontsInReg = (userFonts.SubKeyCount > 0)
                userFonts.Close()
            End If
            If userFontsInReg Then
                Registry.CurrentUser.DeleteSubKeyTree("Software\Midanor\Fonts")
            End If
            ' Needs guiTranslator to exist, since its language code is read without a Nothing
            ' check.
            Dim lLock As cLicManager = New cLicManager(myCommonAppPath & "\Midanor.lic", guiTranslator.currentLPcode)

            If lLock.licReadyForUse Then
                mFont = Nothing
                ' The previous collection is cloned before it is cleared, so the user's size
                ' range, disabled flag and plain-text choice can be carried over by module id.
                If keepUserFontsSettings Then mOldFonts = mFonts.clone()

                mFonts.clearCollection()

                Dim fontList = New List(Of String)
                'Kontrollera om alla fonter i licensfilen är installerade.
                For Each moduleName In lLock.getModuleNames(False, False).Split(";")
                    ' EL modules count only if activated and their own package (.zip or .bak)
                    ' exists; EC modules contribute each comma-separated font id from their config
                    ' data whose package exists.
                    If moduleName.StartsWith("EL") AndAlso lLock.isModuleActvated(moduleName) AndAlso (File.Exists(myUserAppPath & "\" & moduleName & ".zip") Or File.Exists(myUserAppPath & "\" & moduleName & ".bak")) Then
                        fontList.Add(moduleName)
                    End If
                    If moduleName.StartsWith("EC") AndAlso lLock.isModuleActvated(moduleName) Then
                        For Each ecFont As String In lLock.getConfigData(moduleName).Split(",")
                            'kod för att kontrollera om fonterna i licensfilen faktiskt finns
                            If File.Exists(myUserAppPath & "\" & ecFont & ".zip") Or File.Exists(myUserAppPath & "\" & ecFont & ".bak") Then
                                fontList.Add(ecFont)
                            End If
                        Next
                    End If
                Next

                For Each moduleName In fontList
                    Dim fontNode As XmlNode = configFile.GetNodeByXpath("/ROOT/Fonts/Font[@moduleID='" & moduleName & "']")

                    ' Fonts with no entry in the configuration file are skipped even if licensed
                    ' and present on disk.
                    If fontNode Is Nothing Then Continue For

                    mFont = Nothing

                    ' Kolla om denna modul har en zip-fil
                    If File.Exists(myUserAppPath & "\" & moduleName & ".zip") Then
                        ' A .zip is extracted into the data folder and renamed to .bak, so it is
                        ' not extracted again next time; if a .bak with that name already exists,
                        ' the move throws and the outer Catch ends the whole pass.
                        mFont = addNewFont(moduleName, FontIO.DeCompressFile(myUserAppPath & "\" & moduleName & ".zip", myUserAppDataPath, True), True)
                        ' zipfilen behövs inte längre. byt namnet till bak så den kommer inte installeras nästa gång.
                        File.Move(myUserAppPath & "\" & moduleName & ".zip", myUserAppPath & "\" & moduleName & ".bak")
                    ElseIf File.Exists(myUserAppPath & "\" & moduleName & ".bak") Then
                        'installerad på systemet men systemregistret är inte korrekt inställt.
                        mFont = addNewFont(moduleName, FontIO.DeCompressFile(myUserAppPath & "\" & moduleName & ".bak", "", False), True)
                    End If

                    If Not mFont Is Nothing Then
                        mOldFont = Nothing

                        If keepUserFontsSettings Then
                            mOldFont = mOldFonts.getFontObject(moduleName)
                        End If

                        If Not mOldFont Is Nothing Then
                            mFont.MinSize = mOldFont.MinSize
                            mFont.MaxSize = mOldFont.MaxSize
                            mFont.Disabled = mOldFont.Disabled
                            mFont.PlainTextMail = mOldFont.PlainTextMail
                        Else
                            ' Without kept settings the values come from the font's configuration
                            ' node; non-numeric or non-boolean attribute text throws and ends the
                            ' pass.
                            mFont.MinSize = CInt(configFile.getAttributeValue("minSize", fontNode))

                            mFont.MaxSize = CInt(configFile.getAttributeValue("maxSize", fontNode))

                            mFont.Disabled = CBool(configFile.getAttributeValue("disabled", fontNode))

                            mFont.PlainTextMail = CBool(configFile.getAttributeValue("plainTextMail", fontNode))

                        End If

                        mFont.writeRegistryProperties(True, False)

                        ' True once at least one font was added; errors are swallowed, so a
                        ' failure part way still returns what was done up to then.
                        If Not hasBeenUpdated Then hasBeenUpdated = True

                    End If

                Next

            End If

            userFonts = Nothing
            mOldFonts = Nothing
            mOldFont = Nothing

            lLock = Nothing

        Catch
        Finally
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
        Return hasBeenUpdated
    End Function

    Public Sub deleteZipFiles(ByVal inList As XmlNodeList, ByVal configFile As clsIniFile)

        ' VB's And evaluates both sides, which is harmless here because both are plain Nothing
        ' tests.
        If Not inList Is Nothing And Not configFile Is Nothing Then

            Dim hasNewFonts As Boolean = False
            Dim deleteList As New Collection
            Dim fileModuleName As String = ""

            Dim zipDirInfo As DirectoryInfo = New DirectoryInfo(myUserAppPath)
            For Each zipFile As FileInfo In zipDirInfo.GetFiles("*.zip")
                hasNewFonts = True
                ' A zip whose name matches no moduleID plus ".zip" in inList, compared
                ' case-insensitively, is marked for deletion; hasNewFonts is True exactly when no
                ' match was found.
                For Each item As XmlNode In inList
                    fileModuleName = configFile.getAttributeValue("moduleID", item) & ".zip"
                    If fileModuleName.ToUpper = zipFile.Name.ToUpper Then
                        hasNewFonts = False
                        Exit For
                    End If
                Next

                If hasNewFonts Then deleteList.Add(zipFile.Name)

            Next


            ' Deleting happens after the scan, so the directory listing is not changed while it is
            ' enumerated.
            For Each dName As String In deleteList
                File.Delete(myUserAppPath & "\" & dName)
            Next

            deleteList = Nothing

            zipDirInfo = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Uppdatera installationsinställningar för användare
    ''' </summary>
    ''' <param name="configFile">Installationskonfigurationsfilen</param>
    ''' <remarks></remarks>
    Public Sub configUserSettings(ByVal configFile As clsIniFile)
        Try
            If Not configFile Is Nothing Then
                Dim guiSettings As XmlNode = configFile.GetNodeByXpath("/ROOT/Settings/userSettings")
                If Not guiSettings Is Nothing Then

                    ' The seven user settings are copied as text; an exception is swallowed and
                    ' leaves the settings written before it in place.
                    writeRegistryValue("Midanor\UserSettings", "convertColorToBlack", configFile.getAttributeValue("convertColorToBlack", guiSettings))
                    writeRegistryValue("Midanor\UserSettings", "convertTables", configFile.getAttributeValue("convertTables", guiSettings))
                    writeRegistryValue("Midanor\UserSettings", "directSelectionPrint", configFile.getAttributeValue("directSelectionPrint", guiSettings))
                    writeRegistryValue("Midanor\UserSettings", "printPictures", configFile.getAttributeValue("printPictures", guiSettings))
                    writeRegistryValue("Midanor\UserSettings", "slideText", configFile.getAttributeValue("slideText", guiSettings))
                    writeRegistryValue("Midanor\UserSettings", "showMessages", configFile.getAttributeValue("showMessages", guiSettings))
                    writeRegistryValue("Midanor\UserSettings", "savingsDialog", configFile.getAttributeValue("savingsDialog", guiSettings))

                End If
                guiSettings = Nothing
            End If

        Catch
        End Try
    End Sub

    Public Sub checkForFontUpdates()
        Try
            Dim updateManager As clsUpdateManager = New clsUpdateManager()
            ' Any error from the update manager is swallowed, so a failed update check never
            ' interrupts the caller.
            updateManager.getFileSystemUpdates()
            updateManager = Nothing
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Kontrollera och skapa temporär mapp
    ''' </summary>
    ''' <param name="checkDirectory">katalogen att använda</param>
    ''' <remarks></remarks>
    Public Function checkDirDataExist(ByVal checkDirectory As String) As Boolean
        Try
            ' An existing folder is left exactly as it is; only a newly created one is hidden and
            ' given permissions.
            If Not Directory.Exists(checkDirectory) Then
                Dim tDirInfo As DirectoryInfo = New DirectoryInfo(checkDirectory)
                tDirInfo.Create()
                tDirInfo.Attributes = FileAttributes.Hidden

                ' tilldela rättigheter för alla användare
                Dim sid As System.Security.Principal.SecurityIdentifier = New System.Security.Principal.SecurityIdentifier( _
                System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing)
                Dim tAcl As System.Security.AccessControl.DirectorySecurity = tDirInfo.GetAccessControl()
                ' Built-in Users get full control, inherited by subfolders and files, so every
                ' account on the machine can write font data there.
                tAcl.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(sid, _
                System.Security.AccessControl.FileSystemRights.FullControl, _
                System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, _
                System.Security.AccessControl.PropagationFlags.None, _
                System.Security.AccessControl.AccessControlType.Allow))

                tDirInfo.SetAccessControl(tAcl)
                tAcl = Nothing
                sid = Nothing
                tDirInfo = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MSGTITLE)
        End Try
        ' The result is whether the folder exists afterwards, so creation errors show a message
        ' and still return False.
        Return Directory.Exists(checkDirectory)
    End Function
    ''' <summary>
    ''' Kontrollera Midanors.zip fil och dekomprimera den
    ''' </summary>
    ''' <returns>sant om fonter har uppdaterats</returns>
    ''' <remarks></remarks>
    Public Function checkAndUnzipFontZipFiles() As Boolean
        Dim fList As ICollection(Of String)
        Dim fontUpdate As Boolean = False
        Dim lastDate As New DateTime()
        ' Check if the zip file exists or not.
        If File.Exists(myCommonAppPath & "\Midanors.zip") Then
            ' The bundle is extracted into the Data folder and deleted only when at least one file
            ' came out, so a failed extraction is retried next time.
            fList = FontIO.DeCompressFile(myCommonAppPath & "\Midanors.zip", myUserAppPath, True)
            If Not fList Is Nothing Then
                If fList.Count > 0 Then
                    fontUpdate = True
                    File.Delete(myCommonAppPath & "\Midanors.zip")
                End If
                fList = Nothing
            End If

        End If
        Return fontUpdate
    End Function

    Public Sub lockUnlockWindow(ByVal unlock As Boolean)
        If unlock Then
            LockWindowUpdate(IntPtr.Zero)
        Else
            Dim whnd As IntPtr = GetActiveWindow()
            LockWindowUpdate(whnd)
        End If

    End Sub
    ''' <summary>
    ''' Kontrollera om det finns fonter som kan användas efter denna provperiod
    ''' </summary>
    Public Sub whichFonts()
        Dim myTimeSpan As TimeSpan = DateTime.Now.Subtract(startTime)
        ' The usable count shrinks by processValue for every full 600 seconds since startTime: 10
        ' fonts, processValue 1, 1500 s gives floor(2.5) = 2, so maxFonts is 8. startTime must be
        ' set before the first call.
        mFonts.maxFonts = mFonts.Count - (processValue * Math.Floor(myTimeSpan.TotalSeconds / 600))
        myTimeSpan = Nothing
    End Sub

    ''' <summary>
    ''' Reference point for whichFonts; left at its default value the elapsed time is enormous and
    ''' maxFonts turns negative.
    ''' </summary>
    Public startTime As DateTime

    ''' <summary>
    ''' Kontrollera licensinformation
    ''' </summary>
    ''' <param name="skipMsg">Kontrollera information men visa inte meddelande</param>
    ''' <returns>boolean om användaren kan använda programmet</returns>
    ''' <remarks></remarks>
    Public Function validAppRun(Optional ByVal skipMsg As Boolean = False) As Boolean
        validAppRun = False
        ' Needs guiTranslator to exist; the license file is closed again before returning.
        Dim lLock As cLicManager = New cLicManager(myCommonAppPath & "\Midanor.lic", guiTranslator.currentLPcode)

        validAppRun = lLock.validAppToUse()

        lLock.closeLicFile()
        lLock = Nothing
    End Function
    ''' <summary>
    ''' Kontrollera licensfilen
    ''' </summary>
    ''' <returns>boolean om filen finns eller inte</returns>
    ''' <remarks></remarks>
    Public Function hasMidaNorLicFile() As Boolean
        Return File.Exists(myCommonAppPath & "\Midanor.lic")
    End Function
    ''' <summary>
    ''' Få en lista på moduler som saknas vilka finns i licensfilen men inte på hårddisken
    ''' </summary>
    ''' <returns>Microsoft.VisualBasic.Collection</returns>
    ''' <remarks></remarks>
    Public Function getMissingModuleFiles() As Collection
        Dim lLock As cLicManager = New cLicManager(myCommonAppPath & "\Midanor.lic", guiTranslator.currentLPcode)
        Dim mCollection As New Collection

        For Each pName As String In lLock.getActivatedFontModules(False)
            ' Packages are looked for in the common data folder, not in the Data folder where
            ' installed fonts are kept.
            If Not File.Exists(myCommonAppPath & "\" & pName & ".zip") Then
                mCollection.Add(pName)
            End If
        Next
        lLock = Nothing
        Return mCollection
    End Function

    ''' <summary>
    ''' Utför en föraktiverings avkänning
    ''' </summary>
    ''' <returns>resultatkoden från licenskontrollen</returns>
    ''' <remarks></remarks>
    Public Function PrepareAdvanced() As Int32
        PrepareAdvanced = -1

        Dim lLock As cLicManager
        If guiTranslator Is Nothing Then
            lLock = New cLicManager(myCommonAppPath & "\Midanor.lic", 20000)
        ElseIf guiTranslator.currentLPcode = 0 Then
            lLock = New cLicManager(myCommonAppPath & "\Midanor.lic", 20000)
        Else
            lLock = New cLicManager(myCommonAppPath & "\Midanor.lic", guiTranslator.currentLPcode)
        End If
        ' Returns the raw preparation code, 0 on success, and closes the license file again.
        PrepareAdvanced = lLock.PrepareAdvanced()
        lLock.closeLicFile()
        lLock = Nothing
    End Function

    ''' <summary>
    ''' Konstruera en valid guiTranslator
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub iniGuiTranslator()
        ' A missing translator is created; one with a forced language goes back to its normal
        ' dictionary language.
        If guiTranslator Is Nothing Then
            guiTranslator = New clsTranslation()
        ElseIf guiTranslator.forcedGuiLanguage Then
            guiTranslator.dictionaryLanguage = ""
            guiTranslator.forcedGuiLanguage = False
        End If
    End Sub

    ''' <summary>
    ''' Skriva ett textvärde till systemregistret, nyckeln skapas om den inte finns
    ''' </summary>
    ''' <param name="registryKey">Nyckel namnet i systemregistret</param>
    ''' <param name="Name">Värdets namn under nyckeln</param>
    ''' <param name="Value">Textvärdet som skrivs</param>
    ''' <remarks></remarks>
    Public Sub writeRegistryValue(ByVal registryKey As String, ByVal Name As String, ByVal Value As String)
        ' getRegistryKey creates any missing key, so writing never fails for want of a key.
        Dim RegistryMidaNors As RegistryKey = getRegistryKey(registryKey)
        If Not RegistryMidaNors Is Nothing Then
            RegistryMidaNors.SetValue(Name, Value)
            RegistryMidaNors.Close()
        End If
        RegistryMidaNors = Nothing
    End Sub
    Public Sub writeRegistryDWordValue(ByVal registryKey As String, ByVal Name As String, ByVal Value As Integer)
        Dim RegistryMidaNors As RegistryKey = getRegistryKey(registryKey)
        If Not RegistryMidaNors Is Nothing Then
            RegistryMidaNors.SetValue(Name, Value, RegistryValueKind.DWord)
            RegistryMidaNors.Close()
        End If
        RegistryMidaNors = Nothing
    End Sub
    Public Sub writeRegistryMultiValue(ByVal registryKey As String, ByVal Name As String, ByVal Value As String())
        Dim RegistryMidaNors As RegistryKey = getRegistryKey(registryKey)
        If Not RegistryMidaNors Is Nothing Then
            RegistryMidaNors.SetValue(Name, Value)
            RegistryMidaNors.Close()
        End If
        RegistryMidaNors = Nothing
    End Sub

    ''' <summary>
    ''' Joins the items with commas and splits again: items containing commas become several
    ''' entries, and an empty or Nothing collection gives an array holding one empty string.
    ''' </summary>
    Public Function collectionToStringArray(ByVal inCol As Collection) As String()
        Dim retString As String = ""
        Dim paraString As String
        If Not inCol Is Nothing Then
            For Each paraString In inCol
                If retString.Length = 0 Then
                    retString = paraString

                Else
                    retString = retString & "," & paraString
                End If
            Next
        End If
        Return retString.Split(",")
    End Function
    ''' <summary>
    ''' Läsa ett textvärde från nyckeln
    ''' </summary>
    ''' <param name="registryKey">Nyckel namn</param>
    ''' <param name="Name">Nyckel undernamn</param>
    ''' <returns>Textvärdet på nyckeln</returns>
    ''' <remarks></remarks>
    Public Function readRegistryValue(ByVal registryKey As String, ByVal Name As String) As String
        ' Returns "" for a missing key, a missing value or a value that is not a string.
        readRegistryValue = ""
        Dim RegistryMidaNors As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\" & registryKey, False)
        If Not RegistryMidaNors Is Nothing Then
            readRegistryValue = TryCast(RegistryMidaNors.GetValue(Name), String)
            If readRegistryValue Is Nothing Then readRegistryValue = ""
            RegistryMidaNors.Close()
        End If
        RegistryMidaNors = Nothing
    End Function

    Public Function readRegistryMultiValue(ByVal registryKey As String, ByVal Name As String) As String()
        readRegistryMultiValue = Nothing
        Dim RegistryMidaNors As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\" & registryKey, False)
        If Not RegistryMidaNors Is Nothing Then
            ' Returns Nothing for a missing key, a missing value or a value that is not a string
            ' array.
            readRegistryMultiValue = TryCast(RegistryMidaNors.GetValue(Name), String())
            If readRegistryMultiValue Is Nothing Then readRegistryMultiValue = Nothing
            RegistryMidaNors.Close()
        End If
        RegistryMidaNors = Nothing
    End Function
    ''' <summary>
    ''' Kontrollera om en registrerad nyckel existerar
    ''' </summary>
    ''' <param name="registryKey">nyckelnamnet i systemregistret</param>
    ''' <returns>boolean om existerar eller fel</returns>
    ''' <remarks></remarks>
    Public Function existRegistryKey(ByVal registryKey As String) As Boolean
        Return Not Registry.CurrentUser.OpenSubKey("Software\" & registryKey, False) Is Nothing
    End Function
    ''' <summary>
    ''' Få en lista över undernycklarna till nyckeln
    ''' </summary>
    ''' <param name="registryKey">nyckel namnet</param>
    ''' <returns>Array[String]</returns>
    ''' <remarks></remarks>
    Public Function getRegistrySubKey(ByVal registryKey As String) As String()
        getRegistrySubKey = Nothing
        Dim RegistryMidaNors As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\" & registryKey, False)
        If Not RegistryMidaNors Is Nothing Then
            getRegistrySubKey = RegistryMidaNors.GetSubKeyNames()
            RegistryMidaNors.Close()
        End If
        RegistryMidaNors = Nothing
    End Function
    ''' <summary>
    ''' få systemnyckeln, om nyckeln inte existerar kommer den att skapas här
    ''' </summary>
    ''' <param name="registryKey">Nyckel namnet i systemregistret</param>
    ''' <returns>Microsoft.Win32.RegistryKey</returns>
    ''' <remarks></remarks>
    Private Function getRegistryKey(ByVal registryKey As String) As RegistryKey
        ' Each backslash-separated part is opened for writing, or created when missing, and the
        ' parent is closed: "a\b" opens Software\a and then Software\a\b. The caller must close
        ' the returned key.
        Dim registryKeys As String() = registryKey.Split("\")
        Dim registryHistory As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\", True)
        Dim registryChild As RegistryKey = Nothing

        For i As Integer = 0 To registryKeys.Length - 1
            registryChild = registryHistory.OpenSubKey(registryKeys.GetValue(i), True)
            If registryChild Is Nothing Then registryChild = registryHistory.CreateSubKey(registryKeys.GetValue(i), RegistryKeyPermissionCheck.ReadWriteSubTree)
            registryHistory.Close()
            registryHistory = registryChild
        Next

        registryKeys = Nothing
        Return registryHistory
    End Function

    ''' <summary>
    ''' Initialisera fontinställningarna
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function initializeFontSettings() As Boolean
        ' Settings are created and read only once; the result reports whether mFonts is set, not
        ' whether the settings were read.
        If fontSettings Is Nothing Then
            fontSettings = New MidaNorSettings()
            fontSettings.readSettings(Nothing, False)
        End If
        Return Not mFonts Is Nothing
    End Function

    Public Sub getProcessValue(ByVal oLic As cLicManager)
        ' processValue changes only for a ready license, so it otherwise keeps its previous value.
        If Not oLic Is Nothing AndAlso oLic.licReadyForUse Then
            processValue = oLic.getProcessValue()
        End If
    End Sub

    ''' <summary>
    ''' Bearbeta font update
    ''' </summary>
    ''' <remarks></remarks>
    Public Function processFontUpdate(Optional ByVal getRemoteUpdates As Boolean = False) As String
        Dim result As String = ""
        Dim lastUpdate As Integer
        Dim packageFileName As String = ""
        Dim mFont As clsFont
        Dim newFontLib As clsFont
        Try
            If initializeFontSettings() Then
                'Kontrollera om nya fonter har tillkommit.
                For Each mFont In mFonts
                    If mFont.moduleID.Length > 0 Then
                        ' The next update number is one past the higher of the newest local
                        ' package and the font's recorded updateNr, which must be numeric text.
                        lastUpdate = getLatestModuleNumber(mFont.moduleID)
                        If CInt(mFont.updateNr) > lastUpdate Then lastUpdate = CInt(mFont.updateNr)
                        If getRemoteUpdates Then
                            ' The requested name is the module id plus "_" and three digits:
                            ' lastUpdate 3 for "EL0001" asks for "EL0001_004".
                            packageFileName = FontIO.getHttpFontPackage(mFont.moduleID & Format((lastUpdate + 1), "_0##"), myCommonAppPath)
                        End If

                        ' Without getRemoteUpdates, packageFileName stays empty and no font is
                        ' updated.
                        If (File.Exists(myCommonAppPath & "\" & packageFileName)) Then
                            ' The updated font is not added to mFonts; only its registry
                            ' properties are rewritten, with the new update number and install
                            ' date.
                            newFontLib = addNewFont(mFont.moduleID, FontIO.DeCompressFile(myCommonAppPath & "\" & packageFileName, myUserAppDataPath, True), False)

                            If Not newFontLib Is Nothing Then
                                result = result & ";" & newFontLib.fontName
                                'Update font info in the font lib collection list.
                                newFontLib.updateNr = Convert.ToString(lastUpdate + 1)
                                newFontLib.installDate = Now
                                'Write new font registry infomation.
                                newFontLib.writeRegistryProperties(False, True)
                            End If
                        End If
                    End If
                    packageFileName = ""
                Next

            End If
            oFont = Nothing
        Catch
            ' Any error replaces the names gathered so far with "ERROR".
            If Err.Number <> 0 Then
                result = "ERROR"
            End If
        End Try
        ' Names are gathered as ";name" and the leading separator is removed, so two updates give
        ' "A;B" and none gives "".
        If Left(result, 1) = ";" Then result = result.Remove(0, 1)
        Return result
    End Function
    ''' <summary>
    ''' Få serienumret av den senaste installerade modulen
    ''' </summary>
    ''' <param name="lookForModuleName">Modulen vi tittar efter</param>
    ''' <returns>integer</returns>
    ''' <remarks></remarks>
    Friend Function getLatestModuleNumber(ByVal lookForModuleName As String) As Integer
        getLatestModuleNumber = 0
        Dim lList() As String
        Dim updateNumberText As String = ""
        ' Each matching path is read for the three characters after the first underscore in it, so
        ' "...\EL0001_004.zip" gives 4; the highest number wins and 0 is returned when none is
        ' found.
        lList = Directory.GetFiles(myCommonAppPath, lookForModuleName & "????.zip")
        For Each mStr As String In lList
            If mStr.IndexOf("_") > 0 Then
                updateNumberText = mStr.Substring(mStr.IndexOf("_") + 1, 3)
                If IsNumeric(updateNumberText) Then
                    If Convert.ToInt16(updateNumberText) > getLatestModuleNumber Then getLatestModuleNumber = Convert.ToInt16(updateNumberText)
                End If
            End If
        Next
        lList = Nothing
    End Function
    ''' <summary>
    ''' Lägg till en ny font i fontlistan
    ''' </summary>
    ''' <param name="moduleID">Fontens ID</param>
    ''' <param name="namesCol">Lista över fonter som ska installeras</param>
    ''' <param name="addToFontsCollection">flagga som anger om vi vill lägga till fonten i fontlistan som används i processen</param>
    ''' <returns>instansen av fonten som lagts till i fontlistan</returns>
    ''' <remarks></remarks>
    Public Function addNewFont(ByVal moduleID As String, ByVal namesCol As ICollection(Of String), Optional ByVal addToFontsCollection As Boolean = True) As clsFont
        Dim newFont As clsFont = Nothing
        ' An empty moduleID, a Nothing list or an empty list returns Nothing.
        If moduleID.Length > 0 And Not namesCol Is Nothing Then
            If namesCol.Count > 0 Then
                Dim fName As String = ""

                'Bestäm namnet på originalet typsnitt
                Dim fNames As Collection = New Collection
                Dim cPFC As New System.Drawing.Text.PrivateFontCollection
                Dim fdata As IntPtr = IntPtr.Zero

                Dim newFont2 As clsFont = New clsFont()
                newFont2.Parent = mFonts
                newFont2.moduleID = moduleID
                newFont2.collectionID = "EC1001"
                ' Only the first font ever added gets PlainTextMail true.
                newFont2.PlainTextMail = (mFonts.Count = 0)
                For Each fName In namesCol
                    If File.Exists(myUserAppDataPath & "\" & fName) Then
                        ' Only the first existing file is loaded, to read the family name; every
                        ' existing file is still recorded in MidaNorNames.
                        If cPFC.Families.Length = 0 Then
                            Dim fs = New FileStream(myUserAppDataPath & "\" & fName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                            ' The font bytes are copied to unmanaged memory because AddMemoryFont
                            ' reads from a pointer; only this one block is allocated, since only
                            ' the first existing file is loaded.
                            fdata = Marshal.AllocCoTaskMem(CInt(fs.Length))
                            Dim fontdata As Byte() = New Byte(CInt(fs.Length)) {}
                            fs.Read(fontdata, 0, CInt(fs.Length))
                            Marshal.Copy(fontdata, 0, fdata, CInt(fs.Length))
                            cPFC.AddMemoryFont(fdata, CInt(fs.Length))
                            fs.Close()
                            fs = Nothing
                            fontdata = Nothing
                        End If
                        newFont2.MidaNorNames.Add(fName)
                    End If
                Next
                ' Exactly one family must result; otherwise the font is discarded and Nothing
                ' returned, though its file names were collected.
                If cPFC.Families.Length = 1 Then
                    newFont2.MidaNorName = cPFC.Families(0).Name
                    ' The original name is whatever precedes MSGTITLE in the family name, so the
                    ' family name must contain that text; a separator before it is kept in
                    ' fontName.
                    newFont2.fontName = newFont2.MidaNorName.Substring(0, newFont2.MidaNorName.IndexOf(MSGTITLE, StringComparison.CurrentCultureIgnoreCase))
                    If addToFontsCollection Then
                        mFonts.Add(newFont2)
                    End If
                    newFont = newFont2
                End If
                cPFC.Dispose()
                ' The font memory must stay valid as long as the collection that reads it.
                Marshal.FreeCoTaskMem(fdata)
            End If
        End If
        Return newFont
    End Function
    ''' <summary>
    '''  Kontrollera vilket fontnamn som matchar alla eco fonter
    ''' </summary>
    ''' <param name="fNames">Lista med eco-font namnen</param>
    ''' <returns>Det kortaste namnet i listan</returns>
    ''' <remarks></remarks>
    Private Function getOriginalFontName(ByVal fNames As Collection) As String
        ' Returns the shortest name in the collection, the earliest one on ties, or "" for Nothing
        ' or an empty collection.
        getOriginalFontName = ""
        Dim checkString As String
        If Not fNames Is Nothing Then
            For Each checkString In fNames
                If getOriginalFontName.Length = 0 Then
                    getOriginalFontName = checkString
                ElseIf checkString.Length < getOriginalFontName.Length Then
                    getOriginalFontName = checkString
                End If
            Next
        End If
    End Function

#Region "GUI"

    ''' <summary>
    ''' Markerar i combobox, det objekt som matchas bäst
    ''' </summary>
    ''' <param name="ctlListCombo">COMBOBOX som kontrolleras</param>
    ''' <param name="sValue">Värdet som söks efter</param>
    ''' <param name="sDefault">Standard sökvärdet</param>
    ''' <returns>boolean om det hittades eller inte</returns>
    ''' <remarks></remarks>
    Public Function SetComboValue(ByVal ctlListCombo As ComboBox, ByVal sValue As String, Optional ByVal sDefault As String = "") As Boolean
        ' Matching is case-insensitive on each item's text. Returns True only when sValue is
        ' found; a found sDefault, an existing selection or the fallback to index 0 all return
        ' False.
        If ctlListCombo.Items.Count = 0 Then
            Return False
        End If
        Dim iCount As Integer = 0
        Dim vItem As Object
        'Loop thru all .Items until we find sValue or we reach the last item
        For Each vItem In ctlListCombo.Items
            If Not IsNothing(vItem) Then
                'If the item matches sValue then select it in the combobox
                If UCase(vItem.ToString()) = UCase(sValue) Then
                    If iCount < ctlListCombo.Items.Count Then ctlListCombo.SelectedIndex = iCount
                    Return True
                End If
            End If
            iCount = iCount + 1
        Next
        ' The existing selection is kept only when sDefault was given but not found; without
        ' sDefault the first item is always selected.
        If Len(sDefault) > 0 Then
            iCount = 0
            'Loop thru all .Items until we find sDefault or we reach the last item
            For Each vItem In ctlListCombo.Items
                'If the item matches sDefault then select it in the combobox
                If UCase(vItem.ToString()) = UCase(sDefault) Then
                    ctlListCombo.SelectedIndex = iCount
                    Return False
                End If
                iCount = iCount + 1
            Next
            'If we made it through the loop, then sDefault was not found
            'Check to see if we have something selected in the combo, if sValue was not found
            If (ctlListCombo.SelectedIndex > -1) Then
                Return False
            End If
        End If
        vItem = Nothing
        If ctlListCombo.Items.Count > 0 Then
            ctlListCombo.SelectedIndex = 0
        End If
        Return False
    End Function
    ''' <summary>
    ''' Konvertera en hex färgkod till GDI+ färg
    ''' </summary>
    ''' <param name="hexColor">The color code</param>
    ''' <returns>The gdi+ color</returns>
    ''' <remarks></remarks>
    Private Function HexStringToColor(ByVal hexColor As String) As Color
        ' A trailing bracketed part is cut off, so "#FF0000 [10]" is read as "#FF0000".
        If hexColor.Contains(" [") Then
            hexColor = hexColor.Substring(0, hexColor.IndexOf(" ["))
        End If

        ' The sixteen basic HTML colour names are mapped to their hex values; any other word goes
        ' to digit extraction unchanged.
        Select Case hexColor.ToLower()
            Case "black"
                hexColor = "#000000"
            Case "silver"
                hexColor = "#C0C0C0"
            Case "gray"
                hexColor = "#808080"
            Case "white"
                hexColor = "#FFFFFF"
            Case "maroon"
                hexColor = "#800000"
            Case "red"
                hexColor = "#FF0000"
            Case "purple"
                hexColor = "#800080"
            Case "fuchsia"
                hexColor = "#FF00FF"
            Case "green"
                hexColor = "#008000"
            Case "lime"
                hexColor = "#00FF00"
            Case "olive"
                hexColor = "#808000"
            Case "yellow"
                hexColor = "#FFFF00"
            Case "navy"
                hexColor = "#000080"
            Case "blue"
                hexColor = "#0000FF"
            Case "teal"
                hexColor = "#008080"
            Case "aqua"
                hexColor = "#00FFFF"
        End Select

        ' behåll endast hexsiffror
        hexColor = ExtractHexDigits(hexColor)

        Dim rHex As String = String.Empty
        Dim gHex As String = String.Empty
        Dim bHex As String = String.Empty

        ' Six digits give one pair per channel; three digits double each one, so "F0A" becomes FF,
        ' 00, AA. Any other length, such as "a" from "auto", returns Color.Empty.
        If (hexColor.Length = 6) Then
            rHex = hexColor.Substring(0, 2)
            gHex = hexColor.Substring(2, 2)
            bHex = hexColor.Substring(4, 2)
        ElseIf hexColor.Length = 3 Then
            rHex = hexColor.Substring(0, 1) & hexColor.Substring(0, 1)
            gHex = hexColor.Substring(1, 1) & hexColor.Substring(1, 1)
            bHex = hexColor.Substring(2, 1) & hexColor.Substring(2, 1)
        Else
            Return Color.Empty
        End If

        Dim result As Color = Color.Empty
        Try
            Dim r As Int32 = Int32.Parse(rHex, Globalization.NumberStyles.HexNumber)
            Dim g As Int32 = Int32.Parse(gHex, Globalization.NumberStyles.HexNumber)
            Dim b As Int32 = Int32.Parse(bHex, Globalization.NumberStyles.HexNumber)
            result = Color.FromArgb(r, g, b)
        Catch ex As Exception
            Return Color.Empty
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Extrahera en textsträng som endast innehåller hexsiffror
    ''' </summary>
    ''' <param name="input">text som ska sökas igenom</param>
    ''' <returns>textsträng som innehåller endast hexsiffror</returns>
    ''' <remarks></remarks>

    Private Function ExtractHexDigits(ByVal input As String) As String
        ' Each character is tested on its own, so "#1F2a" gives "1F2a"; case is kept.
        Dim isHexDigit As New Regex("[abcdefABCDEF\d]+", RegexOptions.Compiled)
        Dim sb As New StringBuilder
        For Each c As Char In input
            If isHexDigit.IsMatch(c.ToString()) Then sb.Append(c.ToString())
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Writes R, G and B as six uppercase hex digits without "#": Color.FromArgb(76, 76, 76) gives
    ''' "4C4C4C".
    ''' </summary>
    Private Function ColorToHexString(ByVal color As Color) As String
        Dim bytes(2) As Byte
        bytes(0) = color.R
        bytes(1) = color.G
        bytes(2) = color.B
        Dim chars(bytes.Length * 2 - 1) As Char
        Dim b As Integer
        For i As Integer = 0 To bytes.Length - 1
            b = bytes(i)
            chars(i * 2) = hexDigits(b >> 4)
            chars(i * 2 + 1) = hexDigits(b And &HF)
        Next

        Return New String(chars)
    End Function

#End Region

End Module
