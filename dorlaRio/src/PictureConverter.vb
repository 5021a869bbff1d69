''' <summary>Turns an image into the OLE picture that Office's buttons and ribbon take.</summary>
Friend Class PictureConverter
    Inherits AxHost

    Private Sub New()
        MyBase.New(String.Empty)
    End Sub

    ''' <summary>Nothing where no OLE picture can be made (under Mono): the control goes without.</summary>
    Public Shared Function ImageToPictureDisp(ByVal image As Image) As stdole.IPictureDisp
        Try
            Return CType(GetIPictureDispFromPicture(image), stdole.IPictureDisp)
        Catch ex As NotImplementedException
            Return Nothing
        End Try
    End Function
End Class
