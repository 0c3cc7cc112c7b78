' Customer and service-contract records, each backed by a MiroRia DataClass row whose table and
' key column are set in set_Field_Names before any load or layout fetch. A Customer loads by id
' and creates its CustomerGeoData on first use; that geo row shares the customer's key and is
' saved after it. A ServiceAgreement is started with LoadContract or NewContract and loads its
' job, item-usage and equipment collections by ContractId on first access. Save writes the
' contract first, then every loaded child, through one data object. Removing a child from a
' collection deletes its row at once rather than on the next Save.
Namespace ObraVan.DataClasses

    Public Class CustomerAddress

        Public AddressLine As String
        Public City As String
        Public State As String
        Public PostalCode As String
        Public MappointCountry As String

        ''' <summary>
        ''' Decides the country from the postal code's shape alone. A code longer than four
        ''' characters with a space at index 3 gives Canada; anything else gives US. For example
        ''' "A1B 2C3" has a space at index 3 and gives "Canada", "90210" has '1' there and gives
        ''' "US", and a four-character code never reaches the check. A Nothing argument throws when
        ''' Length is read.
        ''' </summary>
        Public Shared Function Get_MapPointCountry(ByVal pPostalCode As String) As String
            If pPostalCode.Length > 4 Then
                If pPostalCode.Substring(3, 1) = " " Then
                    Return "Canada"
                Else
                    Return "US"
                End If
            Else
                Return "US"
            End If

        End Function

    End Class

    ''' <summary>
    ''' Reads a tblCustomer row by column name through List. Only the scheduling fields are
    ''' writable.
    ''' </summary>
    Public Class Customer
        Inherits MiroRia.Data.DataClass

        ''' <summary>
        ''' Stays Nothing until GeoData is first read. Save relies on this to skip the geo row when
        ''' it was never touched.
        ''' </summary>
        Private m_GeoData As CustomerGeoData = Nothing

        ''' <summary>
        ''' Field names are set before the load so the data object sees this class's table and key
        ''' column when it fills the object from the row with that CustomerId.
        ''' </summary>
        Public Sub New(ByVal pCustomerId As Guid)
            set_Field_Names()

            Using lDataObject As MiroRia.Data.DataObject = My.Get_DataObject
                lDataObject.Get_One_Object_By_ID(Me, pCustomerId)
            End Using

        End Sub

        Private Sub set_Field_Names()
            m_IdField = "CustomerId"
            m_TableName = "tblCustomer"
            m_IdIsGuid = True
        End Sub

        Public ReadOnly Property Id() As Guid
            Get
                Return List(m_IdField).ToGuid
            End Get
        End Property

        Public ReadOnly Property ServiceAddress() As CustomerAddress
            Get
                ' Builds a new address object on every read, so changes to the returned object
                ' never reach the customer record. The country is derived from the postal code
                ' rather than read from a column.
                Return New CustomerAddress() With {.AddressLine = AddressLine, .City = CSCity, .State = CSState, .PostalCode = CSPostalCode, .MappointCountry = MapPointCountry}
            End Get
        End Property

        Public ReadOnly Property CName() As String
            Get
                Return List("CName").ToString
            End Get
        End Property

        Public ReadOnly Property CSAddr1() As String
            Get
                Return List("CSAddr1").ToString
            End Get
        End Property

        Public ReadOnly Property CSAddr2() As String
            Get
                Return List("CSAddr2").ToString
            End Get
        End Property

        Public ReadOnly Property CSAddr3() As String
            Get
                Return List("CSAddr3").ToString
            End Get
        End Property

        Public ReadOnly Property AddressLine() As String
            Get
                Return My.AddressLineEx(CSAddr1, CSAddr2, CSAddr3)
            End Get
        End Property

        Public ReadOnly Property CSCity() As String
            Get
                Return List("CSCity").ToString
            End Get
        End Property

        Public ReadOnly Property CSState() As String
            Get
                Return List("CSState").ToString
            End Get
        End Property

        Public ReadOnly Property CSPostalCode() As String
            Get
                Return List("CSPostalCode").ToString
            End Get
        End Property

        Public ReadOnly Property CLatitude() As Decimal
            Get
                Return List("CLatitude").ToDecimal
            End Get
        End Property

        Public ReadOnly Property CLongitude() As Decimal
            Get
                Return List("CLongitude").ToDecimal
            End Get
        End Property

        Public ReadOnly Property GeoData() As CustomerGeoData
            Get
                If m_GeoData Is Nothing Then
                    m_GeoData = New CustomerGeoData(Me)
                End If

                Return m_GeoData
            End Get
        End Property

        Public ReadOnly Property MapPointCountry() As String
            Get
                Return CustomerAddress.Get_MapPointCountry(CSPostalCode)
            End Get
        End Property

        Public Property SchedDate() As MiroRia.Data.DateTimeEx
            Get
                Return List("SchedDate").ToDateEx
            End Get
            Set(ByVal pValue As MiroRia.Data.DateTimeEx)
                List.SetValue("SchedDate", pValue)
            End Set
        End Property

        Public Property SchedStart() As Int32
            Get
                Return List("SchedStart").ToInt32
            End Get
            Set(ByVal pValue As Int32)
                List.SetValue("SchedStart", pValue)
            End Set
        End Property

        Public Property SchedEnd() As Int32
            Get
                Return List("SchedEnd").ToInt32
            End Get
            Set(ByVal pValue As Int32)
                List.SetValue("SchedEnd", pValue)
            End Set
        End Property

        Public Property SchedUserId() As Int32
            Get
                Return List("SchedUserId").ToInt32
            End Get
            Set(ByVal pValue As Int32)
                List.SetValue("SchedUserId", pValue)
            End Set
        End Property

        Public Overrides Sub Save(ByVal pDataObject As MiroRia.Data.DataObject, ByVal pUserId As String)

            If Me.Id.Equals(System.Guid.NewGuid) Then
                List.SetValue(m_IdField, System.Guid.NewGuid)
            End If

            ' The customer row is written first. The geo row follows, through the same data
            ' object, only if GeoData was read.
            MyBase.Save(pDataObject, pUserId)

            If Not m_GeoData Is Nothing Then
                m_GeoData.Save(pDataObject, pUserId)
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Latitude and longitude for one customer, held in tblCustomerGeoData under the customer's own
    ''' id instead of a key of its own.
    ''' </summary>
    Public Class CustomerGeoData
        Inherits MiroRia.Data.DataClass

        Private m_Parent As Customer

        Public Sub New(ByVal pParent As Customer)
            m_Parent = pParent

            set_Field_Names()

            Using lDataObject As MiroRia.Data.DataObject = My.Get_DataObject
                ' The geo row is looked up with the parent's id, so the customer and its geo
                ' record share one key value.
                lDataObject.Get_One_Object_By_ID(Me, m_Parent.Id)

                ' With no geo row, the list is still Nothing after the load. An empty layout is
                ' fetched and ForceAddNew is set, marking the record as new for its first Save.
                If m_List Is Nothing Then
                    m_List = lDataObject.Get_Layout(m_TableName, m_IdField)
                    ForceAddNew = True
                End If

            End Using
        End Sub

        Private Sub set_Field_Names()
            m_IdField = "CustomerId"
            m_IdIsGuid = True
            m_TableName = "tblCustomerGeoData"
        End Sub

        Public Overrides Sub Save(ByVal pDataObject As MiroRia.Data.DataObject, ByVal pUserId As String)
            ' Copies the parent's id into the key before saving, so a row started from an empty
            ' layout is keyed to its customer.
            If Not List(m_IdField).ToGuid.Equals(m_Parent.Id) Then
                List.SetValue(m_IdField, m_Parent.Id)
            End If
            MyBase.Save(pDataObject, pUserId)
        End Sub

        ''' <summary>
        ''' A geocode result saved on its own, with no user named.
        ''' </summary>
        Public Overloads Sub Save(ByVal pDataObject As MiroRia.Data.DataObject)
            Save(pDataObject, String.Empty)
        End Sub

        Public Property Longitude() As Decimal
            Get
                Return List("Longitude").ToDecimal
            End Get
            Set(ByVal value As Decimal)
                List.SetValue("Longitude", value)
            End Set
        End Property

        Public Property Latitude() As Decimal
            Get
                Return List("Latitude").ToDecimal
            End Get
            Set(ByVal value As Decimal)
                List.SetValue("Latitude", value)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' ClassInterfaceType.None gives COM no class interface, so COM clients reach the contract only
    ''' through IServiceAgreement under this ProgId. The constructor leaves the record empty.
    ''' LoadContract or NewContract must be called before any property is used, because only they
    ''' set the table and key names and fill m_List.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("12518162-86AD-489d-88A2-3F2942045B20")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.ProgId("ObraVan.ServiceAgreement")> _
Public Class ServiceAgreement
        Inherits MiroRia.Data.DataClass
        Implements IServiceAgreement

        ''' <summary>
        ''' All three collections are built on first access only. Save walks whichever ones exist,
        ''' while Delete reads all three and so forces each one to load.
        ''' </summary>
        Private m_Jobs As ServiceAgreementJobCollection = Nothing
        Private m_ItemUsages As ServiceAgreementItemUsageCollection = Nothing
        Private m_Equipment As ServiceAgreementEquipmentCollection = Nothing

        Public Sub New()
            MyBase.New()

        End Sub

        ''' <summary>
        ''' New Guid throws FormatException on a malformed string; otherwise the object is filled
        ''' from the tblContract row with that Id.
        ''' </summary>
        Public Sub LoadContract(ByVal pContractGuid As String) Implements IServiceAgreement.LoadContract

            set_Field_Names()

            Using lDataObject As MiroRia.Data.DataObject = My.Get_DataObject
                lDataObject.Get_One_Object_By_ID(Me, New Guid(pContractGuid))
            End Using

        End Sub


        ''' <summary>
        ''' Starts an unsaved contract. An empty tblContract layout gets a new random Id and the
        ''' customer's id, and ForceAddNew marks it as new, so the next Save stamps CreatedBy rather
        ''' than LastUpdated.
        ''' </summary>
        Public Sub NewContract(ByVal pCustomerGuid As String) Implements IServiceAgreement.NewContract

            Me.set_Field_Names()

            Using lDataObject As MiroRia.Data.DataObject = My.Get_DataObject
                m_List = lDataObject.Get_Layout(m_TableName, m_IdField)
                m_List.SetValue(m_IdField, Guid.NewGuid)
                m_List.SetValue("CustomerId", New Guid(pCustomerGuid))
                ForceAddNew = True
            End Using


        End Sub


        Public ReadOnly Property Id() As String Implements IServiceAgreement.Id
            Get
                ' Ids cross the COM interface as strings. Guid.ToString gives the lowercase
                ' hyphenated form, the same form the child saves compare against
                ' Guid.Empty.ToString.
                Return m_List(m_IdField).ToGuid.ToString
            End Get
        End Property

        Public ReadOnly Property CustomerId() As String Implements IServiceAgreement.CustomerId
            Get
                Return m_List("CustomerId").ToGuid.ToString
            End Get
        End Property

        Public Property Name() As String Implements IServiceAgreement.Name
            Get
                Return m_List("ContractName").ToString
            End Get
            Set(ByVal pValue As String)
                m_List.SetValue("ContractName", pValue)
            End Set
        End Property

        Public Property ContractType() As String Implements IServiceAgreement.ContractType
            Get
                Return m_List("ContractType").ToString
            End Get
            Set(ByVal pValue As String)
                m_List.SetValue("ContractType", pValue)
            End Set
        End Property


        Public Property InceptionDate() As Date Implements IServiceAgreement.InceptionDate
            Get
                Return get_Date_Value("InceptionDate")
            End Get
            Set(ByVal pValue As Date)
                ' Dates are stored wrapped in DateTimeEx; get_Date_Value unwraps them on read.
                m_List.SetValue("InceptionDate", New MiroRia.Data.DateTimeEx(pValue))
            End Set
        End Property

        Public Property ContractExpiry() As Date Implements IServiceAgreement.ContractExpiry
            Get
                Return get_Date_Value("ContractExpiry")
            End Get
            Set(ByVal pValue As Date)
                m_List.SetValue("ContractExpiry", New MiroRia.Data.DateTimeEx(pValue))
            End Set
        End Property

        Public Property WarrantyExpiry() As Date Implements IServiceAgreement.WarrantyExpiry
            Get
                Return get_Date_Value("WarrantyExpiry")
            End Get
            Set(ByVal pValue As Date)
                m_List.SetValue("WarrantyExpiry", New MiroRia.Data.DateTimeEx(pValue))
            End Set
        End Property

        Public Property LastRenewed() As Date Implements IServiceAgreement.LastRenewed
            Get
                Return get_Date_Value("LastRenewed")
            End Get
            Set(ByVal pValue As Date)
                m_List.SetValue("LastRenewed", New MiroRia.Data.DateTimeEx(pValue))
            End Set
        End Property

        ''' <summary>
        ''' Perpetual means ContractExpiry reads as Date.MinValue, which includes a null field.
        ''' Setting it true writes Date.MinValue. Setting it false replaces any stored expiry with
        ''' exactly one year after today, even if a later date was stored.
        ''' </summary>
        Public Property IsPerpetual() As Boolean Implements IServiceAgreement.IsPerpetual
            Get
                Return ContractExpiry = Date.MinValue
            End Get
            Set(ByVal pValue As Boolean)
                If pValue Then
                    ContractExpiry = Date.MinValue
                Else
                    ContractExpiry = Date.Today.AddYears(1)
                End If
            End Set
        End Property


        Public Property Status() As IServiceAgreement.ContractStatusEnum Implements IServiceAgreement.Status
            Get
                ' Status is held as a single byte. The enum is cast to Byte on write and widened
                ' back to the enum on read, so enum values must lie within 0 to 255.
                Return m_List("Status").ToByte
            End Get
            Set(ByVal pValue As IServiceAgreement.ContractStatusEnum)
                m_List.SetValue("Status", CType(pValue, Byte))
            End Set
        End Property


        Public Property MonthsBetweenBills() As Short Implements IServiceAgreement.MonthsBetweenBills
            Get
                Return m_List("MonthsBetweenBills").ToInt16
            End Get
            Set(ByVal pValue As Short)
                m_List.SetValue("MonthsBetweenBills", pValue)
            End Set
        End Property

        Public Property ContractLengthMonths() As Short Implements IServiceAgreement.ContractLengthMonths
            Get
                Return m_List("ContractLengthMonths").ToInt16
            End Get
            Set(ByVal pValue As Short)
                m_List.SetValue("ContractLengthMonths", pValue)
            End Set
        End Property

        Public Property ContractAmount() As Double Implements IServiceAgreement.ContractAmount
            Get
                Return m_List("ContractAmount").ToDouble
            End Get
            Set(ByVal pValue As Double)
                m_List.SetValue("ContractAmount", pValue)
            End Set
        End Property

        Public Property RenewalAmount() As Double Implements IServiceAgreement.RenewalAmount
            Get
                Return m_List("RenewalAmount").ToDouble
            End Get
            Set(ByVal pValue As Double)
                m_List.SetValue("RenewalAmount", pValue)
            End Set
        End Property

        Public Property EarlyDiscount() As Double Implements IServiceAgreement.EarlyDiscount
            Get
                Return m_List("EarlyDiscount").ToDouble
            End Get
            Set(ByVal pValue As Double)
                m_List.SetValue("EarlyDiscount", pValue)
            End Set
        End Property

        ''' <summary>
        ''' Each collection is emptied from the last index down, because RemoveAt shifts later items
        ''' left and a forward loop would skip every other item. Each RemoveAt deletes that child's
        ''' row itself, so all children are gone before the contract row is deleted. Reading Jobs,
        ''' Equipment and ItemUsages here loads any collection not yet loaded.
        ''' </summary>
        Public Sub Delete() Implements IServiceAgreement.Delete
            Using lDataObject As MiroRia.Data.DataObject = My.Get_DataObject

                For lIndex As Integer = Jobs.Count - 1 To 0 Step -1
                    Jobs.RemoveAt(lIndex)
                Next

                For lIndex As Integer = Equipment.Count - 1 To 0 Step -1
                    Equipment.RemoveAt(lIndex)
                Next

                For lIndex As Integer = ItemUsages.Count - 1 To 0 Step -1
                    ItemUsages.RemoveAt(lIndex)
                Next

                lDataObject.Delete_Object(Me)
            End Using

        End Sub


        Public Property BillAmount() As Double Implements IServiceAgreement.BillAmount
            Get
                Return m_List("BillAmount").ToDouble
            End Get
            Set(ByVal pValue As Double)
                m_List.SetValue("BillAmount", pValue)
            End Set
        End Property

        Public Property MinAmountForInvoice() As Double Implements IServiceAgreement.MinAmountForInvoice
            Get
                Return m_List("MinAmountForInvoice").ToDouble
            End Get
            Set(ByVal pValue As Double)
                m_List.SetValue("MinAmountForInvoice", pValue)
            End Set
        End Property

        Public Property Notes() As String Implements IServiceAgreement.Notes
            Get
                Return m_List("Notes").ToString
            End Get
            Set(ByVal pValue As String)
                m_List.SetValue("Notes", pValue)
            End Set
        End Property

        Public Property Salesperson() As String Implements IServiceAgreement.Salesperson
            Get
                Return m_List("Salesperson").ToString
            End Get
            Set(ByVal pValue As String)
                m_List.SetValue("Salesperson", pValue)
            End Set
        End Property

        Public Property QBLineItem() As String Implements IServiceAgreement.QBLineItem
            Get
                Return m_List("QBLineItem").ToString
            End Get
            Set(ByVal pValue As String)
                m_List.SetValue("QBLineItem", pValue)
            End Set
        End Property

        Public Property ContractPO() As String Implements IServiceAgreement.ContractPO
            Get
                Return m_List("ContractPO").ToString
            End Get
            Set(ByVal pValue As String)
                m_List.SetValue("ContractPO", pValue)
            End Set
        End Property

        Public ReadOnly Property Jobs() As ServiceAgreementJobCollection Implements IServiceAgreement.Jobs
            Get
                ' Later reads return this same collection, so jobs added through it are kept in
                ' memory until the contract's Save writes them.
                If m_Jobs Is Nothing Then
                    m_Jobs = New ServiceAgreementJobCollection(Me)
                End If
                Return m_Jobs

            End Get
        End Property

        Public ReadOnly Property ItemUsages() As ServiceAgreementItemUsageCollection Implements IServiceAgreement.ItemUsages
            Get
                If m_ItemUsages Is Nothing Then
                    m_ItemUsages = New ServiceAgreementItemUsageCollection(Me)
                End If
                Return m_ItemUsages

            End Get
        End Property


        Public ReadOnly Property Equipment() As ServiceAgreementEquipmentCollection Implements IServiceAgreement.Equipment
            Get
                If m_Equipment Is Nothing Then
                    m_Equipment = New ServiceAgreementEquipmentCollection(Me)
                End If
                Return m_Equipment

            End Get
        End Property

        ''' <summary>
        ''' Writes Date.MinValue, the same value get_Date_Value returns for a null field.
        ''' ClearContractExpiry does what setting IsPerpetual to True does.
        ''' </summary>
        Public Sub ClearInceptionDate() Implements IServiceAgreement.ClearInceptionDate
            InceptionDate = Date.MinValue
        End Sub

        Public Sub ClearContractExpiry() Implements IServiceAgreement.ClearContractExpiry
            ContractExpiry = Date.MinValue
        End Sub

        Public Sub ClearWarrantyExpiry() Implements IServiceAgreement.ClearWarrantyExpiry
            WarrantyExpiry = Date.MinValue
        End Sub

        Public Sub ClearLastRenewed() Implements IServiceAgreement.ClearLastRenewed
            LastRenewed = Date.MinValue
        End Sub


        ''' <summary>
        ''' Contracts are keyed by a Guid in the Id column of tblContract. Children point back to it
        ''' through their own ContractId column.
        ''' </summary>
        Private Sub set_Field_Names()
            m_IdField = "Id"
            m_TableName = "tblContract"
            m_IdIsGuid = True
        End Sub

        ''' <summary>
        ''' A null field returns Nothing, which for a Date is Date.MinValue. That is the value
        ''' IsPerpetual and the Clear methods treat as no date.
        ''' </summary>
        Private Function get_Date_Value(ByVal pValueName As String) As Date
            Dim lValue As MiroRia.Data.DateTimeEx

            lValue = m_List(pValueName).ToDateEx

            If lValue.IsNull Then
                Return Nothing
            Else
                Return lValue.ToDate
            End If

        End Function

        ''' <summary>
        ''' Audit fields are stamped first: a record marked new gets CreatedBy, any other gets
        ''' LastUpdated and LastUpdatedBy. The contract row is then written before any child, since
        ''' children carry its Id in ContractId. Each loaded child is saved through the same data
        ''' object. Collections never read are not loaded, so they are not saved.
        ''' </summary>
        Public Overloads Sub Save(ByVal pUserId As String) Implements IServiceAgreement.Save
            Using lDataObject As MiroRia.Data.DataObject = My.Get_DataObject

                If ForceAddNew Then
                    m_List.SetValue("CreatedBy", pUserId)
                Else
                    m_List.SetValue("LastUpdated", Date.Now)
                    m_List.SetValue("LastUpdatedBy", pUserId)
                End If

                MyBase.Save(lDataObject, pUserId)

                If Not m_Jobs Is Nothing Then
                    For Each lJob As ServiceAgreementJob In m_Jobs
                        lJob.Save(lDataObject, pUserId)
                    Next
                End If

                If Not m_ItemUsages Is Nothing Then
                    For Each lItemUsage As ServiceAgreementItemUsage In m_ItemUsages
                        lItemUsage.Save(lDataObject, pUserId)
                    Next
                End If

                If Not m_Equipment Is Nothing Then
                    For Each lEquipmentItem As ServiceAgreementEquipmentItem In m_Equipment
                        lEquipmentItem.Save(lDataObject, pUserId)
                    Next
                End If

            End Using
        End Sub

    End Class

    ''' <summary>
    ''' Job rows of one contract from tblContractJob. Added jobs stay unsaved until the contract's
    ''' Save, while removed jobs are deleted from the database immediately.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("C8404EE4-998B-4414-B5DA-83666223B5F3")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.ProgId("ObraVan.ServiceAgreementJobCollection")> _
