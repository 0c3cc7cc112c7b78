Imports System.Data.SqlClient

''' <summary>
''' A database of its own on the SQL Server stand-in (stubs/SqlServer, 127.0.0.1 port 14330), and the
''' ODBC connection string the front end hands the part for it.
''' </summary>
Public Class SqlDatabase
    Public Const Server As String = "127.0.0.1,14330"
    ''' <summary>
    ''' Eight hex characters from a new Guid give each instance its own database name, so tests
    ''' never share tables.
    ''' </summary>
    Public ReadOnly Name As String = "ObraVanTests" & Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' The database is created through master because the catalog named by ConnectionString()
    ''' doesn't exist yet, and each script then runs against it in the order given.
    ''' </summary>
    Public Sub New(ParamArray createSql As String())
        Using cn As New SqlConnection(ConnectionString("master"))
            cn.Open()
            Using cmd As New SqlCommand("CREATE DATABASE " & Name, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        For Each s In createSql
            Execute(s)
        Next
    End Sub

    ''' <summary>
    ''' With no argument the catalog is this instance's own database, and a name such as master
    ''' overrides it. Pooling is off, so disposing a connection really closes it.
    ''' </summary>
    Public Function ConnectionString(Optional db As String = Nothing) As String
        Return String.Format("Data Source={0};Initial Catalog={1};User ID=sa;Password=sa;Pooling=false", Server, If(db, Name))
    End Function

    Public ReadOnly Property OdbcConnectionString As String
        Get
            ' Same server and database, written in ODBC form for the code under test rather than
            ' for SqlClient.
            Return String.Format("ODBC;DRIVER=SQL Server;SERVER={0};DATABASE={1};UID=sa;PWD=sa", Server, Name)
        End Get
    End Property

    Public Function Execute(sql As String, ParamArray args As Object()) As Object
        Using cn As New SqlConnection(ConnectionString())
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, args(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Class
