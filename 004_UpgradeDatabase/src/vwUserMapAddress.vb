''' <summary>
''' Defines, with no version check, a view of a starting address for each user. When
''' UDefaultStartDirections is 0, the row takes the tblSetup address labeled 'Office'; otherwise it
''' takes the user's own address and UInitial. The country comes from fnCountryFromZip on whichever
''' zip was chosen. tblSetup and tblUser are cross joined, giving one row per user per setup row.
''' The union adds one 'Office' row with SchedUserId 0 and removes exact duplicates.
''' </summary>
Public Class vwUserMapAddress
    Inherits TableBase
#Region "Constructors"
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwUserMapAddress", pSource, pTarget)
        IsView = True
    End Sub
#End Region

#Region "Functions"

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder
        Drop_Object()

        sb.AppendLine("create view vwUserMapAddress as ")
        sb.AppendLine("   Select u.UserId as SchedUserId, ")
        sb.AppendLine("       case when UDefaultStartDirections = 0 then 'Office' else u.UInitial end as sCompany,")
        sb.AppendLine("       case when UDefaultStartDirections = 0 then s.sAddress1 else u.UAddress1 end as sAddress1,")
        sb.AppendLine("       case when UDefaultStartDirections = 0 then s.sAddress2 else u.UAddress2 end as sAddress2,")
        sb.AppendLine("       case when UDefaultStartDirections = 0 then s.sCity else u.UCity end as sCity,")
        sb.AppendLine("       case when UDefaultStartDirections = 0 then s.sState else u.UState end as sState,")
        sb.AppendLine("       case when UDefaultStartDirections = 0 then s.sZip else u.uPostal end as sZip,")
        sb.AppendLine("       case when UDefaultStartDirections = 0 then dbo.fnCountryFromZip(s.sZip) else dbo.fnCountryFromZip(u.uPostal) end as sCountry ")
        sb.AppendLine("  from tblSetup s,tblUser u")
        sb.AppendLine("union")
        sb.AppendLine("  Select top 1 0 as [SchedUserId],'Office' as sCompany,sAddress1,sAddress2,sCity,sState,sZip,dbo.fnCountryFromZip(sZip) as sCountry from tblSetup")
        Return sb.ToString
    End Function

#End Region

End Class
