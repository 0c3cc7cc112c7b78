' Wraps a MiroRia.Data.Database handle to read and write project-manager data: email templates,
' customers, users, assets, and project items with their prerequisites. Six pick-list methods pass
' a WHERE clause to GetJobListBase, so tblCustomer rows of each RecordType go through one shared
' reader loop and come back as Guid keys paired with PickListStruct values. LoadProjectList and
' LoadCollection keep their result set in Pjds and publish its tables through the public
' properties, so a loader must run before those properties are read. The item and prerequisite
' writers, and RefreshItem, return the count from Execute_NonQuery, and RefreshItem also hands a
' row's values back through ByRef arguments.
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class PJDAL
    ''' <summary>
    ''' Set once by the constructor and never replaced; every query in the class runs through it.
    ''' </summary>
    Private SSDB As MiroRia.Data.Database = Nothing
    ''' <summary>
    ''' Each loader replaces this DataSet, but it refreshes only the properties it sets itself.
    ''' Tables published by the other loader keep pointing at the older result set.
    ''' </summary>
    Private Pjds As DataSet = Nothing
    ''' <summary>
    ''' First result table of uspPJGetCollection, or Nothing when the procedure returns no tables.
    ''' </summary>
    Public Property ProjectItemTable As DataTable = Nothing
    ''' <summary>
    ''' Second result table of uspPJGetCollection, or Nothing when fewer than two tables come back.
    ''' </summary>
    Public Property ProjectPreReqTable As DataTable = Nothing
    ''' <summary>
    ''' First result table of uspPJGetProjectList.
    ''' </summary>
    Public Property ProjectListTable As DataTable = Nothing

    ''' <summary>
    ''' Rejects Nothing with Err.Raise, so a constructed instance always holds a database object.
    ''' </summary>
    Public Sub New(ssDatabase As MiroRia.Data.Database)

        If ssDatabase Is Nothing Then
            Err.Raise(-2147220505, , "Invalid database object.")
        End If
        SSDB = ssDatabase
    End Sub

    ''' <summary>
    ''' Returns a row only when exactly one template matches. A missing table, no match or duplicate
    ''' ids all give Nothing.
    ''' </summary>
    Public Function GetSingleEmailTemplate(templateId As Guid) As DataRow
        Dim builderCommandText As String
        Dim okeydoke As Boolean
        Dim templateTable As DataTable

        ' Comparing a Guid to Nothing tests for Guid.Empty, so an empty id returns Nothing without
        ' running a query.
        If templateId = Nothing Then Return Nothing

        ' The Guid's default ToString form is placed inside quotes so the server compares it as a
        ' string literal against Id.
        builderCommandText = String.format("select Id, TemplateName, MsgFrom, MsgSubject, MsgBody from tblSetupEmailPJTemplate where Id = '{0}'", templateId.ToString)

        okeydoke = True

        templateTable = SSDB.Execute_DataTable(builderCommandText)
        If templateTable Is Nothing Then
            okeydoke = False
        ElseIf templateTable.Rows.Count <> 1 Then
            okeydoke = False
        End If

        If Not okeydoke Then Return Nothing

        Return templateTable.Rows(0)
    End Function

    Public Function GetEmailTemplates() As DataTable
        Dim builderCommandText As String

        ' Sorted by TemplateName. The table is returned exactly as Execute_DataTable gives it.
        builderCommandText = "select Id, TemplateName, MsgFrom, MsgSubject, MsgBody from tblSetupEmailPJTemplate order by TemplateName"

        Return SSDB.Execute_DataTable(builderCommandText)
    End Function

    ''' <summary>
    ''' Same one-row rule as GetSingleEmailTemplate: zero or several matching customers give
    ''' Nothing.
    ''' </summary>
    Public Function GetSingleCustomerRecord(customerId As Guid) As DataRow
        Dim builderCommandText As String
        Dim okeydoke As Boolean
        Dim customerTable As DataTable

        If customerId = Nothing Then Return Nothing

        builderCommandText = String.format("select * from tblCustomer where CustomerId = '{0}'", customerId.ToString)

        okeydoke = True

        customerTable = SSDB.Execute_DataTable(builderCommandText)
        If customerTable Is Nothing Then
            okeydoke = False
        ElseIf customerTable.Rows.Count <> 1 Then
            okeydoke = False
        End If

        If Not okeydoke Then Return Nothing

        Return customerTable.Rows(0)
    End Function

    ''' <summary>
    ''' Builds a user pick list with Name from UFullName and Active from UIsActive. Status is not
    ''' set here.
    ''' </summary>
    Public Function GetEmployeeList() As List(Of KeyValuePair(Of Guid, PickListStruct))
        Dim Command As String = "SELECT UserId, UFullName, UIsActive FROM tblUser"

        Using Reader As IDataReader = SSDB.Execute_DataReader(Command, CommandBehavior.Default)

            Dim retItemList As New ListEx(Of KeyValuePair(Of Guid, PickListStruct))(5, 250)

            Dim l As New PickListStruct


            Do While Reader.Read

                ' IIf evaluates both branches, so the column is always read, but Name becomes
                ' Nothing for a DB null.
                l.Name = IIf(IsDBNull(Reader.Item(1)), Nothing, Reader.Item(1))
                l.Active = Reader.Item(2)

                ' Unlike the other lists, the UserId value goes through My.Globals.Int32ToGuid to
                ' become the key rather than being used directly.
                retItemList.Add(New KeyValuePair(Of Guid, PickListStruct)(My.Globals.Int32ToGuid(Reader.Item(0)), l))

            Loop
            Return retItemList
        End Using
    End Function

    ''' <summary>
    ''' Assets have no active column in the query, so every entry is marked Active.
    ''' </summary>
    Public Function GetAssetList() As List(Of KeyValuePair(Of Guid, PickListStruct))
        Dim Command As String = "SELECT AssetId, AName FROM tblAssets"

        Using Reader As IDataReader = SSDB.Execute_DataReader(Command, CommandBehavior.Default)

            Dim retItemList As New ListEx(Of KeyValuePair(Of Guid, PickListStruct))(5, 250)

            Dim l As New PickListStruct

            Do While Reader.Read

                l.Name = IIf(IsDBNull(Reader.Item(1)), Nothing, Reader.Item(1))
                l.Active = True

                ' AssetId is used directly as the Guid key.
                retItemList.Add(New KeyValuePair(Of Guid, PickListStruct)(Reader.Item(0), l))

            Loop
            Return retItemList
        End Using
    End Function
    ''' <summary>
    ''' Filters only on CustomerId, with no RecordType or Deleted test. A deleted record or any
    ''' record type is still returned, and the list is empty when nothing matches.
    ''' </summary>
    Public Function GetSingleCustomerListItem(customerId As Guid) As List(Of KeyValuePair(Of Guid, PickListStruct))
        Return GetJobListBase(String.format("WHERE CustomerId = '{0}'", customerId.ToString))
    End Function

    Public Function GetCustomerList() As List(Of KeyValuePair(Of Guid, PickListStruct))
        'RecordType 0=Customers
        'Deleted: 0=not deleted, 1=deleted
        Return GetJobListBase("WHERE (RecordType = 0) AND (Deleted = 0)")
    End Function

    Public Function GetLocationList() As List(Of KeyValuePair(Of Guid, PickListStruct))
        'RecordType 1=Locations
        'Deleted: 0=not deleted, 1=deleted
        Return GetJobListBase("WHERE (RecordType = 1) AND (Deleted = 0)")
    End Function

    Public Function GetJobList() As List(Of KeyValuePair(Of Guid, PickListStruct))
        'RecordType 2=Jobs
        'Deleted: 0=not deleted, 1=deleted
        Return GetJobListBase("WHERE (RecordType = 2) AND (Deleted = 0)")
    End Function
    ''' <summary>
    ''' ParentId ties a location row to the customer row that owns it.
    ''' </summary>
    Public Function GetCustomerLocationList(parentId As Guid) As List(Of KeyValuePair(Of Guid, PickListStruct))
        'RecordType 1=Locations
        'Deleted: 0=not deleted, 1=deleted
        Return GetJobListBase("WHERE (RecordType = 1) AND (Deleted = 0) AND (ParentId = '" & parentId.ToString & "')")
    End Function
    ''' <summary>
    ''' Same as GetCustomerLocationList but for RecordType 2 job rows.
    ''' </summary>
    Public Function GetCustomerJobList(parentId As Guid) As List(Of KeyValuePair(Of Guid, PickListStruct))
        'RecordType 2=Jobs
        'Deleted: 0=not deleted, 1=deleted
        Return GetJobListBase("WHERE (RecordType = 2) AND (Deleted = 0) AND (ParentId = '" & parentId.ToString & "')")
    End Function
    ''' <summary>
    ''' The where argument is appended after a space, so callers must supply the WHERE keyword
    ''' themselves. Reader ordinals 0 to 3 depend on the column order in this SELECT.
    ''' </summary>
    Private Function GetJobListBase(ByVal where As String) As List(Of KeyValuePair(Of Guid, PickListStruct))
        Dim Command As String = "SELECT CustomerId, CName, CIsActive, CJobStatus FROM tblCustomer " & where

        Using Reader As IDataReader = SSDB.Execute_DataReader(Command, CommandBehavior.Default)

            Dim retItemList As New ListEx(Of KeyValuePair(Of Guid, PickListStruct))(5, 250)

            Do While Reader.Read

                ' Declared inside the loop, so each row starts from a fresh PickListStruct.
                Dim l As PickListStruct

                l.Name = IIf(IsDBNull(Reader.Item(1)), Nothing, Reader.Item(1))
                l.Active = Reader.Item(2)
                l.Status = Reader.Item(3)

                retItemList.Add(New KeyValuePair(Of Guid, PickListStruct)(Reader.Item(0), l))

            Loop
            ' Returning inside Using still disposes the reader, and the list is already complete
            ' at that point.
            Return retItemList
        End Using
    End Function

    ''' <summary>
    ''' Reads CJobStatus for one customer. Unlike the string-built lookups, the id is passed as a
    ''' parameter.
    ''' </summary>
    Public Function JobStatus(ByVal customerId As Guid) As Integer
        Dim builderCommandText As String
        Dim command As SqlClient.SqlCommand


        builderCommandText = "select CJobStatus from tblCustomer where CustomerId = @CustomerId"

        command = New SqlClient.SqlCommand(builderCommandText)
        ' parameters
        command.CommandType = CommandType.Text

        command.Parameters.AddWithValue("@CustomerId", customerId)

        Return SSDB.Execute_Scalar_Integer(command)
    End Function

    ''' <summary>
    ''' Checks only top-level items (ParentId null) and upper-cases both sides to compare. For
    ''' example, "Alpha" against an existing "ALPHA" gives a count of 1, so the result is False.
    ''' </summary>
    Public Function IsProjectNameUnique(theName As String) As Boolean
        Dim count As Integer
        Dim builderCommandText As String
        Dim command As SqlClient.SqlCommand


        builderCommandText = "select count(1) from tblPJItem where (ParentId is null) and (upper(ILabel) = @ILabel)"

        command = New SqlClient.SqlCommand(builderCommandText)
        ' parameters
        command.CommandType = CommandType.Text

        ' theName must not be Nothing, because ToUpper is called on it.
        command.Parameters.AddWithValue("@ILabel", theName.ToUpper)

        count = SSDB.Execute_Scalar_Integer(command)
        Return count = 0
    End Function
    ''' <summary>
    ''' CommandType is left at its Text default, so the procedure name is sent as the whole batch,
    ''' and SQL Server runs that as a call to the procedure.
    ''' </summary>
    Public Sub LoadProjectList()
        Dim Command As New System.Data.SqlClient.SqlCommand("uspPJGetProjectList")

        Pjds = SSDB.Execute_DataSet(Command)

        If Pjds.Tables.Count > 0 Then
            ProjectListTable = Pjds.Tables.Item(0)
        Else
            ProjectListTable = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs uspPJCopyCollection and returns the Guid it yields as a scalar.
    ''' </summary>
    Public Function CopyCollection(Id As Guid, copyForeignRItemIdReference As Boolean, iCopyLabel As String) As Guid
        Dim Command As New System.Data.SqlClient.SqlCommand("uspPJCopyCollection")

        Command.CommandType = CommandType.StoredProcedure
        Command.Parameters.AddWithValue("@Id", Id)
        Command.Parameters.AddWithValue("@copyForeignRItemIdReference", copyForeignRItemIdReference)
        ' In VB, an empty string equals Nothing, so both "" and Nothing are sent as DBNull.
        Command.Parameters.AddWithValue("@iCopyLabel", IIf(iCopyLabel = Nothing, DBNull.Value, iCopyLabel))

        Return SSDB.Execute_Scalar_Guid(Command)
    End Function

    ''' <summary>
    ''' Table 0 becomes ProjectItemTable and table 1 becomes ProjectPreReqTable. Any table the
    ''' procedure omits leaves its property set to Nothing.
    ''' </summary>
    Public Sub LoadCollection(Id As Guid)
        Dim command As New System.Data.SqlClient.SqlCommand("uspPJGetCollection")

        command.CommandType = CommandType.StoredProcedure
        command.Parameters.AddWithValue("@Id", Id)

        Pjds = SSDB.Execute_DataSet(command)

        If Pjds.Tables.Count > 0 Then
            ProjectItemTable = Pjds.Tables.Item(0)
        Else
            ProjectItemTable = Nothing
        End If
        If Pjds.Tables.Count > 1 Then
            ProjectPreReqTable = Pjds.Tables.Item(1)
        Else
            ProjectPreReqTable = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Removes the prerequisite that links itemId to rItemId.
    ''' </summary>
    Public Function DeleteReq(itemId As Guid, rItemId As Guid) As Integer
        Dim command As New System.Data.SqlClient.SqlCommand("uspPJReqDelete")

        command.CommandType = CommandType.StoredProcedure
        command.Parameters.AddWithValue("@itemId", itemId)
        command.Parameters.AddWithValue("@rItemId", rItemId)

        Return SSDB.Execute_NonQuery(command)
    End Function

    Public Function InsertUpdateReq(itemId As Guid, rItemId As Guid, rSort As Integer, rOperator As Byte, rNot As Boolean, rValue As String) As Integer
        Dim command As New System.Data.SqlClient.SqlCommand("uspPJReqInsertUpdate")

        command.CommandType = CommandType.StoredProcedure
        command.Parameters.AddWithValue("@itemId", itemId)
        command.Parameters.AddWithValue("@rItemId", rItemId)
        command.Parameters.AddWithValue("@rSort", rSort)
        command.Parameters.AddWithValue("@rOperator", rOperator)
        command.Parameters.AddWithValue("@rNot", rNot)
        ' An empty or Nothing rValue is stored as NULL.
        command.Parameters.AddWithValue("@rValue", IIf(rValue = Nothing, DBNull.Value, rValue))

        Return SSDB.Execute_NonQuery(command)
    End Function

    Public Function DeleteItem(id As Guid) As Integer
        Dim command As New System.Data.SqlClient.SqlCommand("uspPJDelete")

        command.CommandType = CommandType.StoredProcedure
        command.Parameters.AddWithValue("@id", id)

        Return SSDB.Execute_NonQuery(command)
    End Function

    Public Function InsertUpdateItem(id As Guid, parentId As Guid, iType As Byte, iLabel As String, iValue As String, iSort As Integer, iEnabled As Boolean, iReqOr As Boolean, iExtraInfo As String) As Integer
        Dim command As New System.Data.SqlClient.SqlCommand("uspPJInsertUpdate")

        command.CommandType = CommandType.StoredProcedure
        command.Parameters.AddWithValue("@id", id)
        ' Guid.Empty is stored as NULL. That makes the item top-level, which is the case
        ' IsProjectNameUnique checks.
        command.Parameters.AddWithValue("@ParentId", IIf(parentId = Nothing, DBNull.Value, parentId))

        command.Parameters.AddWithValue("@IType", iType)
        ' Empty strings and Nothing both become NULL, matching the back-conversion in RefreshItem.
        command.Parameters.AddWithValue("@ILabel", IIf(iLabel = Nothing, DBNull.Value, iLabel))
        command.Parameters.AddWithValue("@IValue", IIf(iValue = Nothing, DBNull.Value, iValue))
        command.Parameters.AddWithValue("@ISort", iSort)
        command.Parameters.AddWithValue("@IEnabled", iEnabled)
        command.Parameters.AddWithValue("@IReqOr", iReqOr)
        command.Parameters.AddWithValue("@IExtraInfo", IIf(iExtraInfo = Nothing, DBNull.Value, iExtraInfo))

        Return SSDB.Execute_NonQuery(command)
    End Function

    ''' <summary>
    ''' Re-reads one item through output parameters and copies each value into the caller's ByRef
    ''' variables.
    ''' </summary>
    Public Function RefreshItem(id As Guid, ByRef parentId As Guid, ByRef iType As Byte, ByRef iLabel As String, ByRef iValue As String,
                             ByRef iSort As Integer, ByRef iEnabled As Boolean, ByRef iReqOr As Boolean, ByRef iExtraInfo As String) As Integer
        Dim command As New System.Data.SqlClient.SqlCommand("uspPJRefresh")

        command.CommandType = CommandType.StoredProcedure
        command.Parameters.AddWithValue("@id", id)

        command.Parameters.Add("@ParentId", SqlDbType.UniqueIdentifier)
        command.Parameters("@ParentId").Direction = ParameterDirection.Output
        command.Parameters.Add("@IType", SqlDbType.TinyInt)
        command.Parameters("@IType").Direction = ParameterDirection.Output
        command.Parameters.Add("@ILabel", SqlDbType.NVarChar, 255)
        command.Parameters("@ILabel").Direction = ParameterDirection.Output
        ' A size of -1 declares nvarchar(max).
        command.Parameters.Add("@IValue", SqlDbType.NVarChar, -1)
        command.Parameters("@IValue").Direction = ParameterDirection.Output
        command.Parameters.Add("@ISort", SqlDbType.SmallInt)
        command.Parameters("@ISort").Direction = ParameterDirection.Output
        command.Parameters.Add("@IEnabled", SqlDbType.Bit)
        command.Parameters("@IEnabled").Direction = ParameterDirection.Output
        command.Parameters.Add("@IReqOr", SqlDbType.Bit)
        command.Parameters("@IReqOr").Direction = ParameterDirection.Output
        command.Parameters.Add("@IExtraInfo", SqlDbType.NVarChar, -1)
        command.Parameters("@IExtraInfo").Direction = ParameterDirection.Output

        ' Output parameter values are available only after the command has executed, so the copies
        ' below must follow this call.
        Dim retVal As Integer = SSDB.Execute_NonQuery(command)

        ' A NULL ParentId comes back as Nothing, which for a Guid is Guid.Empty, the reverse of
        ' the mapping in InsertUpdateItem.
        parentId = IIf(IsDBNull(command.Parameters("@ParentId").Value), Nothing, command.Parameters("@ParentId").Value)
        ' These values are assigned with no DBNull check, so the procedure must return a value for
        ' each of them.
        iType = command.Parameters("@IType").Value
        iLabel = IIf(IsDBNull(command.Parameters("@ILabel").Value), Nothing, command.Parameters("@ILabel").Value)
        iValue = IIf(IsDBNull(command.Parameters("@IValue").Value), Nothing, command.Parameters("@IValue").Value)
        iSort = command.Parameters("@ISort").Value
        iEnabled = command.Parameters("@IEnabled").Value
        iReqOr = command.Parameters("@IReqOr").Value
        iExtraInfo = IIf(IsDBNull(command.Parameters("@IExtraInfo").Value), Nothing, command.Parameters("@IExtraInfo").Value)

        Return retVal
    End Function
End Class
