' Builds the CREATE VIEW script for vwFleetJobs and recreates it on every call, since there is no
' version gate. The view lists each scheduled appointment of an active, undeleted customer as one
' row with a single SchedUserId. It combines four sources: the customer's own schedule, custom
' dates, extra assigned users on the customer schedule, and assigned users on each custom date.
' CreatedID and CreateTable tell callers which row produced the entry.
Imports System.Text
Public Class vwFleetJobs
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwFleetJobs", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim l_sb As New StringBuilder

        Drop_Object()

        l_sb.AppendLine("CREATE view vwFleetJobs as")
        l_sb.AppendLine("")
        ' UNION matches columns by position and takes names from this first SELECT, so any column
        ' added here must be added at the same place in all four branches.
        l_sb.AppendLine("SELECT c.CustomerId as CreatedID,'tblCustomer' as CreateTable,c.CustomerId,c.CListID, c.ParentID,c.CName, COALESCE (c.CSalutation, '') as CSalutation, ")
        l_sb.AppendLine("		COALESCE (c.CFirstName,'') as CFirstName, COALESCE (c.CLastName,'') AS CLastName, c.CSAddr1, c.CSAddr2, c.CSCity , c.CSState , c.CSPostalCode, c.CCompanyName, ")
        l_sb.AppendLine("			c.CJobTypeRef, c.SchedStart,  c.SchedDate,c.SchedEnd,c.SchedUserId,c.CJobStatus,c.Deleted,c.CIsActive,c.RecordType,c.TmTravelStart,c.TmTravelEnd,c.TmJobStart,c.TmJobEnd,c.TmOtherStart,c.TmOtherEnd,c.TmTravelMins,c.TmJobMins,c.TmOtherMins,c.TmOtherDesc")
        l_sb.AppendLine("FROM tblCustomer c")
        l_sb.AppendLine("WHERE  ")
        l_sb.AppendLine("	c.Deleted=0  AND ")
        ' CIsActive = -1 is the active value here, and 0 or any other value is excluded.
        ' SchedUserId > 0 also drops NULL and 0, i.e. unscheduled jobs.
        l_sb.AppendLine("	c.CIsActive=-1 and")
        l_sb.AppendLine("	c.SchedUserId >0")
        l_sb.AppendLine("	")
        ' Plain UNION removes rows that are identical across all columns, whereas UNION ALL would
        ' keep them.
        l_sb.AppendLine("union	")
        l_sb.AppendLine("	")
        l_sb.AppendLine("	SELECT cu.Id as CreatedID,'tblJobCustomDates' as CreateTable,c.CustomerId, c.CListID,c.ParentID,c.CName, COALESCE (c.CSalutation, '') as CSalutation, ")
        l_sb.AppendLine("			COALESCE (c.CFirstName,'') as CFirstName, COALESCE (c.CLastName,'') AS CLastName, c.CSAddr1, c.CSAddr2, c.CSCity , c.CSState , c.CSPostalCode, c.CCompanyName, ")
        ' Custom date fields are renamed to the Sched* names so they line up with the first
        ' branch.
        l_sb.AppendLine("				c.CJobTypeRef, cu.CustomStart as SchedStart,  cu.CustomDate  as SchedDate,cu.CustomEnd  as SchedEnd,cu.CustomUserId as SchedUserId ,c.CJobStatus,c.Deleted,c.CIsActive,c.RecordType,")
        l_sb.AppendLine("				cu.TmTravelStart,cu.TmTravelEnd,cu.TmJobStart,cu.TmJobEnd,cu.TmOtherStart,cu.TmOtherEnd,cu.TmTravelMins,cu.TmJobMins,cu.TmOtherMins,cu.TmOtherDesc")
        l_sb.AppendLine("	FROM tblCustomer c join tblJobCustomDates cu on c.CustomerId = cu.CustomerId ")
        l_sb.AppendLine("	WHERE  ")
        l_sb.AppendLine("		c.Deleted=0  AND ")
        l_sb.AppendLine("		c.CIsActive=-1 and")
        l_sb.AppendLine("		cu.CustomUserId >0")
        l_sb.AppendLine("		")
        l_sb.AppendLine("	union	")
        l_sb.AppendLine("	")
        ' Assignment rows leave CreateTable empty, and that blank value is the only way callers
        ' can tell them from the two schedule sources.
        l_sb.AppendLine("	SELECT ja.id as CreatedID, '' as CreateTable,c.CustomerId,c.CListID, c.ParentID,c.CName, COALESCE (c.CSalutation, '') as CSalutation, ")
        l_sb.AppendLine("			COALESCE (c.CFirstName,'') as CFirstName, COALESCE (c.CLastName,'') AS CLastName, c.CSAddr1, c.CSAddr2, c.CSCity , c.CSState , c.CSPostalCode, c.CCompanyName, ")
        l_sb.AppendLine("				c.CJobTypeRef, c.SchedStart,  c.SchedDate,c.SchedEnd, ja.UserId as SchedUserId  ,c.CJobStatus,c.Deleted,c.CIsActive,c.RecordType ,")
        l_sb.AppendLine("				c.TmTravelStart,c.TmTravelEnd,c.TmJobStart,c.TmJobEnd,c.TmOtherStart,c.TmOtherEnd,c.TmTravelMins,c.TmJobMins,c.TmOtherMins,c.TmOtherDesc")
        l_sb.AppendLine("	FROM tblCustomer c join dbo.tblJobAssigns ja on c.CustomerId = ja.CustomerId ")
        l_sb.AppendLine("	WHERE  ")
        l_sb.AppendLine("		c.Deleted=0  AND ")
        l_sb.AppendLine("		c.CIsActive=-1 and ")
        l_sb.AppendLine("		ja.UserId >0")
        l_sb.AppendLine("	")
        l_sb.AppendLine("	union")
        l_sb.AppendLine("		")
        l_sb.AppendLine("	SELECT ja.id as CreatedID, '' as CreateTable,c.CustomerId, c.CListID,c.ParentID,c.CName, COALESCE (c.CSalutation, '') as CSalutation, ")
        l_sb.AppendLine("			COALESCE (c.CFirstName,'') as CFirstName, COALESCE (c.CLastName,'') AS CLastName, c.CSAddr1, c.CSAddr2, c.CSCity , c.CSState , c.CSPostalCode, c.CCompanyName, ")
        l_sb.AppendLine("				c.CJobTypeRef, cu.CustomStart as SchedStart,  cu.CustomDate  as SchedDate,cu.CustomEnd  as SchedEnd, ja.UserId as SchedUserId   ,c.CJobStatus,c.Deleted,c.CIsActive,c.RecordType,")
        l_sb.AppendLine("				cu.TmTravelStart,cu.TmTravelEnd,cu.TmJobStart,cu.TmJobEnd,cu.TmOtherStart,cu.TmOtherEnd,cu.TmTravelMins,cu.TmJobMins,cu.TmOtherMins,cu.TmOtherDesc")
        ' Every custom date of a customer is paired with every assignment of that customer, e.g. 2
        ' custom dates and 3 assigned users give 6 rows.
        l_sb.AppendLine("	FROM tblCustomer c join tblJobCustomDates cu on c.CustomerId = cu.CustomerId join dbo.tblJobAssigns ja on c.CustomerId = ja.CustomerId ")
        l_sb.AppendLine("	WHERE  ")
        l_sb.AppendLine("		c.Deleted=0  AND ")
        l_sb.AppendLine("		c.CIsActive=-1 and")
        l_sb.AppendLine("		ja.UserId >0")


        Return l_sb.ToString()
    End Function
End Class