Public Class ServiceAgreementJobCollection
        Inherits MiroRia.Data.DataCollection
        Implements IServiceAgreementJobCollection

        Private m_Parent As ServiceAgreement

        Public Sub New(ByVal pParent As ServiceAgreement)
            MyBase.New(My.DatabaseType, My.ConnectionString)
            m_Parent = pParent

            TableName = "tblContractJob"
            LinkField = "ContractId"
            ' LinkValue is the contract's Id string; Load_Collection is called with ContractId as
            ' the link field and that value as the match.
            LinkValue = m_Parent.Id
            Load_Collection()

        End Sub

        ''' <summary>
        ''' Wraps a raw row in a ServiceAgreementJob bound to this contract, keeping every list
        ''' entry a job as Item's DirectCast requires.
        ''' </summary>
        Public Overrides Sub Add(ByVal pList As MiroRia.Data.DataList)
            List.Add(New ServiceAgreementJob(m_Parent, pList))
        End Sub

        ''' <summary>
        ''' The argument becomes the new job's CustomerId, not its Id, which is a fresh Guid.
        ''' ContainsId and RemoveId look jobs up by that same CustomerId.
        ''' </summary>
        Public Overloads Function Add(ByVal pJobGuid As String) As ServiceAgreementJob Implements IServiceAgreementJobCollection.Add
            Dim lNew As ServiceAgreementJob

            lNew = New ServiceAgreementJob(m_Parent, pJobGuid)

            List.Add(lNew)

            Return lNew

        End Function

        ''' <summary>
        ''' DirectCast throws InvalidCastException if the list holds anything other than a job.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal pIndex As Int32) As ServiceAgreementJob Implements IServiceAgreementJobCollection.Item
            Get
                Return DirectCast(List.Item(pIndex), ServiceAgreementJob)
            End Get
        End Property

        Public Overloads ReadOnly Property Count() As Integer Implements IServiceAgreementJobCollection.Count
            Get
                Return MyBase.Count
            End Get
        End Property

        ''' <summary>
        ''' Matches by Id, parsed to Guid on both sides so that string format does not matter. Only
        ''' the first match is removed; a job not in the list is ignored.
        ''' </summary>
        Public Overloads Sub Remove(ByVal pJob As ServiceAgreementJob) Implements IServiceAgreementJobCollection.Remove
            For lIndex As Int32 = 0 To list.Count - 1
                If New Guid(Item(lIndex).Id) = New Guid(pJob.Id) Then
                    RemoveAt(lIndex)
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' The row is deleted through its own data object before the item leaves the list, so
        ''' removal is permanent at once and does not wait for Save. An index outside 0 to Count - 1
        ''' throws IndexOutOfRangeException with nothing deleted.
        ''' </summary>
        Public Overloads Sub RemoveAt(ByVal pIndex As Integer) Implements IServiceAgreementJobCollection.RemoveAt
            Dim lJob As ServiceAgreementJob

            If pIndex > -1 AndAlso pIndex < list.Count Then
                Using lDataObject As MiroRia.Data.DataObject = My.Get_DataObject
                    lJob = Item(pIndex)
                    lDataObject.Delete_Object(lJob)
                End Using

                MyBase.RemoveAt(pIndex)
            Else
                Throw New IndexOutOfRangeException()
            End If
        End Sub

        ''' <summary>
        ''' Compares against each job's CustomerId, the value Add stored. An empty collection
        ''' returns False without parsing the argument; otherwise a malformed string makes New Guid
        ''' throw.
        ''' </summary>
        Public Function ContainsId(ByVal pJobGuid As String) As Boolean Implements IServiceAgreementJobCollection.ContainsId
            For lIndex As Int32 = 0 To list.Count - 1
                If New Guid(Item(lIndex).CustomerId) = New Guid(pJobGuid) Then
                    Return True
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Only the first job whose CustomerId matches is removed and deleted from the database; no
        ''' match does nothing.
        ''' </summary>
        Public Sub RemoveId(ByVal pJobGuid As String) Implements IServiceAgreementJobCollection.RemoveId
            For lIndex As Int32 = 0 To list.Count - 1
                If New Guid(Item(lIndex).CustomerId) = New Guid(pJobGuid) Then
                    RemoveAt(lIndex)
                    Exit Sub
                End If
            Next
        End Sub


    End Class

    <System.Runtime.InteropServices.Guid("20E521AC-62DF-451c-A226-048B6CF095F2")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.ProgId("ObraVan.ServiceAgreementJob")> _
