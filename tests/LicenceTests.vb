''' <summary>The licence checks through the licence stand-in, which always refuses.</summary>
Public Class LicenceTests
    ''' <summary>Midanor.dat holding the library's own checksum, so the checks reach the licence.</summary>
    Private Sub WriteChecksum()
        ' GetCRC32 gives an empty string for a missing file. This assertion stops an empty
        ' checksum from being written.
        Assert.NotEqual("", GetCRC32(myAppPath & "IxneBex.dll"))
        File.WriteAllText(myCommonAppPath & "\Midanor.dat", GetCRC32(myAppPath & "IxneBex.dll"))
    End Sub

    <Fact>
    Public Sub EveryLicenceCheckRefuses()
        TestEnvironment.Reset()
        WriteChecksum()
        ' The licence manager is built on the licence file path in the common folder and the
        ' current GUI language code.
        Dim oLic As New cLicManager(myCommonAppPath & "\Midanor.lic", guiTranslator.currentLPcode)
        Assert.Equal("PrepareAdvanced returned -1", Assert.Throws(Of Exception)(Function() CheckLicense()).Message)
        Assert.False(CheckLicenseHome(oLic, "WORD01"))
        Assert.Contains("Validate returned -1", Assert.Throws(Of Exception)(Function() CheckLicenseEnterprise(oLic, "WORD01")).Message)
        ' CheckOutlook still returns True while every licence check fails.
        Assert.True(CheckOutlook())
        Assert.False(validAppRun())
        Assert.Equal(-1, PrepareAdvanced())
        Assert.Equal(0, getMissingModuleFiles().Count)
        ' processValue stays at the 1 that Reset set.
        Assert.Equal(1, processValue)
    End Sub

    <Fact>
    Public Sub OfflineRegistrationSkipsAnInvalidLicence()
        TestEnvironment.Reset()
        Dim oLic As New cLicManager(myCommonAppPath & "\Midanor.lic", 20000)
        ' With an invalid licence, the offline registration returns True and writes no
        ' checkRegistered value.
        Assert.True(CheckLicenseHome2(oLic))
        Assert.Equal("", readRegistryValue("Midanor", "checkRegistered"))
    End Sub

    <Fact>
    Public Sub ChecksumMismatchIsCaughtBeforeTheLicence()
        TestEnvironment.Reset()
        ' A checksum that cannot match makes CheckLicense fail with the CRC message before any
        ' licence step runs.
        File.WriteAllText(myCommonAppPath & "\Midanor.dat", "0")
        Assert.Equal("CRC32 check fault", Assert.Throws(Of Exception)(Function() CheckLicense()).Message)
        Assert.True(CheckOutlook())
    End Sub

    <Fact>
    Public Sub Crc32OfBytesAndFiles()
        TestEnvironment.Reset()
        ' CBF43926 is the standard CRC-32 check value for the ASCII string 123456789. The same
        ' result is expected from a file with that content.
        Assert.Equal("CBF43926", GetCRC32(Text.Encoding.ASCII.GetBytes("123456789")))
        File.WriteAllText(myUserTempFolder & "\check.txt", "123456789")
        Assert.Equal("CBF43926", GetCRC32(myUserTempFolder & "\check.txt"))
        ' An empty input gives "0", with no leading zeros. A missing file gives an empty string.
        Assert.Equal("0", GetCRC32(New Byte() {}))
        Assert.Equal("", GetCRC32(myUserTempFolder & "\missing.txt"))
    End Sub
End Class
