' Copies asset-usage rows from the source into a new target tblAssetUsage and turns asset names
' and customer numbers into target GUIDs. Get_Field_List and Select_Data_Sql bring in the source
' usage rows together with the old customer number as OldCustomerId. Build_Sql_For_Record inserts
' each row through a SELECT over tblAssets and tblCustomer, taking AssetID from the asset name.
' CustomerId is still empty at that point. Finally_Do_This fills CustomerId from tblCustomer
' through the staged OldCustomerId. Indexes_And_Foreign_Keys then removes that staging column,
' makes CustomerId required and adds the keys, so it needs the Finally_Do_This update to have run
' first.
Imports MiroRia
Imports System.Text
Imports SSSettings
Imports ObraVan

Public Class tblAssetUsage
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblAssetUsage", pSource, pTarget)
        Me.DependentViews.Add("vwAssetsUsed")

        Me.DependentProcs.Add("uspAppendHistory")
        Me.DependentProcs.Add("uspRescheduleRecurringService")
    End Sub

    ''' <summary>
    ''' OldCustomerId and its index exist only to carry the old customer number from the insert to
    ''' the Finally_Do_This update. CustomerId starts out nullable because the insert never fills
    ''' it.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New StringBuilder
        Dim cnt As Integer

        Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sql.AppendLine("CREATE TABLE [dbo].[tblAssetUsage](")
        sql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblAssetUsage_Id] DEFAULT (newid()),")
        sql.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        sql.AppendLine("    [AssetID] [uniqueidentifier] NOT NULL,")
        sql.AppendLine("    [ULocation] [nvarchar](50) NULL,")
        sql.AppendLine("    [UNotes] [nvarchar](max) NULL,")
        sql.AppendLine("    [UServiced] [smallint] NOT NULL CONSTRAINT [DF_tblAssetUsage_UServiced] DEFAULT ((0)),")
        ' Produces the columns AUUDF1 through AUUDF12, each nvarchar(255) and nullable.
        For cnt = 1 To 12
            sql.AppendLine("    [AUUDF" & cnt.ToString & "] [nvarchar](255) NULL,")
        Next
        sql.AppendLine("    [CreateDateTime] [datetime] NOT NULL CONSTRAINT [DF_tblAssetUsage_CreateDateTime] DEFAULT (getdate()),")
        sql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sql.AppendLine("    [OldCustomerId] [int] NULL,")
        sql.AppendLine("    CONSTRAINT [PK_tblAssetUsage] PRIMARY KEY CLUSTERED ([Id] Asc)) ON [PRIMARY];")

        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblAssetUsage_OldCustomerId] ON [dbo].[tblAssetUsage] ([OldCustomerId] ASC) ON [PRIMARY];")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' The 0 AS OldCustomerId alias adds the staging column to the zero-row schema query, so it is
    ''' mapped to the target column of the same name like any ordinary column.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        Dim sql As String
        Dim flds As New Hashtable

        'The OldCustomerId "field" is not in the source table but is added here so
        'default logic will populate it with a default value and then it can be used below
        'in the Select_Data_Sql override.
        sql = "select top 1 *, 0 as OldCustomerId from [" & Me.TableName & "] where 1 = 2"
        Using dt As DataTable = m_Source.Execute_DataTable(sql)
            For Each dc As DataColumn In dt.Columns
                Select Case dc.ColumnName
                    Case "UCounter" 'Not passing this to target so it will autoincrement
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, ""))
                    ' CListID is not copied, but the record still contains it, and
                    ' Build_Sql_For_Record reads it from the row to select the target customer.
                    Case "CListID" 'Not passing this to target
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, ""))
                    Case Else
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select
            Next
        End Using

        Return flds
    End Function

    ''' <summary>
    ''' Does the same work as the per-column builder for tblAssetPM. AssetID becomes the expression
    ''' a.AssetID. Any other non-null value is bound as a parameter, and DBNull columns are left
    ''' out.
    ''' </summary>
    Protected Overrides Sub Build_Sql_For_Field(ByRef pTxFld As TxField, ByVal pSourceValue As Object)
        Dim val As Object = DBNull.Value
        Dim pVal As String = String.Empty
        Dim include As Boolean = False

        Select Case pTxFld.TargetFieldName
            Case "AssetID"
                pVal = "a.AssetID"
                val = String.Empty
            Case Else
                val = pSourceValue
                include = True
        End Select

        If Not IsDBNull(val) Then
            If pVal = String.Empty Then pVal = Me.m_ParmPrefix & pTxFld.TargetFieldName
            If m_FieldList.Length = 0 Then
                m_FieldList = pTxFld.TargetFieldName
                m_ValueList = pVal
            Else
                m_FieldList &= ", " & pTxFld.TargetFieldName
                m_ValueList &= ", " & pVal
            End If
            If include Then m_Parms.Add(New KeyValuePair(Of String, Object)(pVal, val))
        End If
    End Sub

    ''' <summary>
    ''' Resets the shared lists for this record and passes every mapped column through
    ''' Build_Sql_For_Field. Date values pass only if they are strictly between 1753-01-01 and
    ''' 9999-12-31.
    ''' </summary>
    Protected Overrides Function Build_Sql_For_Record(ByRef pDr As System.Data.DataRow) As String
        Dim sql As StringBuilder

        m_FieldList = String.Empty
        m_ValueList = String.Empty
        m_Parms = New List(Of KeyValuePair(Of String, Object))

        For Each tx As TxField In m_Fields.Values
            If tx.TargetFieldName.Length > 0 AndAlso tx.SourceFieldName.Length > 0 Then
                ' A NULL value reports the type name DBNull. It goes to the Else branch and is
                ' dropped by Build_Sql_For_Field.
                If pDr(tx.SourceFieldName).GetType.Name.ToLower = "datetime" Then
                    If Not IsDBNull(pDr(tx.SourceFieldName)) Then
                        Dim d As Date = CDate(pDr(tx.SourceFieldName))
                        If d > DateSerial(1753, 1, 1) AndAlso d < DateSerial(9999, 12, 31) Then Build_Sql_For_Field(tx, d)
                    End If
                Else
                    Build_Sql_For_Field(tx, pDr(tx.SourceFieldName))
                End If
            End If
        Next

        sql = New StringBuilder
        sql.AppendLine("insert into [" & Me.TableName & "] (" & m_FieldList & ")")
        sql.AppendLine("SELECT " & m_ValueList & " ")
        ' This is a cross join narrowed by the WHERE clause. If the asset name or the CListID has
        ' no target match, nothing is inserted. The selected customer row only filters; it
        ' supplies no value.
        sql.AppendLine("FROM tblAssets AS a, tblCustomer AS c")
        sql.AppendLine("WHERE c.CListID = '" & pDr("CListID").ToString.Replace("'", "''") & "'")
        ' The source AssetID is compared with the target AName. This works because the tblAssets
        ' mapping writes the source AssetID into AName. Single quotes are doubled in both
        ' literals.
        sql.AppendLine("    AND a.AName = '" & pDr("AssetID").ToString.Replace("'", "''") & "';")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Inner joins mean that usage rows whose asset or customer is missing in the source are never
    ''' read. Usage is matched to tblAssets on the source AssetID.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder

        'tblCustomer has to be joined to bring in tblCustomer.CCounter as OldCustomerId to use to populate 
        '[tblAssetUsage].[CustomerId] in the "Finally" event override.
        sql.AppendLine("SELECT au.*, c.CCounter as OldCustomerId")
        sql.AppendLine("FROM (tblAssets AS a INNER JOIN tblAssetUsage AS au ON a.AssetID = au.AssetID)")
        sql.AppendLine("    INNER JOIN tblCustomer AS c ON au.CListID = c.CListID;")

        Return sql.ToString
    End Function

    Public Overrides Function Finally_Do_This() As String
        Dim sql As New StringBuilder

        ' Depends on the target tblCustomer having its own OldCustomerId column. Rows with no
        ' matching customer keep a NULL CustomerId.
        sql.AppendLine("update tblAssetUsage set CustomerId = cu.CustomerId")
        sql.AppendLine("from tblAssetUsage as co inner join tblCustomer as cu on co.OldCustomerId = cu.OldCustomerId;")

        Return sql.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sql As New StringBuilder

        ' The index has to be dropped first, because SQL Server will not drop a column that an
        ' index uses.
        sql.AppendLine("DROP INDEX IX_tblAssetUsage_OldCustomerId ON tblAssetUsage;")
        sql.AppendLine("alter table tblAssetUsage drop column OldCustomerId;")
        ' This fails if the Finally_Do_This update left any CustomerId NULL.
        sql.AppendLine("alter table tblAssetUsage alter column CustomerId [uniqueidentifier] NOT NULL;")

        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblAssetUsage_CustomerId] ON [dbo].[tblAssetUsage] ([CustomerId] ASC) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblAssetUsage_AssetID] ON [dbo].[tblAssetUsage] ([AssetID] ASC) ON [PRIMARY];")

        sql.AppendLine("ALTER TABLE [dbo].[tblAssetUsage]  WITH CHECK ADD  CONSTRAINT [FK_tblAssetUsage_tblAssets] FOREIGN KEY([AssetID])")
        sql.AppendLine("REFERENCES [dbo].[tblAssets]([AssetID]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblAssetUsage] CHECK CONSTRAINT [FK_tblAssetUsage_tblAssets];")

        sql.AppendLine("ALTER TABLE [dbo].[tblAssetUsage]  WITH CHECK ADD  CONSTRAINT [FK_tblAssetUsage_tblCustomer] FOREIGN KEY([CustomerId])")
        sql.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblAssetUsage] CHECK CONSTRAINT [FK_tblAssetUsage_tblCustomer];")

        Return sql.ToString
    End Function
End Class
