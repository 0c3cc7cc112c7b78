' Holds a user's permissions as three Integer bit sets, where each enum member's value is the bit
' position of one flag. The Permissions properties read and write a whole set as a number for
' loading and saving, and the indexed HasPermission properties test or change a single bit, masked
' as 2 ^ position.
Namespace ObraVan

<System.Runtime.InteropServices.Guid("F0B39520-AD9C-43e8-98A0-50A1BEB5B562")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("ObraVan.SSUserPermissions")> _
Public Class UserPermissions
    Implements IUserPermissions

    Private m_Permissions01 As Integer = 0
    Private m_Permissions02 As Integer = 0
    Private m_Permissions03 As Integer = 0

    Public Property HasPermission01(pPermissionName As IUserPermissions.PERMISSION01_NAME) As Boolean
        Get
            ' For example, with position 3 the mask is 8; a set of 10 (binary 1010) gives 10 And 8
            ' = 8, so the flag reads True.
            Return ((m_Permissions01 And (2 ^ pPermissionName)) <> 0)
        End Get
        Set
            set_Value(m_Permissions01, pPermissionName, value)
        End Set
    End Property

    Public Property HasPermission02(pPermissionName As IUserPermissions.PERMISSION02_NAME) As Boolean Implements IUserPermissions.HasPermission02
        Get
            Return ((m_Permissions02 And (2 ^ pPermissionName)) <> 0)
        End Get
        Set
            set_Value(m_Permissions02, pPermissionName, value)
        End Set
    End Property

    Public Property HasPermission03(pPermissionName As IUserPermissions.PERMISSION03_NAME) As Boolean Implements IUserPermissions.HasPermission03
        Get
            Return ((m_Permissions03 And (2 ^ pPermissionName)) <> 0)
        End Get
        Set
            set_Value(m_Permissions03, pPermissionName, value)
        End Set
    End Property

    ''' <summary>
    ''' Raw access replaces every flag in the set at once; the HasPermission01 setter changes this
    ''' same field one bit at a time.
    ''' </summary>
    Public Property Permissions01 As Integer Implements IUserPermissions.Permissions01
        Get
            Return m_Permissions01
        End Get
        Set(value As Integer)
            m_Permissions01 = value
        End Set
    End Property

    Public Property Permissions02 As Integer Implements IUserPermissions.Permissions02
        Get
            Return m_Permissions02
        End Get
        Set(value As Integer)
            m_Permissions02 = value
        End Set
    End Property

    Public Property Permissions03 As Integer Implements IUserPermissions.Permissions03
        Get
            Return m_Permissions03
        End Get
        Set(value As Integer)
            m_Permissions03 = value
        End Set
    End Property

    ''' <summary>
    ''' ByRef lets one routine update whichever of the three fields is passed in. For example, with
    ''' a set of 5 (binary 101), setting position 1 gives 5 Or 2 = 7, and clearing position 2 gives
    ''' 5 - 4 = 1.
    ''' </summary>
    Private Sub set_Value(ByRef pPermissionSet As Integer, pPermissionName As Integer, pValue As Boolean)
        If pValue = True Then
            'no need to check for dupes since the next operation only marks the bit on
            pPermissionSet = CInt(pPermissionSet Or (2 ^ pPermissionName))
        Else
            ' we have to test for a bit before we turn it off since the next operation won't be happy to turn it off if it's already off
            If ((pPermissionSet And (2 ^ pPermissionName)) <> 0) Then
                pPermissionSet = CInt(pPermissionSet - (2 ^ pPermissionName))
            End If
        End If
    End Sub
End Class


End Namespace
