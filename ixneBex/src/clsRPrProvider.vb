' Wraps and edits the run-formatting block of a WordprocessingML node, and holds two plain records
' of font settings. clsRPr works on a live XmlNode. Its constructor finds the w:rPr element, or
' creates one, and caches its sz, szCs, color and rFonts children. Its properties then read those
' cached nodes or create them on demand, so every edit goes straight into the owning XmlDocument.
' clsStyle reads a style that uses wx:uiName, w:sz-cs and wx:font into cached fields, halving the
' size values and falling back to normalStyle and normalStyleSize. clsStyle2007 holds the same
' font fields clsRPr exposes, detached from any XML.
Imports System.Xml

Public Class clsRPr
    ''' <summary>
    ''' The w:rPr element that setters append new children to. It stays Nothing when the constructor
    ''' neither finds nor creates one, and then any setter that must create a child has no parent to
    ''' use.
    ''' </summary>
    Private pNode As XmlNode = Nothing
    ''' <summary>
    ''' Set only when the wrapped node is a w:style element; isStyle, isDefaultParagraphStyle and
    ''' styleBasedOn all depend on it.
    ''' </summary>
    Private sNode As XmlNode = Nothing

    'walk directly to the element which we handle instead of SelectNodes("xyz")(0)
    Private szNode As XmlNode = Nothing
    ''' <summary>
    ''' Filled once by the constructor; setters assign them when they create the element, so later
    ''' sets reuse the same node instead of appending duplicates.
    ''' </summary>
    Private szcsNode As XmlNode = Nothing
    Private colorNode As XmlNode = Nothing
    Private rFontNode As XmlNode = Nothing

    Public Sub New()

    End Sub

    Public Sub New(ByVal setNode As XmlNode)
        Dim tmp As XmlElement = Nothing
        Dim attr As XmlAttribute = Nothing

        If setNode IsNot Nothing Then

            ' This check ignores case, while the w:lvl and w:pPr checks below are exact matches.
            If setNode.Name.Equals("w:style", StringComparison.CurrentCultureIgnoreCase) Then
                sNode = setNode
            End If

            ' Takes the first w:rPr anywhere below setNode in document order, not only a direct
            ' child.
            pNode = setNode.SelectSingleNode(".//w:rPr", nsmgr)

            If pNode Is Nothing Then
                ' For numbering levels and paragraph properties a missing w:rPr is appended as the
                ' last child.
                If setNode.Name = "w:lvl" Then
                    pNode = setNode.AppendChild(setNode.OwnerDocument.CreateElement("w", "rPr", nsmgr.LookupNamespace("w")))
                ElseIf setNode.Name = "w:pPr" Then
                    pNode = setNode.AppendChild(setNode.OwnerDocument.CreateElement("w", "rPr", nsmgr.LookupNamespace("w")))
                Else
                    ' For any other node, such as a run, the new w:rPr is inserted before the
                    ' first w:t so it precedes the text. Field-code runs fall back to w:instrText,
                    ' and if neither exists pNode stays Nothing.
                    tmp = TryCast(setNode.SelectSingleNode(".//w:t", nsmgr), XmlElement)
                    If tmp IsNot Nothing Then
                        pNode = setNode.InsertBefore(setNode.OwnerDocument.CreateElement("w", "rPr", nsmgr.LookupNamespace("w")), tmp)
                    Else
                        tmp = TryCast(setNode.SelectSingleNode(".//w:instrText", nsmgr), XmlElement)
                        If tmp IsNot Nothing Then
                            pNode = setNode.InsertBefore(setNode.OwnerDocument.CreateElement("w", "rPr", nsmgr.LookupNamespace("w")), tmp)
                        End If
                    End If
                End If
            End If

            ' These lookups search any w:rPr below setNode. A Nothing here makes the matching
            ' getter return empty or 0, and the setter create the element under pNode.
            szNode = setNode.SelectSingleNode(".//w:rPr/w:sz", nsmgr)
            szcsNode = setNode.SelectSingleNode(".//w:rPr/w:szCs", nsmgr)
            colorNode = setNode.SelectSingleNode(".//w:rPr/w:color", nsmgr)
            rFontNode = setNode.SelectSingleNode(".//w:rPr/w:rFonts", nsmgr)
        End If

        tmp = Nothing
    End Sub

    ''' <summary>
    ''' True only for wrappers built on a w:style node.
    ''' </summary>
    Public ReadOnly Property isStyle As Boolean
        Get
            Return (sNode IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property isDefaultParagraphStyle As Boolean
        Get
            If sNode IsNot Nothing Then
                Try
                    ' Both attributes must match exactly. If either is missing, SelectSingleNode
                    ' returns Nothing and reading .Value throws, which the Catch turns into False.
                    If sNode.SelectSingleNode("@w:type", nsmgr).Value = "paragraph" AndAlso sNode.SelectSingleNode("@w:default", nsmgr).Value = "1" Then
                        Return True
                    End If
                Catch ex As Exception
                    Return False
                End Try

            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns the parent style named by w:basedOn, wrapped in a new clsRPr, or Nothing when this
    ''' is not a style, has no w:basedOn, or the id is not found.
    ''' </summary>
    Public ReadOnly Property styleBasedOn As clsRPr
        Get
            If isStyle Then
                Dim nodeBasedOn As XmlNode = sNode.SelectSingleNode(".//w:basedOn", nsmgr)
                If nodeBasedOn IsNot Nothing Then
                    ' Resolves the id against the styles part of the flat package in oXMLDOC; for
                    ' example w:basedOn w:val="Normal" selects w:style[@w:styleId='Normal'].
                    Dim nodeBasedOnStyle As XmlNode = oXMLDOC.SelectSingleNode("/pkg:package/pkg:part[@pkg:name='/word/styles.xml']/pkg:xmlData/w:styles/w:style[@w:styleId='" & nodeBasedOn.Attributes.GetNamedItem("w:val").Value & "']", nsmgr)
                    If nodeBasedOnStyle IsNot Nothing Then
                        ' The result is itself a style wrapper, so callers can walk the
                        ' inheritance chain by calling styleBasedOn repeatedly until it returns
                        ' Nothing.
                        Return New clsRPr(nodeBasedOnStyle)
                    End If
                End If
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The getter returns an empty string both when w:rFonts is absent and when the attribute is
    ''' absent, so "not set" and "set to empty" look the same. The setter creates w:rFonts at the
    ''' end of pNode if needed, and it writes even an empty value as an empty attribute.
    ''' </summary>
    Public Property fontNameAscii As String
        Get
            If rFontNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:ascii"), XmlAttribute)
                If attr IsNot Nothing Then
                    Return attr.Value
                End If
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If rFontNode Is Nothing Then
                rFontNode = pNode.OwnerDocument.CreateElement("w", "rFonts", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(rFontNode)
            End If
            Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:ascii"), XmlAttribute)
            If attr Is Nothing Then
                attr = rFontNode.OwnerDocument.CreateAttribute("w", "ascii", nsmgr.LookupNamespace("w"))
                rFontNode.Attributes.Append(attr)
            End If
            attr.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Same create-on-demand pattern as fontNameAscii, applied to the w:hAnsi attribute.
    ''' </summary>
    Public Property fontNameHAnsi As String
        Get
            If rFontNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:hAnsi"), XmlAttribute)
                If attr IsNot Nothing Then
                    Return attr.Value
                End If
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If rFontNode Is Nothing Then
                rFontNode = pNode.OwnerDocument.CreateElement("w", "rFonts", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(rFontNode)
            End If
            Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:hAnsi"), XmlAttribute)
            If attr Is Nothing Then
                attr = rFontNode.OwnerDocument.CreateAttribute("w", "hAnsi", nsmgr.LookupNamespace("w"))
                rFontNode.Attributes.Append(attr)
            End If
            attr.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for the w:cs attribute.
    ''' </summary>
    Public Property fontNameCs As String
        Get
            If rFontNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:cs"), XmlAttribute)
                If attr IsNot Nothing Then
                    Return attr.Value
                End If
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If rFontNode Is Nothing Then
                rFontNode = pNode.OwnerDocument.CreateElement("w", "rFonts", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(rFontNode)
            End If
            Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:cs"), XmlAttribute)
            If attr Is Nothing Then
                attr = rFontNode.OwnerDocument.CreateAttribute("w", "cs", nsmgr.LookupNamespace("w"))
                rFontNode.Attributes.Append(attr)
            End If
            attr.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for the w:eastAsia attribute.
    ''' </summary>
    Public Property fontNameEastAsia As String
        Get
            If rFontNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:eastAsia"), XmlAttribute)
                If attr IsNot Nothing Then
                    Return attr.Value
                End If
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If rFontNode Is Nothing Then
                rFontNode = pNode.OwnerDocument.CreateElement("w", "rFonts", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(rFontNode)
            End If
            Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:eastAsia"), XmlAttribute)
            If attr Is Nothing Then
                attr = rFontNode.OwnerDocument.CreateAttribute("w", "eastAsia", nsmgr.LookupNamespace("w"))
                rFontNode.Attributes.Append(attr)
            End If
            attr.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the font-name setters, an empty or Nothing value removes w:asciiTheme instead of
    ''' writing an empty attribute.
    ''' </summary>
    Public Property fontThemeAscii As String
        Get
            If rFontNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:asciiTheme"), XmlAttribute)
                If attr IsNot Nothing Then
                    Return attr.Value
                End If
            End If
            Return String.Empty

        End Get
        Set(ByVal value As String)
            If rFontNode Is Nothing Then
                rFontNode = pNode.OwnerDocument.CreateElement("w", "rFonts", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(rFontNode)
            End If
            Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:asciiTheme"), XmlAttribute)
            If attr Is Nothing Then
                attr = rFontNode.OwnerDocument.CreateAttribute("w", "asciiTheme", nsmgr.LookupNamespace("w"))
                rFontNode.Attributes.Append(attr)
            End If

            ' The attribute was appended just above, so removing it here leaves it absent. The
            ' w:rFonts element created earlier in this setter is kept, even when empty.
            If String.IsNullOrEmpty(value) Then
                rFontNode.Attributes.RemoveNamedItem("w:asciiTheme")
            Else
                attr.Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same remove-on-empty behaviour as fontThemeAscii, for the lowercase w:cstheme attribute.
    ''' </summary>
    Public Property fontThemeCs As String
        Get
            If rFontNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:cstheme"), XmlAttribute)
                If attr IsNot Nothing Then
                    Return attr.Value
                End If
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If rFontNode Is Nothing Then
                rFontNode = pNode.OwnerDocument.CreateElement("w", "rFonts", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(rFontNode)
            End If
            Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:cstheme"), XmlAttribute)
            If attr Is Nothing Then
                attr = rFontNode.OwnerDocument.CreateAttribute("w", "cstheme", nsmgr.LookupNamespace("w"))
                rFontNode.Attributes.Append(attr)
            End If

            If String.IsNullOrEmpty(value) Then
                rFontNode.Attributes.RemoveNamedItem("w:cstheme")
            Else
                attr.Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same remove-on-empty behaviour for w:eastAsiaTheme.
    ''' </summary>
    Public Property fontThemeEastAsia As String
        Get
            If rFontNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:eastAsiaTheme"), XmlAttribute)
                If attr IsNot Nothing Then
                    Return attr.Value
                End If
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If rFontNode Is Nothing Then
                rFontNode = pNode.OwnerDocument.CreateElement("w", "rFonts", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(rFontNode)
            End If
            Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:eastAsiaTheme"), XmlAttribute)
            If attr Is Nothing Then
                attr = rFontNode.OwnerDocument.CreateAttribute("w", "eastAsiaTheme", nsmgr.LookupNamespace("w"))
                rFontNode.Attributes.Append(attr)
            End If

            If String.IsNullOrEmpty(value) Then
                rFontNode.Attributes.RemoveNamedItem("w:eastAsiaTheme")
            Else
                attr.Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same remove-on-empty behaviour for w:hAnsiTheme.
    ''' </summary>
    Public Property fontThemeHAnsi As String
        Get
            If rFontNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:hAnsiTheme"), XmlAttribute)
                If attr IsNot Nothing Then
                    Return attr.Value
                End If
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If rFontNode Is Nothing Then
                rFontNode = pNode.OwnerDocument.CreateElement("w", "rFonts", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(rFontNode)
            End If
            Dim attr As XmlAttribute = TryCast(rFontNode.Attributes.GetNamedItem("w:hAnsiTheme"), XmlAttribute)
            If attr Is Nothing Then
                attr = rFontNode.OwnerDocument.CreateAttribute("w", "hAnsiTheme", nsmgr.LookupNamespace("w"))
                rFontNode.Attributes.Append(attr)
            End If

            If String.IsNullOrEmpty(value) Then
                rFontNode.Attributes.RemoveNamedItem("w:hAnsiTheme")
            Else
                attr.Value = value
            End If
        End Set
    End Property

    Public Property fontColor As String
        Get
            If colorNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(colorNode.Attributes.GetNamedItem("w:val"), XmlAttribute)
                If attr IsNot Nothing Then
                    Return attr.Value
                End If
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If colorNode Is Nothing Then
                colorNode = pNode.OwnerDocument.CreateElement("w", "color", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(colorNode)
            End If
            Dim attr As XmlAttribute = TryCast(colorNode.Attributes.GetNamedItem("w:val"), XmlAttribute)
            If attr Is Nothing Then
                attr = pNode.OwnerDocument.CreateAttribute("w", "val", nsmgr.LookupNamespace("w"))
                colorNode.Attributes.Append(attr)
            End If
            ' The explicit value is written first, then the theme attributes are stripped, so only
            ' w:val stays on the element.
            attr.Value = value

            'remove all theme attributes if there are
            For Each attrTheme As XmlAttribute In colorNode.SelectNodes(".//@w:themeColor | .//@w:themeTint | .//@w:themeShade", nsmgr).Cast(Of XmlAttribute)().ToList()
                ' The matches are copied with ToList before this loop, so removing attributes does
                ' not disturb the collection being enumerated.
                attrTheme.OwnerElement.Attributes.Remove(attrTheme)
            Next

        End Set
    End Property

    ''' <summary>
    ''' Returns the raw w:sz value with no unit conversion; for example w:val="24" returns 24, which
    ''' is 12 points in the half-point unit of the standard. Returns 0 when the element or the
    ''' attribute is missing.
    ''' </summary>
    Public Property fontSize As Integer
        Get
            If szNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(szNode.Attributes.GetNamedItem("w:val"), XmlAttribute)
                If attr IsNot Nothing Then
                    ' CInt throws if the attribute holds non-numeric text.
                    Return CInt(attr.Value)
                End If
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            If szNode Is Nothing Then
                szNode = pNode.OwnerDocument.CreateElement("w", "sz", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(szNode)
            End If
            Dim attr As XmlAttribute = TryCast(szNode.Attributes.GetNamedItem("w:val"), XmlAttribute)
            If attr Is Nothing Then
                attr = pNode.OwnerDocument.CreateAttribute("w", "val", nsmgr.LookupNamespace("w"))
                szNode.Attributes.Append(attr)
            End If
            ' Writes the integer back as text, unconverted.
            attr.Value = CStr(value)
        End Set
    End Property

    ''' <summary>
    ''' Same behaviour as fontSize, for the w:szCs element.
    ''' </summary>
    Public Property fontSizeCs As Integer
        Get
            If szcsNode IsNot Nothing Then
                Dim attr As XmlAttribute = TryCast(szcsNode.Attributes.GetNamedItem("w:val"), XmlAttribute)
                If attr IsNot Nothing Then
                    Return CInt(attr.Value)
                End If
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            If szcsNode Is Nothing Then
                szcsNode = pNode.OwnerDocument.CreateElement("w", "szCs", nsmgr.LookupNamespace("w"))
                pNode.AppendChild(szcsNode)
            End If
            Dim attr As XmlAttribute = TryCast(szcsNode.Attributes.GetNamedItem("w:val"), XmlAttribute)
            If attr Is Nothing Then
                attr = pNode.OwnerDocument.CreateAttribute("w", "val", nsmgr.LookupNamespace("w"))
                szcsNode.Attributes.Append(attr)
            End If
            attr.Value = CStr(value)
        End Set
    End Property
End Class

''' <summary>
''' Snapshot of a style's name, font and sizes, read once from the node. Only fontName writes back
''' to the XML.
''' </summary>
Public Class clsStyle

    Private cStyleName As String
    Private cFontName As String
    Private cSizeSz As Integer
    Private csizeSzcs As Integer
    Private csizeKern As Integer
    ''' <summary>
    ''' The wx:font element, kept so the fontName setter can update its wx:val.
    ''' </summary>
    Private fontNode As XmlNode = Nothing


    Public Sub New()

    End Sub
    Public Sub New(ByVal setNode As XmlNode)
        ' Records which name element was found, because the two carry their value in different
        ' attributes (wx:val versus w:val).
        Dim useW_name As Boolean = False
        If setNode IsNot Nothing Then
            ' Any exception, such as a missing attribute, is swallowed. Fields parsed before the
            ' failure keep their values and the rest stay 0 without the fallbacks; for example a
            ' name element without its attribute fails first, so no sizes are read.
            Try
                ' The display name from wx:uiName is preferred; w:name is the fallback.
                Dim nodeName As XmlNode = setNode.SelectSingleNode("wx:uiName", nsmgr)
                If nodeName Is Nothing Then
                    nodeName = setNode.SelectSingleNode("w:name", nsmgr)
                    useW_name = True
                End If
                ' All lookups are relative to direct w:rPr children of the style, not any
                ' descendant.
                Dim nodeSz As XmlNode = setNode.SelectSingleNode("w:rPr/w:sz", nsmgr)
                Dim nodeSzCs As XmlNode = setNode.SelectSingleNode("w:rPr/w:sz-cs", nsmgr)
                Dim nodeKern As XmlNode = setNode.SelectSingleNode("w:rPr/w:kern", nsmgr)
                fontNode = setNode.SelectSingleNode("w:rPr/wx:font", nsmgr)

                If nodeName IsNot Nothing Then
                    If useW_name Then
                        cStyleName = nodeName.Attributes.GetNamedItem("w:val").Value
                    Else
                        cStyleName = nodeName.Attributes.GetNamedItem("wx:val").Value
                    End If
                End If

                If fontNode IsNot Nothing Then
                    cFontName = fontNode.Attributes.GetNamedItem("wx:val").Value
                End If
                If nodeSz IsNot Nothing Then
                    ' The value is halved, and VB "/" yields a Double that CInt rounds to even: 24
                    ' gives 12, 21 gives 10, 23 gives 12.
                    cSizeSz = CInt(CInt(nodeSz.Attributes.GetNamedItem("w:val").Value) / 2)
                End If
                If nodeSzCs IsNot Nothing Then
                    csizeSzcs = CInt(CInt(nodeSzCs.Attributes.GetNamedItem("w:val").Value) / 2)
                End If
                If nodeKern IsNot Nothing Then
                    csizeKern = CInt(CInt(nodeKern.Attributes.GetNamedItem("w:val").Value) / 2)
                End If
                ' A size still 0 (missing or halved to 0) inherits from normalStyle when that is
                ' set.
                If cSizeSz = 0 And (normalStyle IsNot Nothing) Then
                    cSizeSz = normalStyle.sizeSz
                End If
                If csizeSzcs = 0 And (normalStyle IsNot Nothing) Then
                    csizeSzcs = normalStyle.sizeSzcs
                End If
                If csizeKern = 0 And (normalStyle IsNot Nothing) Then
                    csizeKern = normalStyle.sizeKern
                End If

                ' As a last resort, a missing main size takes the complex-script size, and any
                ' remaining zeros take normalStyleSize.
                If cSizeSz = 0 Then cSizeSz = sizeSzcs
                If sizeKern = 0 Then sizeKern = normalStyleSize
                If sizeSz = 0 Then sizeSz = normalStyleSize
                If sizeSzcs = 0 Then sizeSzcs = normalStyleSize
            Catch

            Finally

            End Try
        End If
    End Sub

    Public ReadOnly Property styleName As String
        Get
            Return cStyleName
        End Get
    End Property

    ''' <summary>
    ''' The setter always updates the cached name. It writes to the XML only when a wx:font node was
    ''' found, and it ignores errors such as a missing wx:val attribute.
    ''' </summary>
    Public Property fontName As String
        Get
            Return cFontName
        End Get
        Set(ByVal value As String)
            cFontName = value
            Try
                If fontNode IsNot Nothing Then
                    fontNode.Attributes.GetNamedItem("wx:val").Value = value
                End If
            Catch

            End Try
        End Set
    End Property

    ''' <summary>
    ''' This setter and the other size setters only change cached values; the XML is not touched.
    ''' </summary>
    Public Property sizeSz As Integer
        Get
            Return cSizeSz
        End Get
        Set(ByVal value As Integer)
            cSizeSz = value
        End Set
    End Property

    Public Property sizeSzcs As Integer
        Get
            Return csizeSzcs
        End Get
        Set(ByVal value As Integer)
            csizeSzcs = value
        End Set
    End Property

    Public Property sizeKern As Integer
        Get
            Return csizeKern
        End Get
        Set(ByVal value As Integer)
            csizeKern = value
        End Set
    End Property
End Class

''' <summary>
''' Detached holder for the same font fields clsRPr exposes. It defaults to empty strings and 0, the
''' same values clsRPr getters return when something is absent.
''' </summary>
Public Class clsStyle2007
    Private _fontNameAscii As String = String.Empty
    Private _fontNameHAnsi As String = String.Empty
    Private _fontNameCs As String = String.Empty
    Private _fontNameEastAsia As String = String.Empty
    Private _fontColor As String = String.Empty
    Private _fontSz As Integer = 0
    Private _fontSzCs As Integer = 0

    Public Property fontNameAscii As String
        Get
            Return _fontNameAscii
        End Get
        Set(ByVal value As String)
            _fontNameAscii = value
        End Set
    End Property

    Public Property fontNameHAnsi As String
        Get
            Return _fontNameHAnsi
        End Get
        Set(ByVal value As String)
            _fontNameHAnsi = value
        End Set
    End Property

    Public Property fontNameCs As String
        Get
            Return _fontNameCs
        End Get
        Set(ByVal value As String)
            _fontNameCs = value
        End Set
    End Property

    Public Property fontNameEastAsia As String
        Get
            Return _fontNameEastAsia
        End Get
        Set(ByVal value As String)
            _fontNameEastAsia = value
        End Set
    End Property

    Public Property fontColor As String
        Get
            Return _fontColor
        End Get
        Set(ByVal value As String)
            _fontColor = value
        End Set
    End Property

    Public Property fontSize As Integer
        Get
            Return _fontSz
        End Get
        Set(ByVal value As Integer)
            _fontSz = value
        End Set
    End Property

    Public Property fontSizeCs As Integer
        Get
            Return _fontSzCs
        End Get
        Set(ByVal value As Integer)
            _fontSzCs = value
        End Set
    End Property

    ''' <summary>
    ''' Copies all seven fields into a new instance. Strings are immutable, so later changes to
    ''' either object do not affect the other.
    ''' </summary>
    Public Function Clone() As clsStyle2007
        Dim ret As New clsStyle2007
        ret.fontNameAscii = _fontNameAscii
        ret.fontNameCs = _fontNameCs
        ret.fontNameEastAsia = _fontNameEastAsia
        ret.fontNameHAnsi = _fontNameHAnsi
        ret.fontSize = _fontSz
        ret.fontSizeCs = _fontSzCs
        ret.fontColor = _fontColor
        Return ret
    End Function


End Class
