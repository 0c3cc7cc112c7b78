''' <summary>
''' Defines the tables for a database upgrade. Each class is a TableBase subclass built from a
''' source and a target Database and named by its table. The nine offline_ classes only supply a
''' CREATE TABLE script: a GUID surrogate key, an OfflineUserId, one key column of the tracked row
''' and an 8-byte RowVer, plus two nonclustered indexes. tblAssetDownTime and tblAssetMileageHrs
''' also copy data. Select_Data_Sql reads source rows joined to assets and users, and Get_Field_List
''' maps source columns to target columns. Build_Sql_For_Record turns each row into an INSERT ...
''' SELECT with parameters for the values, looking up the asset GUID by name in tblAssets, and
''' Indexes_And_Foreign_Keys supplies the AssetID index and the foreign key to tblAssets.
''' </summary>
Public Class offline_tblJobCustomDates
    Inherits TableBase

#Region " Constructor "

    ''' <summary>
    ''' Hands the table name and both databases to TableBase, then sets IsNewTable; neither asset
    ''' table further down sets that flag in its constructor.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("offline_tblJobCustomDates", pSource, pTarget)
        IsNewTable = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' Drop_Object runs as soon as the script is requested, before any of the returned SQL is
    ''' executed, so calling this method has an effect even if the text is never run. The PK column
    ''' is filled by newid(), so inserts may omit it, but RowVer has no default and every insert
    ''' must supply it.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[offline_tblJobCustomDates](")
        sbSql.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblJobCustomDates_PK] DEFAULT (newid()),")
        sbSql.AppendLine("    [OfflineUserId] [int] NOT NULL,")
        sbSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
        sbSql.AppendLine("    [RowVer] [binary](8) NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_offline_tblJobCustomDates] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
        ' ANSI_PADDING OFF comes after CREATE TABLE, so it governs the later statements in the
        ' batch, not the columns just created.
        sbSql.AppendLine("SET ANSI_PADDING OFF;")
        ' Each lookup column gets its own index, because the clustered PK holds only generated
        ' GUIDs.
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblJobCustomDates_OfflineUserId] ON [dbo].[offline_tblJobCustomDates] ([OfflineUserId] ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblJobCustomDates_Id] ON [dbo].[offline_tblJobCustomDates] ([Id] ASC) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

End Class

Public Class offline_tblJobItem
    Inherits TableBase

#Region " Constructor "

    ''' <summary>
    ''' Same constructor pattern as offline_tblJobCustomDates; only the table name passed to
    ''' TableBase differs.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("offline_tblJobItem", pSource, pTarget)
        IsNewTable = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' Same layout as offline_tblJobCustomDates with Id as the tracked key; only the table,
    ''' constraint and index names differ.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[offline_tblJobItem](")
        sbSql.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblJobItem_PK] DEFAULT (newid()),")
        sbSql.AppendLine("    [OfflineUserId] [int] NOT NULL,")
        sbSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
        sbSql.AppendLine("    [RowVer] [binary](8) NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_offline_tblJobItem] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
        sbSql.AppendLine("SET ANSI_PADDING OFF;")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblJobItem_OfflineUserId] ON [dbo].[offline_tblJobItem] ([OfflineUserId] ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblJobItem_Id] ON [dbo].[offline_tblJobItem] ([Id] ASC) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

End Class

Public Class offline_tblMarketing
    Inherits TableBase

