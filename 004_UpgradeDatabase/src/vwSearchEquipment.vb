' Creates the indexed view vwSearchEquipment, with one row per equipment item joined to its owning
' customer and a pipe-delimited SearchField of item, model and serial. When pCheckVerision is
' 1.0.154 or later, Create_Table_Sql calls Drop_Object and runs the schema-bound CREATE VIEW
' itself on m_Target. It then returns a second script that sets session options and builds the
' indexes, so the indexes exist only once the caller runs that text. Below that version nothing
' runs and an empty string is returned.
Imports System.Text
Imports BriveNia.Utils
Imports BriveNia.MiroRia

Public Class vwSearchEquipment
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwSearchEquipment", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lSql As New StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.154") Then
            Drop_Object()

            ' SCHEMABINDING is required before the view can be indexed. It needs two-part names
            ' such as dbo.tblCustomer and an explicit column list, and it blocks changes to the
            ' referenced columns while the view exists.
            lSql.AppendLine("CREATE VIEW [dbo].[vwSearchEquipment] WITH SCHEMABINDING AS")
            lSql.AppendLine("SELECT c.CustomerId, c.ParentId, c.CListID, c.CEditSequence, c.Converted, c.CConvertedCListID, c.ConvertedToId, c.CStatus, c.CName, c.CIsActive, c.CClass, c.CCompanyName, c.CSalutation,")
            lSql.AppendLine("    c.CFirstName, c.CMiddleName, c.CLastName, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry, c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4,")
            lSql.AppendLine("    c.CSCity, c.CSState, c.CSPostalCode, c.CSCountry, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CContact, c.CAltContact, c.CTypeRef, c.CTermsRef, c.CSalesRepRef, c.COpenBalance,")
            lSql.AppendLine("    c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CResaleNumber, c.CCreditLimit, c.CJobStatus, c.CJobStartDate, c.CJobProjEndDate, c.CJobEndDate, c.CJobPO, c.CJobDesc, c.CJobTypeRef,")
            lSql.AppendLine("    c.CJobInvoice, c.CTargetPest, c.CMktgAllow, c.MarketingId, c.SchedUserId, c.SchedDate, c.SchedStart, c.SchedEnd, c.SchedRecur, c.SchedRecurOpt1, c.SchedRecurOpt2,")
            lSql.AppendLine("    c.SchedRecurDesc, c.SchedCallAhead, c.SchedConfirmed, c.SchedWaitingList, c.SchedWaitingListInst, c.SchedColor, c.CUDF1, c.CUDF2, c.CUDF3, c.CUDF4, c.CUDF5, c.CUDF6, c.CUDF7,")
            lSql.AppendLine("    c.CUDF8, c.CUDF9, c.CUDF10, c.CUDF11, c.CUDF12, c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12, ")
            lSql.AppendLine("    e.EUDF1, e.EUDF2, e.EUDF3, e.EUDF4, e.EUDF5, e.EUDF6, e.EUDF7, e.EUDF8, e.EUDF9, e.EUDF10, e.EUDF11, e.EUDF12, ")
            lSql.AppendLine("    c.CCreateDateTime, c.CCreateUser, c.CJobBillType, c.CWebLogin, c.CWebPwd, c.RecordType, c.CFullName,")
            lSql.AppendLine("    c.CARAccount, c.CAlertColor, c.CAlertMessage, c.CLocation, c.CMapCode,")
            lSql.AppendLine("    e.Id as EquipmentId, e.EItem, e.EDescription, e.ELocation, e.EModel, e.ESerial, e.EInstallDate, e.EWarrantyExpires, e.EStatus,")
            lSql.AppendLine("    '|' + coalesce(e.EItem,'') + '|' + coalesce(e.EModel,'') + '|' + coalesce(e.ESerial,'') + '|' AS SearchField")
            ' The inner join leaves out customers with no equipment and gives one row per
            ' equipment record.
            lSql.AppendLine("FROM dbo.tblCustomer AS c INNER JOIN dbo.tblEquipment AS e ON c.CustomerId = e.CustomerId")
            lSql.AppendLine("WHERE (c.Deleted = 0);")

            ' CREATE VIEW must be the only statement in its batch, so it is run here and the
            ' builder is cleared before the index script is built.
            m_Target.Execute_Sql(lSql.ToString)
            lSql.Clear()

            ' SQL Server requires these SET values in the session that creates an index on a view;
            ' under other settings the index statements fail.
            lSql.AppendLine("SET ARITHABORT ON;")
            lSql.AppendLine("SET CONCAT_NULL_YIELDS_NULL ON;")
            lSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
            lSql.AppendLine("SET ANSI_NULLS ON;")
            lSql.AppendLine("SET ANSI_PADDING ON;")
            lSql.AppendLine("SET ANSI_WARNINGS ON;")
            lSql.AppendLine("SET NUMERIC_ROUNDABORT OFF;")

            ' On a view, the unique clustered index must exist before any nonclustered index.
            ' Creating it fails if any EquipmentId value repeats.
            lSql.AppendLine("CREATE UNIQUE CLUSTERED INDEX [PK_vwSearchEquipment] ON [dbo].[vwSearchEquipment] ([EquipmentId] ASC) ON [PRIMARY];")
            lSql.AppendLine("CREATE NONCLUSTERED INDEX [idx_vwSearchEquipment_RecordType] ON [dbo].[vwSearchEquipment] ([RecordType] ASC) ON [PRIMARY];")

        End If

        Return lSql.ToString

    End Function

End Class
