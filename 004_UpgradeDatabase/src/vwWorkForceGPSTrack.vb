''' <summary>
''' Defines, with no version check, a view listing each raldaVia_Activity linked through
''' raldaVia_WorkForceGPS to a vwiFleetWorforce day, with that day's ActivityDate. It reads
''' vwiFleetWorforce, so that view has to exist first.
''' </summary>
Public Class vwWorkForceGPSTrack
    Inherits TableBase
#Region "Constructors"
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwWorkForceGPSTrack", pSource, pTarget)
        IsView = True
    End Sub
#End Region

#Region "Functions"
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("create view [dbo].[vwWorkForceGPSTrack]")
        sb.AppendLine("as")
        sb.AppendLine("Select a.HandsetNumber,a.Latitude,a.Longitude,a.ActionCode,a.FormName,a.ActivityData,a.ActivityTimestamp,a.UInitial,w.ActivityDate   ")
        sb.AppendLine("	from vwiFleetWorforce w join dbo.raldaVia_WorkForceGPS g on g.WorkForceId = w.id join dbo.raldaVia_Activity a on g.ActivityID = a.Id ")

        Return sb.ToString
    End Function
#End Region

End Class
