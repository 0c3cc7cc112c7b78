' Keeps the local tblCustomer table in step with QuickBooks Online customers through the Intuit
' IPP SDK, in both directions. Pulling uses paged queries of 500 records. SyncAllCustomers and
' UpdateCustomerBalances patch existing rows. GetCustomerList stages every record in a temporary
' table through SaveCustomersToTmpTable, then inserts, links and classifies rows with set-based
' SQL. Pushing goes through UpdateAllCustomerInfo, AddCustomer and UpdateIsActive, which send
' local values back and return the new SyncToken. The bulk and update entry points call
' ReadSettings first, because the shared flags it fills decide whether projects are kept and
' whether customer types are synced.
Imports System.Data.SqlClient
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.DataService
Imports Intuit.Ipp.Exception
Imports Intuit.Ipp.QueryFilter
Imports Intuit.Ipp.Utility
Imports MiroRia.Data
Imports SSSettings.Settings
Imports System.Data.OleDb
Imports ObraVan.ObraVan.Utilities
Imports System.Text
Imports SSEncrypt.SSEncrypt
Imports System.Reflection
Imports System.Collections.ObjectModel
Imports ObraVan.MyQbo
Imports ObraVan.MyTSheets
Imports ObraVan.My

Public Class qboCustomerOperations

  ''' <summary>
  ''' Flags for the InvokeMember reads of the local record. GetProperty with IgnoreCase lets a name
  ''' such as "CListID" match a property whatever its casing. The public, non-public, instance and
  ''' static bits let any such property be found.
  ''' </summary>
  Const BFlags As Integer = BindingFlags.IgnoreCase _
  Or BindingFlags.Instance _
  Or BindingFlags.Static _
  Or BindingFlags.Public _
  Or BindingFlags.NonPublic _
  Or BindingFlags.GetProperty

  ''' <summary>
  ''' Shared flags filled by ReadSettings. They stay False until it has read a row, and they keep
  ''' their last values if the setup query returns none.
  ''' </summary>
  Private Shared IsCA As Boolean = False
  Private Shared IsUsingQboCustTypes As Boolean = False
  Private Shared IsQboGetProjects As Boolean = False
  ''' <summary>
  ''' Reads one row from the cross join of tblSetup and tblSetup2. A CA value in the first column
  ''' forces IsUsingQboCustTypes off, whatever tblSetup2 holds. The other two columns are read as
  ''' Int16, and any nonzero value counts as on.
  ''' </summary>
  Private Shared Sub ReadSettings()
    Using db As Database = Get_Database()
      Using rdr = db.Execute_DataReader("select top 1 IsNull(s1.SQBUSorCA, ''), s2.EnableQBOCustomerType, s2.QboGetProjects from dbo.tblSetup s1, dbo.tblSetup2 s2", CommandBehavior.Default)
        If rdr.Read Then
          IsCA = rdr.GetString(0).ToUpper = "CA"
          If IsCA Then
            IsUsingQboCustTypes = False
          Else
            IsUsingQboCustTypes = rdr.GetInt16(1) <> 0s
          End If
          IsQboGetProjects = rdr.GetInt16(2) <> 0s
        End If
      End Using
    End Using
  End Sub


  ''' <summary>
  ''' Fetches one customer by its QuickBooks Online Id. A ServiceException carrying exactly the
  ''' generic API message is retried up to 10 times through the retry label, so the call runs at
  ''' most 11 times. Any other exception, or the eleventh failure, is rethrown unchanged.
  ''' </summary>
  Public Function GetCustomer(pCustomerListId As String) As Customer

    Dim qboCustomer As Customer

    Dim svcCustomer As DataService = Nothing

    Dim lRetries As Integer = 0

retry:
    Try
      svcCustomer = QboDataService("75")
      ' FindById takes an entity with only Id set and returns the full record, which replaces the
      ' placeholder.
      qboCustomer = New Customer With {.Id = pCustomerListId}
      qboCustomer = svcCustomer.FindById(qboCustomer)
    Catch x As Exception
      If lRetries < 10 AndAlso TypeOf x Is Intuit.Ipp.Exception.ServiceException _
      AndAlso x.Message = "Call Quickbooks API - problem occurred while calling API. Contact Intuit Developer Forum" Then
        lRetries += 1
        GoTo retry
      Else
        Throw
      End If
    End Try

    Return qboCustomer

  End Function
  ''' <summary>
  ''' Refreshes the edit sequence, names, open balance and parent link of customers that already
  ''' exist locally. Customers missing from tblCustomer are not inserted here, because every
  ''' statement is an UPDATE keyed on CListID.
  ''' </summary>
  Public Sub SyncAllCustomers()

    ReadSettings()

    Using db As Database = Get_Database()

      Dim hsListIds As HashSet(Of String)

      ' The three commands are prepared once and reused for every customer; only parameter values
      ' change inside the loop.
      Dim cmdUpdate As New Data.SqlClient.SqlCommand() With {
         .CommandType = CommandType.Text
       }

      Dim cmdUpdateParentId As New Data.SqlClient.SqlCommand() With {
        .CommandType = CommandType.Text
       }

      Dim cmdGetParentId As New Data.SqlClient.SqlCommand() With {
         .CommandType = CommandType.Text
       }

      ' The WHERE clause repeats the comparisons so unchanged rows are not written at all. A
      ' comparison involving a null is not true, so a null stored value alone does not cause a row
      ' to be written.
      cmdUpdate.CommandText =
        "update tblCustomer set CEditSequence = @editsequence, CName = @name, CFullName = @fullname, COpenBalance = @totalbalance " &
        "where CListID = @listid and (CEditSequence <> @editsequence or CName <> @name or CFullName <> @fullname or COpenBalance <> @totalbalance)"

      ' Used for customers with no ParentRef. It makes the row a top-level customer (RecordType 0)
      ' and touches only rows that still carry a parent.
      cmdUpdateParentId.CommandText =
        "update tblCustomer set ParentId = NULL, RecordType = 0 where CListID = @listid and ParentId is not null"

      ' Links a child to its parent's local CustomerId by joining both rows on CListID. A
      ' RecordType of 0 becomes 2 and any other value is kept, so a row already marked 1 stays 1.
      ' If the parent has no local row, the join is empty and nothing changes.
      cmdGetParentId.CommandText =
      "update c set ParentId = p.CustomerId, RecordType = (case c.RecordType when 0 then 2 else c.RecordType end) " &
      "from tblCustomer as c, tblCustomer as p " &
      "where c.CListID = @listid and p.CListID = @parentlistid"

      Dim paramEditSequence As New Data.SqlClient.SqlParameter With {.ParameterName = "@editsequence"}
      Dim paramName As New Data.SqlClient.SqlParameter With {.ParameterName = "@name"}
      Dim paramFullName As New Data.SqlClient.SqlParameter With {.ParameterName = "@fullname"}
      Dim paramBalance As New Data.SqlClient.SqlParameter With {.ParameterName = "@totalbalance"}
      ' Three separate @listid parameters are needed because a SqlParameter object can belong to
      ' only one command's parameter collection at a time.
      Dim paramClistId As New Data.SqlClient.SqlParameter With {.ParameterName = "@listid"}
      Dim paramClistIdZero As New Data.SqlClient.SqlParameter With {.ParameterName = "@listid"}
      Dim paramClistIdAll As New Data.SqlClient.SqlParameter With {.ParameterName = "@listid"}
      Dim paramParentClistId As New Data.SqlClient.SqlParameter With {.ParameterName = "@parentlistid"}

      cmdUpdate.Parameters.AddRange(New Data.SqlClient.SqlParameter() {paramEditSequence, paramName, paramFullName, paramBalance, paramClistId})
      cmdUpdateParentId.Parameters.Add(paramClistIdZero)
      cmdGetParentId.Parameters.AddRange(New Data.SqlClient.SqlParameter() {paramClistIdAll, paramParentClistId})

      ' Remembers the Ids already written, so a customer returned again on a later page is
      ' processed once.
      hsListIds = New HashSet(Of String)

      ' QBO query paging is 1-based. With 1,200 customers, pages start at 1, 501 and 1001 and
      ' return 500, 500 and 200 records; the query at 1201 returns none and the loop ends.
      Dim lStartPosition As Integer = 1
      Dim iMaxResults As Integer = 500
      Dim sQuery As String = "select * from Customer StartPosition {0} MaxResults {1}"

      Dim sNewQuery As String = String.Format(sQuery, lStartPosition, iMaxResults)

      Dim qsCustomers As QueryService(Of Customer) = QboQueryService(Of Customer)("75")

      Dim colCustomers As ReadOnlyCollection(Of Customer) = qsCustomers.ExecuteIdsQuery(sNewQuery)

      While colCustomers.Count > 0

        For Each cust As Customer In From i In colCustomers Where Not hsListIds.Contains(i.Id)

          ' Projects are skipped unless IsQboGetProjects is set. A record whose IsProject is
          ' unspecified or false is always processed.
          If IsQboGetProjects OrElse Not cust.IsProjectSpecified OrElse Not cust.IsProject Then

            ' Text values pass through ToHtmlDecodeStringOrDBNull before storage. BalanceWithJobs,
            ' the balance including sub-customers, goes into COpenBalance.
            paramEditSequence.Value = cust.SyncToken.ToHtmlDecodeStringOrDBNull
            paramName.Value = cust.DisplayName.ToHtmlDecodeStringOrDBNull
            paramFullName.Value = cust.FullyQualifiedName.ToHtmlDecodeStringOrDBNull
            paramBalance.Value = cust.BalanceWithJobs
            paramClistId.Value = cust.Id

            db.Execute_NonQuery(cmdUpdate)
            If cust.ParentRef Is Nothing Then
              paramClistIdZero.Value = cust.Id
              db.Execute_NonQuery(cmdUpdateParentId)
            Else
              paramClistIdAll.Value = cust.Id
              paramParentClistId.Value = cust.ParentRef.Value.ToHtmlDecodeStringOrDBNull
              db.Execute_NonQuery(cmdGetParentId)
            End If
            ' Only processed Ids are recorded. A skipped project seen on another page is evaluated
            ' again and skipped again.
            hsListIds.Add(cust.Id)
          End If
        Next

        ' Advancing by the count actually returned, not by iMaxResults, keeps the next
        ' StartPosition right even when a page comes back short.
        lStartPosition += colCustomers.Count

        sNewQuery = String.Format(sQuery, lStartPosition, iMaxResults)

        colCustomers = qsCustomers.ExecuteIdsQuery(sNewQuery)

      End While

    End Using

  End Sub
  ''' <summary>
  ''' A lighter form of SyncAllCustomers that touches only CEditSequence and COpenBalance. It uses
  ''' the same paging, duplicate and project rules, with no parent handling.
  ''' </summary>
  Public Sub UpdateCustomerBalances()

    ReadSettings()

    Using db As Database = Get_Database()

      Dim hsListIds As HashSet(Of String)

      Dim paramEditSequence As New Data.SqlClient.SqlParameter With {.ParameterName = "@editsequence"}
      Dim paramBalance As New Data.SqlClient.SqlParameter With {.ParameterName = "@totalbalance"}
      Dim paramClistId As New Data.SqlClient.SqlParameter With {.ParameterName = "@listid"}

      Dim cmdUpdate As New Data.SqlClient.SqlCommand() With {
         .CommandType = CommandType.Text
       }

      ' As in SyncAllCustomers, a row is written only when its sequence or balance differs.
      cmdUpdate.CommandText =
        "update tblCustomer set CEditSequence = @editsequence, COpenBalance = @totalbalance " &
        "where CListID = @listid and (CEditSequence <> @editsequence or COpenBalance <> @totalbalance)"

      cmdUpdate.Parameters.AddRange(New Data.SqlClient.SqlParameter() {paramEditSequence, paramBalance, paramClistId})
      hsListIds = New HashSet(Of String)

      Dim lStartPosition As Integer = 1
      Dim iMaxResults As Integer = 500
      Dim sQuery As String = "select * from Customer StartPosition {0} MaxResults {1}"

      Dim sNewQuery As String = String.Format(sQuery, lStartPosition, iMaxResults)

      Dim qsCustomers As QueryService(Of Customer) = QboQueryService(Of Customer)("75")

      Dim colCustomers As ReadOnlyCollection(Of Customer) = qsCustomers.ExecuteIdsQuery(sNewQuery)

      While colCustomers.Count > 0
        For Each cust As Customer In From i In colCustomers Where Not hsListIds.Contains(i.Id)

          If IsQboGetProjects OrElse Not cust.IsProjectSpecified OrElse Not cust.IsProject Then

            paramEditSequence.Value = cust.SyncToken.ToHtmlDecodeStringOrDBNull
            paramBalance.Value = cust.BalanceWithJobs
            paramClistId.Value = cust.Id

            db.Execute_NonQuery(cmdUpdate)
            hsListIds.Add(cust.Id)

          End If

        Next

        lStartPosition += colCustomers.Count

        sNewQuery = String.Format(sQuery, lStartPosition, iMaxResults)

        colCustomers = qsCustomers.ExecuteIdsQuery(sNewQuery)

      End While

    End Using

  End Sub

  ''' <summary>
  ''' Pushes a local customer record to QuickBooks Online. obj is read only through reflection by
  ''' property name, so it must expose CListID, CEmail, CTypeRef, CSalesTaxCodeRef,
  ''' CPreferredSendMethod, CustomerId and each name passed to UpdateCustomerPropertyWithReflection.
  ''' The QBO record is fetched, local values are copied over it, and Update is called only when
  ''' something differs. Returns the resulting SyncToken, or Nothing when CListID is blank or the
  ''' customer is not found.
  ''' </summary>
  Public Function UpdateAllCustomerInfo(obj As Object, updateServiceAddress As Boolean, updateNotes As Boolean) As String

    ReadSettings()

    Dim custid As Object = obj.GetType.InvokeMember(
      "CListID", BFlags, Nothing, obj, Nothing)

    ' Without a CListID there is no QBO record to update, so the method falls through and returns
    ' Nothing.
    If Not String.IsNullOrWhiteSpace(custid) Then

      Dim svcDataService As DataService = QboDataService("75")

      Dim cust As Customer = svcDataService.FindById(New Customer With {.Id = custid})
      If cust IsNot Nothing Then
        Using db As Database = Get_Database()
          ' The chain below uses plain Or, not OrElse. Every helper call must run, since each one
          ' also copies its value; OrElse would stop copying after the first change.
          Dim anyValueChanged As Boolean = False

          ' Each helper receives the QBO property ByRef. Visual Basic writes a property passed
          ' ByRef back after the call, so a differing local value ends up on cust.
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CCompanyName", cust.CompanyName, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CSalutation", cust.Title, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CFirstName", cust.GivenName, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CLastName", cust.FamilyName, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CMiddleName", cust.MiddleName, obj)

          ' An empty address object is created first so the line, city, state and postal fields
          ' can be compared and assigned. ShipAddr is handled the same way, but only when
          ' updateServiceAddress is True.
          If cust.BillAddr Is Nothing Then cust.BillAddr = New PhysicalAddress
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CBAddr1", cust.BillAddr.Line1, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CBAddr2", cust.BillAddr.Line2, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CBAddr3", cust.BillAddr.Line3, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CBAddr4", cust.BillAddr.Line4, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CBCity", cust.BillAddr.City, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CBState", cust.BillAddr.CountrySubDivisionCode, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CBPostalCode", cust.BillAddr.PostalCode, obj)
          If updateServiceAddress Then
            If cust.ShipAddr Is Nothing Then cust.ShipAddr = New PhysicalAddress
            anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CSAddr1", cust.ShipAddr.Line1, obj)
            anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CSAddr2", cust.ShipAddr.Line2, obj)
            anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CSAddr3", cust.ShipAddr.Line3, obj)
            anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CSAddr4", cust.ShipAddr.Line4, obj)
            anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CSCity", cust.ShipAddr.City, obj)
            anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CSState", cust.ShipAddr.CountrySubDivisionCode, obj)
            anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CSPostalCode", cust.ShipAddr.PostalCode, obj)
          End If
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CPhone", cust.PrimaryPhone.ObjectOrNew.FreeFormNumber, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CAltPhone", cust.AlternatePhone.ObjectOrNew.FreeFormNumber, obj)
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CFax", cust.Fax.ObjectOrNew.FreeFormNumber, obj)

          ' Only the first address parsed from CEmail is compared and sent; any further addresses
          ' in the field are ignored here.
          Dim custemail = ParsedEmailAddresses(obj.GetType.InvokeMember(
      "CEmail", BFlags, Nothing, obj, Nothing))

          If custemail.Item1.ToStringOrEmpty <> cust.PrimaryEmailAddr.ObjectOrNew.Address.ToStringOrEmpty Then
            cust.PrimaryEmailAddr.ObjectOrNew.Address = custemail.Item1
            anyValueChanged = True
          End If

          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CResaleNumber", cust.ResaleNum, obj)
          If updateNotes Then anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CNote", cust.Notes, obj)
          ' The local CTermsRef holds a term name. It is written into SalesTermRef.name, and the
          ' next block resolves that name to a QBO list id.
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CTermsRef", cust.SalesTermRef.ObjectOrNew.name, obj)
          ' The id is looked up only when a change has already been found. If the tblQBLists row
          ' of the Terms_Ref type matching the name holds id 3, SalesTermRef.Value becomes 3. An
          ' unmatched name leaves the old Value.
          If anyValueChanged AndAlso Not String.IsNullOrWhiteSpace(cust.SalesTermRef.name) Then
            Dim qboListTypeAsString As String = CShort(QB_LIST_TYPE.Terms_Ref).ToString
            Dim newTermId As String
            newTermId = db.Execute_Scalar_String_Fast(String.Format("select top 1 QBListID from dbo.tblQBLists where ListType = {0} and QBName = '{1}'", qboListTypeAsString, cust.SalesTermRef.name.Replace("'", "''")))
            If Not String.IsNullOrWhiteSpace(newTermId) Then
              cust.SalesTermRef.Value = newTermId
              anyValueChanged = True
            End If
          End If

          ' The default tax code follows the same name-then-id pattern, resolved through
          ' CQboTaxRefId in tblSalesTax.
          anyValueChanged = anyValueChanged Or UpdateCustomerPropertyWithReflection("CItemSalesTaxRef", cust.DefaultTaxCodeRef.ObjectOrNew.name, obj)
          If anyValueChanged AndAlso Not String.IsNullOrWhiteSpace(cust.DefaultTaxCodeRef.name) Then
            Dim newTaxCodeRefId As String = db.Execute_Scalar_String_Fast(String.Format("select top 1 CQboTaxRefId from dbo.tblSalesTax where CItemSalesTaxRef = '{0}'", cust.DefaultTaxCodeRef.name.Replace("'", "''")))
            If Not String.IsNullOrWhiteSpace(newTaxCodeRefId) Then
              cust.DefaultTaxCodeRef.Value = newTaxCodeRefId
              anyValueChanged = True
            End If
          End If

          ' Customer types are synced only when ReadSettings enabled them, which it never does for
          ' a CA setup.
          If IsUsingQboCustTypes Then
            Dim currentCustTypeRefValue As String = String.Empty
            If cust.CustomerTypeRef IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(cust.CustomerTypeRef.Value) Then
              currentCustTypeRefValue = cust.CustomerTypeRef.Value
            End If

            Dim smartServiceCustTypeValue As String = obj.GetType.InvokeMember(
                                                      "CTypeRef", BFlags, Nothing, obj, Nothing)

            ' A blank local type clears the QBO type value. That counts as a change only when QBO
            ' had a value before.
            If String.IsNullOrWhiteSpace(smartServiceCustTypeValue) Then

              cust.CustomerTypeRef.ObjectOrNew.Value = String.Empty

              If currentCustTypeRefValue <> String.Empty Then anyValueChanged = True

            Else
              ' ListType 2 in tblQBLists is the list searched for a type with the local name.
              Dim sjsm As String = String.Format("select top 1 QBListID from dbo.tblQBLists where ListType = 2 and QBName = '{0}'", smartServiceCustTypeValue.Replace("'", "''"))
              Dim newCustTypeRefId As String = db.Execute_Scalar_String_Fast(sjsm)
              If Not String.IsNullOrWhiteSpace(newCustTypeRefId) Then
                cust.CustomerTypeRef.ObjectOrNew.Value = newCustTypeRefId
                ' String.Compare returns an Integer, which converts to True when nonzero. A change
                ' is therefore flagged only when the new id differs from the current one. An
                ' unmatched name changes nothing.
                If String.Compare(currentCustTypeRefValue, newCustTypeRefId) Then anyValueChanged = True
              End If
            End If
          End If

          Dim salesTaxCodeRefFromSS As String = obj.GetType.InvokeMember(
                                                    "CSalesTaxCodeRef", BFlags, Nothing, obj, Nothing)

          ' Only "TAX" and "NON", in any case, change Taxable; a blank or other value leaves it
          ' alone.
          If Not String.IsNullOrWhiteSpace(salesTaxCodeRefFromSS) Then

            If salesTaxCodeRefFromSS.ToUpper = "TAX" Then
              If cust.Taxable = False Then
                cust.Taxable = True
                anyValueChanged = True
              End If
            ElseIf salesTaxCodeRefFromSS.ToUpper = "NON" Then
              If cust.Taxable = True Then
                cust.Taxable = False
                anyValueChanged = True
              End If
              ' When PartnerTaxEnabled is nonzero, a non-taxable customer also gets the
              ' Federal_Government exemption reason. This assignment alone does not flag a change.
              If PartnerTaxEnabled <> 0s Then
                cust.TaxExemptionReasonId = CShort(ExemptReason.Federal_Government)
              End If
            End If

          End If

          Dim smartServiceSendMethod As String = obj.GetType.InvokeMember(
                           "CPreferredSendMethod", BFlags, Nothing, obj, Nothing)
          ' The local send method is translated by qboUtility and sent whenever it differs from
          ' QBO's PreferredDeliveryMethod.
          Dim newPreferredDeliveryMethod As String = qboUtility.CYLEREXPreferredSendToQboPreferredDelivery(smartServiceSendMethod)
          If newPreferredDeliveryMethod <> cust.PreferredDeliveryMethod Then
            cust.PreferredDeliveryMethod = newPreferredDeliveryMethod
            anyValueChanged = True
          End If

          ' A record with a parent must be marked as a job, so a sub-customer without the Job flag
          ' is corrected here.
          If cust.ParentRef IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(cust.ParentRef.Value) Then
            If Not cust.JobSpecified OrElse Not cust.Job Then
              cust.JobSpecified = True
              cust.Job = True
              anyValueChanged = True
            End If
          End If

          Dim isExistingSubJob As Boolean = False

          ' For jobs, the bill-with-parent value stored locally in tblCustomer takes precedence
          ' over QBO's value.
          If cust.JobSpecified AndAlso cust.Job Then

            Dim smartServiceCustomerId As Guid = CStr(obj.GetType.InvokeMember(
                                                   "CustomerId", BFlags, Nothing, obj, Nothing)).ToGuidOrNothing

            ' Comparing a Guid with Nothing tests it against Guid.Empty, so an empty id skips this
            ' block.
            If smartServiceCustomerId <> Nothing Then

              Using cmdBillParentCustomer As New SqlClient.SqlCommand("select QboBillParentCustomer from dbo.tblCustomer where CustomerId = @id;")

                cmdBillParentCustomer.Parameters.AddWithValue("@id", smartServiceCustomerId)

                Dim existingQboBillParentCustomer As Integer
                If db.Execute_Scalar_Integer_Fast(cmdBillParentCustomer, existingQboBillParentCustomer, False) Then
                  ' -999 stands for "unspecified" on the QBO side. It never equals a stored value,
                  ' so any stored value is then sent. Otherwise QBO's BillWithParent is converted
                  ' with ToAccessBoolean and compared with the stored integer. The stored value is
                  ' sent as True when nonzero.
                  Dim qboBillParentCustomer As Integer = -999
                  If cust.BillWithParentSpecified Then qboBillParentCustomer = cust.BillWithParent.ToAccessBoolean
                  If existingQboBillParentCustomer <> qboBillParentCustomer Then
                    cust.BillWithParent = existingQboBillParentCustomer <> 0
                    cust.BillWithParentSpecified = True
                    anyValueChanged = True
                    ' Records that this update changes bill-with-parent, so the specific refusal
                    ' below can be reported in plain terms.
                    isExistingSubJob = True
                  End If
                End If
              End Using

            End If

          End If

          Try
            ' Update returns the saved customer with its new SyncToken. With no change, the
            ' fetched record is kept and its current SyncToken is returned.
            If anyValueChanged Then cust = svcDataService.Update(cust)
          Catch dataServiceException As Intuit.Ipp.Exception.IdsException
            ' Only the error for a changed billing relation is replaced by an explanatory
            ' SSException; every other IDS error is rethrown as is.
            If isExistingSubJob AndAlso dataServiceException.Message.Contains("Cannot Change Who Customer Bills With Error") Then
              Throw New SSException($"{cust.DisplayName}: This job's Bill with parent value doesn't match the Bill parent customer value in the QuickBooks Online sub-customer and cannot be changed because of outstanding invoices with payments.  Please either change the Bill with parent value in Smart Service or delete payments as needed so the value can be changed in the QuickBooks Online sub-customer.")
            Else
              Throw
            End If
          End Try

          If cust IsNot Nothing Then
            Return cust.SyncToken
          End If

        End Using
      End If
    End If
    Return Nothing

  End Function

  ''' <summary>
  ''' Reads the named property from obj and, when it differs from custProp, assigns it to custProp
  ''' and returns True; otherwise returns False. The comparison and assignment are late-bound on
  ''' Object, so values of different types are compared by Visual Basic's runtime rules.
  ''' </summary>
  Private Function UpdateCustomerPropertyWithReflection(vbaPropName As String,
                                                         ByRef custProp As Object, obj As Object) As Boolean
    Dim val As Object = obj.GetType.InvokeMember(
      vbaPropName, BFlags, Nothing, obj, Nothing)

    If custProp <> val Then
      custProp = val
      Return True
    End If

    Return False

  End Function

  ''' <summary>
  ''' Full import of all QuickBooks Online customers. Every page is first saved to a temporary table
  ''' on one open connection. SQL statements then run in a fixed order: flag existing rows, insert
  ''' new ones, link parents, mark top-level customers, classify jobs (and locations when set),
  ''' undelete, and finally match time tracking jobs when that feature is on. A progress form owned
  ''' by the window given by pAccessHWnd reports each step.
  ''' </summary>
  Public Sub GetCustomerList(pAccessHWnd As Integer)

    Dim blnGetProjects As Boolean? = Nothing

    ReadSettings()

    Using cn As New SqlConnection With {.ConnectionString = ConnectionString}

      cn.Open()
      ' tmpCustomerSync is created on cn, and every statement here that uses its table runs on
      ' that same connection.
      Using tmpTable As New tmpCustomerSync(cn)
        Using frm As New ObraVan.QuickBooks.frmQBSync
          Try
            frm.StartPosition = FormStartPosition.CenterScreen
            ' Wraps the raw window handle so the form can be shown modelessly with that window as
            ' its owner.
            Dim owner As New ObraVan.Utilities.HWndToIWin32Window(New IntPtr(pAccessHWnd))
            frm.Show(owner)
            frm.Set_Status("Initializing . . .")
            frm.TopMost = True
            Dim sq As String

            '***** Import Customer
            Dim cons As New ObraVan.QuickBooks.qboListConstructor
            cons.GetTaxItems()

            ' Maps each QBO tax ref id to its local tax name, for non-component taxes only.
            ' SaveCustomersToTmpTable uses this map to translate DefaultTaxCodeRef.
            sq = "select CQboTaxRefId, CItemSalesTaxRef from dbo.tblSalesTax where CQboComponentTax = 0"
            Dim dictTaxRefs As New Dictionary(Of String, String)
            Using cmd As New SqlCommand(sq, cn) With {.CommandTimeout = 120}
              Using rdr As SqlDataReader = cmd.ExecuteReader
                While rdr.Read
                  ' Assigning through Item, not Add, means a repeated id keeps the last name
                  ' instead of throwing.
                  dictTaxRefs.Item(rdr(0)) = rdr(1)
                End While
              End Using
            End Using

            Dim termlist As Dictionary(Of String, Term) = cons.GetComboListTermsRef
            Dim custTypeList As Dictionary(Of String, CustomerType) = Nothing
            ' Customer types are loaded only when in use. SaveCustomersToTmpTable accepts Nothing
            ' here and then writes no CTypeRef.
            If IsUsingQboCustTypes Then custTypeList = cons.GetComboListCustType

            Dim ramData As ReadOnlyCollection(Of Customer)

            Dim iMaxResults As Integer = 500
            Dim iStartPosition As Integer = 1
            Dim hsListIds As HashSet(Of String)
            hsListIds = New HashSet(Of String)

            Dim cust As New Customer
            Dim svcCustomer As DataService = Nothing

            svcCustomer = QboDataService("75")
            ' FindAll pages the same way as the queries above: start at 1 and advance by the
            ' number returned until a page is empty.
            ramData = svcCustomer.FindAll(cust, iStartPosition, iMaxResults)
            While ramData.Count > 0

              SaveCustomersToTmpTable(frm, cn, tmpTable.TableName, pAccessHWnd, iStartPosition, hsListIds, ramData, dictTaxRefs, termlist, custTypeList)
              iStartPosition += ramData.Count
              ramData = svcCustomer.FindAll(cust, iStartPosition, iMaxResults)

            End While

            '***** Get Schedule defaults
            sq = "select top 1 SQBOrganization, DSchedStart, DSchedDuration from dbo.tblSetup"
            ' These defaults are used when tblSetup has no row. iSchedEnd is derived from them,
            ' for example 480 + 30 = 510, and is recomputed from the stored values when the row
            ' exists.
            Dim iQBOrg As Integer = 1
            Dim iSchedStart As Integer = 480
            Dim iSchedDuration As Integer = 30
            Dim iSchedEnd As Integer = iSchedStart + iSchedDuration
            Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 120}
              Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader
                If rdr.Read Then
                  iQBOrg = rdr.GetInt16(0)
                  iSchedStart = rdr.GetInt16(1)
                  iSchedDuration = rdr.GetInt16(2)
                  iSchedEnd = iSchedStart + iSchedDuration
                End If
              End Using
            End Using

            '***** Flagatory
            frm.Set_Status("Identifying existing records . . .")
            ' Must run before the insert. Only staged rows still at AlreadyInDatabase = 0 are
            ' inserted, so existing customers are not duplicated.
            sq = "update dbo." & tmpTable.TableName & " set AlreadyInDatabase = 1 from " &
              "dbo." & tmpTable.TableName & " tmp join dbo.tblCustomer c on tmp.CListID = c.CListID;"
            Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 900}
              cmd.ExecuteNonQuery()
            End Using

            '***** Insertatory
            frm.Set_Status("Inserting new records . . .")
            ' Inserts new customers only, and existing rows are not refreshed by this statement.
            ' CEmail from the staging table fills both CEmail and CSEmail.
            sq = "insert dbo.tblCustomer ( CListID, CEditSequence, CName, CFullName, COpenBalance" &
        ", CCompanyName, CSalutation, CFirstName, CMiddleName, CLastName" &
        ", CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry" &
        ", CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry" &
        ", CPhone, CAltPhone, CFax, CEmail, CSEmail, CContact, CAltContact" &
        ", CIsActive, CTypeRef, CTermsRef, CSalesRepRef, CPreferredSendMethod" &
        ", CSalesTaxCodeRef, CItemSalesTaxRef" &
        ", CResaleNumber, CCreditLimit, CJobStatus, CJobStartDate, CJobProjEndDate" &
        ", CJobEndDate, CJobDesc, CJobTypeRef, CNote, SchedRecurDesc" &
        ", CPriceLevel, CAccountNumber, QboBillParentCustomer" &
        " ) select CListID, CEditSequence, CName, CFullName, COpenBalance" &
        ", CCompanyName, CSalutation, CFirstName, CMiddleName, CLastName" &
        ", CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry" &
        ", CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry" &
        ", CPhone, CAltPhone, CFax, CEmail, CEmail, CContact, CAltContact" &
        ", CIsActive, CTypeRef, CTermsRef, CSalesRepRef, CPreferredSendMethod" &
        ", CSalesTaxCodeRef, CItemSalesTaxRef" &
        ", CResaleNumber, CCreditLimit, CJobStatus, CJobStartDate, CJobProjEndDate" &
        ", CJobEndDate, CJobDesc, CJobTypeRef, CNote, SchedRecurDesc" &
        ", CPriceLevel, CAccountNumber, QboBillParentCustomer" &
        " from dbo." & tmpTable.TableName & " where AlreadyInDatabase = 0;"
            Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 900}
              cmd.ExecuteNonQuery()
            End Using

            '**** CParentRefID
            frm.Set_Status("Updating relationships . . .")
            ' Runs after the insert so newly added parents and children can both be joined on
            ' CListID. A row is updated only when it has no parent yet or points to a different
            ' one. Children whose parent has no local row stay unlinked.
            sq = "SET Context_Info 0x11111; UPDATE c SET ParentId = [p].[CustomerId] " &
                  "FROM (tblCustomer AS p INNER JOIN [" & tmpTable.TableName & "] AS tmp ON p.CListID = tmp.CParentRefID) " &
                  "  INNER JOIN tblCustomer AS c ON tmp.CListID = c.CListID " &
                  "WHERE (c.ParentId is null) or (c.ParentId <> p.CustomerId);"
            Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 3600}
              cmd.ExecuteNonQuery()
            End Using

            '**** Mark Customers
            frm.Set_Status("Identifying customers . . .")
            ' Staged records without a parent become top-level customers. Rows already at
            ' RecordType 0 with no parent are skipped.
            sq = "update tblCustomer " &
            "set ParentId = NULL, RecordType = 0 " &
             "from tblCustomer as c inner join [" & tmpTable.TableName & "] AS tmp on c.CListID = tmp.CListID " &
            "where tmp.CParentRefID Is null " &
            "  And (c.RecordType <> 0 Or c.ParentId Is Not NULL);"
            Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 900}
              cmd.ExecuteNonQuery()
            End Using

            ' iQBOrg, read from SQBOrganization, chooses the hierarchy model. A value of 1 treats
            ' every child as a job; any other value first marks middle rows as locations.
            If iQBOrg = 1 Then  '---- single-customer-level jobs

              frm.Set_Status("Identifying jobs . . .")
              ' Only rows still at RecordType 0 that have a parent become jobs. Schedule defaults
              ' apply only when SchedStart + SchedEnd is 0, so times already set are kept.
              sq = "UPDATE c SET RecordType = 2 " &
                ", SchedStart = case when c.SchedStart + c.SchedEnd = 0 then " & iSchedStart.ToString &
                " else c.SchedStart end " &
                ", SchedEnd = case when c.SchedStart + c.SchedEnd = 0 then " & iSchedEnd.ToString &
                " else c.SchedEnd end " &
              "FROM tblCustomer AS c INNER JOIN tblCustomer AS p ON c.ParentId = p.CustomerId " &
        "WHERE (c.RecordType = 0);"
              Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 900}
                cmd.ExecuteNonQuery()
              End Using

              '**** Project Instructions ==> Notes
              sq = "UPDATE c SET CJobInstructions = tmp.CNote, CNote = Null " &
        "from tblCustomer as c inner join [" & tmpTable.TableName & "] AS tmp on c.CListID = tmp.CListID " &
              "WHERE (c.RecordType = 2) And (tmp.AlreadyInDatabase = 0);"
              Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 900}
                cmd.ExecuteNonQuery()
              End Using

            Else    '--- multi-customer-level jobs

              '**** Mark Locations
              frm.Set_Status("Identifying locations . . .")
              ' A location is a row with both a parent and at least one child. Locations must be
              ' marked before jobs: the jobs step touches only RecordType 0, so rows already set
              ' to 1 are not turned into jobs.
              sq = "UPDATE cust set RecordType = 1 " &
                "FROM (tblCustomer AS cust INNER JOIN tblCustomer AS p ON cust.ParentId = p.CustomerId) " &
                "  INNER JOIN tblCustomer AS child ON cust.CustomerId = child.ParentId " &
                "WHERE (cust.RecordType = 0);"
              Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 900}
                cmd.ExecuteNonQuery()
              End Using

              '**** Mark Jobs
              frm.Set_Status("Identifying jobs . . .")
              sq = "UPDATE c SET RecordType = 2 " &
              ", SchedStart = case when c.SchedStart + c.SchedEnd = 0 then " & iSchedStart.ToString &
              " else c.SchedStart end " &
              ", SchedEnd = case when c.SchedStart + c.SchedEnd = 0 then " & iSchedEnd.ToString &
              " else c.SchedEnd end " &
              "FROM tblCustomer AS c INNER JOIN tblCustomer AS p ON c.ParentId = p.CustomerId " &
              "WHERE (c.RecordType = 0);"
              Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 900}
                cmd.ExecuteNonQuery()
              End Using

              '**** Project Instructions ==> Notes
              sq = "UPDATE c SET CJobInstructions = tmp.CNote, CNote = Null " &
        "from tblCustomer as c inner join [" & tmpTable.TableName & "] AS tmp on c.CListID = tmp.CListID " &
              "WHERE (c.RecordType = 2) And (tmp.AlreadyInDatabase = 0);"
              Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 900}
                cmd.ExecuteNonQuery()
              End Using

            End If

            '**** Undelete
            frm.Set_Status("Undeleting Customers . . .")
            ' Customers marked deleted (-1) locally but still returned by QBO are restored.
            sq = "UPDATE tblCustomer set Deleted = 0  WHERE Deleted = " &
        "-1 And CListID in (select CListID from " & tmpTable.TableName & ");"
            Using cmd As New SqlClient.SqlCommand(sq, cn) With {.CommandTimeout = 900}
              cmd.ExecuteNonQuery()
            End Using

            If TimeTrackingActivated Then
              Using db As Database = Get_Database()

                frm.Set_Status("Getting Jobs from QuickBooks Time . . .")
                ' blnGetProjects stays Nothing unless jobs were fetched or unmatched local time
                ' jobs exist. The If below treats Nothing as False.
                Dim iCntMvmt As Integer = GetJobCodes(frm)

                If iCntMvmt > 0 Then
                  blnGetProjects = True
                Else
                  ' Even with no new jobs, any tblTSheetJobs row lacking a CustomerId is reason
                  ' enough to run the match.
                  Using cmdNext As New SqlClient.SqlCommand("select count(*) from dbo.tblTSheetJobs where CustomerId is null")
                    If db.Execute_Scalar_Integer_Fast(cmdNext) > 0 Then blnGetProjects = True
                  End Using
                End If

                If blnGetProjects Then
                  Using cmd As New SqlClient.SqlCommand("dbo.uspTSheetJobMatch") With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 900}
                    db.Execute_NonQuery_Fast(cmd, False)
                  End Using
                End If

              End Using
            End If

          Catch ex As Exception
            Throw
          Finally
            ' The form is closed whether the import succeeded or not. Errors while closing are
            ' swallowed so they cannot replace an exception already in flight.
            Try
              frm.Close()
              Application.DoEvents()
            Catch
              'nop
            End Try
          End Try
        End Using
      End Using
    End Using

  End Sub

  ''' <summary>
  ''' Writes one page of customers into the temporary table, one parameterized INSERT per customer.
  ''' The column list and the VALUES list are built side by side. Each optional column group is
  ''' added to both, together with its parameter, so the two lists stay in the same order and count.
  ''' clistIds is shared across pages and prevents duplicate rows.
  ''' </summary>
  Private Sub SaveCustomersToTmpTable(frm As ObraVan.QuickBooks.frmQBSync,
      pCn As SqlConnection, pTableName As String, pAccessHWnd As Integer,
      startIndex As Integer,
      clistIds As HashSet(Of String),
      customers As ReadOnlyCollection(Of Customer),
      taxRefs As Dictionary(Of String, String),
      terms As Dictionary(Of String, Term), 'QBListType.Term
      ctypes As Dictionary(Of String, CustomerType))

    For intcust As Integer = 0 To customers.Count - 1
      Dim cust = customers(intcust)
      If Not clistIds.Contains(cust.Id) Then

        ' Applies the same project filter as the sync methods. The Id is recorded only for records
        ' that are written.
        If IsQboGetProjects OrElse Not cust.IsProjectSpecified OrElse Not cust.IsProject Then

          clistIds.Add(cust.Id)
          ' Shows a running number across pages: with startIndex 501 and intcust 0, the status
          ' reads 501.
          frm.Set_Status("Saving customer / job " & (startIndex + intcust).ToString & ":" & vbCrLf & vbTab & cust.FullyQualifiedName)
          Using cmd As New SqlCommand

            Try

              Dim insertColumns As New Text.StringBuilder
              Dim insertValues As New Text.StringBuilder

              insertColumns.AppendLine("insert into [" & pTableName & "] (CListID, CFullName, CEditSequence, CName, CIsActive, CCompanyName")
              insertColumns.AppendLine(", CSalutation, CFirstName, CLastName, CPhone, CAltPhone, CFax, CEmail")
              insertColumns.AppendLine(", COpenBalance, CResaleNumber, CCreditLimit, CJobStatus")
              insertColumns.AppendLine(", CNote, SchedRecurDesc")

              insertValues.AppendLine("values (@CListID, @CFullName, @CEditSequence, @CName, @CIsActive, @CCompanyName")
              insertValues.AppendLine(", @CSalutation, @CFirstName, @CLastName, @CPhone, @CAltPhone, @CFax, @CEmail")
              insertValues.AppendLine(", @COpenBalance, @CResaleNumber, @CCreditLimit, @CJobStatus")
              insertValues.AppendLine(", @CNote, @SchedRecurDesc")

              cmd.Parameters.Add(New SqlParameter("@CListID", cust.Id))
              cmd.Parameters.Add(New SqlParameter("@CFullName", cust.FullyQualifiedName.ToHtmlDecodeStringOrDBNull))
              cmd.Parameters.Add(New SqlParameter("@CEditSequence", cust.SyncToken.ToHtmlDecodeStringOrDBNull))
              ' ToStringLeftOrDBNull cuts name, last name, email, address lines and postal codes
              ' to 255, 100 or 30 characters, and yields a DB null when there is no value.
              cmd.Parameters.Add(New SqlParameter("@CName", cust.DisplayName.ToStringLeftOrDBNull(255)))
              cmd.Parameters.Add(New SqlParameter("@CIsActive", cust.Active.ToAccessBoolean))
              cmd.Parameters.Add(New SqlParameter("@CCompanyName", cust.CompanyName.ToHtmlDecodeStringOrDBNull))
              cmd.Parameters.Add(New SqlParameter("@CSalutation", cust.Title.ToHtmlDecodeStringOrDBNull))
              cmd.Parameters.Add(New SqlParameter("@CFirstName", cust.GivenName.ToHtmlDecodeStringOrDBNull))
              cmd.Parameters.Add(New SqlParameter("@CLastName", cust.FamilyName.ToStringLeftOrDBNull(100)))
              cmd.Parameters.Add(New SqlParameter("@CPhone", cust.PrimaryPhone.FreeFormNumberToStringOrDBNull))
              cmd.Parameters.Add(New SqlParameter("@CAltPhone", cust.AlternatePhone.FreeFormNumberToStringOrDBNull))
              cmd.Parameters.Add(New SqlParameter("@CFax", cust.Fax.FreeFormNumberToStringOrDBNull))
              cmd.Parameters.Add(New SqlParameter("@CEmail", cust.PrimaryEmailAddr.AddressToStringLeftOrDBNull(255)))
              cmd.Parameters.Add(New SqlParameter("@COpenBalance", cust.BalanceWithJobs))
              cmd.Parameters.Add(New SqlParameter("@CResaleNumber", cust.ResaleNum.ToHtmlDecodeStringOrDBNull))
              cmd.Parameters.Add(New SqlParameter("@CCreditLimit", cust.CreditLimit))
              ' Every staged record starts with job status InProgress and a non-recurring schedule
              ' description.
              cmd.Parameters.Add(New SqlParameter("@CJobStatus", CInt(JobStatusType.InProgress)))
              cmd.Parameters.Add(New SqlParameter("@CNote", cust.Notes.ToHtmlDecodeStringOrDBNull))
              cmd.Parameters.Add(New SqlParameter("@SchedRecurDesc", "Non recurring"))

              ' Address columns are added only when the address object exists; otherwise this
              ' insert leaves those staging columns unset.
              If cust.BillAddr IsNot Nothing Then
                insertColumns.AppendLine(", CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry")
                insertValues.AppendLine(", @CBAddr1, @CBAddr2, @CBAddr3, @CBAddr4, @CBCity, @CBState, @CBPostalCode, @CBCountry")
                cmd.Parameters.Add(New SqlParameter("@CBAddr1", cust.BillAddr.Line1.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CBAddr2", cust.BillAddr.Line2.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CBAddr3", cust.BillAddr.Line3.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CBAddr4", cust.BillAddr.Line4.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CBCity", cust.BillAddr.City.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CBState", cust.BillAddr.CountrySubDivisionCode.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CBPostalCode", cust.BillAddr.PostalCode.ToStringLeftOrDBNull(30)))
                cmd.Parameters.Add(New SqlParameter("@CBCountry", cust.BillAddr.Country.ToStringLeftOrDBNull(255)))
              End If

              If cust.ShipAddr IsNot Nothing Then
                insertColumns.AppendLine(", CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry")
                insertValues.AppendLine(", @CSAddr1, @CSAddr2, @CSAddr3, @CSAddr4, @CSCity, @CSState, @CSPostalCode, @CSCountry")
                cmd.Parameters.Add(New SqlParameter("@CSAddr1", cust.ShipAddr.Line1.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CSAddr2", cust.ShipAddr.Line2.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CSAddr3", cust.ShipAddr.Line3.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CSAddr4", cust.ShipAddr.Line4.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CSCity", cust.ShipAddr.City.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CSState", cust.ShipAddr.CountrySubDivisionCode.ToStringLeftOrDBNull(255)))
                cmd.Parameters.Add(New SqlParameter("@CSPostalCode", cust.ShipAddr.PostalCode.ToStringLeftOrDBNull(30)))
                cmd.Parameters.Add(New SqlParameter("@CSCountry", cust.ShipAddr.Country.ToStringLeftOrDBNull(255)))
              End If

              ' CParentRefID is the column the later relationship UPDATE joins on to find the
              ' parent row.
              If cust.ParentRef IsNot Nothing Then
                insertColumns.Append(", CParentRefID")
                insertValues.Append(", @CParentRefID")
                cmd.Parameters.Add(New SqlParameter("@CParentRefID", cust.ParentRef.Value.ToHtmlDecodeStringOrDBNull))
              End If

              ' The type is stored by name. The QBO type id is looked up in ctypes and its decoded
              ' name is written; an unknown id adds no column.
              If IsUsingQboCustTypes AndAlso ctypes IsNot Nothing AndAlso ctypes.Count > 0 AndAlso cust.CustomerTypeRef IsNot Nothing Then
                Dim ctypeClistId As String = cust.CustomerTypeRef.Value.ToStringOrEmpty
                If Not String.IsNullOrWhiteSpace(ctypeClistId) AndAlso ctypes.ContainsKey(ctypeClistId) Then
                  Dim [ctype] As Object = ctypes(ctypeClistId).Name.ToHtmlDecodeStringOrDBNull
                  insertColumns.Append(", CTypeRef")
                  insertValues.Append(", @CTypeRef")
                  cmd.Parameters.Add(New SqlParameter("@CTypeRef", [ctype]))
                End If
              End If

              If cust.SalesTermRef IsNot Nothing Then
                Dim termCode As String = cust.SalesTermRef.Value.ToStringOrEmpty
                ' terms is keyed by QBO term id, and an id missing from it adds no CTermsRef.
                If Not String.IsNullOrWhiteSpace(termCode) AndAlso terms.ContainsKey(termCode) Then
                  Dim salesTerm As Term = terms(termCode)
                  insertColumns.Append(", CTermsRef")
                  insertValues.Append(", @CTermsRef")
                  cmd.Parameters.Add(New SqlParameter("@CTermsRef", salesTerm.ToStringOrDBNull))
                End If
              End If

              insertColumns.Append(", CSalesTaxCodeRef")
              insertValues.Append(", @CSalesTaxCodeRef")
              ' The sales tax code column is always written: "Tax" when Taxable is True, "Non"
              ' otherwise.
              cmd.Parameters.Add(New SqlParameter("@CSalesTaxCodeRef", IIf(cust.Taxable, "Tax", "Non")))

              If cust.DefaultTaxCodeRef IsNot Nothing Then
                Dim taxRefCode As String = cust.DefaultTaxCodeRef.Value.ToStringOrEmpty
                ' Only tax ids present in the non-component map built by GetCustomerList are
                ' translated; any other id leaves CItemSalesTaxRef out.
                If Not String.IsNullOrWhiteSpace(taxRefCode) AndAlso taxRefs.ContainsKey(taxRefCode) Then
                  insertColumns.Append(", CItemSalesTaxRef")
                  insertValues.Append(", @CItemSalesTaxRef")
                  Dim taxRef As String = taxRefs.Item(taxRefCode)
                  cmd.Parameters.Add(New SqlParameter("@CItemSalesTaxRef", taxRef.ToHtmlDecodeStringOrDBNull))
                End If
              End If

              If Not String.IsNullOrWhiteSpace(cust.PreferredDeliveryMethod) Then
                ' qboUtility turns the QBO delivery method into the local send method. An empty
                ' result adds no column.
                Dim pref As String = qboUtility.QboPreferredDeliveryToCYLEREXPreferredSend(cust.PreferredDeliveryMethod)
                If Not String.IsNullOrWhiteSpace(pref) Then
                  insertColumns.Append(", CPreferredSendMethod")
                  insertValues.Append(", @CPreferredSendMethod")
                  cmd.Parameters.Add(New SqlParameter("@CPreferredSendMethod", pref))
                End If
              End If

              If cust.PriceLevelRef IsNot Nothing Then
                insertColumns.Append(", CPriceLevel")
                insertValues.Append(", @CPriceLevel")
                cmd.Parameters.Add(New SqlParameter("@CPriceLevel", cust.PriceLevelRef.name.ToHtmlDecodeStringOrDBNull))
              End If

              ' The bill-with-parent flag is staged only for jobs whose value QBO reports.
              If cust.JobSpecified AndAlso cust.Job AndAlso cust.BillWithParentSpecified Then
                insertColumns.Append(", QboBillParentCustomer")
                insertValues.Append(", @QboBillParentCustomer")
                cmd.Parameters.AddWithValue("@QboBillParentCustomer", cust.BillWithParent.ToAccessBoolean)
              End If

              ' Both builders are closed last, so every optional column appended above sits inside
              ' the parentheses.
              insertColumns.AppendLine(")")
              insertValues.AppendLine(")")

              cmd.CommandTimeout = 120
              cmd.Connection = pCn
              cmd.CommandText = insertColumns.ToString & insertValues.ToString
              cmd.CommandType = CommandType.Text
              cmd.ExecuteNonQuery()

            Catch x As Exception
              ' Rethrows with the customer's full name added, so a failing record can be
              ' identified from the message.
              Throw New Exception("Error on: " & cust.FullyQualifiedName & vbCrLf & x.Message)
            End Try
          End Using
        End If

      End If
    Next
  End Sub
  ''' <summary>
  ''' Looks up a QBO customer Id by its fully qualified name. Single quotes are escaped with a
  ''' backslash for the QBO query language, and a Nothing name gives an empty literal. Returns the
  ''' Id only when exactly one record matches, otherwise an empty string.
  ''' </summary>
  Public Function GetCustomerId(fullName As String) As String
    Dim qs As Intuit.Ipp.QueryFilter.QueryService(Of Intuit.Ipp.Data.Customer) = QboQueryService(Of Intuit.Ipp.Data.Customer)("75")
    Dim selectstatement As String = $"select Id from Customer where FullyQualifiedName = '{fullName?.Replace("'", "\'")}'"
    Dim list As ReadOnlyCollection(Of Intuit.Ipp.Data.Customer) = qs.ExecuteIdsQuery(selectstatement)
    If list.Count() = 1 Then
      Return list(0).Id
    End If
    Return String.Empty
  End Function

  ''' <summary>
  ''' Creates a customer in QuickBooks Online and returns its new Id and fully qualified name
  ''' through the ByRef arguments. With a parentId, the new record becomes a job under that parent
  ''' and is billed with it.
  ''' </summary>
  Public Sub AddCustomer(displayName As String, ByRef id As String, ByRef fullyQualifiedName As String, Optional parentId As String = Nothing)
    Dim svcCustomer As Intuit.Ipp.DataService.DataService = QboDataService("75")
    Dim newCustomer As Customer = New Customer With {
      .DisplayName = displayName
    }
    If Not String.IsNullOrWhiteSpace(parentId) Then
      newCustomer.ParentRef = New ReferenceType With {
        .Value = parentId
      }
      newCustomer.Job = True
      newCustomer.JobSpecified = True
      newCustomer.BillWithParent = True
      newCustomer.BillWithParentSpecified = True
    End If
    newCustomer = svcCustomer.Add(newCustomer)
    id = newCustomer.Id
    fullyQualifiedName = newCustomer.FullyQualifiedName
  End Sub
  ''' <summary>
  ''' Sets a customer's Active flag in QuickBooks Online and returns the resulting SyncToken. The id
  ''' must parse as an Integer of at least 1; otherwise an exception is thrown before any call to
  ''' QBO.
  ''' </summary>
  Public Function UpdateIsActive(id As String, isActive As Boolean) As String

    If String.IsNullOrWhiteSpace(id) Then Throw New Exception($"Unable to locate this customer or job, invalid CListID: {"(none)"}")
    Dim lid As Integer
    If Not Integer.TryParse(id, lid) OrElse lid < 1 Then Throw New Exception($"Unable to locate this customer or job, invalid CListID: {id}")
    Dim svcDataService As DataService = QboDataService("75")
    ' "Active in (true, false)" makes the query match inactive customers as well as active ones,
    ' so a record can be reactivated.
    Dim cust2update As Customer = GetSingleQBOObjectByQueryStr(Of Customer)($"select Id, SyncToken, Active, BalanceWithJobs from Customer where Id = '{lid.ToString}' and Active in (true, false)")
    If cust2update Is Nothing Then Throw New Exception($"Unable to locate this customer or job, invalid CListID: {id}")
    If cust2update.Active <> isActive Then
      ' Deactivation is refused while the balance including jobs is reported and nonzero;
      ' activation has no such check.
      If Not isActive AndAlso cust2update.BalanceWithJobsSpecified AndAlso cust2update.BalanceWithJobs <> 0D Then Throw New Exception("Cannot inactivate a customer / job with a nonzero balance.")
      ' A sparse update carries only Id, SyncToken and Active, so the other fields on the QBO
      ' record are left as they are.
      Dim newCust As Customer = New Customer() With {.Id = cust2update.Id, .SyncToken = cust2update.SyncToken, .sparse = True, .sparseSpecified = True, .Active = isActive, .ActiveSpecified = True}
      newCust = svcDataService.Update(newCust)
      If newCust IsNot Nothing Then
        Return newCust.SyncToken
      End If
    Else
      ' When no change is needed, the current SyncToken is returned without calling Update.
      Return cust2update.SyncToken
    End If
    Return String.Empty
  End Function
End Class
