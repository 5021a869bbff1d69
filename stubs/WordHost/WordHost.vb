''' <summary>
''' Stand-in for Word as the add-in's host: WordHost document.xml [version] [language LCID] opens
''' the document, loads dorlaRio.Connect by its ProgId, connects it and shows a window with the
''' document, the add-in's ribbon (version 12 and up) or command bars (below 12), and Word's own
''' print commands in the Word menu. Closing the window disconnects the add-in.
''' </summary>
Public Class WordHost
    Inherits Form

    Private ReadOnly app As Interop.Word.Application
    Private ReadOnly addin As Object
    Private ReadOnly ribbonPanel As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True}
    Private ReadOnly toolBar As New ToolStrip() With {.Dock = DockStyle.Top}
    Private ReadOnly documentView As New TextBox() With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
    Private ReadOnly tips As New ToolTip()
    Private ReadOnly refresher As New Timer() With {.Interval = 500}
    Private customUI As XmlDocument = Nothing
    Private shownState As String = ""

    Public Shared Sub Main(ByVal args As String())
        Dim version As String = If(args.Length > 1, args(1), "14.0")
        Dim language As Integer = If(args.Length > 2, CInt(args(2)), 1033)
        Dim app As New Interop.Word.Application(version, language) With {.Visible = True}
        app.Documents.Open(Path.GetFullPath(args(0)))
        [Assembly].LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dorlaRio.dll"))
        Dim addin As Object = CreateObject("dorlaRio.Connect")
        Dim custom As Array = New Object() {}
        ' Word connects the add-in before it shows any window.
        CType(addin, IDTExtensibility2).OnConnection(app, ext_ConnectMode.ext_cm_Startup, New COMAddIn(), custom)
        CType(addin, IDTExtensibility2).OnStartupComplete(custom)
        ' Under Mono two threads can't draw text at once, and the add-in's start-up work can show a
        ' message on its own thread: the window comes once that work has brought Word to the front.
        While Not app.Activated.WaitOne(100)
            System.Windows.Forms.Application.DoEvents()
            ' Mono 6.8 at times misses waking its finalizer thread for the work's
            ' GC.WaitForPendingFinalizers; a thread that ends wakes it again.
            Dim wakeFinalizer As New Threading.Thread(Sub() Return)
            wakeFinalizer.Start()
            wakeFinalizer.Join()
        End While
        System.Windows.Forms.Application.Run(New WordHost(app, addin))
    End Sub

    Public Sub New(ByVal wordApp As Interop.Word.Application, ByVal wordAddin As Object)
        app = wordApp
        addin = wordAddin
        Width = 900
        Height = 600
        Dim menu As New MenuStrip()
        Dim wordMenu As New ToolStripMenuItem("Word")
        For Each idMso As String In {"FilePrintQuick", "FilePrint", "PrintPreviewAndPrint"}
            Dim command As String = idMso
            wordMenu.DropDownItems.Add(app.CommandBars.GetLabelMso(command) & " (" & command & ")", Nothing, Sub() RunWordCommand(command))
        Next
        menu.Items.Add(wordMenu)
        Controls.AddRange({documentView, ribbonPanel, toolBar, menu})
        MainMenuStrip = menu
        If Val(app.Version) >= 12 Then
            customUI = New XmlDocument()
            customUI.LoadXml(CStr(CallBack("GetCustomUI", "Microsoft.Word.Document")))
            Dim onLoad As String = customUI.DocumentElement.GetAttribute("onLoad")
            If onLoad.Length > 0 Then CallBack(onLoad, New RibbonUI(Me))
            BuildRibbon()
        End If
        AddHandler refresher.Tick, AddressOf RefreshView
        refresher.Start()
        RefreshView(Nothing, Nothing)
    End Sub

    ''' <summary>Calls the add-in's method by name, as Office calls it through IDispatch.</summary>
    Private Function CallBack(ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return addin.GetType().InvokeMember(name, BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Instance, Nothing, addin, args)
    End Function

    Private Function Nodes(ByVal xPath As String, ByVal context As XmlNode) As IEnumerable(Of XmlElement)
        Return context.SelectNodes(xPath).OfType(Of XmlElement)()
    End Function

    ''' <summary>Asks the callbacks (or the attributes) of an element for one of its values.</summary>
    Private Function Ask(ByVal element As XmlElement, ByVal name As String, ByVal defaultValue As Object) As Object
        Dim callbackName As String = element.GetAttribute("get" & Char.ToUpper(name(0)) & name.Substring(1))
        If callbackName.Length > 0 Then Return CallBack(callbackName, New RibbonControl(element.GetAttribute("id")))
        If element.HasAttribute(name) Then Return element.GetAttribute(name)
        Return defaultValue
    End Function

    ''' <summary>Builds the ribbon from the markup, asking every callback again.</summary>
    Friend Sub BuildRibbon()
        ribbonPanel.Controls.Clear()
        Dim loadImage As String = customUI.DocumentElement.GetAttribute("loadImage")
        For Each group As XmlElement In Nodes("//*[local-name()='group']", customUI)
            If Not CBool(Ask(group, "visible", True)) Then Continue For
            Dim box As New GroupBox() With {.Text = CStr(Ask(group, "label", group.GetAttribute("id"))), .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
            Dim row As New FlowLayoutPanel() With {.Location = New Drawing.Point(6, 18), .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
            box.Controls.Add(row)
            For Each element As XmlElement In Nodes("*[local-name()='button']", group)
                If Not CBool(Ask(element, "visible", True)) Then Continue For
                Dim id As String = element.GetAttribute("id")
                If loadImage.Length > 0 AndAlso element.HasAttribute("image") Then CallBack(loadImage, element.GetAttribute("image"))
                Dim button As New Button() With {.Text = CStr(Ask(element, "label", id)), .AutoSize = True, .Enabled = CBool(Ask(element, "enabled", True)), .Name = id}
                tips.SetToolTip(button, CStr(Ask(element, "screentip", "")) & " " & CStr(Ask(element, "supertip", "")))
                Dim action As String = element.GetAttribute("onAction")
                AddHandler button.Click, Sub() CallBack(action, New RibbonControl(id))
                row.Controls.Add(button)
            Next
            ribbonPanel.Controls.Add(box)
        Next
    End Sub

    ''' <summary>
    ''' Word's own command: a command that the add-in repurposes goes to the add-in first, and the
    ''' built-in runs only when the add-in leaves cancelDefault False.
    ''' </summary>
    Private Sub RunWordCommand(ByVal idMso As String)
        If Not customUI Is Nothing Then
            For Each command As XmlElement In Nodes("//*[local-name()='command']", customUI)
                If command.GetAttribute("idMso") <> idMso Then Continue For
                Dim args As Object() = {New RibbonControl(idMso), False}
                CallBack(command.GetAttribute("onAction"), args)
                If CBool(args(1)) Then Return
            Next
        End If
        app.CommandBars.ExecuteMso(idMso)
    End Sub

    ''' <summary>Shows the active document and the add-in's command bars as they are now.</summary>
    Private Sub RefreshView(ByVal sender As Object, ByVal e As EventArgs)
        Dim doc As Interop.Word.Document = app.ActiveDocument
        Text = "Word " & app.Version & " - " & If(doc Is Nothing, "", doc.Name)
        If Not doc Is Nothing AndAlso documentView.Text <> doc.WordOpenXML Then documentView.Text = doc.WordOpenXML
        Dim buttons As List(Of CommandBarButton) = app.CommandBars.Cast(Of CommandBar)().Where(Function(bar) bar.Visible).SelectMany(Function(bar) bar.Controls.Cast(Of CommandBarButton)()).ToList()
        Dim state As String = String.Join("|", buttons.Select(Function(b) b.Caption & b.Enabled.ToString()))
        If state = shownState Then Return
        shownState = state
        toolBar.Items.Clear()
        For Each barButton As CommandBarButton In buttons
            Dim target As CommandBarButton = barButton
            toolBar.Items.Add(New ToolStripButton(target.Caption, Nothing, Sub() target.Execute()) With {.Enabled = target.Enabled, .ToolTipText = target.TooltipText})
        Next
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        refresher.Stop()
        Dim custom As Array = New Object() {}
        CType(addin, IDTExtensibility2).OnBeginShutdown(custom)
        CType(addin, IDTExtensibility2).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>The ribbon handed to onLoad: Invalidate asks the callbacks again on the window's thread.</summary>
    Private Class RibbonUI
        Implements IRibbonUI

        Private ReadOnly host As WordHost

        Public Sub New(ByVal owner As WordHost)
            host = owner
        End Sub

        Public Sub Invalidate() Implements IRibbonUI.Invalidate
            If host.IsHandleCreated Then host.BeginInvoke(New Action(AddressOf host.BuildRibbon))
        End Sub
    End Class
End Class
