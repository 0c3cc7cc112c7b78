''' <summary>
''' Emits the script for a stored procedure that returns one user's activity rows with nonzero
''' latitude and longitude inside a time window, with the timestamp repeated as ActivityDate. The
''' script is built only for target versions 1.0.106 and later.
''' </summary>
Public Class uspGetWorkForceGPSTrack
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetWorkForceGPSTrack", pSource, pTarget)
        Me.IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim ret As New System.Text.StringBuilder
        ' Version compares each component as a number, so "1.0.110" passes and "1.0.99" gives an
        ' empty script; a malformed version string throws.
        If New Version(pCheckVerision) >= New Version("1.0.106") Then
            Drop_Object()
            ret.AppendLine("/****** Object:  StoredProcedure " & Me.TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            ret.AppendLine("CREATE Procedure [dbo].[uspGetWorkForceGPSTrack](@UInitial nvarchar(max) = null,@StartDate DateTime = null,@EndDate DateTime = null)")
            ret.AppendLine("As")
            ret.AppendLine("Select HandsetNumber,Latitude,Longitude,ActionCode,FormName,ActivityData,ActivityTimestamp,UInitial,ActivityTimestamp As ActivityDate ")
            ret.AppendLine("From raldaVia_Activity ")
            ret.AppendLine("Where UInitial = @UInitial And (ActivityTimestamp Between @StartDate And @EndDate) And (Latitude <> 0 and Longitude <> 0)")
        End If

        Return ret.ToString
    End Function
End Class
