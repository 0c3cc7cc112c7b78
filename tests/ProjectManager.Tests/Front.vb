Imports System.Data.SqlClient
Imports System.Reflection
Imports ProjectManager

''' <summary>
''' The front end's side of a job: a database of its own on the SQL Server stand-in
''' (stubs/SqlServer), the control in a window set up as the front end sets it, the front end's
''' answers to SendMsg through ReceiveMsg, and a hand for the dialogs the job opens.
''' </summary>
Friend Class Front
    Implements IDisposable

    ''' <summary>The stand-in's address as serve.sh starts it; any login is accepted there.</summary>
    Friend Shared ReadOnly Server As String = If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN"), "127.0.0.1,14330")

    ''' <summary>The other tables the part reads and writes, in their plainest form.</summary>
    Private Const Schema As String =
        "CREATE TABLE tblCustomer (CustomerId uniqueidentifier NOT NULL PRIMARY KEY, ParentId uniqueidentifier NULL, RecordType int NOT NULL, Deleted bit NOT NULL, CName nvarchar(100) NULL, CIsActive bit NOT NULL, CJobStatus int NOT NULL, CEMail nvarchar(100) NULL);" &
        "CREATE TABLE tblUser (UserId int NOT NULL PRIMARY KEY, UFullName nvarchar(100) NULL, UIsActive bit NOT NULL);" &
        "CREATE TABLE tblAssets (AssetId uniqueidentifier NOT NULL PRIMARY KEY, AName nvarchar(100) NULL);" &
        "CREATE TABLE tblSetupEmailPJTemplate (Id uniqueidentifier NOT NULL PRIMARY KEY, TemplateName nvarchar(100) NULL, MsgFrom nvarchar(100) NULL, MsgSubject nvarchar(255) NULL, MsgBody nvarchar(max) NULL)"

    Public ReadOnly Db As String
    Public ReadOnly Window As New Form With {.Width = 1024, .Height = 700}
    Public ReadOnly Pmc As ProjectManagerControl
    ''' <summary>Every SendMsg as "type|text", in order.</summary>
    Public ReadOnly Sent As New List(Of String)
    ''' <summary>The front end's reply through ReceiveMsg to a message type, or Nothing for none.</summary>
    Public Reply As Func(Of Integer, String, String) = Function(t, m) Nothing
    Private ReadOnly Steps As New Queue(Of Action(Of Form))
    Private ReadOnly Handled As New HashSet(Of Form)
    Private ReadOnly HandTimer As New Timer With {.Interval = 100}

    Public Sub New(db As String, ParamArray rows As String())
        Me.Db = db
        Exec("master", "IF DB_ID('" & db & "') IS NOT NULL DROP DATABASE " & db)
        Exec("master", "CREATE DATABASE " & db)
        Exec(db, Schema)
        ' tblPJItem, tblPJItemPreReq, the delete trigger and the uspPJ* procedures as 004 creates them
        For Each o As UpgradeDatabase.TableBase In {New UpgradeDatabase.tblPJItem(Nothing, Nothing), New UpgradeDatabase.tblPJItemPreReq(Nothing, Nothing),
                New UpgradeDatabase.trgtblPJItem_Delete(Nothing, Nothing), New UpgradeDatabase.uspPJGetProjectList(Nothing, Nothing),
                New UpgradeDatabase.uspPJGetCollection(Nothing, Nothing), New UpgradeDatabase.uspPJCopyCollection(Nothing, Nothing),
                New UpgradeDatabase.uspPJInsertUpdate(Nothing, Nothing), New UpgradeDatabase.uspPJRefresh(Nothing, Nothing),
                New UpgradeDatabase.uspPJDelete(Nothing, Nothing), New UpgradeDatabase.uspPJReqInsertUpdate(Nothing, Nothing),
                New UpgradeDatabase.uspPJReqDelete(Nothing, Nothing)}
            Exec(db, o.Create_Table_Sql("1.0.76"))
        Next
        For Each r In rows
            Exec(db, r)
        Next
        Pmc = New ProjectManagerControl With {.Dock = DockStyle.Fill}
        AddHandler Pmc.SendMsg, Sub(msgType As Integer, msgId As String, msg As String)
                                    Sent.Add(msgType & "|" & msg)
                                    Dim answer = Reply(msgType, msg)
                                    If answer IsNot Nothing Then Window.BeginInvoke(Sub() Pmc.ReceiveMsg(msgId) = answer)
                                End Sub
        Window.Controls.Add(Pmc)
        Window.Show()
        Pmc.ODBCConnectionString = String.Format("DRIVER=SQL Server;SERVER={0};DATABASE={1};UID=sa;PWD=test", Server, db)
        Pmc.Permission = 2
        AddHandler HandTimer.Tick, AddressOf Hand
        HandTimer.Start()
        Pump(200)
    End Sub

    Public Shared Sub Exec(db As String, sql As String)
        Using c As New SqlConnection(String.Format("Data Source={0};Initial Catalog={1};User ID=sa;Password=test", Server, db))
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Query(sql As String) As DataTable
        Using c As New SqlConnection(String.Format("Data Source={0};Initial Catalog={1};User ID=sa;Password=test", Server, Db))
            c.Open()
            Dim t As New DataTable
            Using a As New SqlDataAdapter(sql, c)
                a.Fill(t)
            End Using
            Return t
        End Using
    End Function

    ''' <summary>An INSERT of one tblPJItem row.</summary>
    Public Shared Function Item(id As String, parent As String, type As ItemType, label As String, value As String, sort As Integer, Optional extra As String = Nothing) As String
        Return String.Format("INSERT INTO tblPJItem (Id, ParentId, IType, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo) VALUES ('{0}', {1}, {2}, '{3}', {4}, {5}, 1, 0, {6})",
                             id, If(parent Is Nothing, "NULL", "'" & parent & "'"), CInt(type), label, If(value Is Nothing, "NULL", "'" & value & "'"), sort, If(extra Is Nothing, "NULL", "N'" & extra & "'"))
    End Function

    ''' <summary>IExtraInfo holding the given name/value pairs, as the part stores them.</summary>
    Public Shared Function Extra(ParamArray pairs As String()) As String
        Dim nv As New NameValuePairs(String.Empty)
        For i = 0 To pairs.Length - 1 Step 2
            nv(pairs(i)) = pairs(i + 1)
        Next
        Return nv.StorageString
    End Function

    Public Shared Sub Pump(ms As Integer)
        Dim until = Date.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Date.Now < until
    End Sub

    ''' <summary>Lets the window run until the condition holds (or 10 s pass).</summary>
    Public Sub WaitFor(condition As Func(Of Boolean))
        Dim until = Date.Now.AddSeconds(10)
        Do Until condition() OrElse Date.Now > until
            Pump(50)
        Loop
    End Sub

    ''' <summary>What the user does in each next dialog that opens, in order.</summary>
    Public Sub Answer(ParamArray actions As Action(Of Form)())
        For Each a In actions
            Steps.Enqueue(a)
        Next
    End Sub

    Private Sub Hand(sender As Object, e As EventArgs)
        Dim open = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible AndAlso Not Handled.Contains(f)).LastOrDefault()
        If open Is Nothing OrElse Steps.Count = 0 Then Return
        Handled.Add(open)
        Dim act = Steps.Dequeue()
        ' Run after this tick: a dialog the action opens runs its own loop, in which this timer
        ' would not tick again while its handler is still running.
        open.BeginInvoke(Sub() act(open))
    End Sub

    ''' <summary>Clicks the dialog's button with that name or text.</summary>
    Public Shared Function Click(button As String) As Action(Of Form)
        Return Sub(f) f.Controls.Find(button, True).Concat(AllControls(f)).OfType(Of Button)().First(Function(b) b.Name = button OrElse b.Text.Replace("&", "") = button).PerformClick()
    End Function

    ''' <summary>Types the text into an InputBox and presses OK.</summary>
    Public Shared Function Type(text As String) As Action(Of Form)
        Return Sub(f)
                   AllControls(f).OfType(Of TextBox)().First().Text = text
                   CType(f.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>A control of the part's window by its name.</summary>
    Public Function Find(Of T As Control)(name As String) As T
        Return CType(Pmc.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>A menu item of the part's context menus by its name (menus are components, not controls).</summary>
    Public Function Menu(name As String) As ToolStripMenuItem
        Dim form = Find(Of Control)("MainProjectForm1")
        Return CType(form.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form, Nothing), ToolStripMenuItem)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        HandTimer.Dispose()
        Window.Dispose()
    End Sub
End Class
