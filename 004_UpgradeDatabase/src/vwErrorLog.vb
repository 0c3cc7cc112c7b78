''' <summary>
''' Builds vwErrorLog over the listed tblError columns, calling Drop_Object first for any version.
''' TOP (100) PERCENT is what allows the view body to carry an ORDER BY on time, parent and stack
''' sequence.
''' </summary>
Public Class vwErrorLog
   Inherits TableBase

   Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
      MyBase.New("vwErrorLog", pSource, pTarget)
      Me.IsView = True
   End Sub

   Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
      Dim sb As New Text.StringBuilder

      Drop_Object()
      sb.AppendLine("CREATE VIEW [dbo].[vwErrorLog] AS")
      sb.AppendLine("SELECT TOP (100) PERCENT ErrorTimestamp, ID, ParentID, StackSequence, Source, ErrNumber, ErrDescription, CallStack, WID, UInitial, ComputerName, LogonUser, SentTimestamp")
      sb.AppendLine("FROM dbo.tblError")
      sb.AppendLine("ORDER BY ErrorTimestamp, ParentID, StackSequence;")
      Return sb.ToString
   End Function

End Class
