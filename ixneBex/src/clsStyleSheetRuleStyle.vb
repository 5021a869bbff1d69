''' <summary>
''' Plain public fields pairing a style name with font name and size.
''' </summary>
Public Class clsStyleSheetRuleStyle
    Public styleName As String
    Public fontName As String
    Public fontsize As Integer
End Class
