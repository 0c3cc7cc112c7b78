Imports Intuit.Ipp.Data

''' <summary>
''' Sends the front end's time tracking entries to QuickBooks Online as time activities.
''' </summary>
Public Class qboTimeActivityOperations

    ''' <summary>
    ''' The worker in iAdd.EntityRef is an employee, or a vendor when no employee has that name.
    ''' With a start and an end time the activity carries them; otherwise the duration gives its
    ''' hours and minutes.
    ''' </summary>
    Public Function SendTimeActivity(iAdd As Interop.QBFC16.ITimeTrackingAdd, startTime As Date?, endTime As Date?) As TimeActivity
        ' Builds the activity locally and sends it once at the end, so any exception below means
        ' nothing is added.
        Dim ta As New TimeActivity
        ta.TxnDateSpecified = QBDateToObject(iAdd.TxnDate, ta.TxnDate)

        Dim workerName As String = iAdd.EntityRef.FullName.GetValue
        ' The worker is first looked up as an employee by display name; the vendor lookup runs
        ' only when no employee matches. When neither matches, the method throws.
        Dim employee As Employee = GetSingleQBOObjectByQueryStr(Of Employee)($"select Id from Employee where DisplayName = '{workerName?.Replace("'", "\'")}'")
        If employee IsNot Nothing Then
            ta.NameOf = TimeActivityTypeEnum.Employee
            ta.EmployeeRef.ObjectOrNew.Value = employee.Id
        Else
            Dim vendor As Vendor = GetSingleQBOObjectByQueryStr(Of Vendor)($"select Id from Vendor where DisplayName = '{workerName?.Replace("'", "\'")}'")
            If vendor Is Nothing Then Throw New Exception($"No QuickBooks Online employee or vendor is named '{workerName}'.")
            ta.NameOf = TimeActivityTypeEnum.Vendor
            ta.VendorRef.ObjectOrNew.Value = vendor.Id
        End If
        ta.NameOfSpecified = True

        ' The customer ref is copied straight from the QBFC ListID, so it must already be the
        ' QuickBooks Online id.
        If iAdd.CustomerRef IsNot Nothing AndAlso iAdd.CustomerRef.ListID.IsSet Then
            ta.CustomerRef.ObjectOrNew.Value = iAdd.CustomerRef.ListID.GetValue
        End If
        If iAdd.ItemServiceRef IsNot Nothing AndAlso iAdd.ItemServiceRef.FullName.IsSet Then
            Using db As MiroRia.Data.Database = Get_Database()
                Using cmd As New SqlClient.SqlCommand("select top 1 ListId from dbo.tblItemList where FullName = @n")
                    cmd.Parameters.AddWithValue("@n", iAdd.ItemServiceRef.FullName.GetValue)
                    Dim itemId As String = db.Execute_Scalar_String(cmd)
                    If Not String.IsNullOrWhiteSpace(itemId) Then ta.ItemRef.ObjectOrNew.Value = itemId
                End Using
                ' The class lookup sits inside the item branch, so a class is sent only when an
                ' item service ref is also set.
                If ClassTrackingPerTxn AndAlso iAdd.ClassRef IsNot Nothing AndAlso iAdd.ClassRef.FullName.IsSet Then
                    Dim classId As String = qboEstimateOperations.ListId(db, QB_LIST_TYPE.Cust_Class, iAdd.ClassRef.FullName.GetValue)
                    If Not String.IsNullOrWhiteSpace(classId) Then ta.ClassRef.ObjectOrNew.Value = classId
                End If
            End Using
        End If
        If iAdd.BillableStatus IsNot Nothing AndAlso iAdd.BillableStatus.IsSet Then
            ' Any status other than bsBillable, including bsHasBeenBilled, becomes NotBillable.
            ta.BillableStatus = If(iAdd.BillableStatus.GetValue = Interop.QBFC16.ENBillableStatus.bsBillable, BillableStatusEnum.Billable, BillableStatusEnum.NotBillable)
            ta.BillableStatusSpecified = True
        End If

        ' Start and end times need both values. With only one given, the duration is used instead.
        If startTime.HasValue AndAlso endTime.HasValue Then
            ta.StartTime = startTime.Value
            ta.StartTimeSpecified = True
            ta.EndTime = endTime.Value
            ta.EndTimeSpecified = True
        ElseIf iAdd.Duration IsNot Nothing AndAlso iAdd.Duration.IsSet Then
            Dim hours, minutes, seconds As Short
            Dim isNegative As Boolean
            ' Only hours and minutes are carried to the activity, so a duration of 1:30:45 becomes
            ' 1 hour 30 minutes.
            iAdd.Duration.GetValue(hours, minutes, seconds, isNegative)
            ta.Hours = hours
            ta.HoursSpecified = True
            ta.Minutes = minutes
            ta.MinutesSpecified = True
        Else
            ' Neither times nor a duration: the method throws before the service call.
            Throw New Exception("A time activity needs a start and end time or a duration.")
        End If
        QBStringToObject(iAdd.Notes, ta.Description)
        Return QboDataService("75").Add(ta)
    End Function

End Class
