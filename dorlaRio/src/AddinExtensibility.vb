''' <summary>The object that the add-in hands to COMAddIn.Object for other COM clients.</summary>
<ComVisible(True)>
Public Interface IAddinExtensibility
End Interface

<ComVisible(True), ClassInterface(ClassInterfaceType.None)>
Public Class AddinExtensibility
    Implements IAddinExtensibility
End Class
