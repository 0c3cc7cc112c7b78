''' <summary>
''' Builds the scripts that move contact rows into a new tblContact keyed by uniqueidentifier, and
''' relinks each contact to its customer through the temporary integer column OldCustomerId.
''' Select_Data_Sql reads one counter range of source contacts and gives each row its customer's old
''' counter. Finally_Do_This turns that counter into CustomerId. Indexes_And_Foreign_Keys then drops
''' the temporary column, so Finally_Do_This must run before it.
''' </summary>
Public Class tblContact
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblContact", pSource, pTarget)

        ' ACCounter is the source column that Select_Data_Sql uses to limit each read to the range
        ' m_CounterStart to m_CounterStop.
        m_CounterField = "ACCounter"
    End Sub


    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblContact](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblContact_Id]  DEFAULT (newid()),")
        sb.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [ACName] [nvarchar](50) NULL,")
        sb.AppendLine("    [ACType] [nvarchar](50) NULL,")
        sb.AppendLine("    [ACPhone] [nvarchar](50) NULL,")
        sb.AppendLine("    [OldCustomerId] [int] NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblContact] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY]")

        '--- Add the necessary indexes.
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContact_OldCustomerId] ON [dbo].[tblContact] ([OldCustomerId] ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function

    Protected Overrides Function Get_Field_List() As Hashtable
        Dim rtn As New Hashtable
        Dim Sql As String

        ' The where 1 = 2 filter returns no rows, so only the column schema comes back; the
        ' constant OldCustomerId column is added so that it maps to itself in the list.
        Sql = "select top 1 *, 0 as OldCustomerId from [" & TableName & "] where 1 = 2"

        Using DtTable As DataTable = m_Source.Execute_DataTable(Sql)
            For Each dc As DataColumn In DtTable.Columns
                Select Case dc.ColumnName
                    Case "ACCounter", "CListID"                                             ' Don't bring over these field - CListId pertains to 'parent' lists.
                        ' String.Empty as the target is how these two columns are set apart from
                        ' the ones that are mapped by their own name.
                        rtn.Add(dc.ColumnName, New TxField(dc.ColumnName, String.Empty))
                    Case Else
                        rtn.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select
            Next
        End Using

        Return rtn
    End Function


    Protected Overrides Function Select_Data_Sql() As String
        Dim sb As New Text.StringBuilder

        '--- Gather any child customers.
        sb.AppendLine("SELECT h.*, c.CCounter as OldCustomerId")
        ' This branch takes contacts whose customer has a parent; the join on p only checks that
        ' the parent exists, and OldCustomerId is still the contact's own customer counter, not
        ' the parent's.
        sb.AppendLine("FROM (tblContact AS h INNER JOIN tblCustomer AS c ON h.CListID = c.CListID)")
        sb.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID")
        ' Both bounds are concatenated straight into the text and between is inclusive, so with
        ' m_CounterStart 1 and m_CounterStop 500 the contacts with ACCounter 1 through 500 are
        ' read.
        sb.AppendLine("where h.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & "")

        sb.AppendLine("union all")

        '--- Gather the regular customers.
        sb.AppendLine("SELECT h.*, c.CCounter as OldCustomerId")
        sb.AppendLine("FROM tblContact AS h INNER JOIN tblCustomer AS c ON h.CListID = c.CListID")
        ' This branch takes contacts whose customer has no parent; a contact whose customer's
        ' CParentRefID names no existing customer matches neither branch.
        sb.AppendLine("WHERE c.CParentRefID is null and h.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & ";")

        Return sb.ToString
    End Function

    Public Overrides Function Finally_Do_This() As String
        Dim sb As New Text.StringBuilder

        sb.AppendLine("update tblContact set CustomerId = cu.CustomerId")
        ' This needs tblCustomer to still hold its OldCustomerId values; a contact with no
        ' matching customer keeps a null CustomerId.
        sb.AppendLine("from tblContact as h inner join tblCustomer as cu on h.OldCustomerId = cu.OldCustomerId;")

        Return sb.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sb As New Text.StringBuilder

        '--- Now remove the holding field.
        sb.AppendLine("DROP INDEX IX_tblContact_OldCustomerId ON tblContact;")
        ' SQL Server will not drop a column that an index still uses, so the index drop above must
        ' come first.
        sb.AppendLine("alter table tblContact drop column OldCustomerId;")
        ' This fails if any row still has a null CustomerId after Finally_Do_This.
        sb.AppendLine("alter table tblContact alter column CustomerId [uniqueidentifier] NOT NULL;")

        '--- Add the necessary indexes.
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContact_CustomerId] ON [dbo].[tblContact] ([CustomerId] ASC) ON [PRIMARY];")

        '--- Add the foreign key relationship.
        sb.AppendLine("ALTER TABLE [dbo].[tblContact]  WITH CHECK ADD  CONSTRAINT [FK_tblContact_tblCustomer_CustomerId] FOREIGN KEY([CustomerId])")
        sb.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblContact] CHECK CONSTRAINT [FK_tblContact_tblCustomer_CustomerId];")

        Return sb.ToString
    End Function
End Class
