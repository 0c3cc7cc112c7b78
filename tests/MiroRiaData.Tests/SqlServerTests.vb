Imports System.Data
Imports System.Data.SqlClient
Imports MiroRia.Data

''' <summary>
''' 009's SQL Server path (MSSQL type) against the SQL Server stand-in, stubs/SqlServer, which
''' test.sh starts (bash stubs/SqlServer/serve.sh start) on 127.0.0.1,14330 with instance CYLAREN.
''' </summary>
Public Class SqlServerTests

    ''' <summary>
    ''' Uses the SQL Server host,port address form. SQLSTANDIN_PORT overrides the default port
    ''' 14330.
    ''' </summary>
    Private Shared ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SQLSTANDIN_PORT"), "14330")
    ''' <summary>
    ''' Every test here shares this one database, and each test makes its own uniquely named tables.
    ''' </summary>
    Private Const DbName As String = "MiroRiaDataTests"

    ''' <summary>
    ''' Runs once, before any test. It connects with an empty database name and creates the test
    ''' database only when DB_ID finds none, so later runs reuse it.
    ''' </summary>
    Shared Sub New()
        Using master As New Database(DataObject.DATABASE_TYPE.MSSQL, Database.Get_Sql_ConnectionString(Server, "", "sa", "stand-in"))
            master.Execute_NonQuery("IF DB_ID('" & DbName & "') IS NULL CREATE DATABASE [" & DbName & "]")
        End Using
    End Sub

    ''' <summary>
    ''' Builds a SQL-login connection string to the test database. pServer lets one test reach the
    ''' same database under another server name.
    ''' </summary>
    Private Shared Function Cs(Optional pServer As String = Nothing) As String
        Return Database.Get_Sql_ConnectionString(If(pServer, Server), DbName, "sa", "stand-in")
    End Function

    Private Shared Function KV(name As String, value As Object) As KeyValuePair(Of String, Object)
        Return New KeyValuePair(Of String, Object)(name, value)
    End Function

    ''' <summary>Creates a table with a fresh name, in the form 004 writes its tables.</summary>
    Private Shared Function New_Table(db As Database, columns As String) As String
        ' Eight hex characters from a fresh GUID give each table its own name, so tests and
        ' repeated runs do not collide.
        Dim name As String = "tblTest" & Guid.NewGuid().ToString("N").Substring(0, 8)
        db.Execute_NonQuery("CREATE TABLE [dbo].[" & name & "](" & columns & ") ON [PRIMARY]")
        Return name
    End Function

    ''' <summary>
    ''' DataClass over the generated tables. isGuid tells DataObject whether the Id key is a
    ''' uniqueidentifier or an identity number.
    ''' </summary>
    Private Class Widget
        Inherits DataClass
        Public Sub New(table As String, isGuid As Boolean)
            m_TableName = table
            m_IdField = "Id"
            m_IdIsGuid = isGuid
        End Sub
    End Class

    <Fact>
    Public Sub Parameters_GoIn_And_TypedValues_ComeBack()
        Dim db As New Database(DataObject.DATABASE_TYPE.MSSQL, Cs())
        Dim t As String = New_Table(db, "[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_Id] DEFAULT (newid()), [Name] [nvarchar](50) NULL, " &
                                    "[Seen] [datetime] NULL, [Price] [decimal](18, 2) NULL, [Active] [bit] NOT NULL, CONSTRAINT [PK_T] PRIMARY KEY CLUSTERED ([Id] ASC)")
        Dim id As Guid = Guid.NewGuid()
        Dim seen As New DateTime(2026, 12, 14, 10, 30, 15)
        ' The values go in as parameters, so the apostrophe and the accented letter reach the
        ' nvarchar column without quoting; one affected row is expected.
        Assert.Equal(1, db.Execute_NonQuery("INSERT INTO " & t & " (Id, Name, Seen, Price, Active) VALUES (@id, @name, @seen, @price, @active)",
            New List(Of KeyValuePair(Of String, Object)) From {KV("@id", id), KV("@name", "Zoë O'Neil"), KV("@seen", seen), KV("@price", 12.34D), KV("@active", True)}))
        ' No Id is given, so the newid() default fills the key, and Seen and Price stay NULL.
        db.Execute_NonQuery("INSERT INTO dbo." & t & " (Name, Active) VALUES (N'second', 0)")

        ' Reads the row back by its Guid key passed as a parameter; Rows(0) throws if nothing came
        ' back.
        Dim row As DataRow = db.Execute_DataTable("SELECT TOP 1 * FROM [dbo].[" & t & "] WHERE Id = @id", New List(Of KeyValuePair(Of String, Object)) From {KV("@id", id)}).Rows(0)
        Assert.Equal(id, row("Id"))
        Assert.Equal("Zoë O'Neil", row("Name"))
        Assert.Equal(seen, row("Seen"))
        ' The decimal(18,2) value compares equal to 12.34 after CDec.
        Assert.Equal(12.34D, CDec(row("Price")))
        Assert.Equal(True, row("Active"))

        ' the default fills the key, a null comes back as DBNull, and text compares without case
        Dim other As DataRow = db.Execute_DataTable("SELECT Id, Seen FROM " & t & " WHERE Name = 'SECOND'").Rows(0)
        ' The filter 'SECOND' finds the stored 'second', so the match depends on a
        ' case-insensitive collation.
        Assert.IsType(Of Guid)(other("Id"))
        Assert.True(IsDBNull(other("Seen")))
    End Sub

    <Fact>
    Public Sub Scalar_Integer_And_Update_RowCount()
        Dim db As New Database(DataObject.DATABASE_TYPE.MSSQL, Cs())
        Dim t As String = New_Table(db, "[Id] [int] IDENTITY(1,1) NOT NULL, [Qty] [int] NOT NULL")
        ' Inserts Qty values 1, 5 and 9, each through a parameter.
        For Each q In {1, 5, 9}
            db.Execute_NonQuery("INSERT INTO " & t & " (Qty) VALUES (@q)", New List(Of KeyValuePair(Of String, Object)) From {KV("@q", q)})
        Next
        Assert.Equal(3, db.Execute_Scalar_Integer("SELECT COUNT(*) FROM " & t))
        ' Only 5 and 9 meet Qty >= 5, so two rows change, to 15 and 19, and the sum becomes 1 + 15
        ' + 19 = 35.
        Assert.Equal(2, db.Execute_NonQuery("UPDATE " & t & " SET Qty = Qty + @add WHERE Qty >= @min",
            New List(Of KeyValuePair(Of String, Object)) From {KV("@add", 10), KV("@min", 5)}))
        Assert.Equal(35, db.Execute_Scalar_Integer("SELECT SUM(Qty) FROM " & t))
        ' No row has Id 99, so the update reports 0 instead of failing.
        Assert.Equal(0, db.Execute_NonQuery("UPDATE " & t & " SET Qty = 0 WHERE Id = @id", New List(Of KeyValuePair(Of String, Object)) From {KV("@id", 99)}))
    End Sub

    <Fact>
    Public Sub StoredProcedure_Call_Returns_Output_And_ReturnValue()
        Dim db As New Database(DataObject.DATABASE_TYPE.MSSQL, Cs())
        Dim proc As String = "uspTest" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The procedure doubles @In into @Out and returns @In + 1, so @In = 5 gives @Out = 10 and
        ' a return value of 6.
        db.Execute_NonQuery("CREATE PROCEDURE [dbo].[" & proc & "] @In int, @Out int OUTPUT AS BEGIN SET NOCOUNT ON; SET @Out = @In * 2; RETURN @In + 1 END")
        ' 004's Stored_Procedure_Exists look-up
        Assert.Equal(1, db.Execute_DataTable("SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & proc & "]') AND type in (N'P', N'PC');").Rows.Count)

        Dim cmd As New SqlCommand("dbo." & proc)
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.AddWithValue("@In", 5)
        Dim outP As SqlParameter = cmd.Parameters.Add("@Out", SqlDbType.Int)
        ' @Out is InputOutput and starts at 7, so reading 10 afterwards shows the procedure
        ' overwrote it.
        outP.Direction = ParameterDirection.InputOutput
        outP.Value = 7
        Dim rv As SqlParameter = cmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int)
        rv.Direction = ParameterDirection.ReturnValue
        ' The command has no connection of its own, so this overload must supply one. The output
        ' and return values come back in the same parameter objects.
        db.Execute_NonQuery(cmd)
        Assert.Equal(10, outP.Value)
        Assert.Equal(6, rv.Value)
        ' a body with a statement the stand-in can't run: answered as done, no rows, the output as sent
        db.Execute_NonQuery("CREATE PROCEDURE [dbo].[" & proc & "x] @Out int OUTPUT AS SELECT 1 AS A; SET @Out = 1; MERGE t USING s ON 1 = 1 WHEN MATCHED THEN DELETE;")
        cmd.CommandText = "dbo." & proc & "x"
        ' The second procedure takes only @Out, so @In is removed; the @Out and @RETURN_VALUE
        ' parameters are reused.
        cmd.Parameters.RemoveAt("@In")
        outP.Value = 7
        Assert.Equal(0, db.Execute_DataSet(cmd).Tables.Count)
        Assert.Equal(7, outP.Value)
    End Sub

    <Fact>
    Public Sub Execute_Copy_Bulk_Loads_A_DataTable()
        Dim db As New Database(DataObject.DATABASE_TYPE.MSSQL, Cs())
        ' Id is an identity column, and When is a reserved word, so later queries must bracket it.
        Dim t As String = New_Table(db, "[Id] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY, [Code] [nvarchar](20) NOT NULL, [Amount] [money] NULL, [When] [datetime] NULL")
        Dim src As New DataTable()
        src.Columns.Add("SrcCode", GetType(String))
        src.Columns.Add("SrcAmount", GetType(Decimal))
        src.Columns.Add("SrcWhen", GetType(DateTime))
        src.Rows.Add("A", 1.5D, New DateTime(2026, 1, 2))
        src.Rows.Add("B", DBNull.Value, DBNull.Value)
        src.Rows.Add("C", 3.25D, New DateTime(2026, 3, 4, 5, 6, 7))
        ' The map runs from table column to source column, so the source names need not match the
        ' table's.
        Dim map As New Dictionary(Of String, String) From {{"Code", "SrcCode"}, {"Amount", "SrcAmount"}, {"When", "SrcWhen"}}
        ' Id is left to the identity, so the rows get 1, 2 and 3 in source order, and the third
        ' row is C.
        Assert.True(db.Execute_Copy(t, map, src))

        Dim dt As DataTable = db.Execute_DataTable("SELECT Id, Code, Amount, [When] FROM " & t & " ORDER BY Id")
        Assert.Equal(3, dt.Rows.Count)
        Assert.Equal(3, dt.Rows(2)("Id"))
        Assert.Equal(3.25D, CDec(dt.Rows(2)("Amount")))
        Assert.Equal(New DateTime(2026, 3, 4, 5, 6, 7), dt.Rows(2)("When"))
        ' Row B's DBNull values arrive in the table as NULL.
        Assert.True(IsDBNull(dt.Rows(1)("Amount")))
    End Sub

    <Fact>
    Public Sub DataObject_Save_And_Get_One_Object_By_ID()
        Dim dob As New DataObject(DataObject.DATABASE_TYPE.MSSQL, Cs())
        Dim db As New Database(DataObject.DATABASE_TYPE.MSSQL, Cs())
        ' Save_Object fills utctimestamp and lastchangedby: the test expects the user name passed
        ' to the save and a UTC time within five minutes of now.
        Dim t As String = New_Table(db, "[Id] [uniqueidentifier] NOT NULL, [Name] [nvarchar](50) NULL, [Qty] [int] NULL, [utctimestamp] [datetime] NULL, [lastchangedby] [nvarchar](50) NULL")

        ' a guid key: the insert is forced with a known id, then read back by it
        Dim w As New Widget(t, True)
        ' Get_Layout returns a DataList shaped like the table's columns, keyed on Id, which is
        ' filled before saving.
        w.List = dob.Get_Layout(t, "Id")
        Dim id As Guid = Guid.NewGuid()
        w.List.SetValue("Id", id)
        w.List.SetValue("Name", "first")
        w.List.SetValue("Qty", 3)
        ' The key is already filled, and ForceAddNew makes this save insert the row rather than
        ' update.
        w.ForceAddNew = True
        dob.Save_Object(w, "tester")
        Dim back As New Widget(t, True)
        ' Loads into a fresh Widget by the same Guid; List is expected to be set when the row is
        ' found.
        dob.Get_One_Object_By_ID(back, id)
        Assert.NotNull(back.List)
        Assert.Equal("first", back.List("Name").ToString())
        Assert.Equal(3, back.List("Qty").ToInt32())
        Assert.Equal("tester", back.List("lastchangedby").ToString())
        ' The five-minute window on either side of UtcNow allows for some clock difference with
        ' the server.
        Assert.InRange(back.List("utctimestamp").ToDate(), DateTime.UtcNow.AddMinutes(-5), DateTime.UtcNow.AddMinutes(5))

        ' a numeric key: SCOPE_IDENTITY gives the new id back, and the next save updates that row
        Dim t2 As String = New_Table(db, "[Id] [int] IDENTITY(1,1) NOT NULL, [Name] [nvarchar](50) NULL, [utctimestamp] [datetime] NULL")
        ' False marks the key as numeric, so the new id comes from the identity column.
        Dim n As New Widget(t2, False)
        n.List = dob.Get_Layout(t2, "Id")
        n.List.SetValue("Name", "a")
        dob.Save_Object(n, "tester")
        ' The first row of the new identity table gets Id 1, and the saved list now holds it, so
        ' the next save of n updates that row.
        Assert.Equal(1, n.List("Id").ToInt32())
        n.List.SetValue("Name", "b")
        dob.Save_Object(n, "tester")
        ' After the second save there is still one row, and its Name has changed to b.
        Assert.Equal(1, db.Execute_Scalar_Integer("SELECT COUNT(*) FROM " & t2))
        Assert.Equal("b", db.Execute_Scalar_String("SELECT Name FROM " & t2 & " WHERE Id = 1"))
    End Sub

    <Fact>
    Public Sub Named_Instance_Of_This_Machine_Connects()
        ' 004 and 006 reach their databases as <machine name>\cylaren
        Dim db As New Database(DataObject.DATABASE_TYPE.MSSQL, Cs(Environment.MachineName & "\cylaren"))
        ' The connection goes to this machine's name with the instance cylaren. DB_NAME()
        ' returning the test database shows the connection string reached it.
        Assert.Equal(DbName, db.Execute_Scalar_String("SELECT DB_NAME()"))
    End Sub

    <Fact>
    Public Sub Failing_Statement_Raises_SqlException()
        Dim db As New Database(DataObject.DATABASE_TYPE.MSSQL, Cs())
        ' Server errors are expected to surface as SqlException, neither wrapped nor swallowed.
        Assert.Throws(Of SqlException)(Sub() db.Execute_NonQuery("SELECT * FROM tblDoesNotExist"))
    End Sub

End Class
