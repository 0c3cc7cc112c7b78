''' <summary>
''' Holds eight XSLT 1.0 stylesheets as shared strings, each turning one kind of item query response
''' into a Root element of flat records. The records share sixteen fields, FullName through
''' IsActive, in the same order, and GroupTypeMap adds a seventeenth. Each record keeps the matched
''' source element's name through xsl:copy, and a constant ListType from 0 to 7 tells which
''' stylesheet produced it. Fields a kind lacks get fixed defaults such as 0, 0.0 or an empty value.
''' Apart from GroupTypeMap, each map applies templates from the document root, so XSLT's built-in
''' rules copy any text outside the matched elements into Root.
''' </summary>
Public Class XMLMap

#Region " XML Maps "

    ''' <summary>
    ''' DiscountRate goes into Price and DiscountRatePercent into DiscountPercent. Both use '&gt;0',
    ''' so a negative, zero or missing rate is written as 0: a DiscountRate of -5.00 gives Price 0.
    ''' </summary>
    Public Shared DiscountMap As String = "<?xml version=""1.0"" encoding=""utf-8""?>" + Environment.NewLine +
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""" + Environment.NewLine +
            "xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" exclude-result-prefixes=""msxsl"">" + Environment.NewLine +
            "<xsl:output method=""xml"" indent=""yes""/>" + Environment.NewLine +
            "<xsl:template match =""/"">" + Environment.NewLine +
            "<xsl:element name =""Root"">" + Environment.NewLine +
            "<xsl:apply-templates/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "<xsl:template match=""QBXML/QBXMLMsgsRs/ItemDiscountQueryRs/ItemDiscountRet"">" + Environment.NewLine +
            "<xsl:copy>" + Environment.NewLine +
            "<xsl:element name =""FullName"">" + Environment.NewLine +
            "<xsl:value-of select =""FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""Class"">" + Environment.NewLine +
            "<xsl:value-of select =""ClassRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Desc"">" + Environment.NewLine +
            "<xsl:value-of select=""ItemDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Price"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""DiscountRate>0"">" + Environment.NewLine +
            "<xsl:value-of select=""DiscountRate""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""SalesTaxCodeRef"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesTaxCodeRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""ListType"">3</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""DiscountPercent"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""DiscountRatePercent>0"">" + Environment.NewLine +
            "<xsl:value-of select=""DiscountRatePercent""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""GroupItem""></xsl:element>" + Environment.NewLine +
            "<xsl:element name =""GroupItemQty"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""GroupItemOrder"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""OnHand"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PurchaseCost"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PurchaseDesc""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name =""ManufacturerPartNumber""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PreferredVendor""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name =""IsActive"">" + Environment.NewLine +
            "<xsl:value-of select =""IsActive""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:copy>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "</xsl:stylesheet>"
    ''' <summary>
    ''' Desc writes SalesOrPurchase/Desc and then SalesAndPurchase/SalesDesc into one element with
    ''' no separator, so if both were present their texts would run together. Price takes
    ''' SalesOrPurchase/Price first and falls back to SalesAndPurchase/SalesPrice; a SalesOrPurchase
    ''' block that carries PricePercent instead of Price ends with Price 0, since the percentage is
    ''' not read here. Price uses '!=0', so a negative price passes through, while PurchaseCost uses
    ''' '&gt;0', so a cost of -4 becomes 0.
    ''' </summary>
    Public Shared ServiceMap As String = "<?xml version=""1.0"" encoding=""utf-8""?>" + Environment.NewLine +
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""" + Environment.NewLine +
            "xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" exclude-result-prefixes=""msxsl"">" + Environment.NewLine +
            "<xsl:output method=""xml"" indent=""yes""/>" + Environment.NewLine +
            "<xsl:template match =""/"">" + Environment.NewLine +
            "<xsl:element name =""Root"">" + Environment.NewLine +
            "<xsl:apply-templates/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "<xsl:template match=""QBXML/QBXMLMsgsRs/ItemServiceQueryRs/ItemServiceRet"">" + Environment.NewLine +
            "<xsl:copy>" + Environment.NewLine +
            "<xsl:element name=""FullName"">" + Environment.NewLine +
            "<xsl:value-of select=""FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""Class"">" + Environment.NewLine +
            "<xsl:value-of select =""ClassRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Desc"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesOrPurchase/Desc""/>" + Environment.NewLine +
            "<xsl:value-of select=""SalesAndPurchase/SalesDesc""/></xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Price"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""SalesOrPurchase/Price!=0"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesOrPurchase/Price""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:when test=""SalesAndPurchase/SalesPrice!=0"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesAndPurchase/SalesPrice""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""SalesTaxCodeRef"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesTaxCodeRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""ListType"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""DiscountPercent"">0.0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItem""></xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItemQty"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItemOrder"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""OnHand"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""PurchaseCost"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""SalesAndPurchase/PurchaseCost>0"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesAndPurchase/PurchaseCost""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""PurchaseDesc"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesAndPurchase/PurchaseDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""ManufacturerPartNumber""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PreferredVendor""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name=""IsActive"">" + Environment.NewLine +
            "<xsl:value-of select=""IsActive""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:copy>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "</xsl:stylesheet>"
    ''' <summary>
    ''' Price uses '!=0', so a negative SalesPrice is kept, but OnHand and PurchaseCost use '&gt;0',
    ''' so a QuantityOnHand of -3 is written as 0. PreferredVendor comes from PrefVendorRef/FullName
    ''' directly on the item.
    ''' </summary>
    Public Shared InventoryMap As String = "<?xml version=""1.0"" encoding=""utf-8""?>" + Environment.NewLine +
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""" + Environment.NewLine +
            "xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" exclude-result-prefixes=""msxsl"">" + Environment.NewLine +
            "<xsl:output method=""xml"" indent=""yes""/>" + Environment.NewLine +
            "<xsl:template match =""/"">" + Environment.NewLine +
            "<xsl:element name =""Root"">" + Environment.NewLine +
            "<xsl:apply-templates/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "<xsl:template match=""QBXML/QBXMLMsgsRs/ItemInventoryQueryRs/ItemInventoryRet"">" + Environment.NewLine +
            "<xsl:copy>" + Environment.NewLine +
            "<xsl:element name=""FullName"">" + Environment.NewLine +
            "<xsl:value-of select=""FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""Class"">" + Environment.NewLine +
            "<xsl:value-of select =""ClassRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Desc"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""Price"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""SalesPrice!=0"">" + Environment.NewLine +
            "<xsl:value-of select =""SalesPrice""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""SalesTaxCodeRef"">" + Environment.NewLine +
            "<xsl:value-of select =""SalesTaxCodeRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""ListType"">1</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""DiscountPercent"">0.0</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""GroupItem""></xsl:element>" + Environment.NewLine +
            "<xsl:element name =""GroupItemQty"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""GroupItemOrder"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""OnHand"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""QuantityOnHand>0"">" + Environment.NewLine +
            "<xsl:value-of select =""QuantityOnHand""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PurchaseCost"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""PurchaseCost>0"">" + Environment.NewLine +
            "<xsl:value-of select =""PurchaseCost""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PurchaseDesc"">" + Environment.NewLine +
            "<xsl:value-of select =""PurchaseDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""ManufacturerPartNumber"">" + Environment.NewLine +
            "<xsl:value-of select =""ManufacturerPartNumber""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PreferredVendor"">" + Environment.NewLine +
            "<xsl:value-of select =""PrefVendorRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""IsActive"">" + Environment.NewLine +
            "<xsl:value-of select=""IsActive""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:copy>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "</xsl:stylesheet>"
    ''' <summary>
    ''' Desc and Price use the same two-block fallback as ServiceMap. Here PurchaseCost uses '!=0',
    ''' so a negative cost is kept, where ServiceMap would write 0. PreferredVendor is read only
    ''' from SalesAndPurchase, so an item with a SalesOrPurchase block gets an empty vendor, while
    ''' ManufacturerPartNumber is read from the item itself.
    ''' </summary>
    Public Shared NonInventoryMap As String = "<?xml version=""1.0"" encoding=""utf-8""?>" + Environment.NewLine +
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""" + Environment.NewLine +
            "xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" exclude-result-prefixes=""msxsl"">" + Environment.NewLine +
            "<xsl:output method=""xml"" indent=""yes""/>" + Environment.NewLine +
            "<xsl:template match =""/"">" + Environment.NewLine +
            "<xsl:element name =""Root"">" + Environment.NewLine +
            "<xsl:apply-templates/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "<xsl:template match=""QBXML/QBXMLMsgsRs/ItemNonInventoryQueryRs/ItemNonInventoryRet"">" + Environment.NewLine +
            "<xsl:copy>" + Environment.NewLine +
            "<xsl:element name=""FullName"">" + Environment.NewLine +
            "<xsl:value-of select=""FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""Class"">" + Environment.NewLine +
            "<xsl:value-of select =""ClassRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Desc"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesOrPurchase/Desc""/>" + Environment.NewLine +
            "<xsl:value-of select=""SalesAndPurchase/SalesDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Price"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""SalesOrPurchase/Price!=0"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesOrPurchase/Price""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:when test=""SalesAndPurchase/SalesPrice!=0"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesAndPurchase/SalesPrice""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""SalesTaxCodeRef"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesTaxCodeRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""ListType"">2</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""DiscountPercent"">0.0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItem""></xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItemQty"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItemOrder"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""OnHand"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""PurchaseCost"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""SalesAndPurchase/PurchaseCost!=0"">" + Environment.NewLine +
            "<xsl:value-of select =""SalesAndPurchase/PurchaseCost""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""PurchaseDesc"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesAndPurchase/PurchaseDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""ManufacturerPartNumber"">" + Environment.NewLine +
            "<xsl:value-of select =""ManufacturerPartNumber""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PreferredVendor"">" + Environment.NewLine +
            "<xsl:value-of select =""SalesAndPurchase/PrefVendorRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""IsActive"">" + Environment.NewLine +
            "<xsl:value-of select=""IsActive""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:copy>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "</xsl:stylesheet>"
    ''' <summary>
    ''' Desc and Price use the same two-block fallback as ServiceMap. SalesOrPurchase/PricePercent
    ''' goes to DiscountPercent instead of Price, so a charge with only PricePercent 10.0 yields
    ''' Price 0 and DiscountPercent 10.0. Both tests use '!=0', so negative amounts and rates are
    ''' kept.
    ''' </summary>
    Public Shared OtherChargeMap As String = "<?xml version=""1.0"" encoding=""utf-8""?>" + Environment.NewLine +
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""" + Environment.NewLine +
            "xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" exclude-result-prefixes=""msxsl"">" + Environment.NewLine +
            "<xsl:output method=""xml"" indent=""yes""/>" + Environment.NewLine +
            "<xsl:template match =""/"">" + Environment.NewLine +
            "<xsl:element name =""Root"">" + Environment.NewLine +
            "<xsl:apply-templates/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "<xsl:template match=""QBXML/QBXMLMsgsRs/ItemOtherChargeQueryRs/ItemOtherChargeRet"">" + Environment.NewLine +
            "<xsl:copy>" + Environment.NewLine +
            "<xsl:element name =""FullName"">" + Environment.NewLine +
            "<xsl:value-of select =""FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""Class"">" + Environment.NewLine +
            "<xsl:value-of select =""ClassRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""Desc"">" + Environment.NewLine +
            "<xsl:value-of select =""SalesOrPurchase/Desc""/>" + Environment.NewLine +
            "<xsl:value-of select =""SalesAndPurchase/SalesDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""Price"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""SalesOrPurchase/Price!=0"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesOrPurchase/Price""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:when test=""SalesAndPurchase/SalesPrice!=0"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesAndPurchase/SalesPrice""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""SalesTaxCodeRef"">" + Environment.NewLine +
            "<xsl:value-of select =""SalesTaxCodeRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""ListType"">5</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""DiscountPercent"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""SalesOrPurchase/PricePercent!=0"">" + Environment.NewLine +
            "<xsl:value-of select =""SalesOrPurchase/PricePercent""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""GroupItem""></xsl:element>" + Environment.NewLine +
            "<xsl:element name =""GroupItemQty"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""GroupItemOrder"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""OnHand"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PurchaseCost"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""SalesAndPurchase/PurchaseCost!=0"">" + Environment.NewLine +
            "<xsl:value-of select =""SalesAndPurchase/PurchaseCost""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PurchaseDesc"">" + Environment.NewLine +
            "<xsl:value-of select =""SalesAndPurchase/PurchaseDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""ManufacturerPartNumber""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PreferredVendor""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name =""IsActive"">" + Environment.NewLine +
            "<xsl:value-of select =""IsActive""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:copy>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "</xsl:stylesheet>"
    ''' <summary>
    ''' Emits one ItemGroupLine record per component line rather than one per group, and reads the
    ''' group-level fields (Name, ItemDesc, IsActive, IsPrintItemsInGroup) from the parent
    ''' ItemGroupRet through '../'. A group with no lines therefore yields no record. GroupItemOrder
    ''' is position() within that group's selected ItemGroupLine set, so it is 1-based and restarts
    ''' for each group: two groups of three lines give 1, 2, 3, 1, 2, 3. A Quantity of 0, a negative
    ''' Quantity or a missing Quantity gives GroupItemQty 0. PrintItemInGroup is 0 only when
    ''' IsPrintItemsInGroup is exactly 'false', and -1 otherwise, including when that element is
    ''' absent.
    ''' </summary>
    Public Shared GroupTypeMap As String = "<?xml version=""1.0"" encoding=""utf-8""?>" + Environment.NewLine +
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""" + Environment.NewLine +
            "xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" exclude-result-prefixes=""msxsl"">" + Environment.NewLine +
            "<xsl:output method=""xml"" indent=""yes""/>" + Environment.NewLine +
            "<xsl:template match =""/"">" + Environment.NewLine +
            "<xsl:element name =""Root"">" + Environment.NewLine +
            "<xsl:apply-templates select=""QBXML/QBXMLMsgsRs/ItemGroupQueryRs/ItemGroupRet""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "<xsl:template match=""ItemGroupRet"">" + Environment.NewLine +
            "<xsl:apply-templates select=""ItemGroupLine""/>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "<xsl:template match=""ItemGroupLine"">" + Environment.NewLine +
            "<xsl:copy>" + Environment.NewLine +
            "<xsl:element name=""FullName"">" + Environment.NewLine +
            "<xsl:value-of select=""../Name""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Class""></xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Desc"">" + Environment.NewLine +
            "<xsl:value-of select=""../ItemDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Price"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""SalesTaxCodeRef""></xsl:element>" + Environment.NewLine +
            "<xsl:element name=""ListType"">4</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""DiscountPercent"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItem"">" + Environment.NewLine +
            "<xsl:value-of select=""ItemRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItemQty"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""Quantity>0"">" + Environment.NewLine +
            "<xsl:value-of select=""Quantity""/>" + Environment.NewLine +
            "</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>0</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItemOrder"">" + Environment.NewLine +
            "<xsl:value-of select=""position()""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""OnHand"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""PurchaseCost"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""PurchaseDesc""></xsl:element>" + Environment.NewLine +
            "<xsl:element name =""ManufacturerPartNumber""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PreferredVendor""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name=""IsActive"">" + Environment.NewLine +
            "<xsl:value-of select=""../IsActive""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""PrintItemInGroup"">" + Environment.NewLine +
            "<xsl:choose>" + Environment.NewLine +
            "<xsl:when test=""../IsPrintItemsInGroup='false'"">0</xsl:when>" + Environment.NewLine +
            "<xsl:otherwise>-1</xsl:otherwise>" + Environment.NewLine +
            "</xsl:choose>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:copy>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "</xsl:stylesheet>"
    ''' <summary>
    ''' FullName comes from Name, not FullName. Price is always 0, and SalesTaxCodeRef and
    ''' PurchaseDesc are empty because their bodies hold only a line break, which is stripped.
    ''' PurchaseCost differs: its text node is 0 followed by a line break, which is not
    ''' whitespace-only and so is kept, making the output value 0 plus a trailing line break rather
    ''' than a bare 0.
    ''' </summary>
    Public Shared PaymentTypeMap As String = "<?xml version=""1.0"" encoding=""utf-8""?>" + Environment.NewLine +
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""" + Environment.NewLine +
            "xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" exclude-result-prefixes=""msxsl"">" + Environment.NewLine +
            "<xsl:output method=""xml"" indent=""yes""/>" + Environment.NewLine +
            "<xsl:template match =""/"">" + Environment.NewLine +
            "<xsl:element name =""Root"">" + Environment.NewLine +
            "<xsl:apply-templates/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "<xsl:template match=""QBXML/QBXMLMsgsRs/ItemPaymentQueryRs/ItemPaymentRet"">" + Environment.NewLine +
            "<xsl:copy>" + Environment.NewLine +
            "<xsl:element name =""FullName"">" + Environment.NewLine +
            "<xsl:value-of select =""Name""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""Class"">" + Environment.NewLine +
            "<xsl:value-of select =""ClassRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Desc"">" + Environment.NewLine +
            "<xsl:value-of select=""ItemDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Price"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""SalesTaxCodeRef"">" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""ListType"">7</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""DiscountPercent"">0.0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItem""></xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItemQty"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItemOrder"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""OnHand"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""PurchaseCost"">0" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""PurchaseDesc"">" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""ManufacturerPartNumber""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PreferredVendor""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name=""IsActive"">" + Environment.NewLine +
            "<xsl:value-of select=""IsActive""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:copy>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "</xsl:stylesheet>"
    ''' <summary>
    ''' Unlike InventoryMap, Price, OnHand and PurchaseCost are copied without an xsl:choose, so a
    ''' missing element gives an empty value instead of 0 and a negative QuantityOnHand is kept: -2
    ''' stays -2 here but becomes 0 in InventoryMap. ManufacturerPartNumber and PreferredVendor are
    ''' always empty.
    ''' </summary>
    Public Shared InventoryAssemblyMap As String = "<?xml version=""1.0"" encoding=""utf-8""?>" + Environment.NewLine +
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""" + Environment.NewLine +
            "xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" exclude-result-prefixes=""msxsl"">" + Environment.NewLine +
            "<xsl:output method=""xml"" indent=""yes""/>" + Environment.NewLine +
            "<xsl:template match =""/"">" + Environment.NewLine +
            "<xsl:element name =""Root"">" + Environment.NewLine +
            "<xsl:apply-templates/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "<xsl:template match=""QBXML/QBXMLMsgsRs/ItemInventoryAssemblyQueryRs/ItemInventoryAssemblyRet"">" + Environment.NewLine +
            "<xsl:copy>" + Environment.NewLine +
            "<xsl:element name =""FullName"">" + Environment.NewLine +
            "<xsl:value-of select =""FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""Class"">" + Environment.NewLine +
            "<xsl:value-of select =""ClassRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Desc"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""Price"">" + Environment.NewLine +
            "<xsl:value-of select=""SalesPrice""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""SalesTaxCodeRef"">" + Environment.NewLine +
            "<xsl:value-of select =""SalesTaxCodeRef/FullName""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""ListType"">6</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""DiscountPercent"">0.0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItem""></xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItemQty"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""GroupItemOrder"">0</xsl:element>" + Environment.NewLine +
            "<xsl:element name=""OnHand"">" + Environment.NewLine +
            "<xsl:value-of select=""QuantityOnHand""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PurchaseCost"">" + Environment.NewLine +
            "<xsl:value-of select =""PurchaseCost""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PurchaseDesc"">" + Environment.NewLine +
            "<xsl:value-of select =""PurchaseDesc""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "<xsl:element name =""ManufacturerPartNumber""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name =""PreferredVendor""> </xsl:element>" + Environment.NewLine +
            "<xsl:element name=""IsActive"">" + Environment.NewLine +
            "<xsl:value-of select=""IsActive""/>" + Environment.NewLine +
            "</xsl:element>" + Environment.NewLine +
            "</xsl:copy>" + Environment.NewLine +
            "</xsl:template>" + Environment.NewLine +
            "</xsl:stylesheet>"

#End Region


End Class
