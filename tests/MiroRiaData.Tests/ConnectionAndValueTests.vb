Imports System.Configuration
Imports System.Data.SqlClient
Imports MiroRia.Data

''' <summary>
''' Checks the static helpers on Database that turn ODBC strings and configuration entries into
''' SqlClient connection strings and database types; no connection is opened.
''' </summary>
Public Class ConnectionStringTests
    <Fact>
    Public Sub OdbcString_BecomesSqlClientString_WithUserOrTrusted()
        ' The result is parsed back with SqlConnectionStringBuilder, so each keyword is checked by
        ' meaning and not by text order. SERVER maps to DataSource, DATABASE to InitialCatalog,
        ' and UID and PWD to the SQL login, and pooling is expected to be off.
        Dim b As New SqlConnectionStringBuilder(Database.SQLServer_ODBC_to_OLEDB("DRIVER={SQL Server};SERVER=host\cylaren;DATABASE=Shop;UID=sa;PWD=secret"))
        Assert.Equal("host\cylaren", b.DataSource)
        Assert.Equal("Shop", b.InitialCatalog)
        Assert.False(b.IntegratedSecurity)
        Assert.Equal("sa", b.UserID)
        Assert.Equal("secret", b.Password)
        Assert.False(b.Pooling)

        ' With Trusted_Connection=Yes the UID is dropped in favour of integrated security. When no
        ' DATABASE is given, the catalog falls back to Master.
        Dim t As New SqlConnectionStringBuilder(Database.SQLServer_ODBC_to_OLEDB("Driver={SQL Server};Server=srv;Trusted_Connection=Yes;UID=ignored"))
        Assert.True(t.IntegratedSecurity)
        Assert.Equal("Master", t.InitialCatalog)
    End Sub

    <Fact>
    Public Sub ConnectionStringSetting_ChoosesTypeByProvider()
        ' The provider invariant name alone picks the type. SqlClient and Odbc both map to MSSQL,
        ' the MySQL client maps to MySQL, and the ACE OLE DB provider maps to MSAccess; the
        ' connection string "x" plays no part.
        Assert.Equal(DataObject.DATABASE_TYPE.MSSQL, Database.DatabaseType_From_ConnectionStringSetting(New ConnectionStringSettings("a", "x", "System.Data.SqlClient")))
        Assert.Equal(DataObject.DATABASE_TYPE.MySQL, Database.DatabaseType_From_ConnectionStringSetting(New ConnectionStringSettings("a", "x", "MySql.Data.MySqlClient")))
        Assert.Equal(DataObject.DATABASE_TYPE.MSAccess, Database.DatabaseType_From_ConnectionStringSetting(New ConnectionStringSettings("a", "x", "Microsoft.ACE.OLEDB.12.0")))
        Assert.Equal(DataObject.DATABASE_TYPE.MSSQL, Database.DatabaseType_From_ConnectionStringSetting(New ConnectionStringSettings("a", "x", "System.Data.Odbc")))
        ' For MSSQL the configured connection string is expected back unchanged.
        Assert.Equal("Server=s;Database=d", Database.ConnectionString_From_ConnectionStringSetting(DataObject.DATABASE_TYPE.MSSQL, New ConnectionStringSettings("a", "Server=s;Database=d", "System.Data.SqlClient")))
    End Sub
End Class

