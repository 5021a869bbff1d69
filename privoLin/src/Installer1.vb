Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports Ionic.Zip

<RunInstaller(True)> _
Partial Public Class Installer1
    Inherits System.Configuration.Install.Installer

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the designer component container only when called with disposing True; the
        ' Finally ensures the base Installer is disposed even if that call throws.
        Try
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs the base Installer setup and then the designer initializer, whose body here is empty.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Install runs two independent Try blocks. The first adds two embedded certificates to the
    ''' machine-wide TrustedPublisher store, and the second rebuilds the shared data folder from a
    ''' zip next to the installed assembly. Errors in either block are shown in a message box and
    ''' swallowed, so the base Install still runs and setup is not rolled back.
    ''' </summary>
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        Try
            Dim cert As Stream = Nothing
            Dim certData As Byte() = Nothing
            Dim certData2 As Byte() = Nothing
            Dim store As X509Certificates.X509Store = Nothing

            'Copy midanor2011 cert from resource
            cert = [Assembly].GetExecutingAssembly().GetManifestResourceStream("privoLin.Midanor2011.cer")
            ' The buffer is sized from the resource stream length; an unknown resource name
            ' returns Nothing, so Length throws and neither certificate is added.
            certData = New Byte(CInt(cert.Length) - 1) {}
            cert.Read(certData, 0, Convert.ToInt32(cert.Length))
            cert.Close()
            'Copy midanor2012 cert from resource
            cert = [Assembly].GetExecutingAssembly().GetManifestResourceStream("privoLin.Midanor2012.cer")
            certData2 = New Byte(CInt(cert.Length) - 1) {}
            cert.Read(certData2, 0, Convert.ToInt32(cert.Length))
            cert.Close()
            ' Opening the LocalMachine store for writing requires administrative rights; both
            ' certificates are added only after both resources were read.
            store = New X509Certificates.X509Store(X509Certificates.StoreName.TrustedPublisher, X509Certificates.StoreLocation.LocalMachine)
            store.Open(X509Certificates.OpenFlags.ReadWrite)
            store.Add(New X509Certificates.X509Certificate2(certData))
            store.Add(New X509Certificates.X509Certificate2(certData2))
            store.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try
            ' The "assemblypath" context parameter holds the installed assembly's path, and its
            ' folder is where the data zip is expected.
            Dim fi As New IO.FileInfo(Me.Context.Parameters("assemblypath"))
            Dim midanorDir As IO.DirectoryInfo = fi.Directory
            Dim ecosoft As New IO.DirectoryInfo(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Midanor")
            ' Any existing data folder is deleted recursively first, so extraction starts from an
            ' empty folder and no stale files remain.
            If ecosoft.Exists = True Then ecosoft.Delete(True)
            'copy data to common
            checkDirDataExist(ecosoft.FullName)
            DeCompressFile(midanorDir.FullName + "\MidanorData.zip", ecosoft.FullName, True)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        MyBase.Install(stateSaver)
    End Sub

    ''' <summary>
    ''' A missing registry key makes DeleteSubKeyTree throw, which is silently ignored; because this
    ''' is CurrentUser, only the uninstalling user's settings are removed. Errors deleting the
    ''' folder are shown but do not stop the base Uninstall.
    ''' </summary>
    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        Try
            Registry.CurrentUser.DeleteSubKeyTree("Software\Midanor")
        Catch
        End Try
        Try
            Dim ecosoft As New IO.DirectoryInfo(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Midanor")
            If ecosoft.Exists = True Then ecosoft.Delete(True)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        MyBase.Uninstall(savedState)

    End Sub

    ''' <summary>
    ''' Creates the folder only if it is absent, optionally hidden, and grants the built-in Users
    ''' group full control, inherited by subfolders and files. A folder that already exists gets no
    ''' permission changes.
    ''' </summary>
    Private Function checkDirDataExist(ByVal checkDirectory As String, Optional ByVal hiddenDirectory As Boolean = False) As Boolean
        Try
            If Not IO.Directory.Exists(checkDirectory) Then
                Dim newDir As New IO.DirectoryInfo(checkDirectory)
                newDir.Create()
                If hiddenDirectory Then
                    ' Assigning Hidden replaces all existing attributes rather than adding the
                    ' flag.
                    newDir.Attributes = IO.FileAttributes.Hidden
                End If
                Dim allUser As New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing)
                Dim secu As Security.AccessControl.DirectorySecurity = newDir.GetAccessControl
                secu.AddAccessRule(New Security.AccessControl.FileSystemAccessRule(allUser, System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow))
                newDir.SetAccessControl(secu)
                secu = Nothing
                allUser = Nothing
                newDir = Nothing
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        End Try
        ' The check runs after the Try, so a failure while setting permissions still returns True
        ' once the folder has been created.
        Return IO.Directory.Exists(checkDirectory)
    End Function

End Class
