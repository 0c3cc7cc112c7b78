' Helpers for the My namespace: choosing an unused file name in a folder, reading the sync server
' URL from app settings, and checking whether a table has a given column by reading its schema.
Imports MiroRia.Data
Imports System.Configuration

Namespace My
<HideModuleName()>
Module MyExtensions
    Public Function Get_Temp_FileName(pTempFolder As String, pFileName As String, pExtension As String) As String
        Dim ctr As Integer
        
        ' An empty extension is left as is, and "txt" becomes ".txt".
        If pExtension.Length > 0 AndAlso Not pExtension.StartsWith(".") Then pExtension = "." &  pExtension

        ctr = 0
        If IO.File.Exists(IO.Path.Combine(pTempFolder, pFileName & pExtension)) Then
            ctr += 1
            ' Numbering starts only when the plain name is taken: if report.pdf exists,
            ' report1.pdf is tried, then report2.pdf.
            While IO.File.Exists(IO.Path.Combine(pTempFolder, pFileName & ctr.ToString & pExtension))
                ctr += 1
            End While
        End If

        If ctr = 0 Then
            Return IO.Path.Combine(pTempFolder, pFileName & pExtension)
        Else
            Return IO.Path.Combine(pTempFolder, pFileName & ctr.ToString & pExtension)
        End If

    End Function

    Public Function SyncServerUrl() As String
        Return ConfigurationManager.AppSettings("SyncServerUrl")
    End Function

    Public Function Field_Exists(pDb As Database, pTableName As String, pFieldName As String) As Boolean
        Dim sql As String

        ' The always-false where clause returns columns but no rows, and doubling "]" keeps the
        ' table name inside its brackets.
        sql = "select top 1 * from [" & Replace(pTableName, "]", "]]") & "] where 1 = 2"

        Using dt As DataTable = pDb.Execute_DataTable(sql)
            For Each col As DataColumn In dt.Columns
                ' Column names are compared without regard to case.
                If col.ColumnName.ToLower = pFieldName.ToLower Then Return True
            Next
        End Using

        Return False
    End Function
End Module
End Namespace
