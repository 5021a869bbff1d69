' Stand-in for Word's interop types (Interop.Word): documents that hold the XML text of the file
' they were opened from, a printer that writes each printed document into a folder, and Word's
' built-in print commands. Word is the host and is not rebuilt.
Namespace Interop.Word
    Public Enum WdDocumentKind
        wdDocumentNotSpecified = 0
        wdDocumentEmail = 2
    End Enum

    Public Enum WdEnableCancelKey
        wdCancelInterrupt = 1
    End Enum

    Public Enum WdWordDialog
        wdDialogFilePrintSetup = 97
    End Enum

    Public Class Application
        Public Property Version As String
        Public Property Language As Integer
        Public Property Visible As Boolean
        Public Property EnableCancelKey As WdEnableCancelKey = WdEnableCancelKey.wdCancelInterrupt
        ''' <summary>Where PrintOut writes the printed documents.</summary>
        Public Property PrintFolder As String = Path.Combine(Environment.CurrentDirectory, "printed")
        Public ReadOnly Property Documents As Documents
        Public ReadOnly Property RecentFiles As New RecentFiles()
        Public ReadOnly Property CommandBars As CommandBars
        Public ReadOnly Property Dialogs As New Dialogs()
        Public Property ActiveDocument As Document

        Public Sub New(ByVal wordVersion As String, ByVal languageID As Integer)
            Version = wordVersion
            Language = languageID
            Documents = New Documents(Me)
            CommandBars = New CommandBars(AddressOf RunBuiltIn)
        End Sub

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return New Window() With {.Document = ActiveDocument}
            End Get
        End Property

        ''' <summary>Set once something has brought Word to the front.</summary>
        Public ReadOnly Property Activated As New Threading.ManualResetEvent(False)

        ''' <summary>Brings Word to the front; the stand-in's window stays as it is.</summary>
        Public Sub Activate()
            Activated.Set()
        End Sub

        ''' <summary>Word's own commands: the two print commands print the active document.</summary>
        Private Sub RunBuiltIn(ByVal idMso As String)
            If (idMso = "FilePrint" OrElse idMso = "FilePrintQuick") AndAlso Not ActiveDocument Is Nothing Then
                ActiveDocument.PrintOut()
            Else
                Console.WriteLine("Word ran " & idMso)
            End If
        End Sub
    End Class

    Public Class Window
        Public Property Document As Document
    End Class

    Public Interface _Document
        Sub Close(Optional ByVal SaveChanges As Object = Nothing)
    End Interface

    ''' <summary>A document: the XML text of the file it was opened from.</summary>
    Public Class Document
        Implements _Document

        Private ReadOnly app As Application
        Public Property FullName As String
        Public Property Kind As WdDocumentKind = WdDocumentKind.wdDocumentNotSpecified
        ''' <summary>The text, which an edit changes; whoever edits it sets Saved to False.</summary>
        Public Property WordOpenXML As String
        Public Property Saved As Boolean = True

        Public Sub New(ByVal application As Application, ByVal fileName As String)
            app = application
            FullName = fileName
            WordOpenXML = File.ReadAllText(fileName)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return FullName.Split("\"c, "/"c).Last()
            End Get
        End Property

        ''' <summary>Writes the text to FileName, whatever FileFormat says; the document takes that name.</summary>
        Public Sub SaveAs(Optional ByVal FileName As Object = Nothing, Optional ByVal FileFormat As Object = Nothing)
            File.WriteAllText(CStr(FileName), WordOpenXML)
            FullName = CStr(FileName)
            app.RecentFiles.Add(Me)
        End Sub

        ''' <summary>Writes the text back to the document's file.</summary>
        Public Sub Save()
            File.WriteAllText(FullName, WordOpenXML)
            Saved = True
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing) Implements _Document.Close
            app.Documents.Remove(Me)
        End Sub

        Public Sub Activate()
            app.ActiveDocument = Me
        End Sub

        ''' <summary>
        ''' The printer: writes the text into the print folder and tells the file and the fonts of
        ''' the document's runs.
        ''' </summary>
        Public Sub PrintOut()
            Directory.CreateDirectory(app.PrintFolder)
            Dim printed As String = Path.Combine(app.PrintFolder, String.Format("{0:yyyyMMdd-HHmmss-fff}-{1}", DateTime.Now, Name))
            File.WriteAllText(printed, WordOpenXML)
            Dim doc As New XmlDocument()
            doc.LoadXml(WordOpenXML)
            Dim fonts As IEnumerable(Of String) = doc.SelectNodes("//*[local-name()='r']//*[local-name()='rFonts']/@*[local-name()='ascii'] | //*[local-name()='r']//*[local-name()='font']/@*[local-name()='val']").Cast(Of XmlNode)().Select(Function(a) a.Value).Distinct()
            Console.WriteLine("Printed " & printed & " with fonts: " & String.Join(", ", fonts))
        End Sub
    End Class

    Public Class Documents
        Implements IEnumerable

        Private ReadOnly app As Application
        Private ReadOnly opened As New List(Of Document)

        Public Sub New(ByVal application As Application)
            app = application
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return opened.Count
            End Get
        End Property

        ''' <summary>Opens the file; a visible document becomes the active one.</summary>
        Public Function Open(ByVal FileName As Object, Optional ByVal Visible As Object = True) As Document
            Dim doc As New Document(app, CStr(FileName))
            opened.Add(doc)
            app.RecentFiles.Add(doc)
            If CBool(Visible) Then app.ActiveDocument = doc
            Return doc
        End Function

        Friend Sub Remove(ByVal doc As Document)
            opened.Remove(doc)
            If app.ActiveDocument Is doc Then app.ActiveDocument = opened.LastOrDefault()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return opened.ToList().GetEnumerator()
        End Function
    End Class

    Public Class RecentFiles
        Private ReadOnly files As New List(Of RecentFile)

        Public ReadOnly Property Count As Integer
            Get
                Return files.Count
            End Get
        End Property

        ''' <summary>The n-th recent file, counted from 1.</summary>
        Default Public ReadOnly Property Item(ByVal n As Integer) As RecentFile
            Get
                Return files(n - 1)
            End Get
        End Property

        ''' <summary>Puts the document first; the list names each document once.</summary>
        Friend Sub Add(ByVal doc As Document)
            files.RemoveAll(Function(f) f.Name.Equals(doc.Name, StringComparison.OrdinalIgnoreCase))
            files.Insert(0, New RecentFile() With {.Name = doc.Name, .Owner = Me})
        End Sub

        Friend Sub Remove(ByVal file As RecentFile)
            files.Remove(file)
        End Sub
    End Class

    Public Class RecentFile
        Public Property Name As String
        Friend Owner As RecentFiles

        Public Sub Delete()
            Owner.Remove(Me)
        End Sub
    End Class

    Public Class Dialogs
        Default Public ReadOnly Property Item(ByVal dialogType As WdWordDialog) As Dialog
            Get
                Return New Dialog()
            End Get
        End Property
    End Class

    ''' <summary>Word's print dialog: OK or Cancel.</summary>
    Public Class Dialog
        ''' <summary>-1 for OK, 0 for Cancel, as Word answers.</summary>
        Public Function Show() As Integer
            Using form As New Windows.Forms.Form() With {.Text = "Print", .Width = 320, .Height = 140, .StartPosition = Windows.Forms.FormStartPosition.CenterScreen}
                Dim ok As New Windows.Forms.Button() With {.Text = "OK", .DialogResult = Windows.Forms.DialogResult.OK, .Left = 120, .Top = 60}
                Dim cancel As New Windows.Forms.Button() With {.Text = "Cancel", .DialogResult = Windows.Forms.DialogResult.Cancel, .Left = 210, .Top = 60}
                form.Controls.Add(New Windows.Forms.Label() With {.Text = "Printer: stand-in printer", .Left = 12, .Top = 20, .Width = 280})
                form.Controls.AddRange({ok, cancel})
                form.AcceptButton = ok
                form.CancelButton = cancel
                Return If(form.ShowDialog() = Windows.Forms.DialogResult.OK, -1, 0)
            End Using
        End Function
    End Class
End Namespace
