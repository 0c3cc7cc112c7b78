''' <summary>
''' Builds a view that repeats a fixed list of tblSetup columns alongside each row of
''' vwtmpPrintWorkOrder, so one row carries both the settings and the work-order keys. Because the
''' column list is explicit, a new tblSetup column is exposed only after it is added here and the
''' view is rebuilt.
''' </summary>
Public Class vwtmptblSetup
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmptblSetup", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        ' Drop_Object runs on every call with no version check, before the script text is built.
        Drop_Object()
        b.AppendLine("CREATE view [dbo].[vwtmptblSetup]")
        b.AppendLine("as")
        b.AppendLine("SELECT s.[SCounter]")
        b.AppendLine("      ,s.[SWorkstations]")
        b.AppendLine("      ,s.[SLicenseExpires]")
        b.AppendLine("      ,s.[SLicenseDemo]")
        b.AppendLine("      ,s.[SQBUSorCA]")
        b.AppendLine("      ,s.[SCompany]")
        b.AppendLine("      ,s.[SAddress1]")
        b.AppendLine("      ,s.[SAddress2]")
        b.AppendLine("      ,s.[SCity]")
        b.AppendLine("      ,s.[SState]")
        b.AppendLine("      ,s.[SZip]")
        b.AppendLine("      ,s.[SPhone1]")
        b.AppendLine("      ,s.[SPhone2]")
        b.AppendLine("      ,s.[SEMail]")
        b.AppendLine("      ,s.[SWebSite]")
        b.AppendLine("      ,s.[DCClass]")
        b.AppendLine("      ,s.[DCTypeRef]")
        b.AppendLine("      ,s.[DCTermsRef]")
        b.AppendLine("      ,s.[DCSalesRepRef]")
        b.AppendLine("      ,s.[DCSalesTaxCodeRef]")
        b.AppendLine("      ,s.[DCItemSalesTaxRef]")
        b.AppendLine("      ,s.[DCJobTypeRef]")
        b.AppendLine("      ,s.[DCJobStatus]")
        b.AppendLine("      ,s.[DSchedStart]")
        b.AppendLine("      ,s.[DSchedDuration]")
        b.AppendLine("      ,s.[DSchedView]")
        b.AppendLine("      ,s.[DSchedTimeUnits]")
        b.AppendLine("      ,s.[DSchedSmartPane]")
        b.AppendLine("      ,s.[WOHeader]")
        b.AppendLine("      ,s.[WONote1]")
        b.AppendLine("      ,s.[WONote2]")
        b.AppendLine("      ,s.[WOType]")
        b.AppendLine("      ,s.[WOEquipment]")
        b.AppendLine("      ,s.[WOAdds]")
        b.AppendLine("      ,s.[WOCover]")
        b.AppendLine("      ,s.[WOPrice]")
        b.AppendLine("      ,s.[WOBalance]")
        b.AppendLine("      ,s.[WOCUDF]")
        b.AppendLine("      ,s.[WOJUDF]")
        b.AppendLine("      ,s.[WOIPM]")
        b.AppendLine("      ,s.[WOGenInvoice]")
        b.AppendLine("      ,s.[WOSummaryNotes]")
        b.AppendLine("      ,s.[QBCheck]")
        b.AppendLine("      ,s.[JobNaming]")
        b.AppendLine("      ,s.[NextJobNum]")
        b.AppendLine("      ,s.[WOLineQtyAndPrice]")
        b.AppendLine("      ,s.[DCJobBillType]")
        b.AppendLine("      ,s.[ESTHeader]")
        b.AppendLine("      ,s.[ESTNote1]")
        b.AppendLine("      ,s.[ESTNote2]")
        b.AppendLine("      ,s.[ESTType]")
        b.AppendLine("      ,s.[ESTLineQtyAndPrice]")
        b.AppendLine("      ,s.[SQBOrganization]")
        b.AppendLine("      ,s.[SWebInterface]")
        b.AppendLine("      ,s.[WOInActivateOnPost]")
        b.AppendLine("      ,s.[ToBePrinted]")
        b.AppendLine("      ,s.[ToBePrintedBatch]")
        b.AppendLine("      ,s.[ImagesDir]")
        b.AppendLine("      ,s.[SLogo]")
        ' CustomerId and SchedDate come from vwtmpPrintWorkOrder. They are the only columns here
        ' that vary by work order, and callers can filter on them.
        b.AppendLine("      ,p.CustomerId")
        b.AppendLine("      ,p.SchedDate  ")
        ' The comma between the two sources is a cross join with no condition, so every tblSetup
        ' row is paired with every vwtmpPrintWorkOrder row. For example, 1 setup row and 3 print
        ' rows give 3 rows, 2 setup rows give 6, and an empty vwtmpPrintWorkOrder gives none.
        b.AppendLine("  FROM [dbo].[tblSetup] s,dbo.vwtmpPrintWorkOrder p")
        Return b.ToString()
    End Function
End Class
