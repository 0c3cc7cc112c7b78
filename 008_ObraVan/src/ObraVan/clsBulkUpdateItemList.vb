' Converts item-list XML with an XSL stylesheet, bulk-copies the result into the SQL staging table
' tblBulkUpdateItemList, and lets callers check, clear or process that table. Setting
' ConnectionString builds the database object the other methods use, so it has to come first;
' until then, calls that reach m_data fail into their Catch blocks. CopyXML picks a stylesheet and
' a column mapping by XMLType and fills blank numeric fields with "0" before copying. CheckTables
' reports whether the table is empty, PerProcessTables empties it, and ProcessTables runs the
' stored procedure and empties the table if that fails.
Namespace ObraVan
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> <System.Runtime.InteropServices.ProgId("ObraVan.SSCopyXML")> <System.Runtime.InteropServices.Guid("221E312A-855D-4bb0-8DEF-FD9EC83AC2D9")> Public Class clsCopyXML
        Implements ISSCopyXML

        ' Private variables
        Private _ConnectionString As String

        ''' <summary>
        ''' Replaced with a new database object each time ConnectionString is set.
        ''' </summary>
        Private m_data As MiroRia.Data.Database

        Public WriteOnly Property ConnectionString As String Implements ISSCopyXML.ConnectionString
            Set(ByVal Value As String)
                ' The value is stored in My.MyExtensions, and the database object below is built
                ' from that stored value.
                My.MyExtensions.ConnectionString = Value

                m_data = New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, My.MyExtensions.ConnectionString)
            End Set
        End Property

        Public Function CopyXML( _
                            ByRef XMLString As String, _
                            ByVal XMLType As String _
                            ) As Boolean Implements ISSCopyXML.CopyXML
            ' The result stays False unless the copy succeeds or the transform yields no table.
            CopyXML = False

            'Creates a memory strem and loads byte array from XMLString

            Dim dsTemp As New DataSet

            Try
                Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(XMLString)
                Dim stream As New IO.MemoryStream(bytes)

                'Transforms and loads byte array to dataset
                Dim transformStream As New IO.MemoryStream()

                ' An XMLType that GetXSL does not know gives an empty reader, so Load throws and
                ' the method returns False through the Catch.
                Dim fn = System.Xml.XmlReader.Create(GetXSL(XMLType))
                Dim myXslTrans = New System.Xml.Xsl.XslCompiledTransform()

                myXslTrans.Load(fn)

                myXslTrans.Transform(New System.Xml.XPath.XPathDocument(System.Xml.XmlReader.Create(stream)), Nothing, transformStream)

                ' The transform leaves the position at the end, so the stream is rewound before
                ' ReadXml, or nothing would be read.
                transformStream.Seek(0, IO.SeekOrigin.Begin)
                dsTemp.ReadXml(transformStream)

                ' If the transform produces no table, there is nothing to copy and the call counts
                ' as a success.
                If dsTemp.Tables.Count > 0 Then
                    ' Matches rows where any of the five numeric fields is an empty string. If one
                    ' of these columns is missing from the table, Select throws and the method
                    ' returns False.
                    Dim strFilter As String = "Price = '' OR DiscountPercent = '' OR GroupItemQty = '' OR OnHand = '' OR PurchaseCost = ''"

                    Dim drf() As DataRow = dsTemp.Tables(0).Select(strFilter)

                    For Each drD As DataRow In drf
                        drD.BeginEdit()

                        ' Only the empty fields of a matched row change. For example, Price "" and
                        ' OnHand "5" become Price "0" and OnHand "5".
                        If drD(dsTemp.Tables(0).Columns("Price").Ordinal) = "" Then
                            drD(dsTemp.Tables(0).Columns("Price").Ordinal) = "0"
                        End If

                        If drD(dsTemp.Tables(0).Columns("DiscountPercent").Ordinal) = "" Then
                            drD(dsTemp.Tables(0).Columns("DiscountPercent").Ordinal) = "0"
                        End If

                        If drD(dsTemp.Tables(0).Columns("GroupItemQty").Ordinal) = "" Then
                            drD(dsTemp.Tables(0).Columns("GroupItemQty").Ordinal) = "0"
                        End If

                        If drD(dsTemp.Tables(0).Columns("OnHand").Ordinal) = "" Then
                            drD(dsTemp.Tables(0).Columns("OnHand").Ordinal) = "0"
                        End If

                        If drD(dsTemp.Tables(0).Columns("PurchaseCost").Ordinal) = "" Then
                            drD(dsTemp.Tables(0).Columns("PurchaseCost").Ordinal) = "0"
                        End If

                        ' Commits the edit and marks the row unchanged before the table is copied.
                        drD.AcceptChanges()
                    Next

                    ' Only the first table is copied, and whatever Execute_Copy returns becomes
                    ' the result.
                    CopyXML = m_data.Execute_Copy(
                        "tblBulkUpdateItemList",
                        GetXMLDef(XMLType),
                        dsTemp.Tables(0),
                        120)
                Else
                    CopyXML = True
                End If
            Catch ex As Exception
                CopyXML = False
            End Try
        End Function

        Public Function CheckTables() As Boolean Implements ISSCopyXML.CheckTables
            Try
                ' True only when the table has no rows. A failed query also returns False, so
                ' callers cannot tell an error from a non-empty table.
                CheckTables = (m_data.Execute_Scalar_Integer("Select Count(*) from tblBulkUpdateItemList") = 0)
            Catch ex As Exception
                CheckTables = False
            End Try
        End Function

        Public Sub PerProcessTables() Implements ISSCopyXML.PerProcessTables
            Try
                ' Any error from the delete is swallowed.
                m_data.Execute_NonQuery("Delete from tblBulkUpdateItemList")
            Catch ex As Exception

            End Try
        End Sub

        Public Sub ProcessTables() Implements ISSCopyXML.ProcessTables
            Try
                m_data.Execute_NonQuery("Execute usptblBulkUpdateItemList")
            Catch ex As Exception
                ' If the procedure fails, the staging table is emptied so the next load starts
                ' clean.
                PerProcessTables()
            End Try
        End Sub

        Private Function GetXSL(ByVal XMLType As String) As IO.StringReader
            ' Unknown types keep this empty reader.
            Dim sr As New IO.StringReader("")

            Select Case XMLType
                Case "ServiceType"
                    sr = New IO.StringReader(XMLMap.ServiceMap)
                Case "NonInventory"
                    sr = New IO.StringReader(XMLMap.NonInventoryMap)
                Case "Inventory"
                    sr = New IO.StringReader(XMLMap.InventoryMap)
                Case "DiscountType"
                    sr = New IO.StringReader(XMLMap.DiscountMap)
                Case "OtherCharge"
                    sr = New IO.StringReader(XMLMap.OtherChargeMap)
                Case "GroupType"
                    sr = New IO.StringReader(XMLMap.GroupTypeMap)
                Case "PaymentType"
                    sr = New IO.StringReader(XMLMap.PaymentTypeMap)
                Case "InventoryAssembly"
                    sr = New IO.StringReader(XMLMap.InventoryAssemblyMap)
            End Select

            Return sr
        End Function

        ''' <summary>
        ''' Maps each column to the same name on both sides. PrintItemInGroup is added only for
        ''' GroupType, so other types leave that column out of the copy.
        ''' </summary>
        Private Function GetXMLDef(ByVal XMLType As String) As Dictionary(Of String, String)
            Dim xmlDict As New Dictionary(Of String, String)

            xmlDict.Add("FullName", "FullName")
            xmlDict.Add("Desc", "Desc")
            xmlDict.Add("Price", "Price")
            xmlDict.Add("SalesTaxCodeRef", "SalesTaxCodeRef")
            xmlDict.Add("ListType", "ListType")
            xmlDict.Add("DiscountPercent", "DiscountPercent")
            xmlDict.Add("Class", "Class")
            xmlDict.Add("GroupItem", "GroupItem")
            xmlDict.Add("GroupItemQty", "GroupItemQty")
            xmlDict.Add("GroupItemOrder", "GroupItemOrder")
            xmlDict.Add("OnHand", "OnHand")
            xmlDict.Add("PurchaseCost", "PurchaseCost")
            xmlDict.Add("PurchaseDesc", "PurchaseDesc")
            xmlDict.Add("ManufacturerPartNumber", "ManufacturerPartNumber")
            xmlDict.Add("PreferredVendor", "PreferredVendor")
            xmlDict.Add("IsActive", "IsActive")

            If XMLType = "GroupType" Then
                xmlDict.Add("PrintItemInGroup", "PrintItemInGroup")
            End If

            Return xmlDict
        End Function

    End Class
End Namespace
