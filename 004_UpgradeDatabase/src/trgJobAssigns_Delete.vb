''' <summary>
''' Generates the delete trigger on tblJobAssigns only when the version argument is at least
''' 1.0.158. For an older version such as 1.0.157, nothing is dropped and an empty string is
''' returned. A malformed version string makes the System.Version constructor throw.
''' </summary>
Public Class trgJobAssigns_Delete
       Inherits TableBase

       Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
           MyBase.New("trgJobAssigns_Delete", pSource, pTarget)
           Me.IsTrigger = True
       End Sub

       Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
           Dim sb As New System.Text.StringBuilder

           If New Version(pCheckVerision) >= New Version("1.0.158") Then
               Me.Drop_Object()

               sb.AppendLine("Create TRIGGER [dbo].[trgJobAssigns_Delete]")
               sb.AppendLine("    ON  [dbo].[tblJobAssigns]")
               sb.AppendLine("    For Delete")
               sb.AppendLine("AS ")
               sb.AppendLine("BEGIN")
               sb.AppendLine("    set nocount on")
               ' Both updates work on whole sets drawn from deleted, so a multi-row delete is
               ' handled in one pass. The ToBeRemoved = 0 and EventDeleted = 0 filters leave rows
               ' that are already flagged untouched.
               sb.AppendLine("    update raldaVia_jobs set ToBeRemoved = 1 where CustomerId in (select CustomerId from deleted) and ToBeRemoved = 0")
               sb.AppendLine("")
               sb.AppendLine("    --Do not delete completed events.  The EventModified flag is irrelevant.  SSEventType = 2 or 4 are the cases where tblJobAssigns.Id is used in tblGCalEvents.SSRefId.")
               sb.AppendLine("    update tblGCalEvents set EventDeleted = 1 where EventDeleted = 0 and EventCompleted = 0 and SSRefId in (select Id from deleted)")
               sb.AppendLine("END")
           End If

           Return sb.ToString

       End Function

   End Class
