' Keeps a customer's ship-to address name in dbo.tblCustomer (CSShipToAddressName) in step with
' the customer's QuickBooks ship-to entries, using QBFC. The public methods read the customer row
' and fetch the ship-to list or the default entry through ShipToUtilities. They then send
' CustomerMod requests through three private senders, and each sender loops: it refetches the edit
' sequence, opens a fresh QBSession, and lets GetCustomerRet decide whether to send again.
' StaNameAndSave reads the default entry's name back and writes it to the row. The ByRef
' editSequence is overwritten by every sender pass, so callers end up holding the last value read
' or returned.
Imports MiroRia

Namespace ObraVan.QuickBooks
    Public Class QBCustomerOperations

        ''' <summary>
        ''' Copies the parent's ship-to address name onto the child row. If the parent row has no
        ''' stored name, the name is read from the parent's default QuickBooks entry. If that entry
        ''' is missing or unnamed, a new default is created from the parent row's own address
        ''' columns and read again. The inner join means a child with no ParentId, or whose parent
        ''' row is gone, yields no row and throws the not-found exception.
        ''' </summary>
        Public Sub UpdateShipToAddressNameFromParent(ByVal customerId As String, ByRef editSequence As String)
            Using db As Data.Database = My.MyExtensions.Get_Database()
                Using cmd As New SqlClient.SqlCommand("select c.ParentId, p.CListID, p.CSShipToAddressName from dbo.tblCustomer c join dbo.tblCustomer p on c.ParentId = p.CustomerId where c.CustomerId = @custId")
                    Using upCmd As New SqlClient.SqlCommand("update dbo.tblCustomer set CSShipToAddressName = @stan where CustomerId = @custId")
                        ' customerId must be a GUID string; New Guid throws FormatException before
                        ' any query runs.
                        Dim custId As New Guid(customerId)
                        cmd.Parameters.AddWithValue("@custId", custId)
                        Using dr = db.Execute_DataReader(cmd, CommandBehavior.Default)
                            If dr.Read() Then
                                Dim parentId As Guid = dr(0)
                                Dim staName As String = Nothing
                                If dr.IsDBNull(2) OrElse String.IsNullOrWhiteSpace(dr(2).ToString()) Then
                                    If dr.IsDBNull(1) OrElse String.IsNullOrWhiteSpace(dr(1).ToString()) Then
                                        Throw New Exception($"Invalid parent ListID for parent CustomerId: '{parentId.ToString()}'")
                                    End If
                                    ' StaNameAndSave also writes the name it finds onto the parent
                                    ' row, so the parent's stored name is filled as a side effect.
                                    staName = StaNameAndSave(db, parentId, dr(1).ToString())
                                    If String.IsNullOrWhiteSpace(staName) Then
                                        ' Takes the modifyAll False path for the parent, which
                                        ' unflags any current default and builds a new one from
                                        ' the parent's CS* columns; updateHierarchy is not read on
                                        ' that path.
                                        ManageShipToAddresses(parentId.ToString(), False, editSequence, True)
                                        ' Reads the default again after creation; an empty result
                                        ' here means the new default entry has no name, and the
                                        ' method throws.
                                        staName = StaNameAndSave(db, parentId, dr(1).ToString())
                                        If String.IsNullOrWhiteSpace(staName) Then
                                            Throw New Exception($"Unexpected error creating and retrieving ship to address name for parent CustomerId: '{parentId.ToString()}'")
                                        End If
                                    End If
                                Else
                                    staName = dr(2).ToString()
                                End If
                                ' The child row is written only once a non-blank name has been
                                ' settled, so every failure above leaves it unchanged.
                                upCmd.Parameters.AddWithValue("@custId", custId)
                                upCmd.Parameters.AddWithValue("@stan", staName)
                                db.Execute_NonQuery(upCmd)
                            Else
                                Throw New Exception($"Customer/parent records for CustomerId = '{customerId}' not found.")
                            End If
                        End Using
                    End Using
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Counts the non-deleted rows in the customer's hierarchy that share its ship-to name. A
        ''' missing stored name is first filled from the default QuickBooks entry, and is saved as a
        ''' side effect. Returns 0 when no name can be found, for example when no entry is flagged
        ''' default.
        ''' </summary>
        Public Function ShipToAddressNameCount(ByVal customerId As String) As Integer
            Using db As Data.Database = My.MyExtensions.Get_Database()
                Using cmd As New SqlClient.SqlCommand("select CListID, CSShipToAddressName from dbo.tblCustomer where CustomerId = @custId")
                    Dim custId As New Guid(customerId)
                    cmd.Parameters.AddWithValue("@custId", custId)
                    Using dr = db.Execute_DataReader(cmd, CommandBehavior.Default)
                        If dr.Read() Then
                            If dr.IsDBNull(0) OrElse String.IsNullOrWhiteSpace(dr(0).ToString()) Then
                                Throw New Exception($"Invalid customer ListID, CustomerId: '{customerId}'")
                            End If
                            Dim staName As String = Nothing
                            If dr.IsDBNull(1) OrElse String.IsNullOrWhiteSpace(dr(1).ToString()) Then
                                staName = StaNameAndSave(db, custId, dr(0).ToString())
                            Else
                                staName = dr(1).ToString()
                            End If
                            If String.IsNullOrWhiteSpace(staName) Then
                                Return 0
                            Else
                                ' The count query does not exclude this customer's own row, so a
                                ' named customer in its own hierarchy counts itself.
                                Return ShipToUtilities.HierarchyNameCount(db, custId, staName)
                            End If
                        Else
                            Throw New Exception($"Customer record for CustomerId = '{customerId}' not found.")
                        End If
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Reads the name of the customer's default QuickBooks ship-to entry and, when it is set,
        ''' stores it in CSShipToAddressName. Returns Nothing, leaving the row as it was, for a
        ''' blank listId, for no default entry, or for a default entry without a name. Nothing here
        ''' checks that custId and listId belong to the same customer, so callers must pass a
        ''' matching pair.
        ''' </summary>
        Private Function StaNameAndSave(ByVal db As Data.Database, ByVal custId As Guid, ByVal listId As String) As String
            If String.IsNullOrWhiteSpace(listId) Then
                Return Nothing
            Else
                Dim staName As String = Nothing
                ' Fetches the full ship-to list in its own session and takes the first entry whose
                ' DefaultShipTo is True.
                Dim sta As Interop.QBFC16.IShipToAddress = ShipToUtilities.DefaultShipToAddress(listId)
                If sta IsNot Nothing AndAlso sta.Name.HasValue Then
                    staName = sta.Name.GetValue()
                    Using cmd As New SqlClient.SqlCommand("update dbo.tblCustomer set CSShipToAddressName = @stan where CustomerId = @custId")
                        cmd.Parameters.AddWithValue("@custId", custId)
                        cmd.Parameters.AddWithValue("@stan", staName)
                        db.Execute_NonQuery(cmd)
                    End Using
                End If
                Return staName
            End If
        End Function

        ''' <summary>
        ''' Makes the customer's QuickBooks ship-to data match the row's CS* columns. With
        ''' modifyAll, the stored name is required. If an entry of exactly that name exists, it is
        ''' rewritten in place and flagged default. Otherwise any current default is unflagged and a
        ''' new one is made from the ShipAddress. Without modifyAll, it always unflags any current
        ''' default and makes a new one. Every path that does not throw returns True.
        ''' </summary>
        Public Function ManageShipToAddresses(ByVal customerId As String, ByVal modifyAll As Boolean,
                                              ByRef editSequence As String, ByVal updateHierarchy As Boolean) As Boolean
            Using db As Data.Database = My.MyExtensions.Get_Database()
                Using cmd As New SqlClient.SqlCommand("select CListID, CSShipToAddressName, CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry from dbo.tblCustomer where CustomerId = @custId")
                    Dim custId As New Guid(customerId)
                    cmd.Parameters.AddWithValue("@custId", custId)
                    ' The reader stays open on this row while the senders run, because
                    ' UpdateShipToAddress and CreateNewShipToAddress read the CS* columns from it.
                    Using dr = db.Execute_DataReader(cmd, CommandBehavior.Default)
                        If dr.Read() Then
                            If dr.IsDBNull(0) OrElse String.IsNullOrWhiteSpace(dr(0).ToString()) Then
                                Throw New Exception($"Invalid customer ListID, CustomerId: '{customerId}'")
                            End If
                            Dim listId As String = dr(0).ToString()
                            ' The list and its default are taken once, before any change, so
                            ' existingDefaultSta is the default as it stood on entry.
                            Dim staList As Interop.QBFC16.IShipToAddressList = ShipToUtilities.CustomerShipToAddressList(listId)
                            Dim existingDefaultSta As Interop.QBFC16.IShipToAddress = ShipToUtilities.DefaultShipToAddress(staList)
                            If modifyAll Then
                                If dr.IsDBNull(1) OrElse String.IsNullOrWhiteSpace(dr(1).ToString()) Then
                                    Throw New Exception($"Missing Ship To Address Name for modify all, CustomerId: '{customerId}'")
                                End If
                                Dim ssName As String = dr(1).ToString()
                                ' Matching uses a binary comparison, so names differing only in
                                ' case count as different entries.
                                If ShipToUtilities.ShipToAddressListContains(staList, ssName) Then
                                    UpdateShipToAddress(dr, listId, ssName, editSequence)
                                    If updateHierarchy Then
                                        ' Passing Nothing as newName keeps the matching rows' name
                                        ' at ssName and only copies this row's address columns to
                                        ' them.
                                        ShipToUtilities.UpdateHierarchValues(db, custId, ssName, Nothing)
                                    End If
                                Else
                                    If existingDefaultSta IsNot Nothing Then
                                        ' Unflagging comes first because StaNameAndSave returns
                                        ' the first entry flagged default, which could otherwise
                                        ' still be the old one.
                                        UnassignShipToAddress(existingDefaultSta, listId, editSequence)
                                    End If
                                    CreateNewShipToAddress(dr, listId, editSequence)
                                    Dim staName As String = StaNameAndSave(db, custId, listId)
                                    If String.IsNullOrWhiteSpace(staName) Then
                                        Throw New Exception($"Unexpected error creating and retrieving ship to address name for CustomerId: '{customerId}', state 1.")
                                    End If
                                    If updateHierarchy Then
                                        ' Rows in the hierarchy still carrying the old stored name
                                        ' are renamed to the entry name just read back, and they
                                        ' take this row's address.
                                        ShipToUtilities.UpdateHierarchValues(db, custId, ssName, staName)
                                    End If
                                End If
                                Return True
                            Else
                                If existingDefaultSta IsNot Nothing Then
                                    UnassignShipToAddress(existingDefaultSta, listId, editSequence)
                                End If
                                CreateNewShipToAddress(dr, listId, editSequence)
                                Dim staName As String = StaNameAndSave(db, custId, listId)
                                If String.IsNullOrWhiteSpace(staName) Then
                                    Throw New Exception($"Unexpected error creating and retrieving ship to address name for CustomerId: '{customerId}', state 2.")
                                End If
                                Return True
                            End If
                        Else
                            Throw New Exception($"Customer record for CustomerId = '{customerId}' not found.")
                        End If
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Sends a CustomerMod with one ship-to entry named cylerexName, flagged default, holding the
        ''' row's address columns. The loop repeats with a new session whenever GetCustomerRet
        ''' returns False.
        ''' </summary>
        Private Sub UpdateShipToAddress(ByVal dr As IDataReader, ByVal listId As String, ByVal cylerexName As String, ByRef editSequence As String)
            Dim qbsession As QBSession = Nothing
            Dim tries As Integer = 0
            Dim success As Boolean = False
            Try
                Do
                    editSequence = ShipToUtilities.GetCustomerEditSequence(listId)
                    qbsession = New QBSession(True)
                    Dim requestSet As Interop.QBFC16.IMsgSetRequest = qbsession.Get_QB_Request_Object
                    requestSet.Attributes.OnError = Interop.QBFC16.ENRqOnError.roeStop
                    Dim modReq As Interop.QBFC16.ICustomerMod = requestSet.AppendCustomerModRq()
                    modReq.ListID.SetValue(listId)
                    QBConversion.QBConversion.StringToQBStringType(modReq.EditSequence, editSequence)
                    Dim sta As Interop.QBFC16.IShipToAddress = modReq.ShipToAddressList.Append
                    ShipToUtilities.SetShipToAddressValuesFromDr(dr, sta, cylerexName)
                    ' tries is passed ByRef and never reset, so the count runs across passes; with
                    ' the retry rule in GetCustomerRet, this loop sends at most four times.
                    success = GetCustomerRet(qbsession, requestSet, listId, editSequence, tries)
                    If qbsession IsNot Nothing Then
                        qbsession.Close_Connection()
                        qbsession = Nothing
                        GC.Collect()
                        System.Threading.Thread.Sleep(0)
                    End If
                Loop Until success
            Finally
                ' Normal passes set qbsession to Nothing after closing it, so this only closes a
                ' session left open by an exception.
                If qbsession IsNot Nothing Then
                    qbsession.Close_Connection()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same retry loop as UpdateShipToAddress, but writes the row's CS* columns into
        ''' the customer's ShipAddress instead of a named ship-to entry. The resulting name is read
        ''' back by the callers afterwards.
        ''' </summary>
        Private Sub CreateNewShipToAddress(ByVal dr As IDataReader, ByVal listId As String, ByRef editSequence As String)
            Dim qbsession As QBSession = Nothing
            Dim tries As Integer = 0
            Dim success As Boolean = False
            Try
                Do
                    editSequence = ShipToUtilities.GetCustomerEditSequence(listId)
                    qbsession = New QBSession(True)
                    Dim requestSet As Interop.QBFC16.IMsgSetRequest = qbsession.Get_QB_Request_Object
                    requestSet.Attributes.OnError = Interop.QBFC16.ENRqOnError.roeStop
                    Dim modReq As Interop.QBFC16.ICustomerMod = requestSet.AppendCustomerModRq()
                    modReq.ListID.SetValue(listId)
                    QBConversion.QBConversion.StringToQBStringType(modReq.EditSequence, editSequence)
                    ShipToUtilities.SetShipAddressValuesFromDr(dr, modReq.ShipAddress)
                    success = GetCustomerRet(qbsession, requestSet, listId, editSequence, tries)
                    If qbsession IsNot Nothing Then
                        qbsession.Close_Connection()
                        qbsession = Nothing
                        GC.Collect()
                        System.Threading.Thread.Sleep(0)
                    End If
                Loop Until success
            Finally
                If qbsession IsNot Nothing Then
                    qbsession.Close_Connection()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Resends the existing default entry with DefaultShipTo set to False, copied field by
        ''' field into a new entry appended to the request.
        ''' </summary>
        Private Sub UnassignShipToAddress(ByVal existingSta As Interop.QBFC16.IShipToAddress, ByVal listId As String, ByRef editSequence As String)
            Dim qbsession As QBSession = Nothing
            Dim tries As Integer = 0
            Dim success As Boolean = False
            Try
                Do
                    editSequence = ShipToUtilities.GetCustomerEditSequence(listId)
                    qbsession = New QBSession(True)
                    Dim requestSet As Interop.QBFC16.IMsgSetRequest = qbsession.Get_QB_Request_Object
                    requestSet.Attributes.OnError = Interop.QBFC16.ENRqOnError.roeStop
                    Dim modReq As Interop.QBFC16.ICustomerMod = requestSet.AppendCustomerModRq()
                    modReq.ListID.SetValue(listId)
                    QBConversion.QBConversion.StringToQBStringType(modReq.EditSequence, editSequence)
                    Dim sta As Interop.QBFC16.IShipToAddress = modReq.ShipToAddressList.Append
                    ShipToUtilities.CopyShipToAddress(existingSta, sta)
                    sta.DefaultShipTo.SetValue(False)
                    success = GetCustomerRet(qbsession, requestSet, listId, editSequence, tries)
                    If qbsession IsNot Nothing Then
                        qbsession.Close_Connection()
                        qbsession = Nothing
                        GC.Collect()
                        System.Threading.Thread.Sleep(0)
                    End If
                Loop Until success
            Finally
                If qbsession IsNot Nothing Then
                    qbsession.Close_Connection()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Sends the request set and tells the caller whether to send again. tries counts the
        ''' calls. On calls 1 to 3, status 3170, 3175, 3176 or 3180 waits one second and returns
        ''' False. Any other non-zero status, or one of those codes on call 4 or later, throws with
        ''' the status message. For example, three 3170 replies lead to a fourth send, and a fourth
        ''' 3170 throws.
        ''' </summary>
        Private Function GetCustomerRet(ByRef sess As QBSession, ByRef req As Interop.QBFC16.IMsgSetRequest,
                                        ByVal listId As String, ByRef editSequence As String, ByRef tries As Integer) As Boolean
            GC.Collect()
            System.Threading.Thread.Sleep(0)
            Dim resp As Interop.QBFC16.IResponse = sess.Get_Response(req)
            tries += 1
            If tries <= 3 Then
                If resp.StatusCode = 3170 OrElse resp.StatusCode = 3175 OrElse resp.StatusCode = 3176 OrElse resp.StatusCode = 3180 Then
                    System.Threading.Thread.Sleep(1000)
                    Return False
                End If
            End If
            If resp.StatusCode <> 0 Then
                Throw New Exception($"Status Code: {resp.StatusCode}, Message: {resp.StatusMessage}")
            End If
            ' The detail of a successful CustomerMod response is taken as the modified customer
            ' record.
            Dim cr As Interop.QBFC16.ICustomerRet = resp.Detail
            If cr.EditSequence.HasValue Then
                ' When the response carries no edit sequence, the caller keeps the one fetched at
                ' the start of the pass.
                editSequence = cr.EditSequence.GetValue()
            End If
            Return True
        End Function

    End Class
End Namespace