Public Class ServiceAgreementJob
        Inherits MiroRia.Data.DataClass
        Implements IServiceAgreementJob

        Private m_Parent As ServiceAgreement

        ''' <summary>
        ''' New-job constructor. It takes an empty layout, a new random Id, the parent's Id parsed
        ''' back to a Guid as ContractId and the given CustomerId, then sets ForceAddNew so the
        ''' first save writes a new row.
        ''' </summary>
        Public Sub New(ByVal pParent As ServiceAgreement, ByVal pCustomerGuid As String)
            m_Parent = pParent

            Me.set_Field_Names()

            Using lDataObject As MiroRia.Data.DataObject = My.Get_DataObject
                m_List = lDataObject.Get_Layout(m_TableName, m_IdField)
                m_List.SetValue(m_IdField, Guid.NewGuid)
                m_List.SetValue("ContractId", New Guid(m_Parent.Id))
                m_List.SetValue("CustomerId", New Guid(pCustomerGuid))
                ForceAddNew = True
            End Using

        End Sub

        ''' <summary>
        ''' Wraps a row that was already loaded; unlike the constructor above, it does not set
        ''' ForceAddNew.
        ''' </summary>
        Public Sub New(ByVal pParent As ServiceAgreement, ByVal pList As MiroRia.Data.DataList)
            m_Parent = pParent

            m_List = pList
            set_Field_Names()
        End Sub

        Public ReadOnly Property Id() As String Implements IServiceAgreementJob.Id
            Get
                Return m_List(m_IdField).ToGuid.ToString
            End Get
        End Property

        Public ReadOnly Property ContractId() As Guid
            Get
                Return m_List("ContractId").ToGuid
            End Get
        End Property


        Public ReadOnly Property CustomerId() As String Implements IServiceAgreementJob.CustomerId
            Get
                Return m_List("CustomerId").ToGuid.ToString
            End Get
        End Property

        Public Property VisitsIncluded() As Short Implements IServiceAgreementJob.VisitsIncluded
            Get
                Return m_List("VisitsIncluded").ToInt16
            End Get
            Set(ByVal pValue As Short)
                m_List.SetValue("VisitsIncluded", pValue)
            End Set
        End Property

        Public Property OverageAmountPerVisit() As Double Implements IServiceAgreementJob.OverageAmountPerVisit
            Get
                Return m_List("OverageAmountPerVisit").ToDouble
            End Get
            Set(ByVal pValue As Double)
                m_List.SetValue("OverageAmountPerVisit", pValue)
            End Set
        End Property

        Public Property QBLineItem() As String Implements IServiceAgreementJob.QBLineItem
            Get
                Return m_List("QBLineItem").ToString
            End Get
            Set(ByVal pValue As String)
                m_List.SetValue("QBLineItem", pValue)
            End Set
        End Property

        ''' <summary>
        ''' Declared Overloads, not Overrides, so it runs only when called through a
        ''' ServiceAgreementJob reference, as ServiceAgreement.Save does; a call through a DataClass
        ''' reference reaches the base Save. It writes only when the contract's Id is not Guid.Empty
        ''' and the row has changed, filling a null ContractId from the parent first.
        ''' </summary>
        Public Overloads Sub Save(ByVal pDataObject As MiroRia.Data.DataObject, ByVal pUserId As String)
            If m_Parent.Id <> Guid.Empty.ToString AndAlso m_List.Changed Then
                If m_List("ContractId").IsDBNull Then
                    m_List.SetValue("ContractId", m_Parent.Id)
                End If

                MyBase.Save(pDataObject, pUserId)
            End If
        End Sub

        Private Sub set_Field_Names()
            m_IdField = "Id"
            m_TableName = "tblContractJob"
            m_IdIsGuid = True
        End Sub

    End Class

    ''' <summary>
    ''' Same pattern as the job collection, for tblContractItemUsage: rows load by ContractId,
    ''' additions wait for the contract's Save, and removals delete at once.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("05EE4D32-CB01-4ad0-B90A-6F5E7E8E49F1")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.ProgId("ObraVan.ServiceAgreementItemUsageCollection")> _
