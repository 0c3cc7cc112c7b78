' Holds only name lists for the Conversion class: seven private enumerations, named as lists of
' database functions, procedures, triggers, table types, views, and old and new tables. No member
' has an explicit value, so each enum numbers its members 0, 1, 2 and onward in declaration order,
' and a member's ToString returns its identifier exactly as written. Because the enums are Private
' members of a Partial class, any other part of Conversion can refer to them, but nothing outside
' the class can. There are no methods, fields or shared state here, so no call order applies.
Option Explicit On

Imports System.Data.SqlClient
Imports SmartSuite.IConnection
Imports SharedSmartNameSpace
Imports System.Data.SqlTypes
Imports System.Security.Cryptography.X509Certificates
Imports ObraVan.ModuleObraVan

Partial Public Class Conversion
 Implements IConversion

 ''' <summary>
 ''' Seventy-five members, valued 0 through 74; for example fnToday, the twelfth entry, is 11, and
 ''' fnCorrespondenceTypeIconText is 74. Every member begins with fn. Inserting a name anywhere but
 ''' the end raises the value of each later member by one, so only appending leaves existing numbers
 ''' unchanged.
 ''' </summary>
 Private Enum DB_FUNCTIONS
  fnFormatTime12Hour
  fnFormatTimeToDateTime
  fnFormatCurrency
  fnFormatYesNo
  fnJobStatusToString
  fnRecurToString
  fnDateSerial
  fnNextWeekDay
  fnNextWeeklyDate
  fnNextMonthlyDate
  fnNextRecurDate
  fnToday
  fnGpsDistanceBetweenPoints
  ''' <summary>
  ''' fnNextRecurDateEx is 13, and fnNextRecurDate is 10. Moving the Ex entry up beside
  ''' fnNextRecurDate would make it 11 and push fnToday and fnGpsDistanceBetweenPoints to 12 and 13.
  ''' </summary>
  fnNextRecurDateEx
  fnQbItemTypeText
  fnJobValue
  fnFormatDate
  fnDateOnly
  fnTimeMath
  fnTimeOnly
  fnTimeOnlyToDateTime
  fnParseText2Table
  fnCountryFromZip
  fnGetJobCount
  fnIsHandsetNumber
  fnAduitLogString
  fnGetUser
  fnNamedValue
  fnPJNamedValue
  fnItemTypeToString
  fnContractFreqToString
  fnContractLengthToString
  fnContractStatusToString
  fnCorrespondenceTypeToString
  fnIsBeldaraCustomer
  fnParentFullName
  fnChildCustomerIds
  fnReplaceChar10
  fnGetJobException
  fnFormatCityStateZip
  fnDateFromParts
  fnIsDateInExcludedPeriod
  fnIsAdditionalDateValid
  fnTimeDuration
  fnTimeDurationInMinutes
  fnTimeMinsToHrs
  fnVersionCompare
  fnRoundToNearest
  fnAccessGuidStr
  fnCustomerIdLevel
  fnLocationTabName
  fnSchedRecurGetNextDate
  fnSmsCustomerId
  fnTwilioSid
  fnFilterCharacters
  fnSmsPhoneFormat
  fnXthDayOfMonth
  fnIsDST
  fnUTCtoLocal
  fnBitFlagSet
  fnBitFlagClear
  fnBitFlagIsSet
  fnHppCardTypeToQBPmtMethod
  fnGroupTaxCalc
  fnFormatCurrency4
  fnTimeToUTC
  fnIsGSM7
  fnSMSNumSegments
  fnActiveReminderDevicesExist
  fnGetDueDate
  fnNextContractAutoBillDate
  fnTSheetFullName
  fnIndentChildName
  fnNextCustomDate
  fnCorrespondenceTypeIconText
 End Enum

 ''' <summary>
 ''' One hundred seventeen members, valued 0 through 116, ending with uspGetFirstDayOfWeek at 116.
 ''' Every name begins with usp, but the text after it varies in case and form (uspiFleet, usptmp,
 ''' usptbl, uspPJ, uspRtz), so no single casing rule covers the list.
 ''' </summary>
 Private Enum DB_PROCEDURES
  uspSearchCustomer
  uspSearchEquipment
  uspCustomerLocations
  uspCustomerAdd
  uspLocationOrJobAdd
  uspPricingUpdate
  uspCustomDatesAdd
  uspGenerateInvoiceNumber
  uspCommissionAdd
  uspProspectAdd
  uspCustomerFromProspect
  uspProspectLocationOrJobAdd
  uspLocationFromProspectLocation
  uspJobFromProspectJob
  uspAppendHistory
  uspRescheduleRecurringService
  uspCheckRequiredFields
  uspCustomerLevels
  uspSmartFindAvailableSlots
  uspBackupFolder
  uspGetCustomerFromJob
  uspGetTopCustomerId
  uspGetUserDatabaseSetupTable
  uspGetUserDatabaseJobTable
  ''' <summary>
  ''' This is a separate member with value 24, not a replacement for uspGetUserDatabaseJobTable at
  ''' 23. Removing either one would shift the other and every member after it.
  ''' </summary>
  uspGetUserDatabaseJobTable2
  uspGetUserDatabase
  uspGetUserAttachments
  uspProspectFromCustomer
  uspProspectLocationFromLocation
  uspPricingUpdatePriceLevel
  uspiFleetJobsNew
  uspiFleetJobsToRemove
  uspiFleetLogSetupChange
  uspGetFleetQueue
  uspInitizeWorkForce
  uspUpdateWorkForce
  uspCopyCorrespondence
  uspUpdateScheduler
  uspGetScheduler
  uspSchedEmployee
  uspSchedAssets
  usptblBulkUpdateItemList
  uspGetWaitinglist
  uspUpdateJobItemOrder
  uspCustomerDelete
  uspUnpostedBatchItemCount
  uspUpdateGroupItemAmount
  uspPJGetCollection
  uspPJGetProjectList
  uspPJCopyCollection
  uspPJDelete
  uspPJInsertUpdate
  uspPJReqDelete
  uspPJReqInsertUpdate
  uspPJRefresh
  uspiFleetStatusLogInsertUpdate
  uspContractExpirationCheck
  uspiFleetTouchJobItems
  uspGCalEventInfo
  uspGCalEventsNew
  uspUserGCalAuth
  uspRtzItemListChanges
  uspRtzContacts
  uspRtzEstimates
  uspRtzHandsets
  uspRtzResetHandsets
  uspRtzRemoveContactEstimate
  uspiFleetEstimateAdd
  uspGetTimeSheets
  uspBackupNow
  ''' <summary>
  ''' Several usptmp names have a GetRecord twin, such as usptmpWORptCustom with
  ''' usptmpWORptCustomGetRecord, and usptmpPostWorkOrders with usptmpPostWorkOrdersGetRecord. The
  ''' twins are independent members and need not be adjacent: usptmpItemSearch is 106, while
  ''' usptmpItemSearchGetRecord, appended later, is 114.
  ''' </summary>
  usptmpWORpt
  usptmpWORptCustom
  usptmpWORptCustomGetRecord
  uspRebuildIndexes
  uspGetBatchInvoices
  uspGetCustomerHistory
  uspGetCustomerHistoryCount
  uspGetCustomerDocuments
  uspGetCustomerDocumentsCount
  uspGetTimeSheetsJobIds
  usptmpPostWorkOrders
  usptmpPostWorkOrdersGetRecord
  uspJobRevenue
  uspCheckDuplicateSMSNumber
  uspReceiveNewMessage
  uspUpdateMessageStatus
  uspReceiveDeviceSentMessage
  uspMsgSemaphore
  usptmpPostBatchWorkOrders
  usptmpPostBatchWorkOrdersGetRecord
  uspCreateJobPaymentTotalsView
  uspDailyMaintenance
  uspReceiveHppPayment
  uspAppendContractHistory
  uspASTInvoice
  uspiFleetJobsCheckResend
  usptmpStatementsCustomers
  usptmpStatementsCustomersGetRecord
  usptmpStatements
  usptmpStatementsARAgingSummary
  usptmpStatementsGetRecord
  usptmpStatementsGetRecordInsert
  usptmpStatementsOpenInvoices
  usptmpStatementsCustBalSummary
  uspHotlineNewJob
  uspUpdateCFullName
  usptmpItemSearch
  uspReminderEmailNeeded
  uspReminderSMSNeeded
  uspiFleetRemindersForDevice
  uspiFleetRemindersRefresh
  uspUpdateContractNextBillDate
  uspTSheetJobMatch
  usptmpManageInvoices
  usptmpItemSearchGetRecord
  uspUpdateCFullNameForAllProspects
  uspGetFirstDayOfWeek
 End Enum

 ''' <summary>
 ''' Names of the triggers. VB rejects two members with the same name in one enum, so each trigger
 ''' can appear only once in this list. The same text may still appear in another enum, because
 ''' each enum is its own scope. The usual numbering rules apply: values start at
 ''' trigger1_tblAssets_raldaVia = 0 and follow declaration order.
 ''' </summary>
 Private Enum DB_TRIGGERS
  ''' <summary>
  ''' The first ten names follow the pattern trigger1_ or trigger2_, then a table name, then
  ''' _raldaVia. The rest mostly start with trg, some with an underscore and some without. Text
  ''' taken from these names therefore has no shared prefix or suffix to split on. The last member,
  ''' trgQBTerms, is 59.
  ''' </summary>
  trigger1_tblAssets_raldaVia
  trigger2_tblAssets_raldaVia
  trigger1_tblItemList_raldaVia
  trigger2_tblItemList_raldaVia
  trigger1_tblQBLists_raldaVia
  trigger2_tblQBLists_raldaVia
  trigger1_DeltblEquipment_raldaVia
  trigger1_tblSetup_raldaVia
  trigger1_tblPriceLevel_raldaVia
  trigger1_tblEquipment_raldaVia
  trgCustomerGeoData_Update
  trgCustomerSchedule_Update
  trgDeviceSchedule_Update
  trgUserSchedule_Update
  trgJobItemsChange
  trgJobItemsDelete
  trgtblSetupScheduler
  ''' <summary>
  ''' These three use trg_ followed by a table name and _raldaVia, a third naming form beside
  ''' trigger1_ and plain trg.
  ''' </summary>
  trg_tblChecklist_raldaVia
  trg_tblChecklistTask_raldaVia
  trg_tblChecklistTaskResults_raldaVia
  trgJobCustomDates_Update
  trgJobCustomDates_Delete
  trgJobAssigns_Update
  trgJobAssigns_Delete
  trgEmployeeList_raldaVia
  trgtblPJItem_Delete
  trgCorrespondence_Update
  trgCorrespondence_Delete
  trgtblSalesTaxGroup
  trgGCalEventsUpdate
  trgRtzDeviceSetup_InsertUpdate
  trgRtzDeviceAssign_InsertUpdate
  trgRtzUpEstimate_Update
  trgRtzUpContact_Update
  trgCustomerBeldara_Update
  trgJobItemBeldara_Update
  trgItemListBeldara_InsertUpdateDelete
  trgSetupBeldara_InsertUpdate
  trgSetupUDF
  trgMarketing
  trgSalesTax
  trgCorrespondenceBeldara_InsertUpdateDelete
  trgQBTaxCodes
  trgSetup2
  trgtblSetupJobException
  trgInventoryLocation
  trgQBNames
  ''' <summary>
  ''' trgJobAssigns_Insert is 47, well after its _Update and _Delete siblings at 22 and 23, because
  ''' it sits later in the list.
  ''' </summary>
  trgJobAssigns_Insert
  trgTimestamps_InsertUpdate
  trgCustomerObsoleteTimeFields
  trgJobAdditionalTimeObsoleteTimeFields
  trgJobCustomDatesObsoleteTimeFields
  trgSetupCCMerchId_Update
  trgSetupUDFFormatType
  trgSetupUDFByType
  trgSetupUDFDropDown
  trgSetupEquipmentType
  trgiFleetDeviceSetup_Delete
  trgCorrespondenceReminders
  trgQBTerms
 End Enum

 ''' <summary>
 ''' ttStatement is the only member, so its value is 0. That is also the default of a DB_Table_Types
 ''' variable that was never assigned, so a zero alone cannot tell ttStatement from an unset value.
 ''' </summary>
 Private Enum DB_Table_Types
  ttStatement
 End Enum

 ''' <summary>
 ''' One hundred sixteen members, valued 0 through 115, ending with vwContractHistoryTotals at 115.
 ''' vwiFleetJobs (30) and vwFleetJobs (86) differ by one letter but are distinct members, and both
 ''' must stay to keep the numbering.
 ''' </summary>
 Private Enum DB_VIEWS
  vwLastServiceDate
  vwJobTotals
  vwGetHistoryItemTotals
  vwErrorLog
  vwAssetsUsed
  vwPMDueDate
  vwPMDueHours
  vwPMDueMileage
  vwListCity
  vwListState
  vwListPostalCode
  vwListLocation
  vwListMapCode
  vwMarketingData
  vwListJobDesc
  vwListItems
  vwCorrespondenceDue
  vwJobNextCustomDate
  vwWorkOrderSummary
  vwScheduledDates
  vwOutlookContacts
  vwCustomerJobsAndSubJobs
  vwCustomerEquipmentAndSubEquipment
  vwJobAvailableContracts
  vwIncludedJobItems
  vwSearchAll
  vwSearchAllWithoutLastServiceDate
  vwSearchEquipment
  vwiFleetActivity
  vwiFleetHandsets
  vwiFleetJobs
  vwiFleetSettings
  vwiFleetSetupChanges
  vwSchedulerSearch
  vwtmpPrintWorkOrder
  vwColumnFields
  ''' <summary>
  ''' The vwtmpCustomWorkOrder names run consecutively from 36 to 43. Adding a related view inside
  ''' this run would renumber every view after it.
  ''' </summary>
  vwtmpCustomWorkOrders
  vwtmpCustomWorkOrderAssetUsage
  vwtmpCustomWorkOrderAssets
  vwtmpCustomWorkOrderCorrespondence
  vwtmpCustomWorkOrderEquipment
  vwtmpCustomWorkOrderHistory
  vwtmpCustomWorkOrderHistoryItem
  vwtmpCustomWorkOrderJobAssigns
  vwtmpiFleetImage
  vwtmptblSetup
  vwJobTotalsOnly
  vwiFleet_WorkForceDetail
  vwiFleetWorforce
  vwWorkForceGPSTrack
  vwWorkForceLocation
  vwUserMapAddress
  vwSchedBody
  vwSchedBodyHistory
  vwReportAssets
  vwReportAssetUsage
  vwReportContract
  vwReportCorrespondence
  vwReportCustomers
  vwReportEquipment
  ''' <summary>
  ''' vwTimestampTotal sits among the vwReport names at value 60. Its position, not its prefix,
  ''' fixes its number.
  ''' </summary>
  vwTimestampTotal
  vwReportHistory
  vwReportHistoryAdditionalTime
  vwReportHistoryAssetUsage
  vwReportHistoryCommission
  vwReportJobAdditionalTime
  vwReportJobCommission
  vwReportJobItems
  vwJobPaymentTotals
  vwReportJobs
  vwReportInvoice
  vwReportLocations
  vwProspectJobConvertedDate
  vwReportProspectJobItems
  vwReportProspectJobs
  vwReportProspectLocations
  vwReportProspects
  vwReportQA
  vwReportScheduling
  vwReportToDo
  vwReportScheduleAdditionalDates
  vwReportScheduleAdditionalEmployees
  vwReportHistoryAssigns
  vwReportHistoryItems
  vwJobTimes
  vwMobileWorkForceJobSummary
  vwFleetJobs
  vwCustomerUser
  vwSearchLeadMatch
  vwAuditLog
  vwReportAudits
  vwPJProjects
  vwContractTotals
  vwContractTotalsOnly
  vwReportTimesheets
  vwSalesRep
  vwCorrespondence
  vwSchedulerColor
  vwContractInvoiceItem
  vwContractInvoice
  vwItemAllocated
  vwUSysInfo
  vwBatchToCustomerParentId
  vwHistoryPaymentTotals
  vwBatchInvoicePaymentTotals
  vwContractPaymentTotals
  vwContractHistoryInvoice
  vwEquipmentGroup
  vwPendingForQB
  vwUserMapAddressEx
  vwProspectCenter
  vwPayment
  vwSaveProfileOnFile
  vwContractAutoBillDue
  vwContractAutoBillWithLastPayment
  vwContractHistoryTotals
 End Enum

 ''' <summary>
 ''' Thirty-nine members, valued 0 through 38. None of these names appears unchanged in NEW_TABLES,
 ''' though 19 of them do appear there with an offline_ prefix.
 ''' </summary>
 Private Enum OLD_TABLES
  tblUser
  tblMarketing
  tblAssets
  tblCustomer
  tblProspect
  tblAssetUsage
  tblCorrespondence
  tblHistory
  tblHistoryCommission
  tblJobAssigns
  tblJobCustomDates
  tblJobItem
  tblHistoryItem
  tblSetup
  tblSetup2
  tblReportLayout
  tblLicense
  tblEquipment
  tblJobCommission
  tblProspectJobItem
  tblToDo
  tblAssetMileageHrs
  tblAssetPM
  tblContact
  tblAuditLog
  tblIPMIntegration
  tblAssetDownTime
  tblPriceBreak
  tblPriceBreakAbsolute
  tblCallResults
  tblCallDetails
  tblCorrespondenceQASurveyQuestions
  tblQASurveyQuestions
  tblHistoryAssigns
  tblHistoryAssetUsage
  tblTimeTracking
  tblChecklist
  tblChecklistTask
  tblChecklistTaskResults
 End Enum

 ''' <summary>
 ''' Tables a conversion creates. Not every member starts with "tbl": USysInfo, USysInvoiceNumber
 ''' and the raldaVia_ and offline_ names use other forms. Any text built from a member name can
 ''' therefore not assume a common prefix. Values are implicit, starting at tblError = 0, so new
 ''' tables go at the end to keep existing values unchanged.
 ''' </summary>
 Private Enum NEW_TABLES
  tblError
  tblNavLog
  tblSalesTax
  tblUserSettings
  tblLogisticsBook
  tblLogisticsRoutePlan
  tblLogisticsVehicle
  tblLogisticsItem
  tblLogisticsMiscItemSetup
  tblItemList
  USysInfo
  tblSession
  tblSetupUDF
  tblQBLists
  tblQBNames
  tblQBTaxCodes
  USysInvoiceNumber
  tblSetupRequired
  tblCustomerGeoData
  tblContract
  tblContractEquipment
  tblContractItem
  tblContractItemUsage
  tblContractJob
  ''' <summary>
  ''' The 22 offline_ members run from 24 to 45. Nineteen repeat an OLD_TABLES name after the
  ''' prefix, and offline_tblSalesTax and offline_tblItemList repeat NEW_TABLES names.
  ''' offline_Attachments matches no name in either enum.
  ''' </summary>
  offline_tblUser
  offline_tblSetup
  offline_tblSetup2
  offline_tblTimeTracking
  offline_tblCustomer
  offline_tblAssetUsage
  offline_tblAssets
  offline_tblCorrespondence
  offline_tblEquipment
  offline_tblHistory
  offline_tblHistoryItem
  offline_tblSalesTax
  offline_tblIPMIntegration
  offline_tblJobAssigns
  offline_tblJobCustomDates
  offline_tblJobItem
  offline_tblItemList
  offline_tblJobCommission
  offline_tblCorrespondenceQASurveyQuestions
  offline_tblQASurveyQuestions
  offline_tblMarketing
  offline_Attachments
  tblSync
  tblInventoryLocation
  tblInventory
  tblInventoryRestock
  tblBill
  tblBillItem
  tblPurchaseOrder
  tblPurchaseOrderItem
  tblSetupScheduler
  tblPriceLevel
  tblSetupUrls
  ''' <summary>
  ''' raldaVia_SetupChanges through raldaVia_WorkForceLocation hold values 57 to 67, with
  ''' tbliFleetDeviceSetup at 63 between them. The raldaVia_ names are therefore not one unbroken
  ''' run.
  ''' </summary>
  raldaVia_SetupChanges
  raldaVia_Handsets
  raldaVia_Settings
  raldaVia_Jobs
  raldaVia_Activity
  raldaVia_Queue
  tbliFleetDeviceSetup
  raldaVia_Image
  raldaVia_WorkForce
  raldaVia_WorkForceGPS
  raldaVia_WorkForceLocation
  tblBulkUpdateItemList
  tblLeads
  tblJobAdditionalTime
  tblHistoryAdditionalTime
  tblSetupEmail
  tblSetupEmailJobType
  tblPJItem
  tblPJItemPreReq
  raldaVia_StatusLog
  raldaVia_StatusLogHandsets
  tblSetupEmailContractType
  tblSetupSchedulerColor
  tblSetupEmailPJTemplate
  tblSalesTaxGroup
  tblGCalEvents
  tblUserCalAuthArchive
  tblGCalRefreshToken
  tbliFleetDSArchive
  tblSetupEmailJobReminder
  ''' <summary>
  ''' tblQboKeys is 87, and tblQboKeysEx is a separate member at 121. Each keeps its own value, and
  ''' neither depends on the other.
  ''' </summary>
  tblQboKeys
  tblRtzSync
  tblRtzSyncProperty
  tblRtzDSArchive
  tblRtzDeviceSetup
  tblRtzDeviceAssign
  tblRtzUpHandset
  tblRtzUpEstimate
  tblRtzUpContact
  tblRtzUpEstimateItem
  tblRtzActivity
  tblRtzQueue
  tblEventLog
  tblUserSearchSetup
  tblUserSearchSetupColumns
  tblMassUpdates
  tblSetupJobException
  tblTimeStampEvents
  tblTimeStamps
  tblMessage
  tblMessageMedia
  tblSetupMessageJobReminder
  tblSetupMessageShortcut
  tblItemSiteQtyOnHand
  tblLicensedProduct
  tblSmsPayment
  tblBatchInvoice
  tblBatchInvoiceHistory
  tblContractHistory
  tblContractHistoryEquipment
  tblContractHistoryItem
  tblContractHistoryJob
  tblPayment
  tblPaymentProfile
  tblQboKeysEx
  tblPaymentOrphan
  tblSetupEmailInvoice
  tblSetupEmailEstimate
  tblSetupEmailStatement
  tblSetupUDFFormatType
  tblSetupUDFByType
  tblSetupUDFDropDown
  tblSetupEquipmentType
  tblEquipmentGroup
  tblEquipmentServiced
  tblHistoryEquipmentServiced
  tblGCalClassColor
  tblGCalColor
  tblQBTransaction
  tblQBTransactionItem
  tblQBTransactionLinkedTxn
  tblQBSubtotal
  ''' <summary>
  ''' raldaVia_Reminders is 139, far from the other raldaVia_ names, because it was declared after
  ''' them. Code that needs every raldaVia_ table must match on the name, not on a value range.
  ''' </summary>
  raldaVia_Reminders
  tblQBTerms
  tblMovUploadedIds
  tblMovTables
  tblSetupEmailContractInvoice
  tblSetupEmailContractQuote
  tblSetupEmailContractReceipt
  tblSetupEmailPaymentFailure
  tblSetupEmailBatchInvoice
  tblTSheetJobs
  tblSetupEmailBatchInvoiceOverdue
  tblSetupEmailContractInvoiceOverdue
  ''' <summary>
  ''' tblSetupEmailInvoiceOverdue is the last member at 151, so the next appended table would be
  ''' 152.
  ''' </summary>
  tblSetupEmailInvoiceOverdue
 End Enum

End Class
