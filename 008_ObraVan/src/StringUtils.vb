Imports System.Runtime.CompilerServices

''' <summary>
''' The delimiters of the part's record/field text format (as CYLEREXGoogle and UploadLogs use
''' them) and the StringBuilder helper that writes one record.
''' </summary>
Public Module StringUtils
    Public ReadOnly RecordDelimiter As Char() = {ChrW(&HFFFD)}
    Public ReadOnly FieldDelimiter As Char() = {ChrW(&HFFFE)}

    ''' <summary>
    ''' Appends the record and the record delimiter; with no record it appends the delimiter alone,
    ''' which ends the list.
    ''' </summary>
    <Extension()>
    Public Sub AppendRecord(sb As System.Text.StringBuilder, Optional pRecord As String = "")
        sb.Append(pRecord).Append(RecordDelimiter)
    End Sub
End Module
