''' <summary>
''' Returns the script that recreates tblSmsPayment. The table records a payment's date and amount,
''' a rate per text segment, usage amount and date, and a consumed flag. Create_Table_Sql calls
''' Drop_Object and then builds the CREATE statement inside a With block.
''' </summary>
Public Class tblSmsPayment
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")

        With sbSql
            .AppendLine("CREATE TABLE dbo.tblSmsPayment(")
            ' newsequentialid() produces increasing GUIDs, so inserts land mostly at the end of
            ' the clustered Id key; SQL Server allows it only as a column default.
            .AppendLine("Id uniqueidentifier not null constraint DF_tblSmsPayment_Id default (newsequentialid()),")
            .AppendLine("PmtDate datetime not null,")
            .AppendLine("PmtAmount money not null,")
            .AppendLine("RatePerTextSegment smallmoney not null,")
            .AppendLine("UsageAmt money null,")
            .AppendLine("UsageDate datetime null,")
            ' IsConsumed, PmtDate, PmtAmount and RatePerTextSegment are NOT NULL with no default,
            ' so every insert must supply them.
            .AppendLine("IsConsumed smallint not null,")
            .AppendLine("CONSTRAINT PK_tblSmsPayment PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")
        End With

        Return sbSql.ToString()
    End Function

End Class
