' Stand-in for Microsoft.InteropFormTools (Interop Forms Toolkit 2.x), which no package serves.
' 003 only keeps one shared toolbox in My.InteropToolbox and calls none of its members.

''' <summary>The toolbox that a part shares with its COM host.</summary>
Public Class InteropToolbox
End Class
