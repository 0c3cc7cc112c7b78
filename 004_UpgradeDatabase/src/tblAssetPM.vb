' Copies preventive-maintenance rows from the source tblAssetPM into a freshly created target
' table and turns text keys into the target's GUID and integer keys. Get_Field_List reads the
' source columns and maps each one to a target column. Select_Data_Sql joins tblUser twice so that
' the user numbers arrive as AssignedID and PostID. For each row, Build_Sql_For_Record calls
' Build_Sql_For_Field for every mapped column to build shared field, value and parameter lists. It
' then emits an INSERT…SELECT that finds the target asset GUID by asset name.
' Indexes_And_Foreign_Keys adds the asset index and the foreign key after the data is in.
Imports MiroRia
Imports System.Text
Imports SSSettings
Imports ObraVan

Public Class tblAssetPM
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblAssetPM", pSource, pTarget)
    End Sub

    ''' <summary>
    ''' Returns the CREATE script as one string. Every int, float and decimal column is NOT NULL
    ''' with a default of 0, so a column that the insert leaves out is stored as 0 instead of making
    ''' the insert fail.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New StringBuilder

        Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sql.AppendLine("CREATE TABLE [dbo].[tblAssetPM](")
        sql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblAssetPM_Id] DEFAULT (newid()),")
        sql.AppendLine("    [AssetID] [uniqueidentifier] NOT NULL,")
        sql.AppendLine("    [PMService] [nvarchar](50) NULL,")
        sql.AppendLine("    [PMStatus] [nvarchar](50) NULL,")
        sql.AppendLine("    [PMPeriod] [nvarchar](50) NULL,")
        sql.AppendLine("    [PMInterval] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMInterval]  DEFAULT ((0)),")
        sql.AppendLine("    [PMLastDate] [datetime] NULL,")
        sql.AppendLine("    [PMLastInterval] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMLastInterval]  DEFAULT ((0)),")
        sql.AppendLine("    [PMNextDate] [datetime] NULL,")
        sql.AppendLine("    [PMNextInterval] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMNextInterval]  DEFAULT ((0)),")
        sql.AppendLine("    [PMAssigned] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMAssigned]  DEFAULT ((0)),")
        sql.AppendLine("    [PMPreNotes] [nvarchar](max) NULL,")
        sql.AppendLine("    [PMPostMileageHrs] [float] NOT NULL CONSTRAINT [DF_tblAssetPM_PMPostMileageHrs]  DEFAULT ((0)),")
        sql.AppendLine("    [PMPostDate] [datetime] NULL,")
        sql.AppendLine("    [PMPostEmployee] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMPostEmployee]  DEFAULT ((0)),")
        sql.AppendLine("    [PMPostLaborHrs] [float] NOT NULL CONSTRAINT [DF_tblAssetPM_PMPostLaborHrs]  DEFAULT ((0)),")
        sql.AppendLine("    [PMPostLaborDollars] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblAssetPM_PMPostLaborDollars]  DEFAULT ((0)),")
        sql.AppendLine("    [PMPostMaterialDollars] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblAssetPM_PMPostMaterialDollars]  DEFAULT ((0)),")
        sql.AppendLine("    [PMPostOtherDollars] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblAssetPM_PMPostOtherDollars]  DEFAULT ((0)),")
        sql.AppendLine("    [PMPostVendor] [nvarchar](50) NULL,")
        sql.AppendLine("    [PMPostNotes] [nvarchar](max) NULL,")
        sql.AppendLine("    [PMLastStart] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMLastStart]  DEFAULT ((0)),")
        sql.AppendLine("    [PMLastEnd] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMLastEnd]  DEFAULT ((0)),")
        sql.AppendLine("    [PMNextStart] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMLastStart2]  DEFAULT ((0)),")
        sql.AppendLine("    [PMNextEnd] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMLastEnd2]  DEFAULT ((0)),")
        sql.AppendLine("    [PMPostStart] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMLastStart1]  DEFAULT ((0)),")
        sql.AppendLine("    [PMPostEnd] [int] NOT NULL CONSTRAINT [DF_tblAssetPM_PMLastEnd1]  DEFAULT ((0)),")
        ' The clustered key is the generated Id GUID, which the insert never supplies.
        ' TEXTIMAGE_ON sets where the nvarchar(max) note columns are stored.
        sql.AppendLine("    CONSTRAINT [PK_tblAssetPM] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Runs a query that matches no rows, so only the column schema comes back. The extra 0-valued
    ''' aliases make AssignedID and PostID show up as source columns.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        Dim sql As String
        Dim flds As New Hashtable

        'The AssignedID and PostID "fields" are not in the source table but are added here so
        'default logic will populate them with a default value and then they can be used below
        'in the Select_Data_Sql override.
        sql = "select top 1 *, 0 as AssignedID, 0 as PostID from [" & Me.TableName & "] where 1 = 2"
        Using dt As DataTable = m_Source.Execute_DataTable(sql)
            For Each dc As DataColumn In dt.Columns
                Select Case dc.ColumnName
                    ' A blank target name makes Build_Sql_For_Record skip the column, so the raw
                    ' source values of these three columns are never written.
                    Case "PMCounter", "PMAssigned", "PMPostEmployee" 'We are going to bring these in "by hand" in Select_Data_Sql override
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, ""))
                    Case "AssignedID" 'On source join to get the value of PMAssigned on tblUser
                        ' The joined user number read as AssignedID is written into the target
                        ' PMAssigned column, which takes the place of the skipped source value.
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, "PMAssigned"))
                    Case "PostID" 'On source join to get the value of PMPostEmployee on tblUser
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, "PMPostEmployee"))
                    Case Else
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select
            Next
        End Using

        Return flds
    End Function

    ''' <summary>
    ''' The source PMAssigned and PMPostEmployee columns hold user initials. Each one is matched to
    ''' tblUser.UInitial to get the integer UCounter that the target stores.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder

        'Left outer joins are required for both tblUser.UCounter values because
        'if you assign a bogus user id you will be required to post with a bogus
        'user id causing orphaned pm update records.
        sql.AppendLine("SELECT pm.*, asg.UCounter AS AssignedID, pst.UCounter AS PostID")
        ' Example: PMAssigned 'AB' matches a user whose UCounter is 7, so AssignedID is 7 and
        ' target PMAssigned becomes 7. If no user matches, AssignedID is NULL, the column is left
        ' out of the insert, and the default 0 applies.
        sql.AppendLine("FROM (tblAssetPM AS pm LEFT JOIN tblUser AS asg ON pm.PMAssigned = asg.UInitial)")
        sql.AppendLine("LEFT JOIN tblUser AS pst ON pm.PMPostEmployee = pst.UInitial;")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Adds one column to m_FieldList, m_ValueList and m_Parms. A column whose value is DBNull is
    ''' left out completely, so the target default or NULL applies to it.
    ''' </summary>
    Protected Overrides Sub Build_Sql_For_Field(ByRef pTxFld As TxField, ByVal pSourceValue As Object)
        Dim val As Object = DBNull.Value
        Dim pVal As String = String.Empty
        Dim include As Boolean = False

        Select Case pTxFld.TargetFieldName
            ' AssetID is not bound as a parameter. Its value is the expression a.AssetID from the
            ' tblAssets row selected in Build_Sql_For_Record. The empty string only gets it past
            ' the DBNull test, and include stays False so no parameter is added.
            Case "AssetID"
                pVal = "a.AssetID"
                val = String.Empty
            Case Else
                val = pSourceValue
                include = True
        End Select

        If Not IsDBNull(val) Then
            If pVal = String.Empty Then pVal = Me.m_ParmPrefix & pTxFld.TargetFieldName
            ' Example: PMService first and PMStatus second give a field list of "PMService,
            ' PMStatus" and a value list of the prefix plus each name, joined by ", ".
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
    ''' Builds the insert for one source row. It depends on the m_ lists being reset here, because
    ''' Build_Sql_For_Field only ever appends to them.
    ''' </summary>
    Protected Overrides Function Build_Sql_For_Record(ByRef pDr As System.Data.DataRow) As String
        Dim sql As StringBuilder

        m_FieldList = String.Empty
        m_ValueList = String.Empty
        m_Parms = New List(Of KeyValuePair(Of String, Object))

        ' Hashtable order is not fixed, but field names and values are appended in the same pass,
        ' so the two lists stay in the same order.
        For Each tx As TxField In m_Fields.Values
            If tx.TargetFieldName.Length > 0 AndAlso tx.SourceFieldName.Length > 0 Then
                ' A NULL source value has the type name DBNull, not DateTime. It therefore takes
                ' the Else branch, and Build_Sql_For_Field drops it.
                If pDr(tx.SourceFieldName).GetType.Name.ToLower = "datetime" Then
                    If Not IsDBNull(pDr(tx.SourceFieldName)) Then
                        Dim d As Date = CDate(pDr(tx.SourceFieldName))
                        ' Only dates strictly between 1753-01-01 and 9999-12-31 are written, which
                        ' is inside the SQL Server datetime range. A date of 0001-01-01, or one
                        ' exactly 1753-01-01, is left out and the column stays NULL.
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
        sql.AppendLine("FROM tblAssets AS a")
        ' The source AssetID holds the asset name, which is matched to the target AName. If no
        ' asset matches, no row is inserted. If several assets match, one row is inserted per
        ' match. Single quotes are doubled so the name stays a SQL literal.
        sql.AppendLine("WHERE a.AName = '" & pDr("AssetID").ToString.Replace("'", "''") & "';")

        Return sql.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sql As New StringBuilder

        ' The foreign key added WITH CHECK validates the existing rows. Those rows pass because
        ' every AssetID was taken from tblAssets during the insert.
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblAssetPM_AssetID] ON [dbo].[tblAssetPM] ([AssetID] Asc) ON [PRIMARY];")

        sql.AppendLine("ALTER TABLE [dbo].[tblAssetPM]  WITH CHECK ADD  CONSTRAINT [FK_tblAssetPM_tblAssets] FOREIGN KEY([AssetID])")
        sql.AppendLine("REFERENCES [dbo].[tblAssets]([AssetID]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblAssetPM] CHECK CONSTRAINT [FK_tblAssetPM_tblAssets];")

        Return sql.ToString
    End Function
End Class
