' Builds the CREATE TRIGGER text for a trigger on dbo.tblSetup2 that runs
' dbo.uspiFleetLogSetupChange with 8 when a row is added, or when an update changes one of a fixed
' list of pricing, class-tracking, invoice and estimate columns. Create_Table_Sql produces the
' text only when the supplied version is at least 1.0.193, and calls Drop_Object before building
' it. For older versions it returns an empty string and Drop_Object is not called. The constructor
' registers the name and marks the object as a trigger.
Imports SSSettings.Settings
Imports System.Version
Public Class trgSetup2
    Inherits TableBase

    ''' <summary>
    ''' System.Version compares each component as a number, so "1.0.200" passes the 1.0.193 check
    ''' and "1.0.99" does not. A malformed string makes the Version constructor throw before
    ''' anything is dropped.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.193") Then
            Drop_Object()
            sb.AppendLine("create trigger dbo.trgSetup2 on dbo.tblSetup2 for insert, update as")
            sb.AppendLine("set nocount on;")
            sb.AppendLine("")
            sb.AppendLine("--Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            sb.AppendLine("if not exists(select * from inserted) and not exists(select * from deleted) return;")
            sb.AppendLine("")
            ' An empty deleted set alongside rows in inserted means an insert. Exactly one log
            ' call is made, whatever number of rows the statement added.
            sb.AppendLine("if not exists(select * from deleted)")
            sb.AppendLine("    --record added")
            sb.AppendLine("    exec dbo.uspiFleetLogSetupChange 8")
            ' Old and new rows are paired on SCounter, and a single log call is made if any pair
            ' differs. An update of three rows where only one changes PriceBreak logs once. An
            ' update that rewrites identical values logs nothing.
            sb.AppendLine("else if exists(  select * from deleted d join inserted i on d.SCounter = i.SCounter")
            sb.AppendLine("    where d.PriceBreak <> i.PriceBreak or d.BillableHrsMin <> i.BillableHrsMin or d.BillableHrsRound <> i.BillableHrsRound")
            sb.AppendLine("         or d.AssignClassesTo <> i.AssignClassesTo or d.QboClassTrackingPerTxn <> i.QboClassTrackingPerTxn or d.QboClassTrackingPerTxnLine <> i.QboClassTrackingPerTxnLine")
            sb.AppendLine("         or d.INVEnableTemplate <> i.INVEnableTemplate or d.INVType <> i.INVType")
            sb.AppendLine("         or d.INVIncludeCompanyName <> i.INVIncludeCompanyName or d.INVIncludeJobInstructions <> i.INVIncludeJobInstructions or d.INVIncludeNote1 <> i.INVIncludeNote1")
            sb.AppendLine("         or d.INVIncludeNote2 <> i.INVIncludeNote2 or d.INVIncludeCustPO <> i.INVIncludeCustPO or d.INVIncludeTerms <> i.INVIncludeTerms")
            sb.AppendLine("         or d.INVIncludeJobName <> i.INVIncludeJobName or d.INVCustPricing <> i.INVCustPricing or d.INVCustQty <> i.INVCustQty")
            sb.AppendLine("         or d.INVIncludeServiceAddress <> i.INVIncludeServiceAddress or d.INVColor1 <> i.INVColor1 or d.INVColor2 <> i.INVColor2")
            ' IsNull makes NULL and N'' equal, so changing INVNote1 from NULL to N'' is not
            ' logged. The comparisons without IsNull are unknown when either side is NULL, so a
            ' change to or from NULL in those columns does not log.
            sb.AppendLine("         or IsNull(d.INVNote1, N'') <> IsNull(i.INVNote1, N'') or IsNull(d.INVNote2, N'') <> IsNull(i.INVNote2, N'') or IsNull(d.INVHeader, N'') <> IsNull(i.INVHeader, N'')")
            sb.AppendLine("         or d.INVHideInventoryItem <> i.INVHideInventoryItem")
            sb.AppendLine("         or d.NewEstEnableTemplate <> i.NewEstEnableTemplate or d.NewEstType <> i.NewEstType or d.NewEstIncludeCompanyName <> i.NewEstIncludeCompanyName")
            sb.AppendLine("         or d.NewEstIncludeServiceAddress <> i.NewEstIncludeServiceAddress or d.NewEstIncludeJobInstructions <> i.NewEstIncludeJobInstructions or d.NewEstIncludeNote1 <> i.NewEstIncludeNote1")
            sb.AppendLine("         or d.NewEstIncludeNote2 <> i.NewEstIncludeNote2 or d.NewEstIncludeCustPO <> i.NewEstIncludeCustPO or d.NewEstIncludeTerms <> i.NewEstIncludeTerms")
            sb.AppendLine("         or d.NewEstIncludeJobName <> i.NewEstIncludeJobName or d.NewEstCustPricing <> i.NewEstCustPricing or d.NewEstCustQty <> i.NewEstCustQty")
            sb.AppendLine("         or d.NewEstColor1 <> i.NewEstColor1 or d.NewEstColor2 <> i.NewEstColor2 or d.NewEstHideInventoryItem <> i.NewEstHideInventoryItem")
            sb.AppendLine("         or IsNull(d.NewEstHeader, N'') <> IsNull(i.NewEstHeader, N'') or IsNull(d.NewEstNote1, N'') <> IsNull(i.NewEstNote1, N'') or IsNull(d.NewEstNote2, N'') <> IsNull(i.NewEstNote2, N'')")
            sb.AppendLine("         or IsNull(d.DCARAccount, N'') <> IsNull(i.DCARAccount, N'')  )")
            sb.AppendLine("    --record updated with relevant value changes")
            sb.AppendLine("    exec dbo.uspiFleetLogSetupChange 8")
        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' The name given to the base constructor is the same identifier as in the generated CREATE
    ''' TRIGGER text. Keep the two in step when renaming.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgSetup2", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
End Class
