''' <summary>
''' Produces, from version 1.0.165 on, a procedure that inserts a customer row from the given list
''' id, names and login, filling its defaults from the setup tables; earlier versions get an empty
''' script and no drop.
''' </summary>
Public Class uspCustomerAdd
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspCustomerAdd", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.165") Then
            Drop_Object()
            sb.AppendLine("CREATE PROCEDURE [dbo].[uspCustomerAdd] (@clistid nvarchar(50), @cname nvarchar(4000), @cfullname nvarchar(4000), @login nvarchar(255))")
            sb.AppendLine("AS")
            sb.AppendLine("BEGIN")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("    INSERT INTO tblCustomer ( CListID, CName, CIsActive, CMktgAllow, CFullName, CClass, CARAccount, CTypeRef, CTermsRef, ")
            sb.AppendLine("        CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, RecordType, CCreateUser, GlobalTaxCalc )")
            ' TOP 1 over the cross join of tblSetup and tblSetup2 takes a single pairing, so if
            ' either table is empty nothing is inserted; the new row is active (-1), allows
            ' marketing (-1) and has RecordType 0.
            sb.AppendLine("    SELECT TOP 1 @clistid, @cname, -1, -1, @cfullname, s1.DCClass, s2.DCARAccount, s1.DCTypeRef, s1.DCTermsRef, s1.DCSalesRepRef, ")
            sb.AppendLine("        s1.DCSalesTaxCodeRef, s1.DCItemSalesTaxRef, 0, @login, s1.GlobalTaxCalc")
            sb.AppendLine("    FROM tblSetup AS s1, tblSetup2 AS s2;")
            sb.AppendLine("END;")
        End If
        Return sb.ToString
    End Function
End Class
