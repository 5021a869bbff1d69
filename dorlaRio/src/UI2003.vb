Namespace UI2003
    ''' <summary>The Word 2003 command bar named Midanor and its buttons.</summary>
    Public Class midanorToolBar
        Private ReadOnly bar As CommandBar = Nothing

        ''' <summary>Finds the command bar named Midanor, or adds it.</summary>
        Public Sub New(ByVal app As Interop.Word.Application)
            For Each existing As CommandBar In app.CommandBars
                If existing.Name = MSGTITLE Then bar = existing
            Next
            If bar Is Nothing Then bar = app.CommandBars.Add(MSGTITLE, Temporary:=True)
            bar.Visible = True
        End Sub

        ''' <summary>Adds a button; its caption and tooltip come from the dictionary, caption where it has none.</summary>
        Public Function createButton(ByVal tag As String, ByVal caption As String, ByVal picture As Image, ByVal mask As Image, ByVal enabled As Boolean) As CommandBarButton
            Dim button As CommandBarButton = bar.Controls.Add(MsoControlType.msoControlButton, Temporary:=True)
            button.Tag = tag
            button.Caption = caption
            button.TooltipText = caption
            button.Picture = PictureConverter.ImageToPictureDisp(picture)
            button.Mask = PictureConverter.ImageToPictureDisp(mask)
            button.Enabled = enabled
            translateButton(button)
            Return button
        End Function

        ''' <summary>Reads the button's caption and tooltip (RibbonAndMenu, label|tip) again.</summary>
        Public Sub translateButton(ByVal button As CommandBarButton)
            Dim text As String = guiTranslator.dictionary.GetKeyValue("RibbonAndMenu", button.Tag)
            If text.Length = 0 Then Return
            Dim parts As String() = text.Split("|"c)
            button.Caption = parts(0)
            button.TooltipText = parts(parts.Length - 1)
        End Sub
    End Class
End Namespace
