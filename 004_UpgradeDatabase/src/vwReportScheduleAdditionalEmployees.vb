' Builds a reporting view that lists scheduled jobs with their parent customer's details. Each job
' appears once for its scheduled employee and once more for each employee assigned to it. The
' constructor registers the view name and the source and target databases with TableBase, and
' marks the object as a view. Create_Table_Sql returns the CREATE VIEW text for a given schema
' version. Because it calls Drop_Object before returning, building the SQL is part of the upgrade
' step and not a pure text query. Below version 1.0.198, Drop_Object is not called and an empty
' string comes back.
Imports SSSQL

''' <summary>
''' Has no state of its own beyond what TableBase holds. The whole view definition lives in
''' Create_Table_Sql.
''' </summary>
Public Class vwReportScheduleAdditionalEmployees
    Inherits TableBase

#Region " Constructors "

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        ' This name string matches the one in the CREATE VIEW statement in Create_Table_Sql.
        ' Changing one without the other puts the two out of step.
        MyBase.New("vwReportScheduleAdditionalEmployees", pSource, pTarget)
        ' MyBase.New runs first, so anything the base constructor does happens before IsView is
        ' set to True here.
        Me.IsView = True
    End Sub

#End Region

#Region " Create Table "

    ''' <summary>
    ''' The result depends only on pCheckVerision. It is either the full CREATE VIEW text or an
    ''' empty string, and no database reads happen while the text is built.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim strSql As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.198") Then
            ' Drop_Object runs now, while the SQL is still being built. Its effect happens even if
            ' the caller never executes the returned text.
            Drop_Object()
            ' SQL Server requires CREATE VIEW to be the first statement in its batch. This builder
            ' emits nothing else, so the returned text can run as one batch.
            strSql.AppendLine("CREATE VIEW [dbo].[vwReportScheduleAdditionalEmployees] AS")

            ' First branch, for the scheduled employee. tblCustomer is the job row and
            ' tblCustomer_1 is its parent reached through ParentId. Customer Name, Customer Notes
            ' and the CUDF columns come from the parent, and the job fields come from the job row.
            strSql.AppendLine("SELECT tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS [Active], tblCustomer.CClass AS [Class], tblCustomer.CCompanyName AS [Company], tblCustomer.CSalutation AS [Salutation], tblCustomer.CFirstName AS [First Name], tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], ")
            strSql.AppendLine("tblCustomer.CBAddr1 AS [Bill Address 1], tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            strSql.AppendLine("tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], ")
            strSql.AppendLine("tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            strSql.AppendLine("tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], ")
            strSql.AppendLine("tblCustomer.CLocation AS Location, tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes], dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], tblCustomer.CJobStartDate AS [Job Start Date], tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], tblCustomer.CJobPO AS [Internal PO], tblCustomer.CJobCustPO AS [Customer PO], tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], ")
            ' Tax is TaxableAmount times the stored percent, with no division by 100. For example,
            ' TaxableAmount 100 with a percent of 0.08 gives a Job Tax of 8. With Total 150, Job
            ' Total is 158. With no tblSalesTax match, COALESCE turns the percent into 0, so tax
            ' is 0. With no vwJobTotals row, TaxableAmount is null and both Job Tax and Job Total
            ' come out null.
            strSql.AppendLine("vwJobTotals.Total AS [Job Amount], [TaxableAmount] * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Tax], ([TaxableAmount] * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0))+[Total] AS [Job Total], vwJobTotals.TaxableAmount AS [Job Taxable Amount], vwJobTotals.NonTaxableAmount AS [Job Non Taxable Amount], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], ")
            ' Converting the difference to Float before dividing by 60 keeps the fraction. A
            ' difference of 90 yields 1.5, where integer division would give 1. The literal 'No'
            ' marks rows from this branch as the scheduled employee.
            strSql.AppendLine("tblUser.UInitial AS [Scheduled Employee], tblCustomer.SchedDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime([tblCustomer].[SchedStart]) AS [Scheduled Start Time], dbo.fnFormatTimeToDateTime([tblCustomer].[SchedEnd]) AS [Scheduled End Time], Convert(Float, (tblCustomer.SchedEnd-tblCustomer.SchedStart))/60 AS [Scheduled Hours], 'No' AS [Is Additional Employee], tblSetupSchedulerColor.ColorKey AS Category, dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, tblCustomer.SchedRecurDesc AS [Recurring Description], ")
            strSql.AppendLine("dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, dbo.fnFormatYesNo(tblCustomer.SchedWaitingList) AS [Waiting List], tblCustomer.SchedWaitingListInst AS [Waiting List Instruction], tblCustomer.CTargetPest AS [Target Pest], ")
            strSql.AppendLine("tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], ")
            strSql.AppendLine("tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], tblCustomer.JUDF3 AS [Job User Definable Field 3], tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], tblCustomer.JUDF6 AS [Job User Definable Field 6], tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], tblCustomer.JUDF9 AS [Job User Definable Field 9], tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], tblCustomer.JUDF12 AS [Job User Definable Field 12], ")
            ' Style 120 renders the date as yyyy-mm-dd hh:mi:ss. Casting that text back to
            ' datetime drops the fractional seconds.
            strSql.AppendLine("Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")

            ' The INNER JOINs to the parent customer and to tblUser through SchedUserId drop any
            ' job without a parent row or without a matching scheduled user. The LEFT JOINs keep
            ' jobs that lack totals, tax, marketing or a color match.
            strSql.AppendLine("FROM (((((tblCustomer LEFT JOIN vwJobTotals ON tblCustomer.CustomerId = vwJobTotals.CustomerId) LEFT JOIN tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef) INNER JOIN tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId) INNER JOIN tblUser ON tblCustomer.SchedUserId = tblUser.UserId) LEFT JOIN tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId) LEFT JOIN tblSetupSchedulerColor ON tblCustomer.SchedColor = tblSetupSchedulerColor.ColorValue")
            ' RecordType 2 selects job rows, and both the job and its parent must not be deleted.
            ' The ColorType test sits in WHERE, not in the join. So a job whose SchedColor matches
            ' only colors of another type is dropped rather than kept with a null Category. A job
            ' with no color match at all survives through the null case.
            strSql.AppendLine("WHERE (((tblCustomer.RecordType)=2) AND ((tblCustomer.Deleted)=0) AND ((tblCustomer_1.Deleted)=0) AND ((tblSetupSchedulerColor.ColorType = 0) OR (tblSetupSchedulerColor.ColorType is null)))")
            strSql.AppendLine("")

            ' UNION ALL needs both SELECTs to have the same number of columns in the same order.
            ' Column names come from the first SELECT, so any column added to one branch must be
            ' added to the other at the same position. Duplicates are kept, and none are merged.
            strSql.AppendLine("UNION ALL SELECT tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS [Active], tblCustomer.CClass AS [Class], tblCustomer.CCompanyName AS [Company], tblCustomer.CSalutation AS [Salutation], tblCustomer.CFirstName AS [First Name], tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], ")
            ' As in the first branch, City State Zip is built with fnFormatCityStateZip.
            strSql.AppendLine("tblCustomer.CBAddr1 AS [Bill Address 1], tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            strSql.AppendLine("tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], ")
            strSql.AppendLine("tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            strSql.AppendLine("tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], ")
            strSql.AppendLine("tblCustomer.CLocation AS Location, tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes], dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], tblCustomer.CJobStartDate AS [Job Start Date], tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], tblCustomer.CJobPO AS [Internal PO], tblCustomer.CJobCustPO AS [Customer PO], tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], ")
            strSql.AppendLine("vwJobTotals.Total AS [Job Amount], [TaxableAmount] * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Tax], ([TaxableAmount] * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0))+[Total] AS [Job Total], vwJobTotals.TaxableAmount AS [Job Taxable Amount], vwJobTotals.NonTaxableAmount AS [Job Non Taxable Amount], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], ")
            ' Apart from where the user comes from, the literal 'Yes' is the only column that
            ' differs from the first branch. It tells report consumers the row came from an
            ' assignment.
            strSql.AppendLine("tblUser.UInitial AS [Scheduled Employee], tblCustomer.SchedDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime([tblCustomer].[SchedStart]) AS [Scheduled Start Time], dbo.fnFormatTimeToDateTime([tblCustomer].[SchedEnd]) AS [Scheduled End Time], Convert(Float, (tblCustomer.SchedEnd-tblCustomer.SchedStart))/60 AS [Scheduled Hours], 'Yes' AS [Is Additional Employee], tblSetupSchedulerColor.ColorKey AS Category, dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, tblCustomer.SchedRecurDesc AS [Recurring Description], ")
            strSql.AppendLine("dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, dbo.fnFormatYesNo(tblCustomer.SchedWaitingList) AS [Waiting List], tblCustomer.SchedWaitingListInst AS [Waiting List Instruction], tblCustomer.CTargetPest AS [Target Pest], ")
            strSql.AppendLine("tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], ")
            strSql.AppendLine("tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], tblCustomer.JUDF3 AS [Job User Definable Field 3], tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], tblCustomer.JUDF6 AS [Job User Definable Field 6], tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], tblCustomer.JUDF9 AS [Job User Definable Field 9], tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], tblCustomer.JUDF12 AS [Job User Definable Field 12], ")
            strSql.AppendLine("Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")

            ' The user here is reached through tblJobAssigns, not SchedUserId. A job yields one
            ' row per matching assignment row, and a job with no assignment rows is absent from
            ' this branch. Nesting the joins inside tblUser INNER JOIN (...) ON applies the user
            ' match after all the job joins.
            strSql.AppendLine("FROM tblUser INNER JOIN ((((((tblCustomer LEFT JOIN vwJobTotals ON tblCustomer.CustomerId = vwJobTotals.CustomerId) LEFT JOIN tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef) INNER JOIN tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId) LEFT JOIN tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId) LEFT JOIN tblSetupSchedulerColor ON tblCustomer.SchedColor = tblSetupSchedulerColor.ColorValue) INNER JOIN tblJobAssigns ON tblCustomer.CustomerId = tblJobAssigns.CustomerId) ON tblUser.UserId = tblJobAssigns.UserId")
            ' Repeats the first branch's filter, so both halves select the same set of jobs.
            ' Change both together.
            strSql.AppendLine("WHERE (((tblCustomer.RecordType)=2) AND ((tblCustomer.Deleted)=0) AND ((tblCustomer_1.Deleted)=0) AND ((tblSetupSchedulerColor.ColorType = 0) OR (tblSetupSchedulerColor.ColorType is null)))")
        End If

        ' For versions below 1.0.198 the builder stays empty, so the caller receives an empty
        ' string.
        Return strSql.ToString

    End Function

#End Region

End Class
