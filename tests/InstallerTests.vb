''' <summary>Installer1 installs and uninstalls into the common folder (/usr/share under Mono).</summary>
Public Class InstallerTests
    <Fact>
    Public Sub InstallUnpacksDataAndCertificatesAndUninstallRemovesThem()
        TestEnvironment.Reset()
        ' This is the data folder that Install fills and Uninstall removes.
        Dim commonFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Midanor"
        Dim installer As New privoLin.Installer1()
        installer.Context = New Configuration.Install.InstallContext()
        ' The installer finds its assembly through assemblypath, here the library in the test
        ' folder.
        installer.Context.Parameters("assemblypath") = Path.Combine(TestDir, "privoLin.dll")

        ' Answering returns how many windows it closed. Install is expected to open exactly one,
        ' answered with OK.
        Assert.Equal(1, Answering(Windows.Forms.DialogResult.OK, Sub() installer.Install(New Hashtable())))
        Assert.True(File.Exists(commonFolder & "\midanorSettings.xml"))
        Assert.True(File.Exists(commonFolder & "\languages.xml"))
        Dim store As New X509Store(StoreName.TrustedPublisher, StoreLocation.LocalMachine)
        store.Open(OpenFlags.ReadOnly)
        ' Install must leave two certificates in the machine's TrustedPublisher store, found by
        ' subject name.
        For Each year As String In {"2011", "2012"}
            Assert.NotEmpty(store.Certificates.Find(X509FindType.FindBySubjectName, "Midanor " & year & " placeholder", False))
        Next
        store.Close()

        ' Uninstall opens no window. It removes the data folder and the registry key.
        Assert.Equal(0, Answering(Windows.Forms.DialogResult.OK, Sub() installer.Uninstall(New Hashtable())))
        Assert.False(Directory.Exists(commonFolder))
        Assert.False(existRegistryKey("Midanor"))
    End Sub
End Class
