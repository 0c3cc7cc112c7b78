' Rebuilds the call results lookup table and fills it either from the source rows or from a fixed
' starter list. Get_Field_List copies every source column by name except RID, and Select_Data_Sql
' reads only rows that have a description. Insert_Initial_Data writes ten rows straight to the
' target instead of returning script text like the other methods.
Imports MiroRia

Public Class tblCallResults
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblCallResults", pSource, pTarget)

        Me.UseDefaultIfNull = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim vSection As New System.Text.StringBuilder

        Drop_Object()

        vSection.AppendLine("SET ANSI_NULLS ON;")
        vSection.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSection.AppendLine("CREATE TABLE [dbo].[tblCallResults](")
        vSection.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblCallResults_Id]  DEFAULT (newid()),")
        ' RDescription has no default, so every insert must supply it, while the other three
        ' columns fall back to 0, 'x' and 0.
        vSection.AppendLine("    [RDescription] [nvarchar](50) NOT NULL,")
        vSection.AppendLine("    [RQty] [smallint] NOT NULL CONSTRAINT [DF_tblCallResults_RQty]  DEFAULT ((0)),")
        vSection.AppendLine("    [RInterval] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblCallResults_RInterval]  DEFAULT ('x'),")
        vSection.AppendLine("    [RComplete] [smallint] NOT NULL CONSTRAINT [DF_tblCallResults_RComplete]  DEFAULT ((0)),")
        vSection.AppendLine("    CONSTRAINT [PK_tblCallResults] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY]")

        Return vSection.ToString

    End Function

    Protected Overrides Function Get_Field_List() As Hashtable

        Dim vFieldList As New Hashtable

        ' The 1 = 2 condition returns no rows, so only the column list is read from the source.
        Dim vSelectSql As String = "select top 1 * from [" & TableName & "] where 1 = 2"

        Using v_DataTable As DataTable = m_Source.Execute_DataTable(vSelectSql)

            For Each vColumn As DataColumn In v_DataTable.Columns

                Select Case vColumn.ColumnName
                    ' RID gets an empty target name, since the target key is a newid() Id rather
                    ' than a copied value.
                    Case "RID"
                        vFieldList.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, String.Empty))

                    Case Else
                        vFieldList.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, vColumn.ColumnName))
                End Select

            Next

        End Using

        Return vFieldList

    End Function

    Protected Overrides Function Select_Data_Sql() As String

        Dim vSelectStmt As New System.Text.StringBuilder

        vSelectStmt.AppendLine("SELECT *")
        vSelectStmt.AppendLine("FROM tblCallResults")
        ' Concatenating an empty string turns a null description into an empty one, so rows with a
        ' null or an empty RDescription are both excluded.
        vSelectStmt.AppendLine("WHERE RDescription & '' <> '';")

        Return vSelectStmt.ToString

    End Function

    Public Overrides Sub Insert_Initial_Data()

        Dim vSection As New System.Text.StringBuilder

        ' Each row pairs a description with an RQty count and an RInterval code. Only Wrong Number
        ' and Completed Call have RComplete set to -1; the rest have 0.
        vSection.AppendLine("insert into tblCallResults (RDescription, RQty, RInterval, RComplete) values ('Wrong Number',0,'x',-1);")
        vSection.AppendLine("insert into tblCallResults (RDescription, RQty, RInterval, RComplete) values ('Busy',15,'n',0);")
        vSection.AppendLine("insert into tblCallResults (RDescription, RQty, RInterval, RComplete) values ('No Answer',2,'d',0);")
        vSection.AppendLine("insert into tblCallResults (RDescription, RQty, RInterval, RComplete) values ('Callback - Tomorrow',1,'d',0);")
        vSection.AppendLine("insert into tblCallResults (RDescription, RQty, RInterval, RComplete) values ('Callback - 1 Week',1,'ww',0);")
        vSection.AppendLine("insert into tblCallResults (RDescription, RQty, RInterval, RComplete) values ('Callback - 2 Weeks',2,'ww',0);")
        vSection.AppendLine("insert into tblCallResults (RDescription, RQty, RInterval, RComplete) values ('Completed Call',0,'x',-1);")
        vSection.AppendLine("insert into tblCallResults (RDescription, RQty, RInterval, RComplete) values ('Callback - 1 Month',1,'m',0);")
        vSection.AppendLine("insert into tblCallResults (RDescription, RQty, RInterval, RComplete) values ('Callback - Custom',0,'u',0);")
        vSection.AppendLine("insert into tblCallResults (RDescription, RQty, RInterval, RComplete) values ('Left Message',0,'u',0);")

        ' Runs at once against the target as a single batch of ten inserts. Nothing checks for
        ' existing descriptions, so a second call adds all ten rows again.
        m_Target.Execute_Sql(vSection.ToString)

    End Sub

End Class
