''' <summary>
''' Stand-in for the licensing library behind Midanor.lic, which can't be had here. It holds only
''' the members that LibCommon and the add-in call, and it always refuses: no licence is valid or
''' ready, no module is activated, and every preparation, check or upload reports failure.
''' </summary>
Public Class cLicManager
    ''' <summary>The result every check reports: not valid.</summary>
    Private Const REFUSED As Integer = -1
    Private licFile As String
    Private languageCode As Integer

    Public Sub New(ByVal licenseFile As String, ByVal languagePackCode As Integer)
        licFile = licenseFile
        languageCode = languagePackCode
    End Sub

    Public ReadOnly Property softwareModuleID As String
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property licReadyForUse As Boolean
        Get
            Return False
        End Get
    End Property

    Public Function PrepareAdvanced() As Int32
        Return REFUSED
    End Function

    Public Function PrepareAndCheck() As Int32
        Return REFUSED
    End Function

    Public Function validAppToUse() As Boolean
        Return False
    End Function

    Public Function validateModule(ByVal moduleID As String, ByVal showMessages As Boolean) As Integer
        Return REFUSED
    End Function

    Public Function existModule(ByVal moduleID As String) As Boolean
        Return False
    End Function

    Public Function isModuleActvated(ByVal moduleID As String) As Boolean
        Return False
    End Function

    Public Function isTampered() As Boolean
        Return True
    End Function

    Public Function getModuleNames(ByVal onlyActivated As Boolean, ByVal withNames As Boolean) As String
        Return String.Empty
    End Function

    Public Function getActivatedFontModules(ByVal withNames As Boolean) As String()
        Return New String() {}
    End Function

    Public Function getModuleName(ByVal moduleID As String) As String
        Return moduleID
    End Function

    Public Function getModuleTrialDaysLeft(ByVal moduleID As String) As Integer
        Return 0
    End Function

    Public Function NoOfDays(ByVal moduleID As String) As Integer
        Return 0
    End Function

    Public Function getConfigData(ByVal name As String) As String
        Return String.Empty
    End Function

    Public Function getCustomer() As String
        Return String.Empty
    End Function

    Public Function getSerial(ByVal moduleID As String) As String
        Return String.Empty
    End Function

    Public Function getInstallCode(ByVal codeType As Integer) As String
        Return String.Empty
    End Function

    Public Function getLicFileID() As Integer
        Return 0
    End Function

    Public Function getProcessValue() As Integer
        Return 1
    End Function

    Public Sub SetRegisterLicTransfer(ByVal enabled As Boolean, ByVal user As String, ByVal password As String)
    End Sub

    Public Sub RemoveAllItems(ByVal moduleID As String)
    End Sub

    Public Sub SetValue(ByVal moduleID As String, ByVal name As String, ByVal value As String)
    End Sub

    Public Sub displayWAPages(ByVal show As Boolean)
    End Sub

    Public Function UploadLicense(ByVal product As String, ByVal moduleID As String, ByVal serial As String, ByVal user As String, ByVal password As String, ByVal silent As Boolean) As Integer
        Return REFUSED
    End Function

    ''' <summary>Answers 3010, one of the failures CheckLicenseHome2 knows.</summary>
    Public Function CheckModule(ByVal product As String, ByVal moduleID As String, ByVal serial As String, ByVal showMessages As Boolean, ByVal online As Boolean, ByVal user As String, ByVal password As String, ByVal silent As Boolean) As Integer
        Return 3010
    End Function

    Public Sub closeLicFile()
    End Sub
End Class
