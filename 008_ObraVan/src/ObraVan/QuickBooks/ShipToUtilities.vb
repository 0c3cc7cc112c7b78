' Shared helpers for the ship-to work in QBCustomerOperations. QBFC queries each open and close
' their own QBSession to fetch a customer's ship-to list or edit sequence, and searches run over a
' returned list. SQL statements reach across a customer's hierarchy in dbo.tblCustomer, and
' copiers move address fields from a data reader or another entry into QBFC objects. Both
' hierarchy queries first follow ParentId links upward from the customer, which may itself
' qualify, and take one row with RecordType 0 as @pid. They then work on that row plus the ids
' dbo.fnChildCustomerIds returns for it.
Imports MiroRia
Imports Microsoft.VisualBasic.Strings
Imports ObraVan.ObraVan.QuickBooks
Imports ObraVan.ObraVan

Namespace ObraVan.QuickBooks

    Public Class ShipToUtilities

        ''' <summary>
        ''' Runs one customer query and scans the result, opening a session per call.
        ''' </summary>
        Public Shared Function DefaultShipToAddress(ByVal listId As String) As Interop.QBFC16.IShipToAddress
            Return DefaultShipToAddress(CustomerShipToAddressList(listId))
        End Function

        ''' <summary>
        ''' Returns the first entry flagged DefaultShipTo True; entries with the flag unset or False
        ''' are skipped. Returns Nothing for a null list or when no entry is flagged.
        ''' </summary>
        Public Shared Function DefaultShipToAddress(ByVal staList As Interop.QBFC16.IShipToAddressList) As Interop.QBFC16.IShipToAddress
            If staList Is Nothing Then
                Return Nothing
            End If
            For index As Integer = 0 To staList.Count - 1
                Dim item As Interop.QBFC16.IShipToAddress = staList.GetAt(index)
                If Not item Is Nothing AndAlso item.DefaultShipTo.HasValue AndAlso item.DefaultShipTo.GetValue() Then
                    Return item
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Queries one customer by ListID and returns its ship-to list from the first result.
        ''' Returns Nothing for a blank listId or an empty response.
        ''' </summary>
        Public Shared Function CustomerShipToAddressList(ByVal listId As String) As Interop.QBFC16.IShipToAddressList
            If String.IsNullOrWhiteSpace(listId) Then
                Return Nothing
            End If
            Dim qbsession As QBSession = Nothing
            Try
                qbsession = New QBSession(True)
                Dim requestSet As Interop.QBFC16.IMsgSetRequest = qbsession.Get_QB_Request_Object
                requestSet.Attributes.OnError = Interop.QBFC16.ENRqOnError.roeStop
                Dim qr As Interop.QBFC16.ICustomerQuery = requestSet.AppendCustomerQueryRq()
                qr.ORCustomerListQuery.ListIDList.Add(listId)
                ' IncludeRetElementList limits the response to these elements, so other customer
                ' fields are not set on the returned objects.
                qr.IncludeRetElementList.Add("ShipAddress")
                qr.IncludeRetElementList.Add("ShipToAddress")
                Dim customerRets As Interop.QBFC16.ICustomerRetList = qbsession.Get_Response_Detail(requestSet)
                If customerRets IsNot Nothing AndAlso customerRets.Count > 0 Then
                    Dim customerRet As Interop.QBFC16.ICustomerRet = customerRets.GetAt(0)
                    If customerRet IsNot Nothing Then
                        Return customerRet.ShipToAddressList
                    End If
                End If
            Finally
                ' The Finally also runs on the Return path, closing the session before the list
                ' reaches the caller.
                If qbsession IsNot Nothing Then
                    qbsession.Close_Connection()
                    qbsession = Nothing
                    GC.Collect()
                    System.Threading.Thread.Sleep(0)
                End If
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the customer's current EditSequence, which the CustomerMod senders need before
        ''' every pass. Returns Nothing for a blank listId, no result, or an unset sequence.
        ''' </summary>
        Public Shared Function GetCustomerEditSequence(ByVal listId As String) As String
            If String.IsNullOrWhiteSpace(listId) Then
                Return Nothing
            End If
            Dim qbsession As QBSession = Nothing
            Try
                qbsession = New QBSession(True)
                Dim requestSet As Interop.QBFC16.IMsgSetRequest = qbsession.Get_QB_Request_Object
                Dim qr As Interop.QBFC16.ICustomerQuery = requestSet.AppendCustomerQueryRq()
                qr.ORCustomerListQuery.ListIDList.Add(listId)
                qr.IncludeRetElementList.Add("EditSequence")
                Dim customerRets As Interop.QBFC16.ICustomerRetList = qbsession.Get_Response_Detail(requestSet)
                If customerRets IsNot Nothing AndAlso customerRets.Count > 0 Then
                    Dim customerRet As Interop.QBFC16.ICustomerRet = customerRets.GetAt(0)
                    If customerRet IsNot Nothing AndAlso customerRet.EditSequence IsNot Nothing AndAlso customerRet.EditSequence.IsSet Then
                        Return customerRet.EditSequence.GetValue()
                    End If
                End If
            Finally
                If qbsession IsNot Nothing Then
                    qbsession.Close_Connection()
                    qbsession = Nothing
                    GC.Collect()
                    System.Threading.Thread.Sleep(0)
                End If
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses an exact binary comparison, so "Main" and "main" do not match. Unnamed entries are
        ''' skipped, and a null list or blank name returns False.
        ''' </summary>
        Public Shared Function ShipToAddressListContains(ByVal staList As Interop.QBFC16.IShipToAddressList, ByVal name As String) As Boolean
            If staList Is Nothing OrElse String.IsNullOrWhiteSpace(name) Then
                Return False
            End If
            For index As Integer = 0 To staList.Count - 1
                Dim sta As Interop.QBFC16.IShipToAddress = staList.GetAt(index)
                If sta IsNot Nothing AndAlso sta.Name.HasValue AndAlso StrComp(sta.Name.GetValue(), name, CompareMethod.Binary) = 0 Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' For every non-deleted row in the customer's hierarchy whose CSShipToAddressName equals
        ''' oldName, other than the customer's own row, copies this customer's CS* address columns
        ''' onto it and sets the name to newName, or keeps oldName when newName is blank. The join
        ''' on s pins the source to the customer's own row.
        ''' </summary>
        Public Shared Function UpdateHierarchValues(ByVal db As Data.Database, ByVal customerId As Guid, ByVal oldName As String, ByVal newName As String) As Integer
            Using cmd As New SqlClient.SqlCommand("declare @pid uniqueidentifier; WITH Parents (CustomerId, ParentId, RecordType) AS ( SELECT CustomerId, ParentId, RecordType FROM dbo.tblCustomer WHERE CustomerId = @custId UNION ALL SELECT c.CustomerId, c.ParentId, c.RecordType FROM dbo.tblCustomer c JOIN Parents p ON c.CustomerId = p.ParentId ) select top 1 @pid = CustomerId from Parents where RecordType = 0; update u set CSShipToAddressName = case when @newName is null then @oldName else @newName end , CSAddr1 = s.CSAddr1, CSAddr2 = s.CSAddr2, CSAddr3 = s.CSAddr3, CSAddr4 = s.CSAddr4, CSCity = s.CSCity, CSState = s.CSState, CSPostalCode = s.CSPostalCode, CSCountry = s.CSCountry from dbo.tblCustomer u, dbo.tblCustomer s where s.CustomerId = @custId and u.CustomerId in (select c.CustomerId from dbo.tblCustomer c join (select @pid CustomerId where @pid is not null union select * from dbo.fnChildCustomerIds(@pid)) h on c.CustomerId = h.CustomerId where c.CSShipToAddressName = @oldName and c.Deleted = 0 and c.CustomerId <> @custId)")
                cmd.Parameters.AddWithValue("@custId", customerId)
                cmd.Parameters.AddWithValue("@oldName", oldName)
                ' A blank newName is sent as DBNull so the CASE keeps @oldName. For example,
                ' oldName "Main" with newName Nothing leaves the names at "Main" and only copies
                ' the addresses.
                cmd.Parameters.AddWithValue("@newName", IIf(String.IsNullOrWhiteSpace(newName), DBNull.Value, newName))
                Return db.Execute_Scalar_Integer(cmd)
            End Using
        End Function

        Public Shared Function HierarchyNameCount(ByVal db As Data.Database, ByVal customerId As Guid, ByVal staName As String) As Integer
            Using cmd As New SqlClient.SqlCommand("declare @pid uniqueidentifier; WITH Parents (CustomerId, ParentId, RecordType) AS ( SELECT CustomerId, ParentId, RecordType FROM dbo.tblCustomer WHERE CustomerId = @custId UNION ALL SELECT c.CustomerId, c.ParentId, c.RecordType FROM dbo.tblCustomer c JOIN Parents p ON c.CustomerId = p.ParentId ) select top 1 @pid = CustomerId from Parents where RecordType = 0; select count(*) from dbo.tblCustomer c join (select @pid CustomerId where @pid is not null union select * from dbo.fnChildCustomerIds(@pid)) h on c.CustomerId = h.CustomerId where c.CSShipToAddressName = @name and c.Deleted = 0;")
                cmd.Parameters.AddWithValue("@custId", customerId)
                cmd.Parameters.AddWithValue("@name", staName)
                Return db.Execute_Scalar_Integer(cmd)
            End Using
        End Function

        ''' <summary>
        ''' Fills a ship-to entry from the reader's CS* columns, then names it cylerexName and flags it
        ''' default. The reader must still be on the row, and columns HasValue rejects stay unset.
        ''' </summary>
        Public Shared Sub SetShipToAddressValuesFromDr(ByVal dr As IDataReader, ByVal sa As Interop.QBFC16.IShipToAddress, ByVal cylerexName As String)
            Dim ordinal As Integer
            If dr.HasValue("CSAddr1", ordinal) Then
                sa.Addr1.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSAddr2", ordinal) Then
                sa.Addr2.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSAddr3", ordinal) Then
                sa.Addr3.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSAddr4", ordinal) Then
                sa.Addr4.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSCity", ordinal) Then
                sa.City.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSState", ordinal) Then
                sa.State.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSPostalCode", ordinal) Then
                sa.PostalCode.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSCountry", ordinal) Then
                sa.Country.SetValue(dr(ordinal).ToString)
            End If
            sa.Name.SetValue(cylerexName)
            ' The default flag is what moves the default to the named entry when
            ' UpdateShipToAddress sends it.
            sa.DefaultShipTo.SetValue(True)
        End Sub

        ''' <summary>
        ''' Works like SetShipToAddressValuesFromDr for a plain address, setting neither a name nor
        ''' a default flag. Columns that HasValue rejects are left unset.
        ''' </summary>
        Public Shared Sub SetShipAddressValuesFromDr(ByVal dr As IDataReader, ByVal sa As Interop.QBFC16.IAddress)
            Dim ordinal As Integer
            If dr.HasValue("CSAddr1", ordinal) Then
                sa.Addr1.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSAddr2", ordinal) Then
                sa.Addr2.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSAddr3", ordinal) Then
                sa.Addr3.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSAddr4", ordinal) Then
                sa.Addr4.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSCity", ordinal) Then
                sa.City.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSState", ordinal) Then
                sa.State.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSPostalCode", ordinal) Then
                sa.PostalCode.SetValue(dr(ordinal).ToString)
            End If
            If dr.HasValue("CSCountry", ordinal) Then
                sa.Country.SetValue(dr(ordinal).ToString)
            End If
        End Sub

        ''' <summary>
        ''' Copies every field that is set on the source, including Addr5, Note, DefaultShipTo and
        ''' Name. Unset source fields leave the target untouched, so this cannot clear a field.
        ''' UnassignShipToAddress overrides DefaultShipTo after the copy.
        ''' </summary>
        Public Shared Sub CopyShipToAddress(ByVal copyFrom As Interop.QBFC16.IShipToAddress, ByVal copyTo As Interop.QBFC16.IShipToAddress)
            If copyFrom.Addr1.HasValue Then
                copyTo.Addr1.SetValue(copyFrom.Addr1.GetValue)
            End If
            If copyFrom.Addr2.HasValue Then
                copyTo.Addr2.SetValue(copyFrom.Addr2.GetValue)
            End If
            If copyFrom.Addr3.HasValue Then
                copyTo.Addr3.SetValue(copyFrom.Addr3.GetValue)
            End If
            If copyFrom.Addr4.HasValue Then
                copyTo.Addr4.SetValue(copyFrom.Addr4.GetValue)
            End If
            If copyFrom.Addr5.HasValue Then
                copyTo.Addr5.SetValue(copyFrom.Addr5.GetValue)
            End If
            If copyFrom.City.HasValue Then
                copyTo.City.SetValue(copyFrom.City.GetValue)
            End If
            If copyFrom.Country.HasValue Then
                copyTo.Country.SetValue(copyFrom.Country.GetValue)
            End If
            If copyFrom.Note.HasValue Then
                copyTo.Note.SetValue(copyFrom.Note.GetValue)
            End If
            If copyFrom.PostalCode.HasValue Then
                copyTo.PostalCode.SetValue(copyFrom.PostalCode.GetValue)
            End If
            If copyFrom.State.HasValue Then
                copyTo.State.SetValue(copyFrom.State.GetValue)
            End If
            If copyFrom.DefaultShipTo.HasValue Then
                copyTo.DefaultShipTo.SetValue(copyFrom.DefaultShipTo.GetValue)
            End If
            If copyFrom.Name.HasValue Then
                copyTo.Name.SetValue(copyFrom.Name.GetValue)
            End If
        End Sub

        ''' <summary>
        ''' Copies only the address fields and Note; the entry's Name and DefaultShipTo are not
        ''' carried over.
        ''' </summary>
        Public Shared Sub ConvertShipToAddressToAddress(ByVal copyFrom As Interop.QBFC16.IShipToAddress, ByVal copyTo As Interop.QBFC16.IAddress)
            If copyFrom.Addr1.HasValue Then
                copyTo.Addr1.SetValue(copyFrom.Addr1.GetValue)
            End If
            If copyFrom.Addr2.HasValue Then
                copyTo.Addr2.SetValue(copyFrom.Addr2.GetValue)
            End If
            If copyFrom.Addr3.HasValue Then
                copyTo.Addr3.SetValue(copyFrom.Addr3.GetValue)
            End If
            If copyFrom.Addr4.HasValue Then
                copyTo.Addr4.SetValue(copyFrom.Addr4.GetValue)
            End If
            If copyFrom.Addr5.HasValue Then
                copyTo.Addr5.SetValue(copyFrom.Addr5.GetValue)
            End If
            If copyFrom.City.HasValue Then
                copyTo.City.SetValue(copyFrom.City.GetValue)
            End If
            If copyFrom.Country.HasValue Then
                copyTo.Country.SetValue(copyFrom.Country.GetValue)
            End If
            If copyFrom.Note.HasValue Then
                copyTo.Note.SetValue(copyFrom.Note.GetValue)
            End If
            If copyFrom.PostalCode.HasValue Then
                copyTo.PostalCode.SetValue(copyFrom.PostalCode.GetValue)
            End If
            If copyFrom.State.HasValue Then
                copyTo.State.SetValue(copyFrom.State.GetValue)
            End If
        End Sub

    End Class
End Namespace