#Region " Constructor "

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("offline_tblMarketing", pSource, pTarget)
        IsNewTable = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' Same layout as the classes above, but the tracked key column is MarketingId, and its index
    ''' is named after it.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[offline_tblMarketing](")
        sbSql.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblMarketing_PK] DEFAULT (newid()),")
        sbSql.AppendLine("    [OfflineUserId] [int] NOT NULL,")
        sbSql.AppendLine("    [MarketingId] [uniqueidentifier] NOT NULL,")
        sbSql.AppendLine("    [RowVer] [binary](8) NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_offline_tblMarketing] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
        sbSql.AppendLine("SET ANSI_PADDING OFF;")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblMarketing_OfflineUserId] ON [dbo].[offline_tblMarketing] ([OfflineUserId] ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblMarketing_MarketingId] ON [dbo].[offline_tblMarketing] ([MarketingId] ASC) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

End Class

Public Class offline_tblQASurveyQuestions
    Inherits TableBase

#Region " Constructor "

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("offline_tblQASurveyQuestions", pSource, pTarget)
        IsNewTable = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' The tracked key here is QID, an int rather than a uniqueidentifier.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[offline_tblQASurveyQuestions](")
        sbSql.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblQASurveyQuestions_PK] DEFAULT (newid()),")
        sbSql.AppendLine("    [OfflineUserId] [int] NOT NULL,")
        sbSql.AppendLine("    [QID] [int] NOT NULL,")
        sbSql.AppendLine("    [RowVer] [binary](8) NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_offline_tblQASurveyQuestions] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
        sbSql.AppendLine("SET ANSI_PADDING OFF;")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblQASurveyQuestions_OfflineUserId] ON [dbo].[offline_tblQASurveyQuestions] ([OfflineUserId] ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblQASurveyQuestions_QID] ON [dbo].[offline_tblQASurveyQuestions] ([QID] ASC) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

End Class

Public Class offline_tblSalesTax
    Inherits TableBase

#Region " Constructor "

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("offline_tblSalesTax", pSource, pTarget)
        IsNewTable = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' The tracked key is CItemSalesTaxRef, an nvarchar(31) NOT NULL, so the tracked reference is
    ''' limited to 31 characters and cannot be null.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[offline_tblSalesTax](")
        sbSql.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblSalesTax_PK] DEFAULT (newid()),")
        sbSql.AppendLine("    [OfflineUserId] [int] NOT NULL,")
        sbSql.AppendLine("    [CItemSalesTaxRef] [nvarchar](31) NOT NULL,")
        sbSql.AppendLine("    [RowVer] [binary](8) NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_offline_tblSalesTax] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
        sbSql.AppendLine("SET ANSI_PADDING OFF;")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblSalesTax_OfflineUserId] ON [dbo].[offline_tblSalesTax] ([OfflineUserId] ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblSalesTax_CItemSalesTaxRef] ON [dbo].[offline_tblSalesTax] ([CItemSalesTaxRef] ASC) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

End Class

Public Class offline_tblSetup
    Inherits TableBase

#Region " Constructor "

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("offline_tblSetup", pSource, pTarget)
        IsNewTable = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' The tracked key is the int SCounter.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[offline_tblSetup](")
        sbSql.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblSetup_PK] DEFAULT (newid()),")
        sbSql.AppendLine("    [OfflineUserId] [int] NOT NULL,")
        sbSql.AppendLine("    [SCounter] [int] NOT NULL,")
        sbSql.AppendLine("    [RowVer] [binary](8) NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_offline_tblSetup] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
        sbSql.AppendLine("SET ANSI_PADDING OFF;")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblSetup_OfflineUserId] ON [dbo].[offline_tblSetup] ([OfflineUserId] ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblSetup_SCounter] ON [dbo].[offline_tblSetup] ([SCounter] ASC) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

End Class

Public Class offline_tblSetup2
    Inherits TableBase

#Region " Constructor "

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("offline_tblSetup2", pSource, pTarget)
        IsNewTable = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' Identical to offline_tblSetup except for the table, constraint and index names.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[offline_tblSetup2](")
        sbSql.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblSetup2_PK] DEFAULT (newid()),")
        sbSql.AppendLine("    [OfflineUserId] [int] NOT NULL,")
        sbSql.AppendLine("    [SCounter] [int] NOT NULL,")
        sbSql.AppendLine("    [RowVer] [binary](8) NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_offline_tblSetup2] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
        sbSql.AppendLine("SET ANSI_PADDING OFF;")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblSetup2_OfflineUserId] ON [dbo].[offline_tblSetup2] ([OfflineUserId] ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblSetup2_SCounter] ON [dbo].[offline_tblSetup2] ([SCounter] ASC) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

