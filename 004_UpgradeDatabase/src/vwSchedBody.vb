''' <summary>
''' Defines, with no version check, a view that gives each tblCustomer row a Subject, Location and
''' Body text beside its CustomerID. A null column adds nothing; otherwise it adds its nvarchar text
''' plus a separator, '-' after CName and char(10)+char(13) elsewhere. For example, CName 'X1' with
''' a null CCompanyName gives the Subject 'X1-'. Body chains CTargetPest, CPhone, JUDF1, CContact,
''' CAltContact and CAltPhone in that order.
''' </summary>
Public Class vwSchedBody
    Inherits TableBase
#Region "Constructors"
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwSchedBody", pSource, pTarget)
        IsView = True
    End Sub
#End Region

#Region "Functions"
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder
        Drop_Object()
        sb.AppendLine("Create View [dbo].[vwSchedBody] ")
        sb.AppendLine("as ")
        sb.AppendLine("Select case when [CName] is null then '' else Convert(nvarchar(max),")
        sb.AppendLine("				[CName]) + '-' end  + case when [CCompanyName] is null then '' else Convert(nvarchar(max),[CCompanyName]) + char(10) + char(13) end  as Subject, case when [CSPostalCode] is null then '' else Convert(nvarchar(max),[CSPostalCode]) + char(10) + char(13) end  as Location , case when [CTargetPest] is null then '' else Convert(nvarchar(max),[CTargetPest]) + char(10) + char(13) end  + case when [CPhone] is null then '' else Convert(nvarchar(max),[CPhone]) + char(10) + char(13) end  + case when [JUDF1] is null then '' else Convert(nvarchar(max),[JUDF1]) + char(10) + char(13) end  + case when [CContact] is null then '' else Convert(nvarchar(max),[CContact]) + char(10) + char(13) end  + case when [CAltContact] is null then '' else Convert(nvarchar(max),[CAltContact]) + char(10) + char(13) end  + case when [CAltPhone] is null then '' else Convert(nvarchar(max),[CAltPhone]) + char(10) + char(13) end   as Body, ")
        sb.AppendLine("				CustomerID from tblCustomer")

        Return sb.ToString
    End Function
#End Region

End Class
