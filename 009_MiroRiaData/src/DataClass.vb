''' <summary>
''' Holds table metadata, change-tracked field values and an action flag for one record in
''' DataClass, and a record collection in DataCollection whose loading is handed to
''' DataObject.Fill_Collection and whose Count can come from a cached count query. DataList stores
''' raw field values keyed by name, wraps each read in a new DataValue, and records the names of
''' changed fields. DataClass.Save hands the object to DataObject.Save_Object only while its
''' DataList reports changes, then clears that tracking. Keys stored with a "__" prefix can be
''' reached by their bare name, and changes to them are never tracked.
''' </summary>
Public Class DataClass
	Protected m_TableName As String = String.Empty
	Protected m_IdField As String = String.Empty
	Protected m_List As DataList = Nothing
	Protected m_LogTableName As String = String.Empty
	Private m_ForceAddNew As Boolean = False
	Protected m_IdIsGuid As Boolean = False
	Public DataClassDb As Database = Nothing
	Private mIsDelete As Boolean = False
	Private mIsInsert As Boolean = False
	Private mIsUpdate As Boolean = False
	Public UpdateIsAllowed As Boolean = True
	Public InsertIsAllowed As Boolean = True
	Public DeleteIsAllowed As Boolean = True
	Public DisallowedInsertHint As String = String.Empty
	Public DisallowedUpdateHint As String = String.Empty
	Public DisallowedDeleteHint As String = String.Empty
	Public AllowNullGuid As Boolean = False
	Public NullGuidFields As HashSet(Of String) = Nothing

	''' <summary>
	''' The three action flags exclude each other: setting one to True clears the other two, while
	''' setting one to False leaves the others alone, so all three can be False at once.
	''' </summary>
	Public Property IsDeleteAction() As Boolean
		Get
			Return mIsDelete
		End Get
		Set(ByVal value As Boolean)
			mIsDelete = value
			If (value) Then
				mIsInsert = False
				mIsUpdate = False
			End If
		End Set
	End Property
	Public Property IsInsertAction() As Boolean
		Get
			Return mIsInsert
		End Get
		Set(ByVal value As Boolean)
			mIsInsert = value
			If (value) Then
				mIsDelete = False
				mIsUpdate = False
			End If
		End Set
	End Property
	Public Property IsUpdateAction() As Boolean
		Get
			Return mIsUpdate
		End Get
		Set(ByVal value As Boolean)
			mIsUpdate = value
			If (value) Then
				mIsDelete = False
				mIsInsert = False
			End If
		End Set
	End Property
	''' <summary>
	''' Because the setters keep at most one flag True, at most one branch can match; with no flag
	''' set the result is "(no action)".
	''' </summary>
	Public Shared Function ActionDesc(ByVal dc As DataClass) As String
		If dc.IsDeleteAction Then
			Return "delete"
		ElseIf dc.IsUpdateAction Then
			Return "update"
		ElseIf dc.IsInsertAction Then
			Return "insert"
		Else
			Return "(no action)"
		End If
	End Function

	Protected Enum PROCESS_TYPE As Short
		AutoProcess = 0
		DashboardProcess
		Removed
	End Enum

	Protected Enum LOG_CHANGE_TYPE As Short
		Insert = 0
		Edit
		Delete
	End Enum

	Public Property List() As DataList
		Get
			Return m_List
		End Get
		Set(ByVal Value As DataList)
			m_List = Value
		End Set
	End Property

	Public ReadOnly Property TableName() As String
		Get
			Return m_TableName
		End Get
	End Property
	Public ReadOnly Property IdField() As String
		Get
			Return m_IdField
		End Get
	End Property
	Public ReadOnly Property LogTableName() As String
		Get
			Return m_LogTableName
		End Get
	End Property
	Public Property ForceAddNew() As Boolean
		Get
			Return m_ForceAddNew
		End Get
		Set(ByVal Value As Boolean)
			m_ForceAddNew = Value
		End Set
	End Property
	''' <summary>
	''' If Save_Object throws, the reset below is skipped and Changed stays True, so the edits
	''' remain pending for the next Save; a Save with no edits since the last one does nothing.
	''' </summary>
	Public Overridable Sub Save(ByVal pDataObject As DataObject, ByVal pUserId As String)
		If (m_List.Changed) Then
			pDataObject.Save_Object(Me, pUserId)
			m_List.Changed = False
		End If
	End Sub

	Public Property IdIsGuid() As Boolean
		Get
			Return m_IdIsGuid
		End Get
		Set(ByVal value As Boolean)
			m_IdIsGuid = value
		End Set
	End Property

End Class

Public MustInherit Class DataCollection
	Inherits System.Collections.CollectionBase
	Implements IDisposable
	Private m_DatabaseType As DataObject.DATABASE_TYPE = DataObject.DATABASE_TYPE.Unknown
	Private m_ConnectionString As String = String.Empty
	''' <summary>
	''' Cached result of the count query; -1 means it has not been run yet, and nothing in this
	''' class sets it back afterwards.
	''' </summary>
	Private m_RetrievedCount As Integer = -1
	Protected m_Count As Integer = -1
	Private m_TableName As String = String.Empty
	Private m_LinkField As String = String.Empty
	''' <summary>
	''' The link value starts as Decimal zero, and that is what the count query binds if it is never
	''' set.
	''' </summary>
	Private m_LinkValue As Object = 0D

	Public MustOverride Sub Add(ByVal pList As DataList)

	Public Sub New(ByVal pDatabaseType As DataObject.DATABASE_TYPE, ByVal pConnectionString As String)
		m_DatabaseType = pDatabaseType
		m_ConnectionString = pConnectionString
	End Sub

	Public Overridable Function SQL() As String
		Return String.Empty
	End Function

	Public Property TableName() As String
		Get
			Return m_TableName
		End Get
		Set(ByVal value As String)
			m_TableName = value
		End Set
	End Property
	Public Property LinkField() As String
		Get
			Return m_LinkField
		End Get
		Set(ByVal value As String)
			m_LinkField = value
		End Set
	End Property
	Public Property LinkValue() As Object
		Get
			Return m_LinkValue
		End Get
		Set(ByVal value As Object)
			m_LinkValue = value
		End Set
	End Property

	Public Overridable Sub Load_Collection()
		Using dataObject As DataObject = New DataObject(m_DatabaseType, m_ConnectionString)
			dataObject.Fill_Collection(Me)
		End Using
	End Sub

	''' <summary>
	''' Items in memory win, then the cached count, then 0 when TableName is empty, and only then a
	''' database query. For example, with no items loaded, TableName "Orders", LinkField
	''' "CustomerId" and a stored count of 3, the query returns 3 and caches it, and later calls
	''' return 3 without querying until items are loaded.
	''' </summary>
	Public ReadOnly Property Count() As Integer
		Get
			If (List.Count > 0) Then
				Return List.Count
			Else
				If (m_RetrievedCount > -1) Then
					Return m_RetrievedCount
				Else
					If (m_TableName.Length = 0) Then
						Return 0
					End If
					Dim selectSql As String = "select count(*) from " & m_TableName & " where " & m_LinkField &
									" = @parmValue"
					Dim parms As New List(Of KeyValuePair(Of String, Object))
					parms.Add(New KeyValuePair(Of String, Object)("@parmValue", m_LinkValue))
					Dim db As Database = New Database(m_DatabaseType, m_ConnectionString)
					Dim dt As DataTable = Nothing
					' The Database is disposed even if the query throws; in that case the
					' exception propagates and dt is never read.
					Try
						dt = db.Execute_DataTable(selectSql, parms)
					Finally
						db.Dispose()
					End Try
					' A query with no rows or a NULL count gives 0 rather than failing.
					If (dt.Rows.Count = 0) Then
						m_RetrievedCount = 0
					Else
						If (IsDBNull(dt.Rows(0).Item(0))) Then
							m_RetrievedCount = 0
						Else
							m_RetrievedCount = CInt(dt.Rows(0).Item(0))
						End If
					End If
					dt.Dispose()
					Return m_RetrievedCount
				End If
			End If
		End Get
	End Property

	Public Sub Dispose() Implements System.IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Clears the items only when disposing is True, which is what Dispose() passes.
	''' </summary>
	Public Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			' Free other state (managed objects).
			List.Clear()
		End If
	End Sub

