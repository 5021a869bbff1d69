''' <summary>Installer1 installs and uninstalls into the common folder (/usr/share under Mono).</summary>
Public Class InstallerTests
    ''' <summary>
    ''' Runs action and closes every message box it shows: under Mono the installer shows one when
    ''' it creates a folder, as no access rules can be set here. Returns how many it closed.
    ''' </summary>
    Private Function AnsweringMessageBoxes(ByVal action As Action) As Integer
        Dim answered As Integer = 0
        Using timer As New Windows.Forms.Timer() With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each box As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList()
                                           box.Close()
                                           answered += 1
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return answered
    End Function

    <Fact>
    Public Sub InstallUnpacksDataAndCertificatesAndUninstallRemovesThem()
        TestEnvironment.Reset()
        Dim commonFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Midanor"
        Dim installer As New privoLin.Installer1()
        installer.Context = New Configuration.Install.InstallContext()
        installer.Context.Parameters("assemblypath") = Path.Combine(TestDir, "privoLin.dll")

        Assert.Equal(1, AnsweringMessageBoxes(Sub() installer.Install(New Hashtable())))
        Assert.True(File.Exists(commonFolder & "\midanorSettings.xml"))
        Assert.True(File.Exists(commonFolder & "\languages.xml"))
        Dim store As New X509Store(StoreName.TrustedPublisher, StoreLocation.LocalMachine)
        store.Open(OpenFlags.ReadOnly)
        For Each year As String In {"2011", "2012"}
            Assert.NotEmpty(store.Certificates.Find(X509FindType.FindBySubjectName, "Midanor " & year & " placeholder", False))
        Next
        store.Close()

        Assert.Equal(0, AnsweringMessageBoxes(Sub() installer.Uninstall(New Hashtable())))
        Assert.False(Directory.Exists(commonFolder))
        Assert.False(existRegistryKey("Midanor"))
    End Sub
End Class
