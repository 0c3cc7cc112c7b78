''' <summary>
''' Pairs a source field name with a target field name; Clone returns a new instance holding the
''' same two names.
''' </summary>
Public Class TxField
  Public SourceFieldName As String
  Public TargetFieldName As String
  Public Sub New(pSourceField As String, pTargetField As String)
    SourceFieldName = pSourceField
    TargetFieldName = pTargetField
  End Sub
  Public Function Clone() As TxField
    Return New TxField(SourceFieldName, TargetFieldName)
  End Function
End Class
