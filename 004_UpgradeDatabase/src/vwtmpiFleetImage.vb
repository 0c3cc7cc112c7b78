Public Class vwtmpiFleetImage
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmpiFleetImage", pSource, pTarget)
        Me.IsView = True
    End Sub
    ''' <summary>
    ''' This is a plain projection of dbo.raldaVia_Image. CustomerId and SchedDate are kept so it can
    ''' be filtered by work order like the other vwtmp views.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        Drop_Object()
        b.AppendLine("CREATE view [dbo].[vwtmpiFleetImage]")
        b.AppendLine("as")
        b.AppendLine("SELECT [Id]")
        b.AppendLine("      ,[CustomerId]")
        b.AppendLine("      ,[HandsetNumber]")
        b.AppendLine("     ,[ZSignature]")
        b.AppendLine("     ,[SchedDate]  ")
        b.AppendLine("     from dbo.raldaVia_Image")
        Return b.ToString()
    End Function
End Class
