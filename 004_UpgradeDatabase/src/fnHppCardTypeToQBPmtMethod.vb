''' <summary>
''' Builds the script for a SQL function that picks a payment-method column from tblSetup according
''' to a payment type and a card brand. Create_Table_Sql returns an empty string before version
''' 1.0.153. Otherwise it calls Drop_Object and returns the function text.
''' </summary>
Public Class fnHppCardTypeToQBPmtMethod
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnHppCardTypeToQBPmtMethod", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.153") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()

        sb.AppendLine("create function dbo.fnHppCardTypeToQBPmtMethod(@pmtType nvarchar(50), @cardType nvarchar(50)) returns nvarchar(50) as")
        sb.AppendLine("begin")
        sb.AppendLine("/*")
        sb.AppendLine("@pmtType is CC or ACH.  @cardType is null if paymentType = ACH.")
        sb.AppendLine("Predicted @cardType values per 8/19/2019 were derived from: https://developer.cardconnect.com/cardconnect-api#card-brand-responses")
        sb.AppendLine("*/")
        sb.AppendLine("declare @ret nvarchar(50);")
        ' Both inputs are trimmed and upper-cased first, so ' visa ' matches 'VISA' whatever the
        ' collation.
        sb.AppendLine("set @pmtType = upper(rtrim(ltrim(@pmtType)));")
        sb.AppendLine("set @cardType = upper(rtrim(ltrim(@cardType)));")
        sb.AppendLine("")
        ' ACH is checked before the card type, so any card type passed with ACH is ignored. Each
        ' branch reads one column from whichever row tblSetup returns first, since there is no
        ' ORDER BY.
        sb.AppendLine("if @pmtType = 'ACH' select top 1 @ret = PmtMethodECheck from dbo.tblSetup")
        sb.AppendLine("else if @cardType = 'VISA' select top 1 @ret = PmtMethodVisa from dbo.tblSetup")
        sb.AppendLine("else if @cardType in ('DISCOVER', 'DSCV') select top 1 @ret = PmtMethodDiscover from dbo.tblSetup")
        sb.AppendLine("else if @cardType in ('MASTERCARD', 'MC') select top 1 @ret = PmtMethodMC from dbo.tblSetup")
        sb.AppendLine("else if @cardType in ('AMERICAN EXPRESS', 'AMERICANEXPRESS', 'AMEX') select top 1 @ret = PmtMethodAmex from dbo.tblSetup")
        sb.AppendLine("else if @cardType in ('DINERS', 'DNR') select top 1 @ret = PmtMethodDiners from dbo.tblSetup")
        sb.AppendLine("else if @cardType in ('JAPAN CREDIT BUREAU', 'JAPANCREDITBUREAU', 'JCB') select top 1 @ret = PmtMethodJCB from dbo.tblSetup")
        sb.AppendLine("")
        ' An unrecognised card type, or a NULL one when the type is not ACH, matches no branch and
        ' leaves @ret NULL. An empty tblSetup also leaves it NULL.
        sb.AppendLine("return @ret")
        sb.AppendLine("end")

        Return sb.ToString()
    End Function

End Class
