' Creates one InteropToolbox when the module loads and shares it with every caller through a
' read-only property.
Imports Microsoft.InteropFormTools
Namespace My
<HideModuleName()>
Module MyInteropToolbox
#Region "Toolbox Forms Support"

    Private _toolbox As New InteropToolbox

    Public ReadOnly Property InteropToolbox As InteropToolbox
        Get
            Return _toolbox
        End Get
    End Property

#End Region

End Module
End Namespace
