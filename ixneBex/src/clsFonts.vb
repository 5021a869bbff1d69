''' <summary>
''' The eco fonts of the user. For Each hands out all of them until whichFonts sets maxFonts, the
''' number the trial leaves in use, and from then on only the first maxFonts; Count is always the
''' full number.
''' </summary>
Public Class clsFonts
    Implements IEnumerable(Of clsFont)

    Private Declare Function AddFontResourceEx Lib "gdi32" Alias "AddFontResourceExA" (ByVal lpcstr As String, ByVal dword As Integer, ByVal dv As IntPtr) As Integer

    Private fonts As New List(Of clsFont)
    Public maxFonts As Integer = Integer.MaxValue

    Public ReadOnly Property Count As Integer
        Get
            Return fonts.Count
        End Get
    End Property

    Public Sub Add(ByVal newFont As clsFont)
        newFont.Parent = Me
        fonts.Add(newFont)
    End Sub

    Public Sub clearCollection()
        fonts.Clear()
    End Sub

    ''' <summary>A new collection holding the same fonts, all of them, whatever maxFonts says.</summary>
    Public Function clone() As clsFonts
        Dim copy As New clsFonts()
        copy.fonts.AddRange(fonts)
        copy.maxFonts = maxFonts
        Return copy
    End Function

    Public Function getFontObject(ByVal moduleID As String) As clsFont
        Return fonts.Find(Function(f) f.moduleID.Equals(moduleID, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Adds the files of the fonts in use to the session's font table, not enumerated; False when
    ''' any file was refused.
    ''' </summary>
    Public Function installMidaNors() As Boolean
        installMidaNors = True
        For Each mFont As clsFont In Me
            For Each fName As String In mFont.MidaNorNames
                If AddFontResourceEx(myUserAppDataPath & "\" & fName, FR_NOT_ENUM, IntPtr.Zero) = 0 Then installMidaNors = False
            Next
        Next
    End Function

    ''' <summary>
    ''' Removes the files of every font from the session's font table, with the flags they were
    ''' added with; False when any removal failed.
    ''' </summary>
    Public Function uninstallMidaNors() As Boolean
        uninstallMidaNors = True
        For Each mFont As clsFont In fonts
            For Each fName As String In mFont.MidaNorNames
                If RemoveFontResourceEx(myUserAppDataPath & "\" & fName, FR_NOT_ENUM, IntPtr.Zero) = 0 Then uninstallMidaNors = False
            Next
        Next
    End Function

    Public Function GetEnumerator() As IEnumerator(Of clsFont) Implements IEnumerable(Of clsFont).GetEnumerator
        Return fonts.Take(maxFonts).GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
