' Stand-in for the Office interop types (Microsoft.Office.Core) that the add-in uses: command bars
' for Word 2003, the host's own command texts and commands for the ribbon, and the ribbon's
' callback objects. Office is the host and is not rebuilt.
Namespace Microsoft.Office.Core
    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    ''' <summary>
    ''' The host's command bars and built-in commands. A built-in command that the host knows is
    ''' handed to the action that the host sets; texts come from the host's own table.
    ''' </summary>
    Public Class CommandBars
        Implements IEnumerable

        ''' <summary>Label, screentip and supertip of each built-in command.</summary>
        Private Shared ReadOnly texts As New Dictionary(Of String, String()) From {
            {"FilePrint", {"Print", "Print (Ctrl+P)", "Select a printer, number of copies, and other printing options before printing."}},
            {"FilePrintQuick", {"Quick Print", "Quick Print", "Send the document directly to the default printer without making changes."}},
            {"FilePrintPreview", {"Print Preview", "Print Preview", "Preview and make changes to pages before printing."}},
            {"GroupPrintPreviewPrint", {"Print", "Print", "Print the document."}},
            {"PrintOptionsMenuWord", {"Print Options", "Print Options", "Change the options for printing."}}}

        Private ReadOnly bars As New List(Of CommandBar)
        Private ReadOnly runBuiltIn As Action(Of String)

        Public Sub New(ByVal builtInCommand As Action(Of String))
            runBuiltIn = builtInCommand
        End Sub

        Public Function Add(Optional ByVal Name As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBar
            Dim bar As New CommandBar() With {.Name = CStr(Name)}
            bars.Add(bar)
            Return bar
        End Function

        Private Function Text(ByVal idMso As String, ByVal index As Integer) As String
            If texts.ContainsKey(idMso) Then Return texts(idMso)(index)
            Return idMso
        End Function

        Public Function GetLabelMso(ByVal idMso As String) As String
            Return Text(idMso, 0)
        End Function

        Public Function GetScreentipMso(ByVal idMso As String) As String
            Return Text(idMso, 1)
        End Function

        Public Function GetSupertipMso(ByVal idMso As String) As String
            Return Text(idMso, 2)
        End Function

        Public Sub ExecuteMso(ByVal idMso As String)
            runBuiltIn(idMso)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return bars.ToList().GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Public Property Name As String
        Public Property Visible As Boolean
        Public ReadOnly Property Controls As New CommandBarControls()
    End Class

    Public Class CommandBarControls
        Implements IEnumerable

        Private ReadOnly buttons As New List(Of CommandBarButton)

        Public Function Add(Optional ByVal Type As MsoControlType = MsoControlType.msoControlButton, Optional ByVal Temporary As Object = Nothing) As CommandBarButton
            Dim button As New CommandBarButton()
            buttons.Add(button)
            Return button
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return buttons.ToList().GetEnumerator()
        End Function
    End Class

    Public Delegate Sub _CommandBarButtonEvents_ClickEventHandler(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

    Public Class CommandBarButton
        Public Property Caption As String = ""
        Public Property TooltipText As String = ""
        Public Property Tag As String = ""
        Public Property Enabled As Boolean = True
        Public Property Parameter As String = ""
        Public Property Picture As stdole.IPictureDisp
        Public Property Mask As stdole.IPictureDisp
        Public Event Click As _CommandBarButtonEvents_ClickEventHandler

        ''' <summary>What the host does when the button is clicked: raises Click.</summary>
        Public Sub Execute()
            Dim cancelDefault As Boolean = False
            RaiseEvent Click(Me, cancelDefault)
        End Sub
    End Class

    Public Class COMAddIn
        Public Property [Object] As Object
    End Class

    Public Interface IRibbonUI
        Sub Invalidate()
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
    End Interface

    ''' <summary>The control that the host hands to the ribbon callbacks.</summary>
    Public Class RibbonControl
        Implements IRibbonControl

        Public ReadOnly Property Id As String Implements IRibbonControl.Id

        Public Sub New(ByVal controlId As String)
            Id = controlId
        End Sub
    End Class
End Namespace
