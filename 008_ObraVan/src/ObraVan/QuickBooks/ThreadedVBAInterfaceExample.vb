' Pushes one customer's ship-to address from the local database to the accounting system,
' finishing the work on a separate thread. UpdateShipTo runs on the caller's thread. It reads the
' customer row, opens a QBSession, and builds a customer-modify request carrying the current edit
' sequence and the address fields, so lookup and validation failures reach the caller as
' exceptions. It then passes the ShipToParams bundle to a new thread running DoUpdateShipTo. That
' thread sends the request, retries on certain status codes with a refreshed edit sequence, and
' reports the outcome through the callbacks. The session belongs to the bundle and is closed in
' UpdateShipTo's handler if setup fails, otherwise in DoUpdateShipTo's Finally.
Imports System.Data.SqlClient
Imports MiroRia.Data
Imports ObraVan.QBConversion
Imports ObraVan.ObraVan

Namespace ObraVan.QuickBooks

    Public Class ThreadedVBAInterfaceExample

        ''' <summary>
        ''' Holds everything the worker thread needs. The session, request and CustMod are kept
        ''' together so retries can update and resend the same request in place.
        ''' </summary>
        Private Class ShipToParams
            Public RequestId As String
            Public CustomerId As Guid

            Public CompleteEvent As Action(Of String)
            Public ErrorEvent As Action(Of String, String)

            Public Session As QBSession
            Public Request As Interop.QBFC16.IMsgSetRequest
            Public CustMod As Interop.QBFC16.ICustomerMod
        End Class

        ''' <summary>
        ''' customerId must parse as a Guid, or New Guid throws before any session is opened. Both
        ''' callbacks run on the worker thread, not on the caller's thread.
        ''' </summary>
        Public Shared Sub UpdateShipTo(requestId As String, customerId As String, completeEvent As Action(Of String), errorEvent As Action(Of String, String))

            Dim par = New ShipToParams
            par.RequestId = requestId
            par.CustomerId = New Guid(customerId)
            par.CompleteEvent = completeEvent
            par.ErrorEvent = errorEvent

            Try

                Using db As Database = My.MyExtensions.Get_Database()
                    Using cmd As New SqlCommand("select CListID, CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode from dbo.tblCustomer where CustomerId = @custId")
                        cmd.Parameters.AddWithValue("@custId", par.CustomerId)
                        Using rdr As IDataReader = db.Execute_DataReader(cmd, CommandBehavior.Default)
                            If rdr.Read Then
                                ' The session is created only after the row is found, so a missing
                                ' customer never opens a connection.
                                par.Session = New QBSession()
                                par.Request = par.Session.Get_QB_Request_Object
                                par.CustMod = par.Request.AppendCustomerModRq

                                Global.ObraVan.QBConversion.QBConversion.StringToQBIDType(par.CustMod.ListID, rdr("CListID").ToString)
                                If par.CustMod.ListID.IsEmpty Then
                                    Throw New Exception($"Invalid customer ListID, CustomerId: '{par.CustomerId.ToString}'")
                                End If

                                ' The edit sequence is read through the same session and attached
                                ' before sending, because the modify request must carry the
                                ' customer's current value.
                                Dim editSequence = GetCustomerEditSequence(par.Session, par.CustMod.ListID.GetValue)
                                If String.IsNullOrWhiteSpace(editSequence) Then
                                    Throw New Exception($"Unable to retrieve edit sequence, CustomerId: '{par.CustomerId.ToString}'")
                                End If
                                Global.ObraVan.QBConversion.QBConversion.StringToQBStringType(par.CustMod.EditSequence, editSequence)

                                ' DBNull.ToString gives an empty string, so null address columns
                                ' are passed on as empty strings.
                                Global.ObraVan.QBConversion.QBConversion.StringToQBStringType(par.CustMod.ShipAddress.Addr1, rdr("CSAddr1").ToString)
                                Global.ObraVan.QBConversion.QBConversion.StringToQBStringType(par.CustMod.ShipAddress.Addr2, rdr("CSAddr2").ToString)
                                Global.ObraVan.QBConversion.QBConversion.StringToQBStringType(par.CustMod.ShipAddress.Addr3, rdr("CSAddr3").ToString)
                                Global.ObraVan.QBConversion.QBConversion.StringToQBStringType(par.CustMod.ShipAddress.Addr4, rdr("CSAddr4").ToString)
                                Global.ObraVan.QBConversion.QBConversion.StringToQBStringType(par.CustMod.ShipAddress.City, rdr("CSCity").ToString)
                                Global.ObraVan.QBConversion.QBConversion.StringToQBStringType(par.CustMod.ShipAddress.State, rdr("CSState").ToString)
                                Global.ObraVan.QBConversion.QBConversion.StringToQBStringType(par.CustMod.ShipAddress.PostalCode, rdr("CSPostalCode").ToString)
                            Else
                                Throw New Exception($"Customer record for CustomerId = '{par.CustomerId.ToString}' not found.")

                            End If
                        End Using
                    End Using
                End Using

            Catch ex As Exception
                ' Cleanup is needed here because the worker thread, whose Finally would otherwise
                ' close the session, never starts when setup fails.
                If par.Session IsNot Nothing Then
                    par.Session.Close_Connection()
                    par.Session = Nothing
                End If
                Throw
            End Try

            ' This is a foreground thread, so it keeps the process alive until the update
            ' finishes. Nothing waits on it; completion is signalled only through the callbacks.
            Dim thread As New System.Threading.Thread(Sub(a) DoUpdateShipTo(a))
            thread.Start(par)
        End Sub

        Private Shared Sub DoUpdateShipTo(par As ShipToParams)

            Try
                Dim resp = par.Session.Get_Response(par.Request)
                Dim retryCount = 0
                ' At most three retries, so at most four sends. Example: if the first response has
                ' one of the listed codes, each retry waits one second, refetches the edit
                ' sequence and resends. If the fourth response still has a listed code, the loop
                ' ends and the nonzero status is thrown below.
                While retryCount < 3 AndAlso (resp.StatusCode = 3170 OrElse resp.StatusCode = 3175 OrElse resp.StatusCode = 3176 OrElse resp.StatusCode = 3180)
                    retryCount += 1
                    Threading.Thread.Sleep(1000)

                    Dim editSequence = GetCustomerEditSequence(par.Session, par.CustMod.ListID.GetValue)
                    If String.IsNullOrWhiteSpace(editSequence) Then
                        Throw New Exception($"Unable to retrieve edit sequence, CustomerId: '{par.CustomerId.ToString}'")
                    End If
                    Global.ObraVan.QBConversion.QBConversion.StringToQBStringType(par.CustMod.EditSequence, editSequence)

                    resp = par.Session.Get_Response(par.Request)
                End While

                ' Only status zero counts as success.
                If resp.StatusCode = 0 Then
                    par.CompleteEvent.Invoke(par.RequestId)
                Else
                    Throw New Exception($"Status Code: {resp.StatusCode}, Message: {resp.StatusMessage}")
                End If

            Catch ex As Exception
                ' Any failure goes to ErrorEvent with the full exception text, including an
                ' exception thrown by CompleteEvent itself.
                par.ErrorEvent.Invoke(par.RequestId, ex.ToString)
            Finally
                ' Runs on success and failure alike, so the connection opened in UpdateShipTo is
                ' closed exactly once on this path.
                If par.Session IsNot Nothing Then
                    par.Session.Close_Connection()
                    par.Session = Nothing
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Asks only for EditSequence on the single ListID. Returns Nothing for a blank listId, an
        ''' empty result or an unset field; both callers treat that as failure.
        ''' </summary>
        Private Shared Function GetCustomerEditSequence(session As QBSession, listId As String) As String
            If String.IsNullOrWhiteSpace(listId) Then Return Nothing

            Dim msgrqset As Interop.QBFC16.IMsgSetRequest = session.Get_QB_Request_Object()
            Dim qrq As Interop.QBFC16.ICustomerQuery = msgrqset.AppendCustomerQueryRq
            qrq.ORCustomerListQuery.ListIDList.Add(listId)
            qrq.IncludeRetElementList.Add("EditSequence")

            Dim rs As Interop.QBFC16.ICustomerRetList = session.Get_Response_Detail(msgrqset)
            If rs IsNot Nothing AndAlso rs.Count > 0 Then
                ' Only the first item is read, since the query names a single ListID.
                Dim ret As Interop.QBFC16.ICustomerRet = rs.GetAt(0)
                If ret IsNot Nothing AndAlso ret.EditSequence IsNot Nothing AndAlso ret.EditSequence.IsSet Then
                    Return ret.EditSequence.GetValue
                End If
            End If

            Return Nothing
        End Function

    End Class

End Namespace