End Class

Public Class DataList
	Inherits System.Collections.SortedList

	''' <summary>
	''' Field names that changed since the last reset, each mapped to True; Changed = False replaces
	''' this list.
	''' </summary>
	Dim m_ChangedFields As New System.Collections.SortedList

	Public Sub New(ByVal pInitialCapacity As Integer)
		MyBase.New(pInitialCapacity)
	End Sub
	''' <summary>
	''' Each read builds a new DataValue around the stored value. The setter writes straight to the
	''' base list and skips change tracking, unlike SetValue.
	''' </summary>
	Default Public Overloads Property Item(ByVal key As Object) As DataValue
		Get
			Return New DataValue(MyBase.Item(Convert_Key(key.ToString())))
		End Get
		Set(value As DataValue)
			MyBase.Item(Convert_Key(key.ToString())) = value.BaseValue
		End Set
	End Property

	''' <summary>
	''' Goes through SetValue, so a duplicate key updates the value and marks it changed instead of
	''' throwing as SortedList.Add would.
	''' </summary>
	Public Overloads Overrides Sub Add(ByVal key As Object, ByVal value As Object)
		SetValue(key, value)
	End Sub

	''' <summary>
	''' Same as SetValue, except that when both values have the same VarType it first compares them
	''' as dates or as numbers. Example: old Decimal 1.50 and new Decimal 1.5 have different strings
	''' "1.50" and "1.5", but Val gives equal numbers, so this returns False where SetValue returns
	''' True.
	''' </summary>
	Public Function SetValue_Revised(ByVal key As Object, ByVal value As Object) As Boolean
		Dim fieldName As String = Convert_Key(key.ToString())
		Dim bFieldHasChanged As Boolean = False
		If Not value Is Nothing Then
			If TypeOf value Is DataValue Then
				value = CType(value, DataValue).BaseValue
			ElseIf TypeOf value Is DateTimeEx Then
				value = CType(value, DateTimeEx).Value
			End If
		End If
		If MyBase.ContainsKey(fieldName) Then
			If Me(fieldName).IsDBNull() And Not value Is Nothing Then
				bFieldHasChanged = True
			ElseIf Not Me(fieldName).IsDBNull() And value Is Nothing Then
				bFieldHasChanged = True
			ElseIf Not (Me(fieldName).IsDBNull() And value Is Nothing) Then
				Dim bCompared As Boolean = False
				Try
					' With different VarTypes, such as Integer 5 and Long 5, the typed tests are
					' skipped and the string form decides; an exception in these tests is
					' swallowed and also falls back to strings.
					If VarType(Me(fieldName).BaseValue) = VarType(value) Then
						If IsDate(Me(fieldName).BaseValue) AndAlso IsDate(value) Then
							If CDate(Me(fieldName).BaseValue).CompareTo(CDate(value)) <> 0 Then
								bFieldHasChanged = True
							End If
							bCompared = True
						ElseIf IsNumeric(Me(fieldName).BaseValue) AndAlso IsNumeric(value) Then
							If Val(Me(fieldName).BaseValue) <> Val(value) Then
								bFieldHasChanged = True
							End If
							bCompared = True
						End If
					End If
				Catch
				End Try
				' bCompared is True once the date or number test has run. Otherwise the
				' values are compared as strings.
				If Not bCompared Then
					Dim oldValue As String = MyBase.Item(fieldName).ToString()
					Dim sNewValue As String = value.ToString()
					' The default comparison in DataList was Ordinal which is not what we
					' want here, so we explicitly set the comparison to Invariant which is
					' basically a alphabetical comparison.
					Dim comp As System.Collections.Comparer = System.Collections.Comparer.DefaultInvariant
					If comp.Compare(oldValue, sNewValue) <> 0 Then
						bFieldHasChanged = True
					End If
				End If
			End If
		Else
			' A key not yet present always counts as a change, even when the new value is Nothing.
			bFieldHasChanged = True
		End If
		If bFieldHasChanged Then
			Set_Value(fieldName, value)
		End If
		' Keys starting with "__" are stored but never recorded, so they cannot make Changed True.
		If bFieldHasChanged AndAlso Not fieldName.StartsWith("__") Then
			m_ChangedFields(fieldName) = True
		End If
		Return bFieldHasChanged
	End Function

	''' <summary>
	''' Compares old and new values by their string forms, so the same number written with a
	''' different scale or type format counts as a change.
	''' </summary>
	Public Function SetValue(ByVal key As Object, ByVal value As Object) As Boolean
		Dim fieldName As String = Convert_Key(key.ToString())
		Dim bFieldHasChanged As Boolean = False
		If Not value Is Nothing Then
			If TypeOf value Is DataValue Then
				value = CType(value, DataValue).BaseValue
			ElseIf TypeOf value Is DateTimeEx Then
				value = CType(value, DateTimeEx).Value
			End If
		End If
		If MyBase.ContainsKey(fieldName) Then
			If Me(fieldName).IsDBNull() And Not value Is Nothing Then
				bFieldHasChanged = True
			ElseIf Not Me(fieldName).IsDBNull() And value Is Nothing Then
				bFieldHasChanged = True
			ElseIf Me(fieldName).IsDBNull() And value Is Nothing Then
				bFieldHasChanged = False
			Else
				Dim oldValue As String = MyBase.Item(fieldName).ToString()
				Dim sNewValue As String = value.ToString()
				' The default comparison in DataList was Ordinal which is not what we
				' want here, so we explicitly set the comparison to Invariant which is
				' basically a alphabetical comparison.
				Dim comp As System.Collections.Comparer = System.Collections.Comparer.DefaultInvariant
				If comp.Compare(oldValue, sNewValue) <> 0 Then
					bFieldHasChanged = True
				End If
			End If
		Else
			bFieldHasChanged = True
		End If
		If bFieldHasChanged Then
			Set_Value(fieldName, value)
		End If
		If bFieldHasChanged AndAlso Not fieldName.StartsWith("__") Then
			m_ChangedFields(fieldName) = True
		End If
		Return bFieldHasChanged
	End Function
	Private Sub Set_Value(ByVal key As Object, ByVal value As Object)
		If value Is Nothing Then
			MyBase.Item(key) = value
		Else
			If TypeOf value Is DataValue Then
				Dim dv As DataValue = CType(value, DataValue)
				MyBase.Item(key) = dv.BaseValue
			Else
				MyBase.Item(key) = value
			End If
		End If
	End Sub
	''' <summary>
	''' Tries the exact key, then the key with "__" in front, and otherwise returns it unchanged, so
	''' a new field is stored without a prefix. Example: if the list holds "__Id", key "Id" resolves
	''' to "__Id" and edits to it go untracked.
	''' </summary>
	Private Function Convert_Key(ByVal pKey As String) As String
		If (ContainsKey(pKey)) Then
			Return pKey
		Else
			If (ContainsKey("__" & pKey)) Then
				Return "__" & pKey
			Else
				Return pKey
			End If
		End If
	End Function

	''' <summary>
	''' Only False has an effect; setting True is ignored, and Changed becomes True only through
	''' SetValue or SetValue_Revised.
	''' </summary>
	Public Property Changed() As Boolean
		Get
			Return (m_ChangedFields.Count > 0)
		End Get
		Set(ByVal Value As Boolean)
			If Not Value Then
				m_ChangedFields = New System.Collections.SortedList()
			End If
		End Set
	End Property
	''' <summary>
	''' Returns the live list; after Changed = False a caller holding the old reference still sees
	''' the old entries.
	''' </summary>
	Public ReadOnly Property ChangedFields() As System.Collections.SortedList
		Get
			Return m_ChangedFields
		End Get
	End Property

	''' <summary>
	''' Like the helpers below, reads through the default indexer, so bare names also reach "__"
	''' keys.
	''' </summary>
	Public Function GetDateExOrNothing(ByVal propName As String) As DateTimeEx
		' We return Nothing if we have a Nothing/Empty value (not just if we have a null value)
		Dim dv As DataValue = Me(propName)
		If dv.IsDBNull() Then Return Nothing Else Return dv.ToDateEx()
	End Function
	''' <summary>
	''' Nothing for Date is its default value, so a null field comes back as Date.MinValue, not a
	''' null.
	''' </summary>
	Public Function GetDateOrNothing(ByVal propName As String) As Date
		' We return Nothing if we have a Nothing/Empty value (not just if we have a null value)
		Dim dv As DataValue = Me(propName)
		If dv.IsDBNull() Then Return Nothing Else Return dv.ToDate()
	End Function
	Public Function GetStringOrNothing(ByVal propName As String) As String
		' We return Nothing if we have a Nothing/Empty value (not just if we have a null value)
		Dim dv As DataValue = Me(propName)
		If dv.IsDBNull() Then Return Nothing Else Return dv.ToString()
	End Function
	Public Function GetIntegerOrZero(ByVal propName As String) As Integer
		' We return Zero if we have a Nothing/Empty value (not just if we have a null value)
		Dim dv As DataValue = Me(propName)
		If dv.IsDBNull() Then Return 0 Else Return dv.ToInt32()
	End Function
	''' <summary>
	''' Nothing for Guid is Guid.Empty, so null fields and fields that are not a Guid both return
	''' Guid.Empty.
	''' </summary>
	Public Function GetGuidOrNothing(ByVal propName As String) As Guid
		' We return Nothing if we have a Nothing/Empty value (not just if we have a null value)
		Dim dv As DataValue = Me(propName)
		If dv.IsDBNull() Then
			Return Nothing
		ElseIf Not dv.IsGuid() Then
			Return Nothing
		Else
			Return dv.ToGuid()
		End If
	End Function

End Class
