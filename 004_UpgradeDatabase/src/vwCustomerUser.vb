' Builds the CREATE VIEW script for vwCustomerUser with no version gate, so every call runs
' Drop_Object and returns the full text. The view adds the scheduled user's columns to each
' tblCustomer row.
Imports System.Text

Public Class vwCustomerUser
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwCustomerUser", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim l_sb As New StringBuilder

        Drop_Object()

        l_sb.AppendLine("Create view vwCustomerUser")
        l_sb.AppendLine("as")
        l_sb.AppendLine("select  c.*,[UserId],[UInitial],[UIsActive],[UFullName] ,[UDepartment],[ULocation],[UPassword]")
        l_sb.AppendLine("      ,[USMSAddress],[UNotes],[UCompany],[USalutation],[UFirst],[UMiddle],[ULast],[UAddress1]")
        l_sb.AppendLine("      ,[UAddress2],[UAddress3],[UCity],[UState],[UPostal],[UContact],[UPhone],[UFax]")
        l_sb.AppendLine("      ,[UAltPhone],[UAltContact],[UEMail],[UIsVendor]")
        l_sb.AppendLine("      ,[SalesComm],[ProductionComm],[CurrDispositionTime]")
        l_sb.AppendLine("      ,[CurrDispositionStatus],[CurrDispositionDesc] ,[CurrDispositionCListID],[QBEmployee],[raldaViaDevice] ,[UDefaultStartDirections]")
        ' The left outer join keeps customers whose SchedUserId matches no user, and their user
        ' columns come back NULL. Because of c.*, the view's customer columns are fixed when it is
        ' created.
        l_sb.AppendLine("from tblCustomer as c left outer join  tblUser u on  u.Userid = c.SchedUserId")


        Return l_sb.ToString

    End Function
End Class
