' Returns the script for a trigger on tblQBTerms that calls uspiFleetLogSetupChange with 6 when
' rows are inserted or deleted, or when an update changes one of four terms columns. Below version
' 1.0.180 nothing is dropped and an empty string is returned.
Imports SSSQL.Database

Public Class trgQBTerms
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgQBTerms", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        If New System.Version(pCheckVerision) >= New System.Version("1.0.180") Then
            Drop_Object()
            sb.AppendLine("create trigger dbo.trgQBTerms on dbo.tblQBTerms after insert, update, delete as")
            sb.AppendLine("set nocount on;")
            sb.AppendLine("")
            sb.AppendLine("--Insert/delete/update statements that don't insert/delete/update any records because of criteria still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            sb.AppendLine("if not exists(select * from inserted) and not exists(select * from deleted) return;")
            sb.AppendLine("")
            ' An insert or a delete leaves rows in only one of the two pseudo-tables, so this
            ' branch covers both. An update fills both and falls through to the column comparison.
            sb.AppendLine("if not exists(select * from deleted) or not exists(select * from inserted)")
            sb.AppendLine("    --records inserted or deleted")
            sb.AppendLine("    exec dbo.uspiFleetLogSetupChange 6; --6 because NT sends these records with tblQBLists records.")
            ' Rows are paired by TermsName. For example, changing DueDays from 30 to 45 logs the
            ' change, while an update that writes back the same values calls nothing.
            sb.AppendLine("else if exists( select * from deleted d join inserted i on d.TermsName = i.TermsName")
            sb.AppendLine("    where d.TermsType <> i.TermsType or d.DueDays <> i.DueDays or d.DayOfMonthDue <> i.DayOfMonthDue or d.DueNextMonthDays <> i.DueNextMonthDays )")
            sb.AppendLine("    --records with relevant values changed")
            sb.AppendLine("    exec dbo.uspiFleetLogSetupChange 6;")
        End If
        Return sb.ToString
    End Function

End Class
