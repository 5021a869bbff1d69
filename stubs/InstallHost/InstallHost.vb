''' <summary>
''' Stand-in for installutil, whose Mono build can't create installers: InstallHost privoLin.dll
''' [/u] creates Installer1 from the assembly, hands it the assembly's path and installs, or
''' uninstalls with /u.
''' </summary>
Module InstallHost
    Sub Main(ByVal args As String())
        Dim installerAssembly As [Assembly] = [Assembly].LoadFrom(args(0))
        Dim installer As Installer = CType(Activator.CreateInstance(installerAssembly.GetType("privoLin.Installer1")), Installer)
        installer.Context = New InstallContext()
        installer.Context.Parameters("assemblypath") = installerAssembly.Location
        If args.Length > 1 AndAlso args(1).Equals("/u", StringComparison.OrdinalIgnoreCase) Then
            installer.Uninstall(New Hashtable())
            Console.WriteLine("Uninstalled.")
        Else
            installer.Install(New Hashtable())
            Console.WriteLine("Installed.")
        End If
    End Sub
End Module
