''' <summary>
''' Builds the CREATE VIEW script for vwCorrespondence, which lists correspondence rows with the
''' initials of their assigned user, and sets IsView on the inherited TableBase.
''' </summary>
Public Class vwCorrespondence
    Inherits TableBase

#Region "Constructor"

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwCorrespondence", pSource, pTarget)
        Me.IsView = True
    End Sub

#End Region

#Region "Create_Table_Sql"

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        ' Versions below 1.0.129, such as "1.0.128", skip Drop_Object and return an empty string.
        ' A non-numeric version string makes Version throw.
        If New Version(pCheckVerision) >= New Version("1.0.129") Then
            Drop_Object()
            sb.AppendLine("CREATE VIEW [dbo].[vwCorrespondence]  AS")
            sb.AppendLine("SELECT c.Id, c.CustomerId, c.XType, c.XDescription, c.XDueDate, c.XDueTime, c.XDueEnd, c.XComplete, c.XNotes, u.UInitial")
            ' LEFT JOIN keeps rows whose XAssignedTo matches no user, with UInitial NULL.
            sb.AppendLine("FROM tblCorrespondence c LEFT JOIN tblUser u ON c.XAssignedTo = u.UserId")
            sb.AppendLine("")
        End If
        Return sb.ToString
    End Function

#End Region
End Class
