''' <summary>
''' The ribbon members that Connect offers: the markup that Office asks for and the callbacks that
''' the markup names.
''' </summary>
Public Interface IRibbonExtensibility
    Function GetCustomUI(ByVal RibbonID As String) As String
    Sub invalidateRibbon()
    Function getGroupVisibility(ByVal control As IRibbonControl) As Boolean
    Function getVisibility(ByVal control As IRibbonControl) As Boolean
    Function LoadRibbonImage(ByVal image As String) As stdole.IPictureDisp
    Function getLabel(ByVal control As IRibbonControl) As String
    Sub CommandHandler(ByVal control As IRibbonControl, ByRef cancelDefault As Boolean)
    Sub ActionHandler(ByVal control As IRibbonControl)
End Interface