End Class

Public Class offline_tblTimeTracking
    Inherits TableBase

#Region " Constructor "

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("offline_tblTimeTracking", pSource, pTarget)
        IsNewTable = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' Same columns as offline_tblJobItem, with the uniqueidentifier Id as the tracked key.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[offline_tblTimeTracking](")
        sbSql.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblTimeTracking_PK] DEFAULT (newid()),")
        sbSql.AppendLine("    [OfflineUserId] [int] NOT NULL,")
        sbSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
        sbSql.AppendLine("    [RowVer] [binary](8) NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_offline_tblTimeTracking] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
        sbSql.AppendLine("SET ANSI_PADDING OFF;")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblTimeTracking_OfflineUserId] ON [dbo].[offline_tblTimeTracking] ([OfflineUserId] ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblTimeTracking_Id] ON [dbo].[offline_tblTimeTracking] ([Id] ASC) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

End Class

Public Class offline_tblUser
    Inherits TableBase

#Region " Constructor "

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("offline_tblUser", pSource, pTarget)
        IsNewTable = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' The tracked key is the int UserId, which is indexed separately from OfflineUserId.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[offline_tblUser](")
        sbSql.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblUser_PK] DEFAULT (newid()),")
        sbSql.AppendLine("    [OfflineUserId] [int] NOT NULL,")
        sbSql.AppendLine("    [UserId] [int] NOT NULL,")
        sbSql.AppendLine("    [RowVer] [binary](8) NOT NULL,")
        sbSql.AppendLine("    CONSTRAINT [PK_offline_tblUser] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
        sbSql.AppendLine("SET ANSI_PADDING OFF;")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblUser_OfflineUserId] ON [dbo].[offline_tblUser] ([OfflineUserId] ASC) ON [PRIMARY];")
        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblUser_UserId] ON [dbo].[offline_tblUser] ([UserId] ASC) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

End Class

''' <summary>
''' Migrates asset downtime rows. It reads them from the source with the user resolved from
''' initials, leaves out the source-only columns and inserts each row into the target with the asset
''' GUID looked up by asset name.
''' </summary>
Public Class tblAssetDownTime
    Inherits TableBase

#Region " Constructor "

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblAssetDownTime", pSource, pTarget)
        ' Sets UseDefaultIfNull, which this constructor does and the offline classes and
        ' tblAssetMileageHrs do not.
        UseDefaultIfNull = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' Unlike the offline tables, every NOT NULL column except AssetID has a default (newid(),
    ''' getdate() or 0). An insert that omits DDate, UserID or DHours therefore still succeeds, and
    ''' Build_Sql_For_Field depends on this by leaving out null values.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[tblAssetDownTime](")
        sbSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblAssetDownTime_Id]  DEFAULT (newid()),")
        sbSql.AppendLine("    [AssetID] [uniqueidentifier] NOT NULL,")
        sbSql.AppendLine("    [DDate] [datetime] NOT NULL CONSTRAINT [DF_tblAssetDownTime_DDate]  DEFAULT (getdate()),")
        sbSql.AppendLine("    [UserID] [int] NOT NULL CONSTRAINT [DF_tblAssetDownTime_UserID]  DEFAULT ((0)),")
        sbSql.AppendLine("    [DReason] [nvarchar](255) NULL,")
        sbSql.AppendLine("    [DHours] [float] NOT NULL CONSTRAINT [DF_tblAssetDownTime_DHours]  DEFAULT ((0)),")
        sbSql.AppendLine("    CONSTRAINT [PK_tblAssetDownTime] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

#Region " Get Field List "

    ''' <summary>
    ''' The where 1 = 2 filter returns no rows, so only the column schema of the source table is
    ''' read. The literal 0 as UserID adds a UserID column, which Select_Data_Sql later fills from
    ''' tblUser. Each entry is keyed by source column name and holds the source and target names.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As System.Collections.Hashtable
        Dim myResults As New System.Collections.Hashtable
        Dim sSql As String = "select top 1 *, 0 as UserID from [" & Me.TableName & "] where 1 = 2"

        Using dt As DataTable = m_Source.Execute_DataTable(sSql)
            For Each dc As DataColumn In dt.Columns
                Select Case dc.ColumnName
                    ' An empty target name makes Build_Sql_For_Record skip the column. DEmployee
                    ' still reaches the target indirectly, through the user join in
                    ' Select_Data_Sql.
                    Case "DCounter", "DEmployee"
                        '// these columns do not exist in the target table
                        myResults.Add(dc.ColumnName, New TxField(dc.ColumnName, String.Empty))
                    Case Else
                        ' Every other column keeps its name in the target, so any further source
                        ' column must also exist in the target table or the insert would name an
                        ' unknown column.
                        myResults.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select

            Next
        End Using

        Return myResults
    End Function

#End Region

#Region " Select Data "

    ''' <summary>
    ''' The inner join keeps only downtime rows whose AssetID matches an asset. The left join keeps
    ''' rows with no matching user; for those, UserID comes back null, is omitted from the insert,
    ''' and the target default of 0 applies. Example: a DEmployee value with no tblUser row gives
    ''' UserID null, and the target row stores UserID 0.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sbSql As New System.Text.StringBuilder

        sbSql.AppendLine("SELECT ad.*, u.UCounter AS UserID ")
        sbSql.AppendLine("FROM (tblAssets AS a INNER JOIN tblAssetDownTime AS ad ON a.AssetID = ad.AssetID)")
        sbSql.AppendLine("  LEFT JOIN tblUser AS u ON u.UInitial = ad.DEmployee;")

        Return sbSql.ToString
    End Function

