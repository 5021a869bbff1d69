''' <summary>The add-in instance that Word loaded, registered by Connect.New.</summary>
Public Module Globals
    Public ThisAddin As Connect = Nothing
End Module
