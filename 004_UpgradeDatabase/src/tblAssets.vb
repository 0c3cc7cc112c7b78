' Creates the target tblAssets and copies the source assets into it. The source asset key becomes
' the target AName, and the target assigns each asset a new GUID. Get_Field_List maps the source
' columns, leaves out the picture and the old counter and employee columns, and adds
' AAssignedUserId. Select_Data_Sql fills AAssignedUserId through tblUser. The constructor
' registers the tables, view, procedure and triggers that depend on tblAssets. The per-row insert
' uses the base class logic, because this class does not override it.
Imports MiroRia
Imports System.Text
Imports SSSettings
Imports ObraVan

Public Class tblAssets
    Inherits TableBase

    ''' <summary>
    ''' The tables listed here use the AName value produced by this migration to look up the new
    ''' asset GUIDs.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblAssets", pSource, pTarget)
        Me.DependentTables.Add("tblAssetUsage")
        Me.DependentTables.Add("tblAssetMileageHrs")
        Me.DependentTables.Add("tblAssetPM")
        Me.DependentTables.Add("tblAssetDownTime")

        Me.DependentViews.Add("vwAssetsUsed")

        Me.DependentProcs.Add("uspAppendHistory")

        Me.DependentTriggers.Add("trigger1_tblAssets_raldaVia")
        Me.DependentTriggers.Add("trigger2_tblAssets_raldaVia")

        ' The property is set for the base class; this class itself never reads it.
        Me.UseDefaultIfNull = True
    End Sub

    ''' <summary>
    ''' AssetID gets newid() by default, and the insert never supplies it, so each copied asset
    ''' receives a new GUID.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New StringBuilder

        Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sql.AppendLine("CREATE TABLE [dbo].[tblAssets](")
        sql.AppendLine("    [AssetID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblAssets_AssetId] DEFAULT (newid()),")
        sql.AppendLine("    [AName] [nvarchar](50) NULL,")
        sql.AppendLine("    [ADescription] [nvarchar](50) NULL,")
        sql.AppendLine("    [ACategory] [nvarchar](50) NULL,")
        sql.AppendLine("    [AManufacturer] [nvarchar](50) NULL,")
        sql.AppendLine("    [ASerialNum] [nvarchar](50) NULL,")
        sql.AppendLine("    [AModelNum] [nvarchar](50) NULL,")
        sql.AppendLine("    [AUseable] [smallint] NULL,")
        sql.AppendLine("    [APurchaseDate] [datetime] NULL,")
        sql.AppendLine("    [APurchaseAmt] [decimal](18, 4) NULL,")
        sql.AppendLine("    [ACurrentValue] [decimal](18, 4) NULL,")
        sql.AppendLine("    [AAssignedUserId] [int] NOT NULL CONSTRAINT [DF_tblAssets_AAssignedUserId] DEFAULT ((0)),")
        sql.AppendLine("    [AType] [nvarchar](50) NULL,")
        sql.AppendLine("    [ADepartment] [nvarchar](50) NULL,")
        sql.AppendLine("    [ALocation] [nvarchar](50) NULL,")
        sql.AppendLine("    [VState] [nvarchar](50) NULL,")
        sql.AppendLine("    [VLicense] [nvarchar](50) NULL,")
        sql.AppendLine("    [VLicenseRenewal] [datetime] NULL,")
        sql.AppendLine("    [VFuelType] [nvarchar](50) NULL,")
        sql.AppendLine("    [VTires] [nvarchar](50) NULL,")
        sql.AppendLine("    [VGVW] [nvarchar](50) NULL,")
        sql.AppendLine("    [VVIN] [nvarchar](50) NULL,")
        sql.AppendLine("    [VBody] [nvarchar](50) NULL,")
        sql.AppendLine("    [VChasis] [nvarchar](50) NULL,")
        sql.AppendLine("    [VTrans] [nvarchar](50) NULL,")
        sql.AppendLine("    [VEngine] [nvarchar](50) NULL,")
        sql.AppendLine("    [VEngineNum] [nvarchar](50) NULL,")
        sql.AppendLine("    [VEngineModel] [nvarchar](50) NULL,")
        sql.AppendLine("    [VOwnedLeased] [nvarchar](50) NULL,")
        sql.AppendLine("    [VLeaseCompany] [nvarchar](50) NULL,")
        sql.AppendLine("    [VLeaseStart] [datetime] NULL,")
        sql.AppendLine("    [VLeaseEnd] [datetime] NULL,")
        sql.AppendLine("    [VLeasePeriod] [nvarchar](50) NULL,")
        sql.AppendLine("    [VLeaseInterval] [int] NULL,")
        sql.AppendLine("    [VWarrantyStart] [datetime] NULL,")
        sql.AppendLine("    [VWarrantyEnd] [datetime] NULL,")
        sql.AppendLine("    [VWarrantyPeriod] [nvarchar](50) NULL,")
        sql.AppendLine("    [VWarrantyInterval] [int] NULL,")
        sql.AppendLine("    [ANotes] [nvarchar](max) NULL,")
        sql.AppendLine("    [APicture] [varbinary](max) NULL,")
        sql.AppendLine("    [AFileName] [nvarchar](255) NULL,")
        sql.AppendLine("    [NCLatitude] [float] NULL,")
        sql.AppendLine("    [NCLongitude] [float] NULL,")
        sql.AppendLine("    [NCMilesTraveled] [float] NULL,")
        sql.AppendLine("    [NCOdometer] [float] NULL,")
        sql.AppendLine("    [NCIgnition] [nvarchar](50) NULL,")
        sql.AppendLine("    [NCSpeed] [nvarchar](50) NULL,")
        sql.AppendLine("    [NCGpsInfoTime] [datetime] NULL,")
        sql.AppendLine("    [QBItem] [nvarchar](255) NULL,")
        ' AMaintReq is NOT NULL with a default of 0, so a source row without a value still gets 0.
        sql.AppendLine("    [AMaintReq] [smallint] NOT NULL CONSTRAINT [DF_tblAssets_AMaintReq] DEFAULT (0),")
        sql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        ' TEXTIMAGE_ON sets where the nvarchar(max) notes and the varbinary(max) picture are
        ' stored.
        sql.AppendLine("    CONSTRAINT [PK_tblAssets] PRIMARY KEY CLUSTERED ([AssetID] Asc)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' The zero-row query returns only the column schema. The 0 AS AAssignedUserId alias adds the
    ''' joined user number to the mapped columns.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        Dim sql As String
        Dim flds As New Hashtable

        'The AAssignedUserId "field" is not in the source table but is added here so
        'default logic will populate it with a default value and then it can be used below
        'in the Select_Data_Sql override.
        sql = "select top 1 *,0 as AAssignedUserId from [" & Me.TableName & "] where 1 = 2"
        Using dt As DataTable = m_Source.Execute_DataTable(sql)
            For Each dc As DataColumn In dt.Columns
                Select Case dc.ColumnName
                    Case "APicture" 'Not passing this for fear of the consequences.
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, ""))
                    Case "AssetID"
                        ' The source AssetID is stored as the target AName. The target AssetID
                        ' becomes a new GUID, and the other tables find it again by matching their
                        ' old AssetID against AName.
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, "AName"))
                    ' A blank target leaves these columns out. AAssignedEmp is replaced by the
                    ' joined AAssignedUserId.
                    Case "ACounter", "AAssignedEmp"
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, ""))
                    Case Else
                        flds.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select
            Next
        End Using

        Return flds
    End Function

    ''' <summary>
    ''' The left join keeps assets with no matching user, whose AAssignedUserId is then NULL.
    ''' Example: AAssignedEmp 'CD' matching UInitial 'CD' with UCounter 12 gives AAssignedUserId 12.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder

        'We will bring in tblAssets.AAssignedEmp as tblAssets.AAssignedUserId
        'for backward compatibility of looking up a user from anything in iF.
        sql.AppendLine("SELECT a.*, u.UCounter as AAssignedUserId")
        sql.AppendLine("FROM tblAssets AS a LEFT JOIN tblUser AS u ON a.AAssignedEmp = u.UInitial")

        Return sql.ToString
    End Function

End Class
