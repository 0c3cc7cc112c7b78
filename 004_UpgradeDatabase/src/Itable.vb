' Contract for one schema object: its name and row count, CREATE SQL for a version string, flags
' for view, procedure, function, trigger or table type, and a copy step driven by frmMain progress
' delegates.
Imports MiroRia.Database
Imports SSSettings.Common

Public Interface ITable
    ReadOnly Property TableName As String
    Function Create_Table_Sql(pCheckVerision As String) As String
    Sub Copy_Table(pProgSetup As frmMain.Initialize_Progress, pProgIncrement As frmMain.Increment_Progress)
    Function Verify_Table() As Boolean
    ReadOnly Property RecordCount As Integer
    Property IsView As Boolean
    Property IsProc As Boolean
    Property IsFunc As Boolean
    Property IsTrigger As Boolean
    Property IsTableType As Boolean
    Property CreateTable As Boolean
    Sub Create_Indexes_And_Keys()
    Sub Drop_Object()
    Sub Insert_Initial_Data()
End Interface
