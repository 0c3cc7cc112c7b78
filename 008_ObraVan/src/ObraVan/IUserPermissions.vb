' Declares a dual COM interface for user permissions. Three Integer properties hold the permission
' values, and HasPermission02 and HasPermission03 are indexed Boolean properties keyed by the
' nested enums. The indexed properties carry no DispId attribute, unlike the three Integer ones.
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("38190D2D-54A5-4558-8CFC-AC0E6818BE29"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface IUserPermissions

        <DispId(1)> Property Permissions01 As Integer
        <DispId(2)> Property Permissions02 As Integer
        <DispId(3)> Property Permissions03 As Integer

        Property HasPermission02(ByVal pPermissionName As PERMISSION02_NAME) As Boolean
        Property HasPermission03(ByVal pPermissionName As PERMISSION03_NAME) As Boolean

        ''' <summary>
        ''' Members take implicit values from 0 upward, so Login is 0 and LimitToUserCalendar is 27;
        ''' inserting a name shifts every later value.
        ''' </summary>
        Enum PERMISSION01_NAME As Integer
            Login
            Backup
            Setup
            CustomerAdd
            CustomerEdit
            CustomerDelete
            JobAdd
            JobEdit
            JobDelete
            PrintWO
            RecordWO
            OwnersMgtDashboard
            MktgAdd
            MktgEdit
            MktgDelete
            UserAdd
            UserEdit
            UserDelete
            AssetAdd
            AssetEdit
            AssetDelete
            SchedulerView
            SchedulerEdit
            ProjectData
            ProjectDesign
            Contacts
            Reporting
            LimitToUserCalendar
        End Enum

        ''' <summary>
        ''' Numbered the same way, from CorrespondenceAdd at 0 to TxnMod at 9.
        ''' </summary>
        Enum PERMISSION02_NAME As Integer
            CorrespondenceAdd
            CorrespondenceEdit
            CorrespondenceDelete
            AllowBalance
            CustomerInfoSync
            AllowCommission
            AllowOffline
            Statements
            SAAutoBill
            TxnMod
        End Enum

        ''' <summary>
        ''' Its only member, Dummy, has the value 0.
        ''' </summary>
        Enum PERMISSION03_NAME As Integer
            Dummy
        End Enum

    End Interface

End Namespace