#End Region

#Region " Build Sql "

    ''' <summary>
    ''' Appends one column to the insert for the current record. The target name goes to m_FieldList
    ''' and the value expression to m_ValueList at the same position, so the two lists stay aligned
    ''' whatever order the fields arrive in.
    ''' </summary>
    Protected Overrides Sub Build_Sql_For_Field(ByRef pTxFld As TxField, ByVal pSourceValue As Object)
        Dim sourceValue As Object = DBNull.Value
        Dim sourceField As String = String.Empty
        Dim addAsParameter As Boolean = False

        Select Case pTxFld.TargetFieldName
            ' AssetID is not taken from the source row. Its value expression reads a.AssetID from
            ' the tblAssets row selected in Build_Sql_For_Record, and the empty-string value only
            ' lets it pass the DBNull check below, so no parameter is added.
            Case "AssetID"
                sourceField = "a.AssetID"
                sourceValue = String.Empty
            ' Every other column is sent as a parameter holding the row's value.
            Case Else
                sourceValue = pSourceValue
                addAsParameter = True
        End Select

        ' A DBNull value drops the column from both lists, so the insert leaves it to the target
        ' default or to null.
        If Not IsDBNull(sourceValue) Then
            If sourceField = String.Empty Then
                ' Each column gets its own placeholder name, built from m_ParmPrefix and the
                ' target column name.
                sourceField = m_ParmPrefix & pTxFld.TargetFieldName
            End If
            ' Example: AssetID followed by DHours 2.5 gives m_FieldList "AssetID, DHours" and an
            ' m_ValueList of a.AssetID followed by the prefixed DHours name, with one parameter
            ' carrying 2.5.
            If m_FieldList.Length = 0 Then
                m_FieldList = pTxFld.TargetFieldName
                m_ValueList = sourceField
            Else
                m_FieldList &= ", " & pTxFld.TargetFieldName
                m_ValueList &= ", " & sourceField
            End If

            If addAsParameter Then
                ' The key is the same placeholder text written into m_ValueList, which ties each
                ' parameter to its position in the SELECT.
                m_Parms.Add(New Generic.KeyValuePair(Of String, Object)(sourceField, sourceValue))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks m_Fields and passes each mapped column's value to Build_Sql_For_Field, then wraps the
    ''' collected lists in an INSERT ... SELECT from tblAssets. After the call, m_Parms holds the
    ''' values for the placeholders, and the next call replaces it.
    ''' </summary>
    Protected Overrides Function Build_Sql_For_Record(ByRef pDr As System.Data.DataRow) As String
        '// initialize for this record
        m_FieldList = String.Empty
        ' The lists and the parameter list are shared fields that Build_Sql_For_Field appends to,
        ' so they must be cleared here or values from the previous record would carry into this
        ' insert.
        m_ValueList = String.Empty
        m_Parms = New Generic.List(Of Generic.KeyValuePair(Of String, Object))

        '// get the field list for this record
        For Each tfld As TxField In m_Fields.Values
            ' Columns with an empty target name (DCounter, DEmployee) or an empty source name are
            ' skipped.
            If tfld.TargetFieldName.Length > 0 AndAlso tfld.SourceFieldName.Length > 0 Then
                ' The type check looks at the runtime value. A null date is DBNull, so it takes
                ' the Else branch and is then dropped by Build_Sql_For_Field.
                If pDr(tfld.SourceFieldName).GetType.Name.ToLower = "datetime" Then
                    If Not IsDBNull(pDr(tfld.SourceFieldName)) Then
                        Dim sourceValue As Date = CDate(pDr(tfld.SourceFieldName))
                        ' Only dates strictly between 1753-01-01 and 9999-12-31 at midnight are
                        ' copied, matching the lower bound of SQL Server datetime. Other dates are
                        ' left out, so DDate falls back to getdate(). Example: Date.MinValue is
                        ' dropped, and 1753-01-01 itself is also dropped because the comparison is
                        ' strict.
                        If Date.Compare(sourceValue, DateSerial(1753, 1, 1)) > 0 AndAlso Date.Compare(sourceValue, DateSerial(9999, 12, 31)) < 0 Then
                            Build_Sql_For_Field(tfld, sourceValue)
                        End If
                    End If
                Else
                    Build_Sql_For_Field(tfld, pDr(tfld.SourceFieldName))
                End If
            End If
        Next

        '// build the sql to insert the record
        Dim sbSql As New System.Text.StringBuilder
        ' Field order and value order match, so column i of the insert receives expression i of
        ' the SELECT.
        sbSql.AppendLine("insert into [" & Me.TableName & "] (" & m_FieldList & ")")
        sbSql.AppendLine("SELECT " & m_ValueList & " ")
        ' Selecting from tblAssets lets the value list refer to a.AssetID. If no asset has the
        ' name, zero rows are inserted; if several share it, one row is inserted per match.
        sbSql.AppendLine("FROM tblAssets AS a")
        ' The source row's AssetID value is matched against AName as a string literal, with single
        ' quotes doubled so that a name containing an apostrophe stays one literal.
        sbSql.AppendLine("WHERE a.AName = '" & pDr("AssetID").ToString.Replace("'", "''") & "';")
        Return sbSql.ToString
    End Function