''' <summary>
''' In-memory checks of DataValue and DateTimeEx conversions and of DataList change tracking.
''' </summary>
Public Class ValueTests
    <Fact>
    Public Sub DataValue_ConvertsNullsNumbersAndDates()
        Assert.True(New DataValue(DBNull.Value).IsDBNull())
        ' DBNull converts to zero rather than throwing, and Nothing converts to an empty string.
        Assert.Equal(0, New DataValue(DBNull.Value).ToInt32())
        Assert.Equal(String.Empty, New DataValue(Nothing).ToString())
        ' 2.5 is expected to give 2, not 3, so a half does not round up here.
        Assert.Equal(2, New DataValue(2.5D).ToInt32())
        Assert.True(New DataValue(True).ToBoolean())
        ' A DataValue that wraps another DataValue is unwrapped to the inner value, 7.
        Assert.Equal(7, New DataValue(New DataValue(7)).ToInt32())
        ' Dates format as yyyy-MM-dd HH:mm:ss on a 24-hour clock, and the 500 milliseconds are
        ' dropped from the text.
        Assert.Equal("2026-12-14 21:05:09", New DataValue(New Date(2026, 12, 14, 21, 5, 9, 500)).ToString())
        Dim g = Guid.NewGuid()
        ' A GUID given as text parses back to an equal Guid.
        Assert.Equal(g, New DataValue(g.ToString()).ToGuid())
    End Sub

    <Fact>
    Public Sub DateTimeEx_MinValueIsNull()
        ' ToSqlString uses the same yyyy-MM-dd HH:mm:ss form, with the hour padded to two digits
        ' (09).
        Assert.Equal("2026-12-14 09:05:00", New DateTimeEx(New Date(2026, 12, 14, 9, 5, 0)).ToSqlString())
        ' Date.MinValue marks a null DateTimeEx, and a DBNull DataValue converts to that null
        ' date.
        Assert.True(New DateTimeEx(Date.MinValue).IsNull)
        Assert.True(New DataValue(DBNull.Value).ToDateEx().IsNull)
    End Sub

    <Fact>
    Public Sub DataList_TracksOnlyRealChanges()
        Dim l As New DataList(4)
        ' SetValue returns True only when the stored value really changes. Resetting Changed lets
        ' the second, identical set be seen as no change.
        Assert.True(l.SetValue("Name", "abc"))
        l.Changed = False
        Assert.False(l.SetValue("Name", "abc"))
        Assert.False(l.Changed)
        ' Replacing a string with Nothing counts as a change, and the field is recorded in
        ' ChangedFields.
        Assert.True(l.SetValue("Name", Nothing))
        Assert.True(l.ChangedFields.ContainsKey("Name"))
        ' A field set with a leading double underscore is not recorded as changed. It reads back
        ' under the name without the prefix, so "__Id" set to 5 gives l("Id") = 5.
        l.SetValue("__Id", 5)
        Assert.False(l.ChangedFields.ContainsKey("__Id"))
        Assert.Equal(5, l("Id").ToInt32())
    End Sub
End Class

''' <summary>Database's Execute_* through ODBC, against SQLite's ODBC driver.</summary>
Public Class OdbcExecuteTests
    ''' <summary>
    ''' Works on a throwaway database file in the temp folder, opened through the ODBC driver named
    ''' SQLite3.
    ''' </summary>
    <Fact>
    Public Sub Execute_ThroughOdbc_CreatesInsertsAndReads()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".db")
        Dim db As New Database(DataObject.DATABASE_TYPE.ODBC, "Driver=SQLite3;Database=" & file)
        db.Execute_NonQuery("create table tblItem (Id integer primary key, Name varchar(50), Price decimal(10,2))")
        Dim parms As New List(Of KeyValuePair(Of String, Object)) From {
            New KeyValuePair(Of String, Object)("Name", "Filter"), New KeyValuePair(Of String, Object)("Price", 12)}
        ' The positional ? markers take the list entries in order, so Name gets "Filter" and Price
        ' gets 12; one row is affected.
        Assert.Equal(1, db.Execute_NonQuery("insert into tblItem (Name, Price) values (?, ?)", parms))
        db.Execute_NonQuery("insert into tblItem (Name, Price) values ('Belt', 3)")
        Assert.Equal(2, db.Execute_Scalar_Integer("select count(*) from tblItem"))
        Assert.Equal("Filter", db.Execute_Scalar_String("select Name from tblItem where Price > 10"))
        Dim named As New List(Of KeyValuePair(Of String, Object)) From {New KeyValuePair(Of String, Object)("@Name", "Belt")}
        ' A named @Name marker is also expected to bind through ODBC, returning Belt's price of 3.
        Assert.Equal(3, db.Execute_Scalar_Integer("select Price from tblItem where Name = @Name", named))
        Dim t = db.Execute_DataTable("select Name from tblItem order by Name")
        ' Ordered by name, Belt comes before Filter.
        Assert.Equal({"Belt", "Filter"}, t.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray())
        IO.File.Delete(file)
    End Sub

    ''' <summary>
    ''' Minimal DataClass bound to tblRow with Id as its key, just enough for DataObject to load and
    ''' save it.
    ''' </summary>
    Private Class Row
        Inherits DataClass
        Public Sub New()
            m_TableName = "tblRow"
            m_IdField = "Id"
        End Sub
    End Class

    <Fact>
    Public Sub DataObject_Save_Of_An_Unchanged_Record_Writes_Nothing()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".db")
        Dim cs As String = "Driver=SQLite3;Database=" & file
        Dim db As New Database(DataObject.DATABASE_TYPE.ODBC, cs)
        db.Execute_NonQuery("create table tblRow (Id varchar(36) primary key, Name varchar(50))")
        Dim id As Guid = Guid.NewGuid()
        db.Execute_NonQuery("insert into tblRow (Id, Name) values ('" & id.ToString() & "', 'kept')")
        Dim dob As New DataObject(DataObject.DATABASE_TYPE.ODBC, cs)
        Dim r As New Row()
        ' The row is loaded by its key and saved straight back with no field changed; Name must
        ' still read kept, so the save overwrote nothing.
        dob.Get_One_Object_By_ID(r, id)
        dob.Save_Object(r, "tester")
        Assert.Equal("kept", db.Execute_Scalar_String("select Name from tblRow"))
        IO.File.Delete(file)
    End Sub

    ''' <summary>
    ''' The collection is filtered by LinkField and LinkValue, so only rows whose Name is kept
    ''' belong to it. Add is overridden only to append the list.
    ''' </summary>
    Private Class Rows
        Inherits DataCollection
        Public Sub New(cs As String)
            MyBase.New(DataObject.DATABASE_TYPE.ODBC, cs)
            TableName = "tblRow"
            LinkField = "Name"
            LinkValue = "kept"
        End Sub
        Public Overrides Sub Add(pList As DataList)
            List.Add(pList)
        End Sub
    End Class

    <Fact>
    Public Sub DataCollection_Count_Queries_Through_Its_Own_Database_Type()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".db")
        Dim cs As String = "Driver=SQLite3;Database=" & file
        Dim db As New Database(DataObject.DATABASE_TYPE.ODBC, cs)
        db.Execute_NonQuery("create table tblRow (Id varchar(36) primary key, Name varchar(50))")
        ' Two of the three rows match the link value, so Count must be 2 when counted through the
        ' ODBC type given to the constructor.
        db.Execute_NonQuery("insert into tblRow (Id, Name) values ('a', 'kept'), ('b', 'kept'), ('c', 'other')")
        Assert.Equal(2, New Rows(cs).Count)
        IO.File.Delete(file)
    End Sub
End Class
