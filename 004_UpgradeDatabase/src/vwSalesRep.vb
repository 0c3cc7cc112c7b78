''' <summary>
''' Generates a CREATE VIEW from version 1.0.110 onward that reads tblQBLists rows with ListType 6
''' and splits each QBName at its first semicolon into Initials and FullName.
''' </summary>
Public Class vwSalesRep
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwSalesRep", pSource, pTarget)
        IsView = True

    End Sub

    Public Overloads Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sSql As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.110") Then
            Drop_Object()
            sSql.AppendLine("CREATE VIEW [dbo].[vwSalesRep] AS")
            ' For a QBName of 'XY;Some Text', CHARINDEX returns 3, so Initials is 'XY' and
            ' FullName is the text from position 4, capped at 999 characters.
            sSql.AppendLine("SELECT Id, LEFT(QBName, CHARINDEX(';', QBName)-1) AS Initials, SUBSTRING(QBName, CHARINDEX(';', QBName)+1, 999) AS FullName")
            sSql.AppendLine("FROM tblQBLists WHERE ListType = 6")
        End If

        Return sSql.ToString

    End Function

End Class
