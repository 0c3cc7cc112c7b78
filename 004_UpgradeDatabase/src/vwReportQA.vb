''' <summary>
''' Supplies the SQL for the vwReportQA reporting view. The view lists correspondence of XType 7
''' with the owning customer's contact, billing, scheduling and marketing details, plus the QA
''' survey questions and scores attached to each correspondence. The constructor registers the name
''' with TableBase and marks it as a view. From version 1.0.200 onward, Create_Table_Sql calls
''' Drop_Object and returns the CREATE VIEW text; for earlier versions it drops nothing and returns
''' the empty builder's text.
''' </summary>
Public Class vwReportQA
  Inherits TableBase

  Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwReportQA", pSource, pTarget)
    ' IsView is set after the base constructor has taken the object name, which matches the name
    ' used in CREATE VIEW below.
    IsView = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim lSql As New System.Text.StringBuilder
    ' Parts are compared numerically, so 1.0.198 fails while 1.0.200 or 1.1 passes. A null or
    ' unparsable pCheckVerision throws before Drop_Object is reached.
    If New System.Version(pCheckVerision) >= New System.Version("1.0.200") Then
      Drop_Object()

      lSql.AppendLine("CREATE VIEW [dbo].[vwReportQA] AS")
      lSql.AppendLine("SELECT     tblCustomer.CName AS [Customer Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
      lSql.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
      lSql.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
      lSql.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
      lSql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
      lSql.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
      lSql.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
      lSql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
      lSql.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], tblCustomer.CPhone AS Phone, ")
      lSql.AppendLine("                      tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
      lSql.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
      ' fnCorrespondenceTypeToString, fnRecurToString and fnFormatYesNo are dbo functions that
      ' must exist in the target before this statement runs.
      lSql.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], dbo.fnCorrespondenceTypeToString(tblCorrespondence.XType) AS [Correspondence Type], ")
      ' tblUser is joined twice. The correspondence assignee comes through the tblUser_1 alias,
      ' while the unaliased tblUser gives the customer's scheduled employee; swapping the aliases
      ' would swap these two columns.
      lSql.AppendLine("                      tblUser_1.UInitial AS [Correspondence Assigned To], tblCorrespondence.XDescription AS [Correspondence Description], ")
      lSql.AppendLine("                      tblCorrespondence.XDueDate AS [Correspondence Due Date], tblCorrespondence.XDueTime AS [Correspondence Due Time], ")
      lSql.AppendLine("                      dbo.fnFormatYesNo(tblCorrespondence.XComplete) AS [Correspondence Complete], tblCorrespondence.XNotes AS [Correspondence Notes], ")
      ' The view returns one row per survey question. A correspondence with three questions yields
      ' three rows that repeat every customer column, and one with no questions yields a single
      ' row with NULL question and score.
      lSql.AppendLine("                      tblCorrespondenceQASurveyQuestions.QAQuestion AS [QA Question], tblCorrespondenceQASurveyQuestions.QAScore AS [QA Score], tblCustomer.CTypeRef AS Type, ")
      lSql.AppendLine("                      tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], tblCustomer.COpenBalance AS Balance, ")
      lSql.AppendLine("                      tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
      lSql.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
      lSql.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
      lSql.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer.CNote AS [Customer Notes], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], ")
      ' Scheduled employee, date and times come from the customer row, not from the
      ' correspondence.
      lSql.AppendLine("                      tblMarketing.MCampaign AS [Marketing Campaign], tblUser.UInitial AS [Scheduled Employee], tblCustomer.SchedDate AS [Scheduled Date], ")
      lSql.AppendLine("                      tblCustomer.SchedStart AS [Scheduled Start Time], tblCustomer.SchedEnd AS [Scheduled End Time], ")
      ' Casting the difference to DECIMAL before dividing keeps the fraction, so a difference of
      ' 90 gives 1.50. If the columns are integers, 90 / 60 without the cast would give 1.
      lSql.AppendLine("                      CAST(tblCustomer.SchedEnd - tblCustomer.SchedStart AS DECIMAL(18, 2)) / 60 AS [Scheduled Hours], dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, tblCustomer.SchedRecurDesc AS [Recurring Description], ")
      lSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, ")
      lSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedWaitingList) AS [Waiting List], tblCustomer.SchedWaitingListInst AS [Waiting List Instruction], ")
      lSql.AppendLine("                      tblCustomer.CUDF1 AS [Customer User Definable Field 1], tblCustomer.CUDF2 AS [Customer User Definable Field 2], ")
      lSql.AppendLine("                      tblCustomer.CUDF3 AS [Customer User Definable Field 3], tblCustomer.CUDF4 AS [Customer User Definable Field 4], ")
      lSql.AppendLine("                      tblCustomer.CUDF5 AS [Customer User Definable Field 5], tblCustomer.CUDF6 AS [Customer User Definable Field 6], ")
      lSql.AppendLine("                      tblCustomer.CUDF7 AS [Customer User Definable Field 7], tblCustomer.CUDF8 AS [Customer User Definable Field 8], ")
      lSql.AppendLine("                      tblCustomer.CUDF9 AS [Customer User Definable Field 9], tblCustomer.CUDF10 AS [Customer User Definable Field 10], ")
      lSql.AppendLine("                      tblCustomer.CUDF11 AS [Customer User Definable Field 11], tblCustomer.CUDF12 AS [Customer User Definable Field 12]")
      ' The RIGHT OUTER JOIN starts from tblCorrespondence. However, the WHERE test on
      ' tblCustomer.Deleted is unknown for a NULL customer, so correspondence without a matching
      ' CustomerId is filtered out.
      lSql.AppendLine("FROM         tblCustomer RIGHT OUTER JOIN")
      lSql.AppendLine("                      tblCorrespondence ON tblCustomer.CustomerId = tblCorrespondence.CustomerId LEFT OUTER JOIN")
      ' The sales tax, marketing and both user joins are outer, so a missing match leaves those
      ' columns NULL without dropping the row.
      lSql.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef LEFT OUTER JOIN")
      lSql.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId LEFT OUTER JOIN")
      lSql.AppendLine("                      tblUser AS tblUser_1 ON tblCorrespondence.XAssignedTo = tblUser_1.UserId LEFT OUTER JOIN")
      lSql.AppendLine("                      tblUser ON tblCustomer.SchedUserId = tblUser.UserId LEFT OUTER JOIN")
      lSql.AppendLine("                      tblCorrespondenceQASurveyQuestions ON tblCorrespondence.Id = tblCorrespondenceQASurveyQuestions.CorrespondenceId")
      ' This filters to XType 7 and undeleted customers; the customer's own RecordType is not
      ' tested here.
      lSql.AppendLine("WHERE     (tblCorrespondence.XType = 7) AND (tblCustomer.Deleted = 0)")
    End If
    Return lSql.ToString
  End Function

End Class