#End Region

#Region " Extra Indexes and FKs "

    ''' <summary>
    ''' The rows that Build_Sql_For_Record inserts take their AssetID from tblAssets, so they
    ''' satisfy the foreign key when WITH CHECK validates existing rows.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sbSql As New System.Text.StringBuilder

        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblAssetDownTime_AssetID] ON [dbo].[tblAssetDownTime] ([AssetID] Asc) ON [PRIMARY];")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblAssetDownTime]  WITH CHECK ADD  CONSTRAINT [FK_tblAssetDownTime_tblAssets] FOREIGN KEY([AssetID])")
        sbSql.AppendLine("REFERENCES [dbo].[tblAssets] ([AssetID]);")
        ' CHECK CONSTRAINT enables the key, so later inserts and updates are checked too.
        sbSql.AppendLine("ALTER TABLE [dbo].[tblAssetDownTime] CHECK CONSTRAINT [FK_tblAssetDownTime_tblAssets];")

        Return sbSql.ToString
    End Function

#End Region

End Class

''' <summary>
''' Migrates asset mileage and hours rows the same way tblAssetDownTime does, with MCounter and
''' MEmployee in place of DCounter and DEmployee.
''' </summary>
Public Class tblAssetMileageHrs
    Inherits TableBase

#Region " Constructor "

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        ' No flag is set here, unlike tblAssetDownTime, which sets UseDefaultIfNull.
        MyBase.New("tblAssetMileageHrs", pSource, pTarget)
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' MDate is nullable and has no default, so a skipped or out-of-range date leaves it null,
    ''' whereas DDate in tblAssetDownTime falls back to getdate(). The other NOT NULL columns
    ''' default to 0.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sbSql.AppendLine("CREATE TABLE [dbo].[tblAssetMileageHrs](")
        sbSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblAssetMileageHrs_Id] DEFAULT (newid()),")
        sbSql.AppendLine("    [AssetID] [uniqueidentifier] NOT NULL,")
        sbSql.AppendLine("    [MDate] [datetime] NULL,")
        sbSql.AppendLine("    [UserID] [int] NOT NULL CONSTRAINT [DF_tblAssetMileageHrs_UserID]  DEFAULT ((0)),")
        sbSql.AppendLine("    [MStart] [int] NOT NULL CONSTRAINT [DF_tblAssetMileageHrs_MStart]  DEFAULT ((0)),")
        sbSql.AppendLine("    [MEnd] [int] NOT NULL CONSTRAINT [DF_tblAssetMileageHrs_MEnd]  DEFAULT ((0)),")
        sbSql.AppendLine("    [MHours] [float] NOT NULL CONSTRAINT [DF_tblAssetMileageHrs_MHours]  DEFAULT ((0)),")
        sbSql.AppendLine("    CONSTRAINT [PK_tblAssetMileageHrs] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        Return sbSql.ToString
    End Function

#End Region

#Region " Get Field List "

    Protected Overrides Function Get_Field_List() As System.Collections.Hashtable
        Dim myResults As New System.Collections.Hashtable
        ' Reads only the source schema, because where 1 = 2 returns no rows, and appends a UserID
        ' column that Select_Data_Sql fills from tblUser.
        Dim sSql As String = "select top 1 *, 0 as UserID from [" & Me.TableName & "] where 1 = 2"

        Using dt As DataTable = m_Source.Execute_DataTable(sSql)
            For Each dc As DataColumn In dt.Columns
                Select Case dc.ColumnName
                    ' Left out of the insert; MEmployee reaches the target only as the UserID from
                    ' the join.
                    Case "MCounter", "MEmployee"
                        '// these columns do not exist in the target table
                        myResults.Add(dc.ColumnName, New TxField(dc.ColumnName, String.Empty))
                    Case Else
                        myResults.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select

            Next
        End Using

        Return myResults
    End Function

#End Region

#Region " Build Sql "

    ''' <summary>
    ''' Works as in tblAssetDownTime: AssetID becomes the a.AssetID expression, every other non-null
    ''' value becomes a parameter, and null values are left out.
    ''' </summary>
    Protected Overrides Sub Build_Sql_For_Field(ByRef pTxFld As TxField, ByVal pSourceValue As Object)
        Dim sourceValue As Object = DBNull.Value
        Dim sourceField As String = String.Empty
        Dim addAsParameter As Boolean = False

        Select Case pTxFld.TargetFieldName
            Case "AssetID"
                sourceField = "a.AssetID"
                sourceValue = String.Empty
            Case Else
                sourceValue = pSourceValue
                addAsParameter = True
        End Select

        ' A null MStart, MEnd or MHours is omitted, so the target default of 0 applies.
        If Not IsDBNull(sourceValue) Then
            If sourceField = String.Empty Then
                sourceField = m_ParmPrefix & pTxFld.TargetFieldName
            End If
            If m_FieldList.Length = 0 Then
                m_FieldList = pTxFld.TargetFieldName
                m_ValueList = sourceField
            Else
                m_FieldList &= ", " & pTxFld.TargetFieldName
                m_ValueList &= ", " & sourceField
            End If

            If addAsParameter Then
                m_Parms.Add(New Generic.KeyValuePair(Of String, Object)(sourceField, sourceValue))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same per-record flow as tblAssetDownTime; the reset of the shared lists must stay before the
    ''' loop.
    ''' </summary>
    Protected Overrides Function Build_Sql_For_Record(ByRef pDr As System.Data.DataRow) As String
        '// initialize for this record
        m_FieldList = String.Empty
        m_ValueList = String.Empty
        m_Parms = New Generic.List(Of Generic.KeyValuePair(Of String, Object))

        '// get the field list for this record
        For Each tfld As TxField In m_Fields.Values
            If tfld.TargetFieldName.Length > 0 AndAlso tfld.SourceFieldName.Length > 0 Then
                If pDr(tfld.SourceFieldName).GetType.Name.ToLower = "datetime" Then
                    If Not IsDBNull(pDr(tfld.SourceFieldName)) Then
                        Dim sourceValue As Date = CDate(pDr(tfld.SourceFieldName))
                        ' An MDate outside the range is skipped and stored as null, since the
                        ' column has no default.
                        If Date.Compare(sourceValue, DateSerial(1753, 1, 1)) > 0 AndAlso Date.Compare(sourceValue, DateSerial(9999, 12, 31)) < 0 Then
                            Build_Sql_For_Field(tfld, sourceValue)
                        End If
                    End If
                Else
                    Build_Sql_For_Field(tfld, pDr(tfld.SourceFieldName))
                End If
            End If
        Next

        '// build the sql to insert the record
        Dim sbSql As New System.Text.StringBuilder
        sbSql.AppendLine("insert into [" & Me.TableName & "] (" & m_FieldList & ")")
        sbSql.AppendLine("SELECT " & m_ValueList & " ")
        sbSql.AppendLine("FROM tblAssets AS a")
        ' When the source AssetID value matches no AName in tblAssets, the SELECT returns no rows
        ' and nothing is inserted for this record.
        sbSql.AppendLine("WHERE a.AName = '" & pDr("AssetID").ToString.Replace("'", "''") & "';")
        Return sbSql.ToString
    End Function

#End Region

#Region " Select Data "

    ''' <summary>
    ''' Rows whose asset is missing are dropped by the inner join. A missing user leaves UserID
    ''' null, which becomes 0 through the column default.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sbSql As New System.Text.StringBuilder

        sbSql.AppendLine("SELECT ah.*, u.UCounter AS UserID ")
        sbSql.AppendLine("FROM (tblAssets AS a INNER JOIN tblAssetMileageHrs AS ah ON a.AssetID = ah.AssetID)")
        sbSql.AppendLine("  LEFT JOIN tblUser AS u ON u.UInitial = ah.MEmployee;")

        Return sbSql.ToString
    End Function

#End Region

#Region " Extra Indexes and FKs "

    ''' <summary>
    ''' Supplies the AssetID index and the checked, enabled foreign key to tblAssets separately from
    ''' Create_Table_Sql. Inserted rows take AssetID from tblAssets, so they satisfy the key.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sbSql As New System.Text.StringBuilder

        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblAssetMileageHrs_AssetID] ON [dbo].[tblAssetMileageHrs] ([AssetID] Asc) ON [PRIMARY];")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblAssetMileageHrs]  WITH CHECK ADD  CONSTRAINT [FK_tblAssetMileageHrs_tblAssets] FOREIGN KEY([AssetID])")
        sbSql.AppendLine("REFERENCES [dbo].[tblAssets]([AssetID]);")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblAssetMileageHrs] CHECK CONSTRAINT [FK_tblAssetMileageHrs_tblAssets];")

        Return sbSql.ToString
    End Function

#End Region

End Class
