' Holds a list of customer records and copies them into SQL Server in several ways.
' Save_To_Temp_Database inserts each record into a caller-named table over a caller-supplied
' connection, showing a progress form while it runs. The other four methods open their own
' Database from Get_Database and update existing tblCustomer rows matched by CListID. Every method
' walks the list in index order, and Save_To_Temp_Database can begin partway through. The methods
' share no state beyond the list, so they can be called in any order and independently of one
' another.
Imports MiroRia
Namespace ObraVan.QuickBooks
Public Class QBCustomerCollection
    Inherits QBCollectionBase

    ''' <summary>
    ''' Default indexer, so a collection can be read as coll(i); it returns the base List entry at
    ''' that position typed as XmlCustomer.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal pIndex As Integer) As XmlCustomer
        Get
            Return List(pIndex)
        End Get
    End Property

    ''' <summary>
    ''' Accepting only XmlCustomer here keeps every entry castable when it is read back through
    ''' Item.
    ''' </summary>
    Public Sub Add(ByVal pCustomer As XmlCustomer)
        MyBase.Add(pCustomer)
    End Sub

    ''' <summary>
    ''' Builds one parameterized INSERT per customer from two builders: sql1 holds the column list
    ''' and sql2 the matching VALUES list. Each optional group appends to both in the same order, so
    ''' the columns and values stay aligned. The caller owns pCn, which must already be open. If
    ''' startIndex is at or past List.Count, the loop does nothing and the form just opens and
    ''' closes.
    ''' </summary>
    Public Sub Save_To_Temp_Database(ByVal pCn As SqlClient.SqlConnection, ByVal pTableName As String, ByVal pAccessHWnd As Integer, ByVal startIndex As Integer)
        ' The Using disposes the form, and the Finally below closes it even when an insert throws.
        Using frm As New frmQBSync
            Try
                frm.StartPosition = FormStartPosition.CenterScreen
                ' The integer window handle is wrapped so it can be passed to Show as the form's
                ' owner window.
                frm.Show(New ObraVan.Utilities.HWndToIWin32Window(pAccessHWnd))
                frm.Set_Status("Initializing . . .")
                frm.TopMost = True
                For i As Integer = startIndex To List.Count - 1
                    Dim itm As XmlCustomer = Item(i)
                    ' Placeholders {2} and {3} are the newline and tab. For i = 0 the text reads
                    ' "Saving customer / job 1:", then a new line, a tab and the full name; the
                    ' count shown is 1-based.
                    frm.Set_Status(String.Format("Saving customer / job {0}:{2}{3}{1}", i + 1, itm.FullName.ToStringEx, vbNewLine, vbTab))
                    ' A new command per customer keeps each item's parameter set separate, so
                    ' optional parameters from one row cannot leak into the next.
                    Using cmd As New SqlClient.SqlCommand
                        Try
                            Dim sql1 As New Text.StringBuilder
                            Dim sql2 As New Text.StringBuilder
                            ' A table name cannot be passed as a parameter, so it is
                            ' bracket-quoted with every ] doubled; the name a]b becomes [a]]b].
                            sql1.AppendLine("insert into [" & Replace(pTableName, "]", "]]") & "] (CListID, CFullName, CEditSequence, CName, CIsActive, CCompanyName")
                            sql1.AppendLine(" , CSalutation, CFirstName, CLastName, CPhone, CAltPhone, CFax, CEmail, CContact, CAltContact")
                            sql1.AppendLine(" , COpenBalance, CResaleNumber, CCreditLimit, CJobStatus, CJobStartDate, CJobProjEndDate")
                            sql1.AppendLine(" , CJobEndDate, CJobDesc, CNote, SchedRecurDesc, CSShipToAddressName")
                            sql2.AppendLine("values (@CListID, @CFullName, @CEditSequence, @CName, @CIsActive, @CCompanyName")
                            sql2.AppendLine(" , @CSalutation, @CFirstName, @CLastName, @CPhone, @CAltPhone, @CFax, @CEmail, @CContact, @CAltContact")
                            sql2.AppendLine(" , @COpenBalance, @CResaleNumber, @CCreditLimit, @CJobStatus, @CJobStartDate, @CJobProjEndDate")
                            sql2.AppendLine(" , @CJobEndDate, @CJobDesc, @CNote, @SchedRecurDesc, @CSShipToAddressName")
                            ' ListID is passed through GetValue, IsActive as a Boolean and the
                            ' balances as currency; most text fields go through ToStringOrNull.
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CListID", itm.ListID.GetValue))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CFullName", itm.FullName.ToStringEx))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CEditSequence", itm.EditSequence.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CName", itm.Name.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CIsActive", itm.IsActive.ToBoolean))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CCompanyName", itm.CompanyName.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CSalutation", itm.Salutation.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CFirstName", itm.FirstName.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CLastName", itm.LastName.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CPhone", itm.Phone.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CAltPhone", itm.AltPhone.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CFax", itm.Fax.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CEmail", itm.Email.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CContact", itm.Contact.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CAltContact", itm.AltContact.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@COpenBalance", itm.TotalBalance.ToCurrency))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CResaleNumber", itm.ResaleNumber.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CCreditLimit", itm.CreditLimit.ToCurrency))
                            ' CJobStatus is always the literal 4 and SchedRecurDesc always "Non
                            ' recurring", whatever the source record holds.
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CJobStatus", 4))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CJobStartDate", itm.JobStartDate.ToDateOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CJobProjEndDate", itm.JobProjectedEndDate.ToDateOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CJobEndDate", itm.JobEndDate.ToDateOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CJobDesc", itm.JobDesc.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CNote", itm.Notes.ToStringOrNull))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@SchedRecurDesc", "Non recurring"))
                            cmd.Parameters.Add(New SqlClient.SqlParameter("@CSShipToAddressName", itm.ShipToAddressName.ToStringOrNull))
                            ' Bill-address columns are named only when BillAddress exists.
                            ' Otherwise they are left out of the INSERT entirely, so the table's
                            ' own default applies to them.
                            If itm.BillAddress IsNot Nothing Then
                                sql1.AppendLine("    , CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry  ")
                                sql2.AppendLine("    , @CBAddr1, @CBAddr2, @CBAddr3, @CBAddr4, @CBCity, @CBState, @CBPostalCode, @CBCountry  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CBAddr1", itm.BillAddress.Addr1.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CBAddr2", itm.BillAddress.Addr2.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CBAddr3", itm.BillAddress.Addr3.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CBAddr4", itm.BillAddress.Addr4.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CBCity", itm.BillAddress.City.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CBState", itm.BillAddress.State.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CBPostalCode", itm.BillAddress.PostalCode.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CBCountry", itm.BillAddress.Country.ToStringOrNull))
                            End If
                            ' The ship-address group follows the same rule as the bill-address
                            ' group, using the CS-prefixed columns.
                            If itm.ShipAddress IsNot Nothing Then
                                sql1.AppendLine("    , CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry  ")
                                sql2.AppendLine("    , @CSAddr1, @CSAddr2, @CSAddr3, @CSAddr4, @CSCity, @CSState, @CSPostalCode, @CSCountry  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CSAddr1", itm.ShipAddress.Addr1.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CSAddr2", itm.ShipAddress.Addr2.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CSAddr3", itm.ShipAddress.Addr3.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CSAddr4", itm.ShipAddress.Addr4.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CSCity", itm.ShipAddress.City.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CSState", itm.ShipAddress.State.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CSPostalCode", itm.ShipAddress.PostalCode.ToStringOrNull))
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CSCountry", itm.ShipAddress.Country.ToStringOrNull))
                            End If
                            ' The reference groups use Append rather than AppendLine, so the
                            ' leading comma carries the separator. ParentRef stores its ListID,
                            ' while the other references store their FullName.
                            If itm.ParentRef IsNot Nothing Then
                                sql1.Append(", CParentRefID  ")
                                sql2.Append(", @CParentRefID  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CParentRefID", itm.ParentRef.ListID.ToStringOrNull))
                            End If
                            If itm.CustomerTypeRef IsNot Nothing Then
                                sql1.Append(", CTypeRef  ")
                                sql2.Append(", @CTypeRef  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CTypeRef", itm.CustomerTypeRef.FullName.ToStringOrNull))
                            End If
                            If itm.TermsRef IsNot Nothing Then
                                sql1.Append(", CTermsRef  ")
                                sql2.Append(", @CTermsRef  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CTermsRef", itm.TermsRef.FullName.ToStringOrNull))
                            End If
                            If itm.SalesRepRef IsNot Nothing Then
                                sql1.Append(", CSalesRepRef  ")
                                sql2.Append(", @CSalesRepRef  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CSalesRepRef", itm.SalesRepRef.FullName.ToStringOrNull))
                            End If
                            If itm.SalesTaxCodeRef IsNot Nothing Then
                                sql1.Append(", CSalesTaxCodeRef  ")
                                sql2.Append(", @CSalesTaxCodeRef  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CSalesTaxCodeRef", itm.SalesTaxCodeRef.FullName.ToStringOrNull))
                            End If
                            If itm.ItemSalesTaxRef IsNot Nothing Then
                                sql1.Append(", CItemSalesTaxRef  ")
                                sql2.Append(", @CItemSalesTaxRef  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CItemSalesTaxRef", itm.ItemSalesTaxRef.FullName.ToStringOrNull))
                            End If
                            If itm.JobTypeRef IsNot Nothing Then
                                sql1.Append(", CJobTypeRef  ")
                                sql2.Append(", @CJobTypeRef  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CJobTypeRef", itm.JobTypeRef.FullName.ToStringOrNull))
                            End If
                            If itm.PriceLevelRef IsNot Nothing Then
                                sql1.Append(", CPriceLevel  ")
                                sql2.Append(", @CPriceLevel  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CPriceLevel", itm.PriceLevelRef.FullName.ToStringOrNull))
                            End If
                            ' AccountNumber is tested against Nothing directly because it is a
                            ' value and not a reference object.
                            If itm.AccountNumber IsNot Nothing Then
                                sql1.Append(", CAccountNumber  ")
                                sql2.Append(", @CAccountNumber  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CAccountNumber", itm.AccountNumber.ToStringOrNull))
                            End If
                            If itm.ClassRef IsNot Nothing Then
                                sql1.Append(", CClass  ")
                                sql2.Append(", @CClass  ")
                                cmd.Parameters.Add(New SqlClient.SqlParameter("@CClass", itm.ClassRef.FullName.ToStringOrNull))
                            End If
                            ' Closing both lists makes the concatenation read "insert into [t]
                            ' (…)" followed by "values (…)"; sql1 ends with a line break, so the
                            ' two parts do not run together.
                            sql1.AppendLine(")")
                            sql2.AppendLine(")")
                            ' Each insert may run for up to 120 seconds before the command times
                            ' out.
                            cmd.CommandTimeout = 120
                            cmd.Connection = pCn
                            cmd.CommandText = sql1.ToString & sql2.ToString
                            cmd.CommandType = CommandType.Text
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New Exception("Error on: " & itm.FullName.ToStringEx & vbNewLine & ex.Message)
                        End Try
                    End Using
                Next
            Finally
                frm.Close()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Issues one UPDATE per customer, setting CPriceLevel to the price level's FullName, or to
    ''' NULL when the record has no price level reference. Records whose CListID has no matching row
    ''' change nothing.
    ''' </summary>
    Public Sub Get_Customer_PriceLevels()
        Using db As Data.Database = My.MyExtensions.Get_Database()
            For i As Integer = 0 To List.Count - 1
                Dim itm As XmlCustomer = Item(i)
                Dim sql As New Text.StringBuilder
                Dim params As New List(Of KeyValuePair(Of String, Object))
                If itm.PriceLevelRef Is Nothing Then
                    ' Writing a NULL literal means this branch needs only the @CListID parameter.
                    sql.AppendLine("update tblCustomer set CPriceLevel = NULL")
                Else
                    sql.AppendLine("update tblCustomer set CPriceLevel = @PriceLevel")
                    params.Add(New KeyValuePair(Of String, Object)("@PriceLevel", itm.PriceLevelRef.FullName.ToStringOrNull))
                End If
                sql.AppendLine("where CListID = @CListID")
                params.Add(New KeyValuePair(Of String, Object)("@CListID", itm.ListID.GetValue))
                db.Execute_NonQuery(sql.ToString, params)
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Works like Get_Customer_PriceLevels but for CAccountNumber: the account number is written as
    ''' text, or NULL when AccountNumber is Nothing.
    ''' </summary>
    Public Sub Get_Customer_AccountNumbers()
        Using db As Data.Database = My.MyExtensions.Get_Database()
            For i As Integer = 0 To List.Count - 1
                Dim itm As XmlCustomer = Item(i)
                Dim sql As New Text.StringBuilder
                Dim params As New List(Of KeyValuePair(Of String, Object))
                If itm.AccountNumber Is Nothing Then
                    sql.AppendLine("update tblCustomer set CAccountNumber = NULL")
                Else
                    sql.AppendLine("update tblCustomer set CAccountNumber = @AccountNumber")
                    params.Add(New KeyValuePair(Of String, Object)("@AccountNumber", itm.AccountNumber.ToStringOrNull))
                End If
                sql.AppendLine("where CListID = @CListID")
                params.Add(New KeyValuePair(Of String, Object)("@CListID", itm.ListID.GetValue))
                db.Execute_NonQuery(sql.ToString, params)
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Runs two UPDATEs per customer. The first refreshes the edit sequence, names and balance. The
    ''' second sets the parent link and RecordType. Control returns to the message loop every 100
    ''' items.
    ''' </summary>
    Public Sub Sync_All_Customers()
        Using db As Data.Database = My.MyExtensions.Get_Database()
            For i As Integer = 0 To List.Count - 1
                Dim itm As XmlCustomer = Item(i)
                Dim sql As New Text.StringBuilder
                Dim params As New List(Of KeyValuePair(Of String, Object))
                sql.AppendLine("update tblCustomer set CEditSequence = @editsequence, CName = @name, CFullName = @fullname, COpenBalance = @totalbalance")
                sql.AppendLine("where CListID = @listid")
                ' The inequality guard skips rows that are already current. Because SQL treats a
                ' comparison with NULL as unknown, a column that is NULL on either side never
                ' counts as changed on its own. For example, a row whose CEditSequence is NULL and
                ' whose other three values match is left untouched.
                sql.AppendLine("  and (CEditSequence <> @editsequence or CName <> @name or CFullName <> @fullname or COpenBalance <> @totalbalance)")
                params.Add(New KeyValuePair(Of String, Object)("@editsequence", itm.EditSequence.ToStringOrNull))
                params.Add(New KeyValuePair(Of String, Object)("@name", itm.Name.ToStringOrNull))
                params.Add(New KeyValuePair(Of String, Object)("@fullname", itm.FullName.ToStringOrNull))
                params.Add(New KeyValuePair(Of String, Object)("@totalbalance", itm.TotalBalance.ToCurrency))
                params.Add(New KeyValuePair(Of String, Object)("@listid", itm.ListID.GetValue))
                db.Execute_NonQuery(sql.ToString, params)

                'parent / child
                sql = New Text.StringBuilder
                ' Fresh builders are needed because the second statement has its own text and
                ' parameter set; @listid is re-added below.
                params = New List(Of KeyValuePair(Of String, Object))

                params.Add(New KeyValuePair(Of String, Object)("@listid", itm.ListID.GetValue))
                ' Without a parent, the row is reset to ParentId NULL and RecordType 0. The extra
                ' test means only rows that currently have a parent are written.
                If itm.ParentRef Is Nothing Then
                    sql.AppendLine("update tblCustomer set ParentId = NULL, RecordType = 0")
                    sql.AppendLine("where CListID = @listid and ParentId is not null")
                Else
                    ' A self-join finds the parent row by its ListID and copies its CustomerId
                    ' into ParentId. RecordType 0 becomes 2, and any other value is kept. If no
                    ' row carries the parent's ListID, the join is empty and the child is left
                    ' unchanged.
                    sql.AppendLine("update c set ParentId = p.CustomerId, RecordType = (case c.RecordType when 0 then 2 else c.RecordType end)")
                    sql.AppendLine("from tblCustomer as c, tblCustomer as p")
                    sql.AppendLine("where c.CListID = @listid and p.CListID = @parentlistid")
                    params.Add(New KeyValuePair(Of String, Object)("@parentlistid", itm.ParentRef.ListID.GetValue))
                End If

                db.Execute_NonQuery(sql.ToString, params)
                ' Message processing is pumped at i = 100, 200 and so on, but not at i = 0, so the
                ' interface stays responsive during long runs.
                If i > 0 AndAlso i Mod 100 = 0 Then System.Windows.Forms.Application.DoEvents()
            Next
        End Using
    End Sub
    ''' <summary>
    ''' A lighter form of the first Sync_All_Customers update that writes only CEditSequence and
    ''' COpenBalance. The same inequality guard applies, so rows where neither value differs, or
    ''' where a compared value is NULL, are not written.
    ''' </summary>
    Public Sub Update_Customer_Balances()
        Using db As Data.Database = My.MyExtensions.Get_Database()
            For i As Integer = 0 To List.Count - 1
                Dim itm As XmlCustomer = Item(i)
                Dim sql As New Text.StringBuilder
                Dim params As New List(Of KeyValuePair(Of String, Object))
                sql.AppendLine("update tblCustomer set CEditSequence = @editsequence, COpenBalance = @totalbalance")
                sql.AppendLine("where CListID = @listid")
                sql.AppendLine("  and (CEditSequence <> @editsequence or COpenBalance <> @totalbalance)")
                params.Add(New KeyValuePair(Of String, Object)("@editsequence", itm.EditSequence.ToStringOrNull))
                params.Add(New KeyValuePair(Of String, Object)("@totalbalance", itm.TotalBalance.ToCurrency))
                params.Add(New KeyValuePair(Of String, Object)("@listid", itm.ListID.GetValue))
                db.Execute_NonQuery(sql.ToString, params)
                ' Pumps the message loop every 100 items, as in Sync_All_Customers.
                If i > 0 AndAlso i Mod 100 = 0 Then System.Windows.Forms.Application.DoEvents()
            Next
        End Using
    End Sub
End Class
End Namespace
