' Builds a view that lists each column of each object in sysobjects. Each row gives the column's
' name, a type label derived from its syscolumns type code, a length, its column order and the raw
' type code.
Imports System.Text

Public Class vwColumnFields
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwColumnFields", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New StringBuilder
        Drop_Object()
        b.AppendLine("CREATE view [dbo].[vwColumnFields] AS")
        b.AppendLine("select o.Name as TableName,c.Name,case when c.xtype = 56 then 'Long '")
        b.AppendLine("			when c.xtype = 52 then 'Number'")
        b.AppendLine("			when c.xtype = 48 then 'byte'")
        b.AppendLine("			when c.xtype = 60 then 'decimal'")
        b.AppendLine("			when c.xtype = 108 then 'decimal'")
        b.AppendLine("			when c.xtype = 106 then 'Currency'")
        b.AppendLine("			when c.xtype = 231 then 'Text'")
        b.AppendLine("			when c.xtype = 167 then 'Text'")
        b.AppendLine("			when c.xtype = 36 then 'Guid'")
        b.AppendLine("			when c.xtype = 35 then 'Text'")
        b.AppendLine("			when c.xtype = 104 then 'bool'")
        b.AppendLine("			when c.xtype = 99 then 'Memo'")
        b.AppendLine("			when c.xtype = 189 then 'Binary'")
        b.AppendLine("			When c.xtype = 34 then 'Image'")
        ' Any type code not listed above is labelled 'DateTime'.
        b.AppendLine("			else")
        b.AppendLine("				'DateTime'")
        b.AppendLine("			 end  as Datatype,")
        ' syscolumns reports length in bytes. For type 231 it is halved, so a column stored as 100
        ' bytes shows a Length of 50, while every other type keeps its byte length.
        b.AppendLine("			case when c.xtype = 231 then c.length/2 else c.length end as [Length],")
        b.AppendLine("			c.Colid as ColumnOrder, c.xtype		")
        b.AppendLine("from syscolumns c join sysobjects o on c.id=o.id ")
        ' Columns of type 189 never appear in the view.
        b.AppendLine("Where c.xtype <> 189")
        Return b.ToString()
    End Function
End Class
