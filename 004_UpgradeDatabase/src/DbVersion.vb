''' <summary>
''' Version numbers in dotted text form; at most three parts are read.
''' </summary>
Public Class DbVersion
  Implements IComparable(Of DbVersion)

  Public Major As Integer = 0
  Public Minor As Integer = 0
  Public Revision As Decimal = 0
  Private m_VersionStr As String

  Sub New(ByVal pDbVersionStr As String)
    m_VersionStr = pDbVersionStr
    Dim parts As String() = pDbVersionStr.Split(New Char() {"."c}, 3)
    If parts.GetUpperBound(0) >= 0 Then Major = Integer.Parse(parts(0))
    If parts.GetUpperBound(0) > 0 Then Minor = Integer.Parse(parts(1))
    If parts.GetUpperBound(0) > 1 Then Revision = Decimal.Parse(parts(2))
  End Sub

  ''' <summary>
  ''' Only the sign counts. A major gap is scaled by 100, a minor gap by 10.
  ''' </summary>
  Public Function CompareTo(other As DbVersion) As Integer Implements IComparable(Of DbVersion).CompareTo
    If Me.Major <> other.Major Then
      Return (Me.Major - other.Major) * 100
    End If

    If Me.Minor <> other.Minor Then
      Return (Me.Minor - other.Minor) * 10
    End If

    If Me.Revision > other.Revision Then
      Return 1
    ElseIf Me.Revision < other.Revision Then
      Return -1
    End If

    Return 0
  End Function

  Public Overrides Function ToString() As String
    Return m_VersionStr
  End Function

End Class
