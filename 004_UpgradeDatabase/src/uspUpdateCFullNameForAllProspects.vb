''' <summary>
''' Builds the script for a procedure that rewrites CFullName in dbo.tblCustomer. Rows with
''' RecordType 10 first get CFullName set to their own CName. Every descendant reached through
''' ParentId then gets its parent's full name plus ':' plus its own CName. Triggers on tblCustomer
''' are disabled during the run and re-enabled on both the success and error paths, and any error is
''' re-raised with its line number appended.
''' </summary>
Public Class uspUpdateCFullNameForAllProspects
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspUpdateCFullNameForAllProspects", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder()
        If New Version(pCheckVerision) >= New Version("1.0.199") Then
            Drop_Object()
            ' The header embeds the object name, the current local date and time, and the
            ' requested version, so the generated text differs on each call.
            sb.AppendLine("/****** Object:  StoredProcedure " + MyBase.TableName + "    Script Date: " + Date.Now.ToString + "   Version: " + pCheckVerision + " ******/")
            sb.AppendLine("Create procedure [dbo].[uspUpdateCFullNameForAllProspects]")
            sb.AppendLine("as")
            sb.AppendLine("Begin Try")
            sb.AppendLine("    ;disable trigger all on dbo.tblCustomer;")
            sb.AppendLine("")
            sb.AppendLine("    --Update all CFullName for prospect records")
            sb.AppendLine("    UPDATE tblCustomer")
            sb.AppendLine("    SET CFullName = CName")
            sb.AppendLine("    FROM tblCustomer ")
            ' COALESCE lets rows with a null CFullName be updated too, while rows whose CFullName
            ' already equals CName are skipped.
            sb.AppendLine("    WHERE RecordType = 10 AND COALESCE(CFullName, '') <> CName")
            sb.AppendLine("")
            sb.AppendLine("    --Update CFullName for all child records")
            sb.AppendLine("    ;WITH cte AS")
            sb.AppendLine("    (")
            sb.AppendLine("        SELECT c1.CustomerId, c1.ParentId, CFullName")
            sb.AppendLine("        FROM dbo.tblCustomer c1")
            sb.AppendLine("        WHERE c1.RecordType = 10")
            sb.AppendLine("        UNION ALL")
            ' Recursive step: a child named Site1 under a RecordType 10 row whose full name is
            ' Parent gets Parent:Site1, and its own child Room2 gets Parent:Site1:Room2. The
            ' anchor reads CFullName as left by the first update, so that update must run first.
            sb.AppendLine("        SELECT c2.CustomerId, c2.ParentId, cte.CFullName + ':' + c2.CName")
            sb.AppendLine("        FROM dbo.tblCustomer c2 INNER JOIN cte ON cte.CustomerId = c2.ParentId")
            sb.AppendLine("    )")
            sb.AppendLine("    UPDATE tblCustomer")
            sb.AppendLine("    SET CFullName = cte.CFullName")
            sb.AppendLine("    FROM cte INNER JOIN tblCustomer c ON c.CustomerId = cte.CustomerId")
            ' Anchor rows already match after the first update, so the inequality limits writes to
            ' descendants whose built path differs from what is stored.
            sb.AppendLine("    WHERE cte.CustomerId = c.CustomerId AND COALESCE(c.CFullName, '') <> cte.CFullName")
            sb.AppendLine("")
            sb.AppendLine("    ;enable trigger all on dbo.tblCustomer;")
            sb.AppendLine("")
            sb.AppendLine("End Try Begin Catch")
            ' Repeats the enable so an error raised after the disable does not leave tblCustomer's
            ' triggers switched off.
            sb.AppendLine("    ;enable trigger all on dbo.tblCustomer;")
            sb.AppendLine("    --Raise the original error.  Throw statement is not available in 2008 R2, added in 2012.")
            sb.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            ' Captures severity and state and passes them to raiserror, so the caller sees the
            ' original error with ' Line n' added to its message.
            sb.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            sb.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            sb.AppendLine("End Catch")
        End If
        Return sb.ToString
    End Function
End Class
