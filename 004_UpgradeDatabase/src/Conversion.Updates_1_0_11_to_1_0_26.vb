' Brings a SQL Server target database through schema versions 1.0.11 to 1.0.26, with one method
' per version, working against the m_Target connection object declared in another part of this
' partial class. Each method combines three kinds of step. Some are raw ALTER statements sent
' through m_Target.Execute_Sql. Some are schema-object classes built as New X(Nothing, m_Target)
' and handed to do_Table. The rest are table names passed to check_Missing_Table. Most steps are
' guarded by an existence or size check on m_Target, so a rerun skips work already done, but
' several objects go to do_Table with no guard and are processed on every run. When do_Table
' returns False, the method throws an exception naming the object, and the steps after it do not
' run.
Imports SSSettings.Common_Settings
Imports MiroRia

Partial Public Class Conversion
    Implements IConversion

    ' 1.0.11
    Sub do_Update_1_0_11()

        ' Reused for each ALTER or UPDATE text below; only the statement just assigned is
        ' executed.
        Dim sSql As String
        ' Declared here but only constructed when the view is missing.
        Dim vwJobAvailableContracts As vwJobAvailableContracts

        ' The column and its backfill share one guard, so the backfill runs only on the run that
        ' adds the column. A rerun leaves RenewalAmount values alone.
        If Not (m_Target.Field_Exists("tblContract", "RenewalAmount")) Then
            ' NOT NULL plus a named DEFAULT lets SQL Server add the column to a table that already
            ' has rows, filling each with 0. decimal(18,4) holds 14 digits before the point and 4
            ' after, e.g. 12345678901234.5678.
            sSql = "alter table dbo.tblContract add RenewalAmount [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContract_RenewalAmount] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
            ' Has no WHERE clause, so every existing contract's 0 is replaced by its
            ' ContractAmount. Rows inserted later still get 0 from the default unless the insert
            ' supplies a value.
            sSql = "update tblContract set RenewalAmount = ContractAmount"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblContract", "EarlyDiscount")) Then
            ' decimal(9,7) leaves 2 digits before the point, so the largest value is 99.9999999. A
            ' value like 0.0250000 fits; 100 overflows.
            sSql = "alter table dbo.tblContract add EarlyDiscount [decimal](9, 7) NOT NULL CONSTRAINT [DF_tblContract_EarlyDiscount] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblContract", "LastInvoice")) Then
            ' Nullable with no default, so existing contracts get NULL here.
            sSql = "alter table dbo.tblContract add LastInvoice [datetime] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' Views are tested with View_Exists; an existing view is left untouched by this method.
        If Not (m_Target.View_Exists("vwJobAvailableContracts")) Then
            ' Every schema object in this file is built the same way, with Nothing first and
            ' m_Target second. do_Table then gets it as the second of four arguments, the other
            ' three being Nothing.
            vwJobAvailableContracts = New vwJobAvailableContracts(Nothing, m_Target)
            If Not (do_Table(Nothing, vwJobAvailableContracts, Nothing, Nothing)) Then
                ' Throwing ends this method, so later steps are skipped. The columns added above
                ' are not undone here, because each ALTER was executed on its own.
                Throw New Exception("Upgrade failed on vwJobAvailableContracts.")
            End If
        End If

    End Sub

    ' 1.0.12
    Sub do_Update_1_0_12()

        Dim fnToday As fnToday

        ' There is no existence check, so fnToday goes to do_Table every time this method runs.
        fnToday = New fnToday(Nothing, m_Target)
        If Not (do_Table(Nothing, fnToday, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on fnToday.")
        End If

    End Sub

    ' 1.0.13
    Sub do_Update_1_0_13()

        ' offline tables require rowver in primary databases as a new column must be added whenever a new column is
        ' added to a table where rowver is in the first column and rowver changes are not sync'ed in Sqlite 
        ' primary table.  See phpscripts/lib/sync_lib/functionSyncDatabase.php for explanation. 

        Dim sSql As String

        ' A timestamp (rowversion) column is filled by SQL Server itself, so it can be added as
        ' NOT NULL with no default. SQL Server allows one such column per table, and the guard
        ' tests only for the name RowVer.
        If Not (m_Target.Field_Exists("tblUser", "RowVer")) Then
            sSql = "alter table dbo.tblUser add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' The same guarded ALTER repeats for each table. Each test is independent, so a table that
        ' already has RowVer is skipped while the others are still altered.
        If Not (m_Target.Field_Exists("tblSetup", "RowVer")) Then
            sSql = "alter table dbo.tblSetup add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblSetup2", "RowVer")) Then
            sSql = "alter table dbo.tblSetup2 add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblTimeTracking", "RowVer")) Then
            sSql = "alter table dbo.tblTimeTracking add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblCustomer", "RowVer")) Then
            sSql = "alter table dbo.tblCustomer add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblAssetUsage", "RowVer")) Then
            sSql = "alter table dbo.tblAssetUsage add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblAssets", "RowVer")) Then
            sSql = "alter table dbo.tblAssets add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblCorrespondence", "RowVer")) Then
            sSql = "alter table dbo.tblCorrespondence add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblEquipment", "RowVer")) Then
            sSql = "alter table dbo.tblEquipment add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblSalesTax", "RowVer")) Then
            sSql = "alter table dbo.tblSalesTax add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblIPMIntegration", "RowVer")) Then
            sSql = "alter table dbo.tblIPMIntegration add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobAssigns", "RowVer")) Then
            sSql = "alter table dbo.tblJobAssigns add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "RowVer")) Then
            sSql = "alter table dbo.tblJobCustomDates add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobItem", "RowVer")) Then
            sSql = "alter table dbo.tblJobItem add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblItemList", "RowVer")) Then
            sSql = "alter table dbo.tblItemList add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCommission", "RowVer")) Then
            sSql = "alter table dbo.tblJobCommission add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblCorrespondenceQASurveyQuestions", "RowVer")) Then
            sSql = "alter table dbo.tblCorrespondenceQASurveyQuestions add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblQASurveyQuestions", "RowVer")) Then
            sSql = "alter table dbo.tblQASurveyQuestions add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblHistory", "RowVer")) Then
            sSql = "alter table dbo.tblHistory add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblHistoryItem", "RowVer")) Then
            sSql = "alter table dbo.tblHistoryItem add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblMarketing", "RowVer")) Then
            sSql = "alter table dbo.tblMarketing add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' add the missing primary offline tables 
        check_Missing_Table("offline_tblUser")
        check_Missing_Table("offline_tblSetup")
        check_Missing_Table("offline_tblSetup2")
        check_Missing_Table("offline_tblTimeTracking")
        check_Missing_Table("offline_tblCustomer")
        check_Missing_Table("offline_tblAssetUsage")
        check_Missing_Table("offline_tblAssets")
        check_Missing_Table("offline_tblCorrespondence")
        check_Missing_Table("offline_tblEquipment")
        check_Missing_Table("offline_tblHistory")
        check_Missing_Table("offline_tblHistoryItem")
        check_Missing_Table("offline_tblSalesTax")
        check_Missing_Table("offline_tblIPMIntegration")
        check_Missing_Table("offline_tblJobAssigns")
        check_Missing_Table("offline_tblJobCustomDates")
        check_Missing_Table("offline_tblJobItem")
        check_Missing_Table("offline_tblItemList")
        check_Missing_Table("offline_tblJobCommission")
        check_Missing_Table("offline_tblCorrespondenceQASurveyQuestions")
        check_Missing_Table("offline_tblQASurveyQuestions")
        check_Missing_Table("offline_tblMarketing")
        ' The 21 offline_ names before this each match one of the 21 tables given RowVer above.
        ' offline_Attachments and tblSync have no RowVer step.
        check_Missing_Table("offline_Attachments")
        check_Missing_Table("tblSync")

        ' These procedures are handled after the tables above, and each one is created only if
        ' Stored_Procedure_Exists reports it missing.
        Dim uspGetUserDatabaseSetupTable As uspGetUserDatabaseSetupTable
        Dim uspGetUserDatabaseJobTable As uspGetUserDatabaseJobTable
        Dim uspGetUserDatabaseJobTable2 As uspGetUserDatabaseJobTable2
        Dim uspGetUserDatabase As uspGetUserDatabase
        Dim uspGetUserAttachments As uspGetUserAttachments

        ' Because of this guard, an existing procedure is not re-processed here. 1.0.20 passes
        ' uspGetUserDatabase to do_Table again with no check.
        If Not (m_Target.Stored_Procedure_Exists("uspGetUserDatabaseSetupTable")) Then
            uspGetUserDatabaseSetupTable = New uspGetUserDatabaseSetupTable(Nothing, m_Target)
            If Not (do_Table(Nothing, uspGetUserDatabaseSetupTable, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on uspGetUserDatabaseSetupTable.")
            End If
        End If

        If Not (m_Target.Stored_Procedure_Exists("uspGetUserDatabaseJobTable")) Then
            uspGetUserDatabaseJobTable = New uspGetUserDatabaseJobTable(Nothing, m_Target)
            If Not (do_Table(Nothing, uspGetUserDatabaseJobTable, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on uspGetUserDatabaseJobTable.")
            End If
        End If

        If Not (m_Target.Stored_Procedure_Exists("uspGetUserDatabaseJobTable2")) Then
            uspGetUserDatabaseJobTable2 = New uspGetUserDatabaseJobTable2(Nothing, m_Target)
            If Not (do_Table(Nothing, uspGetUserDatabaseJobTable2, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on uspGetUserDatabaseJobTable2.")
            End If
        End If

        If Not (m_Target.Stored_Procedure_Exists("uspGetUserDatabase")) Then
            uspGetUserDatabase = New uspGetUserDatabase(Nothing, m_Target)
            If Not (do_Table(Nothing, uspGetUserDatabase, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on uspGetUserDatabase.")
            End If
        End If

        If Not (m_Target.Stored_Procedure_Exists("uspGetUserAttachments")) Then
            uspGetUserAttachments = New uspGetUserAttachments(Nothing, m_Target)
            If Not (do_Table(Nothing, uspGetUserAttachments, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on uspGetUserAttachments.")
            End If
        End If

    End Sub

    ' 1.0.14
    Sub do_Update_1_0_14()

        Dim sSql As String

        If Not (m_Target.Field_Exists("tblItemList", "PurchaseCost")) Then
            ' Existing items get a PurchaseCost of 0 from the default constraint. The precision
            ' matches RenewalAmount in 1.0.11.
            sSql = "alter table dbo.tblItemList add PurchaseCost [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblItemList_PurchaseCost] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblItemList", "PurchaseDesc")) Then
            ' nvarchar(max) is nullable with no default, so existing items get NULL.
            sSql = "alter table dbo.tblItemList add PurchaseDesc [nvarchar](max) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("USysInfo", "db_inventorykey")) Then
            ' Only the column is added here; no value is written into existing USysInfo rows.
            sSql = "alter table dbo.USysInfo add db_inventorykey [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' The inventory, bill and purchase order tables are added after the columns above.
        ' check_Missing_Table receives only a name for each.
        check_Missing_Table("tblInventoryLocation")
        check_Missing_Table("tblInventory")
        check_Missing_Table("tblInventoryRestock")
        check_Missing_Table("tblBill")
        check_Missing_Table("tblBillItem")
        check_Missing_Table("tblPurchaseOrder")
        check_Missing_Table("tblPurchaseOrderItem")

    End Sub

    ' 1.0.15
    Sub do_Update_1_0_15()

        Dim sSql As String

        If Not (m_Target.Field_Exists("tblJobCustomDates", "SchedColor")) Then
            ' Existing rows receive the constant from the DEFAULT constraint, and so does any
            ' later insert that omits the column.
            sSql = "alter table dbo.tblJobCustomDates add SchedColor [int] NOT NULL CONSTRAINT [DF_tblJobCustomDates_SchedColor] DEFAULT ((16777215));"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "TmTravelStart")) Then
            ' The time columns come in Start, End and Mins groups for Travel, Job and Other. Start
            ' and End are nullable datetimes, while Mins is NOT NULL with default 0.
            sSql = "alter table dbo.tblJobCustomDates add TmTravelStart [datetime] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "TmTravelEnd")) Then
            sSql = "alter table dbo.tblJobCustomDates add TmTravelEnd [datetime] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "TmTravelMins")) Then
            ' smallint stops at 32767, so the largest storable minute count is 32767, about 22.7
            ' days; 32768 would overflow. The same limit applies to TmJobMins and TmOtherMins.
            sSql = "alter table dbo.tblJobCustomDates add TmTravelMins [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_TmTravelMins] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "TmJobStart")) Then
            sSql = "alter table dbo.tblJobCustomDates add TmJobStart [datetime] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "TmJobEnd")) Then
            sSql = "alter table dbo.tblJobCustomDates add TmJobEnd [datetime] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "TmJobMins")) Then
            sSql = "alter table dbo.tblJobCustomDates add TmJobMins [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_TmJobMins] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "TmOtherStart")) Then
            sSql = "alter table dbo.tblJobCustomDates add TmOtherStart [datetime] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "TmOtherEnd")) Then
            sSql = "alter table dbo.tblJobCustomDates add TmOtherEnd [datetime] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "TmOtherMins")) Then
            sSql = "alter table dbo.tblJobCustomDates add TmOtherMins [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_TmOtherMins] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblJobCustomDates", "TmOtherDesc")) Then
            ' Caps the free-text description for the Other time at 50 characters.
            sSql = "alter table dbo.tblJobCustomDates add TmOtherDesc [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

    End Sub

    ' 1.0.16
    Sub do_Update_1_0_16()

        Dim vwIncludedJobItems As vwIncludedJobItems

        ' Created only when missing; an existing vwIncludedJobItems is not re-processed.
        If Not (m_Target.View_Exists("vwIncludedJobItems")) Then
            vwIncludedJobItems = New vwIncludedJobItems(Nothing, m_Target)
            If Not (do_Table(Nothing, vwIncludedJobItems, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on vwIncludedJobItems.")
            End If
        End If

        ' VB6 version was not able to increase field size if records already existed in field because exceeded 10 record sql error limit,
        ' even though it was successul
        If m_Target.Field_Size("tblCustomer", "CTypeRef") < 510 Then
            ' 510 is 255 characters times 2 bytes per nvarchar character, so a column already at
            ' nvarchar(255) is skipped. A narrower one, such as nvarchar(50) at 100, is widened,
            ' and the column stays nullable.
            m_Target.Execute_Sql("alter table [tblCustomer] alter column [CTypeRef] nvarchar(255) null")
        End If

        ' Each column has its own size test, so a column already widened is skipped while the
        ' others are still altered.
        If m_Target.Field_Size("tblCustomer", "CTermsRef") < 510 Then
            m_Target.Execute_Sql("alter table [tblCustomer] alter column [CTermsRef] nvarchar(255) null")
        End If

        If m_Target.Field_Size("tblCustomer", "CItemSalesTaxRef") < 510 Then
            m_Target.Execute_Sql("alter table [tblCustomer] alter column [CItemSalesTaxRef] nvarchar(255) null")
        End If

        If m_Target.Field_Size("tblCustomer", "CJobTypeRef") < 510 Then
            m_Target.Execute_Sql("alter table [tblCustomer] alter column [CJobTypeRef] nvarchar(255) null")
        End If

        If m_Target.Field_Size("tblCustomer", "CClass") < 510 Then
            m_Target.Execute_Sql("alter table [tblCustomer] alter column [CClass] nvarchar(255) null")
        End If

    End Sub

    ' 1.0.17
    Sub do_Update_1_0_17()

        Dim uspGenerateInvoiceNumber As uspGenerateInvoiceNumber
        Dim uspPricingUpdate As uspPricingUpdate

        ' The checklist tables are handled before the invoice-number steps below.
        check_Missing_Table("tblChecklist")
        check_Missing_Table("tblChecklistTask")
        check_Missing_Table("tblChecklistTaskResults")

        ' A missing CustomerId column is the trigger for passing the whole USysInvoiceNumber table
        ' to do_By_Name, by name rather than as a constructed object. Once the column exists, this
        ' step is skipped.
        If Not (m_Target.Field_Exists("USysInvoiceNumber", "CustomerId")) Then
            If Not (do_By_Name("USysInvoiceNumber", Nothing, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on USysInvoiceNumber.")
            End If
        End If

        ' Unlike USysInvoiceNumber, both procedures below have no guard and go to do_Table every
        ' time this method runs.
        uspGenerateInvoiceNumber = New uspGenerateInvoiceNumber(Nothing, m_Target)
        If Not (do_Table(Nothing, uspGenerateInvoiceNumber, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspGenerateInvoiceNumber.")
        End If

        uspPricingUpdate = New uspPricingUpdate(Nothing, m_Target)
        If Not (do_Table(Nothing, uspPricingUpdate, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspPricingUpdate.")
        End If

    End Sub

    ' 1.0.18
    Sub do_Update_1_0_18()

        Dim sSql As String
        Dim uspCustomDatesAdd As uspCustomDatesAdd
        Dim uspProspectFromCustomer As uspProspectFromCustomer
        Dim uspProspectLocationFromLocation As uspProspectLocationFromLocation
        Dim vwSearchAll As vwSearchAll
        Dim vwSearchEquipment As vwSearchEquipment

        If Not (m_Target.Field_Exists("tblCustomer", "CPriceLevel")) Then
            ' Nullable, so existing customers have no price level until one is set. 1.0.26 repeats
            ' this same guarded add.
            sSql = "alter table dbo.tblCustomer add CPriceLevel [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblHistory", "CPriceLevel")) Then
            sSql = "alter table dbo.tblHistory add CPriceLevel [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' The two prospect procedures are guarded, so an existing one is left alone here. 1.0.26
        ' passes both to do_Table again without a check.
        If Not (m_Target.Stored_Procedure_Exists("uspProspectFromCustomer")) Then
            uspProspectFromCustomer = New uspProspectFromCustomer(Nothing, m_Target)
            If Not (do_Table(Nothing, uspProspectFromCustomer, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on uspProspectFromCustomer.")
            End If
        End If

        If Not (m_Target.Stored_Procedure_Exists("uspProspectLocationFromLocation")) Then
            uspProspectLocationFromLocation = New uspProspectLocationFromLocation(Nothing, m_Target)
            If Not (do_Table(Nothing, uspProspectLocationFromLocation, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on uspProspectLocationFromLocation.")
            End If
        End If

        ' Both search views are created only when missing.
        If Not (m_Target.View_Exists("vwSearchAll")) Then
            vwSearchAll = New vwSearchAll(Nothing, m_Target)
            If Not (do_Table(Nothing, vwSearchAll, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on vwSearchAll.")
            End If
        End If

        If Not (m_Target.View_Exists("vwSearchEquipment")) Then
            vwSearchEquipment = New vwSearchEquipment(Nothing, m_Target)
            If Not (do_Table(Nothing, vwSearchEquipment, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on vwSearchEquipment.")
            End If
        End If

        ' There is no guard, so uspCustomDatesAdd is processed on every run. 1.0.25 processes it
        ' again.
        uspCustomDatesAdd = New uspCustomDatesAdd(Nothing, m_Target)
        If Not (do_Table(Nothing, uspCustomDatesAdd, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspCustomDatesAdd.")
        End If

    End Sub

    ' 1.0.19
    Sub do_Update_1_0_19()

        Dim uspCustomerLocations As uspCustomerLocations

        ' Unguarded; do_Table runs for this procedure whenever this method runs.
        uspCustomerLocations = New uspCustomerLocations(Nothing, m_Target)
        If Not (do_Table(Nothing, uspCustomerLocations, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspCustomerLocations.")
        End If

    End Sub

    ' 1.0.20
    Sub do_Update_1_0_20()

        Dim uspGetUserDatabase As uspGetUserDatabase

        ' Unlike the guarded step in 1.0.13, this passes uspGetUserDatabase to do_Table even when
        ' it already exists.
        uspGetUserDatabase = New uspGetUserDatabase(Nothing, m_Target)
        If Not (do_Table(Nothing, uspGetUserDatabase, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspGetUserDatabase.")
        End If

    End Sub

    ' 1.0.21
    Sub do_Update_1_0_21()

        Dim vwScheduledDates As vwScheduledDates

        ' Unguarded, so vwScheduledDates goes to do_Table on every run of this step.
        vwScheduledDates = New vwScheduledDates(Nothing, m_Target)
        If Not (do_Table(Nothing, vwScheduledDates, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on vwScheduledDates.")
        End If

    End Sub

    ' 1.0.22
    Sub do_Update_1_0_22()

        Dim fnNextRecurDateEx As fnNextRecurDateEx
        Dim vwAssetsUsed As vwAssetsUsed
        Dim uspRescheduleRecurringService As uspRescheduleRecurringService

        ' The view is unguarded, while the function below is guarded.
        vwAssetsUsed = New vwAssetsUsed(Nothing, m_Target)
        If Not (do_Table(Nothing, vwAssetsUsed, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on vwAssetsUsed.")
        End If

        ' Both the function and uspRescheduleRecurringService sit inside this one guard. A
        ' database that already has fnNextRecurDateEx skips the procedure here as well, and 1.0.25
        ' later processes it with no check.
        If Not (m_Target.Function_Exists("fnNextRecurDateEx")) Then
            fnNextRecurDateEx = New fnNextRecurDateEx(Nothing, m_Target)
            If Not (do_Table(Nothing, fnNextRecurDateEx, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on fnNextRecurDateEx.")
            End If

            ' Reached only after the function step succeeds in the same branch; a failure on the
            ' function throws before this.
            uspRescheduleRecurringService = New uspRescheduleRecurringService(Nothing, m_Target)
            If Not (do_Table(Nothing, uspRescheduleRecurringService, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")
            End If
        End If

    End Sub

    ' 1.0.23
    Sub do_Update_1_0_23()

        Dim uspJobFromProspectJob As uspJobFromProspectJob
        Dim tblSetupScheduler As tblSetupScheduler

        ' Unguarded; 1.0.26 processes uspJobFromProspectJob again.
        uspJobFromProspectJob = New uspJobFromProspectJob(Nothing, m_Target)
        If Not (do_Table(Nothing, uspJobFromProspectJob, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
        End If

        ' Constructed before the check, but the instance is used only inside the branch that
        ' creates the table.
        tblSetupScheduler = New tblSetupScheduler(Nothing, m_Target)
        If Not (m_Target.Table_Exists("tblSetupScheduler")) Then
            If Not (do_Table(Nothing, tblSetupScheduler, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on tblSetupScheduler.")
            End If
            ' Indexes and keys are created only for a table this run has just added through
            ' do_Table. An existing tblSetupScheduler gets neither, and a failed do_Table throws
            ' before reaching this.
            tblSetupScheduler.Create_Indexes_And_Keys()
        End If

    End Sub

    ' 1.0.24
    Sub do_Update_1_0_24()

        Dim uspSmartFindAvailableSlots As uspSmartFindAvailableSlots

        ' There is no existence check, so this procedure is processed every time this step runs.
        uspSmartFindAvailableSlots = New uspSmartFindAvailableSlots(Nothing, m_Target)
        If Not (do_Table(Nothing, uspSmartFindAvailableSlots, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspSmartFindAvailableSlots.")
        End If

    End Sub

    ' 1.0.25
    Sub do_Update_1_0_25()

        Dim uspCustomDatesAdd As uspCustomDatesAdd
        Dim uspRescheduleRecurringService As uspRescheduleRecurringService

        ' This procedure was already processed unconditionally in 1.0.18; it goes to do_Table
        ' again here.
        uspCustomDatesAdd = New uspCustomDatesAdd(Nothing, m_Target)
        If Not (do_Table(Nothing, uspCustomDatesAdd, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspCustomDatesAdd.")
        End If

        ' Runs regardless of the fnNextRecurDateEx guard in 1.0.22, so every database reaching
        ' this step has this procedure processed.
        uspRescheduleRecurringService = New uspRescheduleRecurringService(Nothing, m_Target)
        If Not (do_Table(Nothing, uspRescheduleRecurringService, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")
        End If

    End Sub

    ' 1.0.26
    Sub do_Update_1_0_26()

        Dim sSql As String
        Dim uspPricingUpdatePriceLevel As uspPricingUpdatePriceLevel
        Dim uspProspectLocationOrJobAdd As uspProspectLocationOrJobAdd
        Dim uspLocationOrJobAdd As uspLocationOrJobAdd
        Dim uspCustomerFromProspect As uspCustomerFromProspect
        Dim uspJobFromProspectJob As uspJobFromProspectJob
        Dim uspLocationFromProspectLocation As uspLocationFromProspectLocation
        Dim uspProspectLocationFromLocation As uspProspectLocationFromLocation
        Dim uspProspectFromCustomer As uspProspectFromCustomer

        ' Same guarded adds as 1.0.18. If that step already added the columns these are no-ops;
        ' otherwise the columns are added here.
        If Not (m_Target.Field_Exists("tblCustomer", "CPriceLevel")) Then
            sSql = "alter table dbo.tblCustomer add CPriceLevel [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not (m_Target.Field_Exists("tblHistory", "CPriceLevel")) Then
            sSql = "alter table dbo.tblHistory add CPriceLevel [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' The price-level table is handled after the CPriceLevel columns and before the procedure
        ' that follows.
        check_Missing_Table("tblPriceLevel")

        If Not (m_Target.Field_Exists("USysInfo", "db_flags01")) Then
            ' Every existing USysInfo row gets 0 from the named default constraint, and later
            ' inserts that omit the column get 0 too.
            sSql = "alter table dbo.USysInfo add db_flags01 [int] NOT NULL CONSTRAINT [DF_USysInfo_db_flags01] DEFAULT (0);"
            m_Target.Execute_Sql(sSql)
        End If

        ' This is the only procedure in this method with an existence check.
        If Not (m_Target.Stored_Procedure_Exists("uspPricingUpdatePriceLevel")) Then
            uspPricingUpdatePriceLevel = New uspPricingUpdatePriceLevel(Nothing, m_Target)
            If Not (do_Table(Nothing, uspPricingUpdatePriceLevel, Nothing, Nothing)) Then
                Throw New Exception("Upgrade failed on uspPricingUpdatePriceLevel.")
            End If
        End If

        ' The remaining procedures are unguarded and run in this fixed order. A False from any
        ' do_Table throws and skips the ones after it.
        uspProspectLocationOrJobAdd = New uspProspectLocationOrJobAdd(Nothing, m_Target)
        If Not (do_Table(Nothing, uspProspectLocationOrJobAdd, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspProspectLocationOrJobAdd.")
        End If

        uspLocationOrJobAdd = New uspLocationOrJobAdd(Nothing, m_Target)
        If Not (do_Table(Nothing, uspLocationOrJobAdd, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspLocationOrJobAdd.")
        End If

        uspCustomerFromProspect = New uspCustomerFromProspect(Nothing, m_Target)
        If Not (do_Table(Nothing, uspCustomerFromProspect, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspCustomerFromProspect.")
        End If

        ' Also processed unconditionally in 1.0.23.
        uspJobFromProspectJob = New uspJobFromProspectJob(Nothing, m_Target)
        If Not (do_Table(Nothing, uspJobFromProspectJob, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
        End If

        uspLocationFromProspectLocation = New uspLocationFromProspectLocation(Nothing, m_Target)
        If Not (do_Table(Nothing, uspLocationFromProspectLocation, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspLocationFromProspectLocation.")
        End If

        ' Guarded in 1.0.18; here it goes to do_Table even when it already exists.
        uspProspectLocationFromLocation = New uspProspectLocationFromLocation(Nothing, m_Target)
        If Not (do_Table(Nothing, uspProspectLocationFromLocation, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspProspectLocationFromLocation.")
        End If

        ' Also guarded in 1.0.18 and unconditional here; it is the last step of this method.
        uspProspectFromCustomer = New uspProspectFromCustomer(Nothing, m_Target)
        If Not (do_Table(Nothing, uspProspectFromCustomer, Nothing, Nothing)) Then
            Throw New Exception("Upgrade failed on uspProspectFromCustomer.")
        End If

    End Sub

End Class
