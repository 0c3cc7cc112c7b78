Public Class uspInitizeWorkForce
    Inherits TableBase
#Region "Constructors"
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspInitizeWorkForce", pSource, pTarget)
        IsProc = True
    End Sub
#End Region

#Region "Functions"
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder
        Drop_Object()
        ' The header is only a SQL comment; it stamps the current local time and the passed
        ' version into the script text.
        sb.AppendLine("/****** Object:  StoredProcedure " + TableName + "    Script Date: " + System.DateTime.Now.ToString + "   Version: " + pCheckVerision + " ******/")



        sb.AppendLine("CREATE procedure [dbo].[uspInitizeWorkForce]")
        sb.AppendLine("as")
        sb.AppendLine("")
        sb.AppendLine("Declare @t table(Id uniqueidentifier)")
        sb.AppendLine("")
        ' Replays activities only when raldaVia_Workforce is empty, so running this again does not
        ' double counts or fuel totals.
        sb.AppendLine("if not Exists(Select * from raldaVia_Workforce)")
        sb.AppendLine("begin")
        sb.AppendLine("	insert @t select id from dbo.raldaVia_Activity ")
        sb.AppendLine("	order by ActivityTimestamp ")
        sb.AppendLine("	declare @Id uniqueidentifier")
        sb.AppendLine("	while exists(Select * from @t)")
        sb.AppendLine("	begin")
        sb.AppendLine("		Select top 1 @Id = ID from @t")
        ' Each id is removed from @t before its update runs, so every pass shrinks @t and the loop
        ' ends once @t is empty.
        sb.AppendLine("		delete @t where ID = @id")
        sb.AppendLine("		execute uspUpdateWorkForce @id")
        sb.AppendLine("	End")
        sb.AppendLine("end")


        Return sb.ToString
    End Function
#End Region

End Class
