' Part of the SQL Server stand-in (see Program.vb): user scalar functions (CREATE FUNCTION dbo.f (...) RETURNS type),
' kept by name in __objects. The rewriter turns each call dbo.f(args) into TSQL_UDF('f', args), which SQLite calls
' once per row; it runs the function's body here with its parameters bound to the arguments, and gives back the value
' of its RETURN (NULL when a statement of the body does not run here or fails).
Imports Mono.Data.Sqlite

Partial Public Class SqlSession

    ''' <summary>The session whose statement is being run (set as each statement is rewritten; SQLite calls TSQL_UDF on
    ''' that session's thread).</summary>
    <ThreadStatic> Friend Shared Calling As SqlSession

    Friend Function Run_Scalar_Function(name As String, args As Object()) As Object
        Dim ret As Integer
        Dim params As New List(Of KeyValuePair(Of String, String))
        Dim st As List(Of Tok) = Function_Definition(name, ret, params)
        Dim asIdx As Integer = Top_Level_Index(st, "AS", ret)
        Dim vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For a As Integer = 0 To params.Count - 1
            vars(params(a).Key) = If(a < args.Length, args(a), DBNull.Value)
            Try
                vars(params(a).Key) = SqlFunctions.Convert_To(params(a).Value, vars(params(a).Key), DBNull.Value)
            Catch
            End Try
        Next
        Dim saved = m_Vars, notRunBefore As Integer = m_NotRun
        Dim result As Object = DBNull.Value
        m_Vars = vars
        Try
            Exec_Range(st, asIdx + 1, st.Count, New List(Of Outcome))
        Catch ex As ReturnSignal
            result = If(ex.Value, DBNull.Value)
        Finally
            m_Vars = saved
            Calling = Me
        End Try
        Return If(m_NotRun > notRunBefore, DBNull.Value, result)
    End Function

End Class

<SqliteFunction(Name:="TSQL_UDF", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Public Class F_UserScalarFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Dim s As SqlSession = SqlSession.Calling
        If s Is Nothing Then Return DBNull.Value
        Try
            Return Values.To_Storage(s.Run_Scalar_Function(CStr(args(0)), args.Skip(1).ToArray()))
        Catch ex As Exception
            ' an error may not leave a SQLite callback: the call is answered with NULL, as a statement not run
            s.Not_Run("function " & CStr(args(0)) & " (" & ex.Message & "); NULL")
            Return DBNull.Value
        End Try
    End Function
End Class
