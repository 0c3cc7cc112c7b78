' Builds the T-SQL for a scalar function that wraps a uniqueidentifier in braces and returns an
' empty nvarchar for NULL. The constructor registers the object name with the base class and flags
' it as a function. Create_Table_Sql then checks the version and the target schema. Only when both
' checks pass does it call Drop_Object and assemble the script.
Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnAccessGuidStr
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnAccessGuidStr", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        ' Version compares each component as a number, so 1.0.99 stays below 1.0.140, where a
        ' string comparison would not.
        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.140") Then
            Dim createFunc As Boolean
            If Not m_Target.Table_Exists("tblCustomer") AndAlso Not m_Target.Table_Exists("tblEquipment") Then
                createFunc = True
            Else
                createFunc = True
                ' If either link field is present, the flag is cleared, and the builder stays
                ' empty with no drop.
                If m_Target.Table_Exists("tblCustomer") AndAlso m_Target.Field_Exists("tblCustomer", "CustomerLink") Then
                    createFunc = False
                End If
                If m_Target.Table_Exists("tblEquipment") AndAlso m_Target.Field_Exists("tblEquipment", "EquipmentLink") Then
                    createFunc = False
                End If
            End If
            If createFunc Then
                Drop_Object()

                ssql.AppendLine("CREATE FUNCTION dbo.fnAccessGuidStr(@guid as uniqueidentifier) returns nvarchar(38) with schemabinding as")
                ssql.AppendLine("BEGIN")
                ssql.AppendLine("    return (select case when @guid is null then N'' else N'{' + cast(@guid as nvarchar(36)) + N'}' end)")
                ssql.AppendLine("END")
            End If
        End If

        Return ssql.ToString()
    End Function
End Class