Public Class ServiceAgreementItemUsageCollection
        Inherits MiroRia.Data.DataCollection
        Implements IServiceAgreementItemUsageCollection

        Private m_Parent As ServiceAgreement

        Public Sub New(ByVal pParent As ServiceAgreement)
            MyBase.New(My.DatabaseType, My.ConnectionString)
            m_Parent = pParent

            TableName = "tblContractItemUsage"
            LinkField = "ContractId"
            LinkValue = m_Parent.Id
            Load_Collection()

        End Sub

        Public Overrides Sub Add(ByVal pList As MiroRia.Data.DataList)
            List.Add(New ServiceAgreementItemUsage(m_Parent, pList))
        End Sub

        ''' <summary>
        ''' The argument becomes the new usage's JItemRef; its Id is a fresh Guid.
        ''' </summary>
        Public Overloads Function Add(ByVal pJItemRef As String) As ServiceAgreementItemUsage Implements IServiceAgreementItemUsageCollection.Add
            Dim lNew As ServiceAgreementItemUsage

            lNew = New ServiceAgreementItemUsage(m_Parent, pJItemRef)

            List.Add(lNew)

            Return lNew

        End Function

        Default Public Overloads ReadOnly Property Item(ByVal pIndex As Int32) As ServiceAgreementItemUsage Implements IServiceAgreementItemUsageCollection.Item
            Get
                Return DirectCast(List.Item(pIndex), ServiceAgreementItemUsage)
            End Get
        End Property

        Public Overloads ReadOnly Property Count() As Integer Implements IServiceAgreementItemUsageCollection.Count
            Get
                Return MyBase.Count
            End Get
        End Property

        ''' <summary>
        ''' Compares Id strings directly. Both come from Guid.ToString, so they share one format.
        ''' Only the first match is removed.
        ''' </summary>
        Public Overloads Sub Remove(ByVal pJob As ServiceAgreementItemUsage) Implements IServiceAgreementItemUsageCollection.Remove
            For lIndex As Int32 = 0 To list.Count - 1
                If Item(lIndex).Id = pJob.Id Then
                    RemoveAt(lIndex)
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Deletes the row immediately, then drops it from the list. An out-of-range index throws
        ''' with nothing deleted.
        ''' </summary>
        Public Overloads Sub RemoveAt(ByVal pIndex As Integer) Implements IServiceAgreementItemUsageCollection.RemoveAt
            Dim lJob As ServiceAgreementItemUsage

            If pIndex > -1 AndAlso pIndex < list.Count Then
                Using lDataObject As MiroRia.Data.DataObject = My.Get_DataObject
                    lJob = Item(pIndex)
                    lDataObject.Delete_Object(lJob)
                End Using

                MyBase.RemoveAt(pIndex)
            Else
                Throw New IndexOutOfRangeException()
            End If
        End Sub


    End Class

    <System.Runtime.InteropServices.Guid("742E1616-2F31-491f-8EAF-F6C215409F1B")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.ProgId("ObraVan.ServiceAgreementItemUsage")> _
Public Class ServiceAgreementItemUsage
        Inherits MiroRia.Data.DataClass
        Implements IServiceAgreementItemUsage

        Private m_Parent As ServiceAgreement

        ''' <summary>
        ''' New-usage constructor. It takes an empty layout, a new Id, the parent's Id as ContractId
        ''' and the item reference, and sets ForceAddNew so the first save writes a new row.
        ''' </summary>
        Public Sub New(ByVal pParent As ServiceAgreement, ByVal pJItemRef As String)
            m_Parent = pParent

            Me.set_Field_Names()

            Using lDataObject As MiroRia.Data.DataObject = My.Get_DataObject
                m_List = lDataObject.Get_Layout(m_TableName, m_IdField)
                m_List.SetValue(m_IdField, Guid.NewGuid)
                m_List.SetValue("ContractId", New Guid(m_Parent.Id))
                m_List.SetValue("JItemRef", pJItemRef)
                ForceAddNew = True
            End Using

        End Sub

        Public Sub New(ByVal pParent As ServiceAgreement, ByVal pList As MiroRia.Data.DataList)
            m_Parent = pParent

            m_List = pList
            set_Field_Names()
        End Sub

        Public ReadOnly Property Id() As String Implements IServiceAgreementItemUsage.Id
            Get
                Return m_List(m_IdField).ToGuid.ToString
            End Get
        End Property

        Public ReadOnly Property ContractId() As Guid
            Get
                Return m_List("ContractId").ToGuid
            End Get
        End Property

        Public ReadOnly Property JItemRef() As String Implements IServiceAgreementItemUsage.JItemRef
            Get
                Return m_List("JItemRef").ToString
            End Get
        End Property

        Public Property UnitsIncluded() As Double Implements IServiceAgreementItemUsage.UnitsIncluded
            Get
                Return m_List("UnitsIncluded").ToDouble
            End Get
            Set(ByVal pValue As Double)
                m_List.SetValue("UnitsIncluded", pValue)
            End Set
        End Property

        Public Property OveragePricePerUnit() As Double Implements IServiceAgreementItemUsage.OveragePricePerUnit
            Get
                Return m_List("OveragePricePerUnit").ToDouble
            End Get
            Set(ByVal pValue As Double)
                m_List.SetValue("OveragePricePerUnit", pValue)
            End Set
        End Property

        ''' <summary>
        ''' Follows the same rule as the job save. It is skipped for a contract whose Id is
        ''' Guid.Empty or for an unchanged row, and it is reached only through a
        ''' ServiceAgreementItemUsage reference, since it overloads rather than overrides the base
        ''' Save.
        ''' </summary>
        Public Overloads Sub Save(ByVal pDataObject As MiroRia.Data.DataObject, ByVal pUserId As String)
            If m_Parent.Id <> Guid.Empty.ToString AndAlso m_List.Changed Then
                If m_List("ContractId").IsDBNull Then
                    m_List.SetValue("ContractId", m_Parent.Id)
                End If
                MyBase.Save(pDataObject, pUserId)
            End If
        End Sub

        Private Sub set_Field_Names()
            m_IdField = "Id"
            m_TableName = "tblContractItemUsage"
            m_IdIsGuid = True
        End Sub


    End Class

End Namespace
