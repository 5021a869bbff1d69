Partial Public Class Connect

    ''' <summary>
    ''' Starts the trial clock, reads whether Word's own print commands are taken over, builds the
    ''' Word 2003 toolbar, then starts the font and licence work: in the background while Word is
    ''' visible, at once otherwise.
    ''' </summary>
    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        Try
            startTime = DateTime.Now
            Boolean.TryParse(readRegistryValue("Midanor\UserSettings", "overwriteDefault"), bOverwriteDefault)
            If Val(wordApp.Version) < 12 Then
                Initialize2003Ui()
            End If
            If wordApp.Visible Then
                backgroundworker = New System.ComponentModel.BackgroundWorker
                backgroundworker.RunWorkerAsync()
            Else
                backgroundworker_DoWorkEx(validAppRun())
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, "Midanor")
        End Try
    End Sub

    ''' <summary>
    ''' Converts the active document into a copy in myUserTempFolder and prints that copy; with
    ''' withDialog Word's print dialog comes first and Cancel prints nothing.
    ''' </summary>
    Private Sub PrintEco(ByVal withDialog As Boolean)
        Dim converted As String = Nothing
        Try
            temporaryFile = Guid.NewGuid().ToString("N") & ".xml"
            If withDialog AndAlso wordApp.Dialogs(Interop.Word.WdWordDialog.wdDialogFilePrintSetup).Show() <> -1 Then Return
            If wordApp.Visible Then lockUnlockWindow(False)

            If Val(wordApp.Version) < 12 Then
                If saveAsXML() Then
                    converted = processXML(File.ReadAllText(myUserAppPath & "\" & temporaryFile), myUserTempFolder & "\" & temporaryFile)
                    File.Delete(myUserAppPath & "\" & temporaryFile)
                End If
            Else
                converted = processXML2007(wordApp.ActiveDocument.WordOpenXML, myUserTempFolder & "\" & temporaryFile)
            End If

            If Not converted Is Nothing Then printTheXMLdoc(myUserTempFolder & "\" & temporaryFile)
        Catch ex As Exception
            MessageBox.Show(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, "Midanor")
        Finally
            finalProcessing()
        End Try
    End Sub
End Class
