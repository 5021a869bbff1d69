' Wraps one WordprocessingML node and rewrites its font and colour formatting in place. The
' constructor finds or creates the w:rPr that will receive new children, and caches the w:sz,
' w:sz-cs, w:color, w:rFonts and wx:font nodes found beneath the given node. It can also force the
' colour to auto, and then calls checkAndSet. checkAndSet reads those nodes through the
' properties, looks the current font up in mFonts and, when the size fits, writes mF.MidaNorName
' into existing attributes or appends new elements to pNode. Getters return an empty string or
' zero instead of throwing, and setters change only attributes that already exist.
Imports System.Xml

Public Class clsParNode

    ''' <summary>
    ''' Target for every element this class adds: the found or created w:rPr, or the listPr node
    ''' itself. It remains Nothing when no place could be found.
    ''' </summary>
    Private pNode As XmlNode = Nothing
    ''' <summary>
    ''' The cached nodes are looked up once in New. colorNode may instead hold the element
    ''' addColorNode creates; the properties read and write these cached nodes only.
    ''' </summary>
    Private szNode As XmlNode = Nothing
    Private szcsNode As XmlNode = Nothing
    Private colorNode As XmlNode = Nothing
    Private rFontNode As XmlNode = Nothing
    Private fontNode As XmlNode = Nothing

    ''' <summary>
    ''' Leaves every node Nothing, so all getters return an empty string or zero and all setters do
    ''' nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Expects setNode to use the prefixes registered in nsmgr. A Nothing setNode gives the same
    ''' empty state as the parameterless constructor.
    ''' </summary>
    Public Sub New(setNode As XmlNode)
        Dim workEl1 As XmlElement = Nothing
        Dim workEl2 As XmlElement = Nothing
        ' Placed between the descendant search and each element name so lookups match only
        ' children of a w:rPr, for example .//w:rPr/w:sz. It is cleared for list numbering.
        Dim rPrXPath As String = "w:rPr/"

        If setNode IsNot Nothing Then

            ' Takes the first w:rPr anywhere below setNode in document order, not necessarily a
            ' direct child.
            pNode = setNode.SelectSingleNode(".//w:rPr", nsmgr)  ' Paragraph/Run-formatting

            If pNode Is Nothing Then ' work on field code, list number formatting end so on
                ' The local name is compared in upper case, so any casing of listPr matches. With
                ' rPrXPath empty, the later searches find w:sz, w:color and the rest at any depth
                ' beneath it.
                If setNode.LocalName.ToUpper = "LISTPR" Then  ' list numbering
                    pNode = setNode
                    rPrXPath = String.Empty
                Else                                         ' empty or field code, no rPr found - add one if possible
                    ' The new w:rPr is placed in the text's (or instrText's below) own parent, right
                    ' before it, which keeps it ahead of the content. When neither exists, pNode
                    ' stays Nothing and every later add does nothing.
                    workEl1 = TryCast(setNode.SelectSingleNode(".//w:t", nsmgr), XmlElement)
                    If workEl1 IsNot Nothing Then
                        workEl2 = setNode.OwnerDocument.CreateElement("rPr", nsmgr.LookupNamespace("w"))
                        workEl2.Prefix = "w"
                        pNode = workEl1.ParentNode.InsertBefore(workEl2, workEl1)
                    Else
                        workEl1 = TryCast(setNode.SelectSingleNode(".//w:instrText", nsmgr), XmlElement)
                        If workEl1 IsNot Nothing Then
                            workEl2 = setNode.OwnerDocument.CreateElement("rPr", nsmgr.LookupNamespace("w"))
                            workEl2.Prefix = "w"
                            pNode = workEl1.ParentNode.InsertBefore(workEl2, workEl1)
                        End If
                    End If
                End If
            End If

            ' Either size node may be Nothing; fontSz and fontSzCs then report 0 and checkAndSet
            ' falls back to processStyle.sizeSz.
            szNode = setNode.SelectSingleNode(".//" & rPrXPath & "w:sz", nsmgr)
            szcsNode = setNode.SelectSingleNode(".//" & rPrXPath & "w:sz-cs", nsmgr)

            ' pNode must already be set here, because addColorNode appends the new w:color to it.
            If fontSettings.convertColorToBlack Then
                colorNode = setNode.SelectSingleNode(".//" & rPrXPath & "w:color", nsmgr)
                If colorNode Is Nothing Then
                    colorNode = addColorNode()
                End If

                ' Any existing colour value is overwritten with "auto". The setter does nothing
                ' when addColorNode returned Nothing.
                fontColor = "auto"
            End If

            ' rFontNode and fontNode decide which case checkAndSet takes, so both must be looked
            ' up before the call below.
            rFontNode = setNode.SelectSingleNode(".//" & rPrXPath & "w:rFonts", nsmgr)

            fontNode = setNode.SelectSingleNode(".//" & rPrXPath & "wx:font", nsmgr)

            ' Runs last because it reads every cached node through the properties and may append
            ' to pNode.
            checkAndSet()
        End If

        workEl2 = Nothing
        workEl1 = Nothing
    End Sub

    ''' <summary>
    ''' Picks one of four cases by which font names are present: neither, both, only the w:rFonts
    ''' ascii name, or only the wx:font name. Each case stops at the first enabled mFonts entry
    ''' whose fontName matches case-insensitively. MidaNorName is applied only if szVal lies between
    ''' MinSize and MaxSize inclusive. Any exception is swallowed, keeping whatever was already
    ''' written.
    ''' </summary>
    Private Sub checkAndSet()
        Dim mF As clsFont
        Dim szVal As Integer = 0
        Try
            ' Example: w:sz val 24 gives fontSz 12, which is used as is. With no w:sz, fontSz is 0
            ' and the style's size is used instead.
            If fontSz = 0 Then
                szVal = processStyle.sizeSz
            Else
                szVal = fontSz
            End If

            ' With no font names on the node, the style's font name is matched, and a new w:rFonts
            ' and a new wx:font are both appended.
            If fontName.Length = 0 AndAlso fontNameAscii.Length = 0 Then
                For Each mF In mFonts

                    If processStyle.fontName.ToUpper = mF.fontName.ToUpper AndAlso mF.Disabled = False Then
                        If szVal >= mF.MinSize AndAlso szVal <= mF.MaxSize Then

                            addRFontNode(mF.MidaNorName)
                            addFontNode(mF.MidaNorName)
                        End If
                        ' The loop ends on the first name match even when the size is out of
                        ' range, so a later entry with the same name and another size range is
                        ' never tried.
                        Exit For
                    End If
                Next
            ElseIf fontName.Length > 0 AndAlso fontNameAscii.Length > 0 Then
                ' Both names present. An entry matching the ascii name rewrites all four w:rFonts
                ' attributes; otherwise an entry matching the wx:font name rewrites that one.
                ' Whichever entry comes first in mFonts decides.
                For Each mF In mFonts
                    If fontNameAscii.ToUpper = mF.fontName.ToUpper AndAlso mF.Disabled = False Then
                        If szVal >= mF.MinSize AndAlso szVal <= mF.MaxSize Then
                            fontNameAnsi = mF.MidaNorName
                            fontNameAscii = mF.MidaNorName
                            fontNameCs = mF.MidaNorName
                            fontNameFareast = mF.MidaNorName
                        End If
                        Exit For
                    ElseIf fontName.ToUpper = mF.fontName.ToUpper AndAlso mF.Disabled = False Then
                        If szVal >= mF.MinSize AndAlso szVal <= mF.MaxSize Then
                            fontName = mF.MidaNorName
                        End If
                        Exit For
                    End If
                Next
            ElseIf fontName.Length = 0 AndAlso fontNameAscii.Length > 0 Then
                ' Only w:rFonts present. Its four attributes are rewritten through the setters,
                ' which skip any attribute that is missing, and a wx:font with the same name is
                ' appended.
                For Each mF In mFonts
                    If fontNameAscii.ToUpper = mF.fontName.ToUpper AndAlso mF.Disabled = False Then
                        If szVal >= mF.MinSize AndAlso szVal <= mF.MaxSize Then
                            fontNameAnsi = mF.MidaNorName
                            fontNameAscii = mF.MidaNorName
                            fontNameCs = mF.MidaNorName
                            fontNameFareast = mF.MidaNorName
                            addFontNode(mF.MidaNorName)
                        End If
                        Exit For
                    End If
                Next
            ElseIf fontName.Length > 0 And fontNameAscii.Length = 0 Then
                ' Only wx:font present. A w:rFonts is appended and the existing wx:val is
                ' replaced.
                For Each mF In mFonts
                    If fontName.ToUpper = mF.fontName.ToUpper AndAlso mF.Disabled = False Then
                        If szVal >= mF.MinSize AndAlso szVal <= mF.MaxSize Then
                            addRFontNode(mF.MidaNorName)
                            fontName = mF.MidaNorName
                        End If
                        Exit For
                    End If
                Next
            End If

        Catch
        Finally
            mF = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds a w:rFonts with ascii, h-ansi, fareast and cs all set to the given name and appends
    ''' it as the last child of pNode. Nothing happens when pNode is Nothing, and XML errors are
    ''' swallowed.
    ''' </summary>
    Private Sub addRFontNode(MidaNorName As String)
        Dim workEl1 As XmlElement = Nothing
        Dim workAttr As XmlAttribute = Nothing
        Try
            If pNode IsNot Nothing Then
                workEl1 = pNode.OwnerDocument.CreateElement("rFonts", nsmgr.LookupNamespace("w"))
                workEl1.Prefix = "w"

                workAttr = pNode.OwnerDocument.CreateAttribute("ascii", nsmgr.LookupNamespace("w"))
                workAttr.Prefix = "w"
                workAttr.Value = MidaNorName
                workEl1.Attributes.Append(workAttr)

                workAttr = pNode.OwnerDocument.CreateAttribute("h-ansi", nsmgr.LookupNamespace("w"))
                workAttr.Prefix = "w"
                workAttr.Value = MidaNorName
                workEl1.Attributes.Append(workAttr)

                workAttr = pNode.OwnerDocument.CreateAttribute("fareast", nsmgr.LookupNamespace("w"))
                workAttr.Prefix = "w"
                workAttr.Value = MidaNorName
                workEl1.Attributes.Append(workAttr)

                workAttr = pNode.OwnerDocument.CreateAttribute("cs", nsmgr.LookupNamespace("w"))
                workAttr.Prefix = "w"
                workAttr.Value = MidaNorName
                workEl1.Attributes.Append(workAttr)

                pNode.AppendChild(workEl1)
            End If
        Catch
        Finally
            workEl1 = Nothing
            workAttr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends a wx:font whose wx:val is the given name. As with addRFontNode, a Nothing pNode
    ''' means no change.
    ''' </summary>
    Private Sub addFontNode(MidaNorName As String)
        Dim workEl1 As XmlElement = Nothing
        Dim workAttr As XmlAttribute = Nothing
        Try
            If pNode IsNot Nothing Then
                workEl1 = pNode.OwnerDocument.CreateElement("font", nsmgr.LookupNamespace("wx"))
                workEl1.Prefix = "wx"

                workAttr = pNode.OwnerDocument.CreateAttribute("val", nsmgr.LookupNamespace("wx"))
                workAttr.Prefix = "wx"
                workAttr.Value = MidaNorName
                workEl1.Attributes.Append(workAttr)

                ' For an empty pNode, LastChild is Nothing, and XmlNode.InsertAfter then puts the
                ' node at the start, the same place an append would use.
                pNode.InsertAfter(workEl1, pNode.LastChild)
            End If
        Catch
        Finally
            workEl1 = Nothing
            workAttr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends w:color with w:val auto to pNode and returns it so the constructor can cache it. The
    ''' result is Nothing when pNode is Nothing.
    ''' </summary>
    Private Function addColorNode() As XmlNode
        Dim workEl1 As XmlElement = Nothing
        Dim workAttr As XmlAttribute = Nothing
        Try
            If pNode IsNot Nothing Then
                workEl1 = pNode.OwnerDocument.CreateElement("color", nsmgr.LookupNamespace("w"))
                workEl1.Prefix = "w"

                workAttr = pNode.OwnerDocument.CreateAttribute("val", nsmgr.LookupNamespace("w"))
                workAttr.Prefix = "w"
                workAttr.Value = "auto"
                workEl1.Attributes.Append(workAttr)

                pNode.AppendChild(workEl1)
            End If
        Catch
        Finally
            workAttr = Nothing
        End Try
        Return workEl1
    End Function


    ''' <summary>
    ''' Reads and writes wx:val of the cached wx:font by qualified name. A missing attribute raises
    ''' inside the Try, which gives an empty string on read and no change on write.
    ''' </summary>
    Property fontName As String
        Get
            Try
                If fontNode IsNot Nothing Then
                    Return fontNode.Attributes.GetNamedItem("wx:val").Value
                Else
                    Return String.Empty
                End If
            Catch
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                If fontNode IsNot Nothing Then
                    fontNode.Attributes.GetNamedItem("wx:val").Value = value
                End If
            Catch
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same pattern on w:ascii of the cached w:rFonts. The three properties after it do the same
    ''' for w:h-ansi, w:fareast and w:cs.
    ''' </summary>
    Property fontNameAscii As String
        Get

            Try
                If rFontNode IsNot Nothing Then
                    Return rFontNode.Attributes.GetNamedItem("w:ascii").Value
                Else
                    Return String.Empty
                End If
            Catch
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                If rFontNode IsNot Nothing Then
                    rFontNode.Attributes.GetNamedItem("w:ascii").Value = value
                End If
            Catch
            End Try
        End Set
    End Property

    Property fontNameAnsi As String
        Get
            Try
                If rFontNode IsNot Nothing Then
                    Return rFontNode.Attributes.GetNamedItem("w:h-ansi").Value
                Else
                    Return String.Empty
                End If
            Catch
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                If rFontNode IsNot Nothing Then
                    rFontNode.Attributes.GetNamedItem("w:h-ansi").Value = value
                End If
            Catch
            End Try
        End Set
    End Property

    Property fontNameFareast As String
        Get
            Try
                If rFontNode IsNot Nothing Then
                    Return rFontNode.Attributes.GetNamedItem("w:fareast").Value
                Else
                    Return String.Empty
                End If
            Catch
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                If rFontNode IsNot Nothing Then
                    rFontNode.Attributes.GetNamedItem("w:fareast").Value = value
                End If
            Catch
            End Try
        End Set
    End Property

    Property fontNameCs As String
        Get
            Try
                If rFontNode IsNot Nothing Then
                    Return rFontNode.Attributes.GetNamedItem("w:cs").Value
                Else
                    Return String.Empty
                End If
            Catch
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                If rFontNode IsNot Nothing Then
                    rFontNode.Attributes.GetNamedItem("w:cs").Value = value
                End If
            Catch
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Backed by colorNode, which is set only when fontSettings.convertColorToBlack held during
    ''' construction; otherwise reads give an empty string.
    ''' </summary>
    Property fontColor As String
        Get
            Try
                If colorNode IsNot Nothing Then
                    Return colorNode.Attributes.GetNamedItem("w:val").Value
                Else
                    Return String.Empty
                End If
            Catch
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                If colorNode IsNot Nothing Then
                    colorNode.Attributes.GetNamedItem("w:val").Value = value
                End If
            Catch
            End Try
        End Set
    End Property

    ''' <summary>
    ''' w:sz holds half-points, so the value is halved. CInt rounds halves to even, so 25 gives 12
    ''' and 23 also gives 12. A missing node or a non-numeric value gives 0.
    ''' </summary>
    ReadOnly Property fontSz As Integer
        Get
            Try
                If szNode IsNot Nothing Then
                    Return CInt(CInt(szNode.Attributes.GetNamedItem("w:val").Value) / 2)
                Else
                    Return 0
                End If
            Catch
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same halving and rounding, applied to w:sz-cs.
    ''' </summary>
    ReadOnly Property fontSzCs As Integer
        Get
            Try
                If szcsNode IsNot Nothing Then
                    Return CInt(CInt(szcsNode.Attributes.GetNamedItem("w:val").Value) / 2)
                Else
                    Return 0
                End If
            Catch
                Return 0
            End Try
        End Get
    End Property

End Class
