''' <summary>
''' Applies one raldaVia_Activity row to the user's latest location, the per-day workforce totals, and
''' mileage or fuel, then clears its ActivityData.
''' </summary>
Public Class uspUpdateWorkForce
    Inherits TableBase
#Region "Constructors"
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspUpdateWorkForce", pSource, pTarget)
        IsProc = True
    End Sub
#End Region

#Region "Functions"
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder


        ' Versions compare field by field, so '1.0.95' is below '1.0.180'. Below the threshold
        ' nothing is dropped and an empty string is returned. A malformed version string makes the
        ' Version constructor throw.
        If New Version(pCheckVerision) >= New Version("1.0.180") Then
            Drop_Object()

            sb.AppendLine("CREATE Procedure [dbo].[uspUpdateWorkForce](@Id uniqueidentifier) as")
            sb.AppendLine("begin try")
            sb.AppendLine("set nocount on;")
            sb.AppendLine("declare @ActivityData varchar(max), @FormName nvarchar(50), @UInitial nvarchar(50), @userId int, @ActivityDate dateTime, @time varchar(8), @WorkforceId uniqueidentifier, @HandsetNumber nvarchar(255), @lat int, @lon int, @emsg nvarchar(4000);")
            ' Reads the one activity into variables; if no row has that Id, they stay null.
            sb.AppendLine("select @time = dbo.fnTimeOnly(ActivityTimestamp),")
            sb.AppendLine("    @ActivityDate = dbo.fnDateOnly(ActivityTimestamp),")
            sb.AppendLine("    @FormName = FormName,")
            sb.AppendLine("    @ActivityData = convert(varchar(max), ActivityData),")
            sb.AppendLine("    @UInitial = UInitial,")
            sb.AppendLine("    @HandsetNumber = HandsetNumber,")
            sb.AppendLine("    @lat = Latitude,")
            sb.AppendLine("    @lon = Longitude")
            sb.AppendLine("from dbo.raldaVia_Activity where Id = @id")
            sb.AppendLine("")
            sb.AppendLine("select @userId = UserID from tblUser where UInitial = @UInitial")
            ' Keeps one location row per user pointing at the most recently applied activity:
            ' updated when present, inserted otherwise.
            sb.AppendLine("if exists(select * from dbo.raldaVia_WorkForceLocation where UserID = @userId)")
            sb.AppendLine("    update dbo.raldaVia_WorkForceLocation set ActivityID = @id where UserID = @userId")
            sb.AppendLine("else")
            sb.AppendLine("    insert dbo.raldaVia_WorkForceLocation(UserId, ActivityID) values(@userId, @Id)")
            sb.AppendLine("")
            ' Each user gets one raldaVia_WorkForce row per @ActivityDate value. It is created
            ' with all totals at zero, so the later additive updates start from 0 rather than
            ' null.
            sb.AppendLine("if not exists(select * from raldaVia_WorkForce where UserId = @userId and ActivityTimestamp = @ActivityDate)")
            sb.AppendLine("    insert raldaVia_WorkForce (id, UserId, ActivityTimestamp, StartingMileage, EndingMileage, FuelPrice, FuelGallon, GPSCount) values(newid(), @userId, @ActivityDate, 0, 0, 0, 0, 0)")
            sb.AppendLine("")
            sb.AppendLine("select @WorkforceId = Id from raldaVia_WorkForce where UserId = @userId and ActivityTimestamp = @ActivityDate")
            ' A fix counts only when both coordinates are nonzero; latitude 0 with any longitude
            ' is not counted.
            sb.AppendLine("if @lat <> 0 AND @lon <> 0")
            sb.AppendLine("    update raldaVia_WorkForce set GPSCount = GPSCount + 1 where Id = @WorkforceId")
            ' Clock markers must equal the whole ActivityData text, and a later marker on the same
            ' day overwrites the stored time.
            sb.AppendLine("if @ActivityData = 'ClockInStartDay'")
            sb.AppendLine("    update raldaVia_WorkForce set ClockInStartDay = @time where Id = @WorkforceId")
            sb.AppendLine("if @ActivityData = 'ClockOutEndDay'")
            sb.AppendLine("    update raldaVia_WorkForce set ClockOutEndDay = @time where Id = @WorkforceId")
            sb.AppendLine("")
            sb.AppendLine("if @FormName = 'Mileage'")
            sb.AppendLine("begin")
            sb.AppendLine("    declare @mt table (Position int, txt_value nvarchar(2000))")
            sb.AppendLine("    declare @start int, @end int, @pstart int, @pend int, @stxt nvarchar(2000), @etxt nvarchar(2000)")
            ' Splits the data on '?'. Each value is read from the token right after its label.
            sb.AppendLine("    insert @mt select * from dbo.fnParseText2Table(@ActivityData, '?')")
            sb.AppendLine("")
            sb.AppendLine("    --Newer device versions may send Mileage form that is hours only.  If start or end not supplied or equal zero, do nothing.")
            sb.AppendLine("    select @pstart = Position from @mt where txt_value = 'MStart'")
            sb.AppendLine("    select @pend = Position from @mt where txt_value = 'MEnd'")
            ' return exits the whole procedure, so these early exits also skip clearing
            ' ActivityData at the end.
            sb.AppendLine("    if IsNull(@pstart, 0) = 0 or IsNull(@pend, 0) = 0 return;")
            ' With labels at positions 3 and 5, values come from positions 4 and 6. A value of
            ' '12345.6' goes through float to int as 12345, truncated.
            sb.AppendLine("    select @pstart = @pstart + 1, @pend = @pend + 1;")
            sb.AppendLine("")
            sb.AppendLine("    select @stxt = rtrim(ltrim(txt_value)) from @mt where Position = @pstart")
            sb.AppendLine("    select @etxt = rtrim(ltrim(txt_value)) from @mt where Position = @pend")
            sb.AppendLine("    if len(IsNull(@stxt, '')) = 0 or len(IsNull(@etxt, '')) = 0 return;")
            sb.AppendLine("")
            sb.AppendLine("    select @start = convert(int, convert(float, @stxt)), @end = convert(int, convert(float, @etxt))")
            sb.AppendLine("    if @start = 0 or @end = 0 return;")
            sb.AppendLine("")
            ' Mileage overwrites instead of adding, so the day's last Mileage activity sets the
            ' stored start and end.
            sb.AppendLine("    update raldaVia_WorkForce set StartingMileage = @start, EndingMileage = @end where Id = @WorkforceId")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("if @FormName = 'Fuel'")
            sb.AppendLine("begin")
            sb.AppendLine("    declare @ft table (Position int, txt_value nvarchar(2000))")
            sb.AppendLine("    declare @amt decimal(18, 4), @gal decimal(9, 1)")
            sb.AppendLine("    insert @ft select * from dbo.fnParseText2Table(@ActivityData, '?')")
            ' Uses fixed positions. The amount is token 4 minus its first character, and the
            ' gallons are token 2 minus its last three characters. For example, '$42.10' gives
            ' 42.1000 and '12.5gal' gives 12.5.
            sb.AppendLine("    select @amt = convert(decimal(18, 4), convert(money, substring(txt_value, 2, len(txt_value)))) from @ft where Position = 4")
            sb.AppendLine("    select @gal = convert(decimal(9, 1), substring(txt_value, 1, len(txt_value)-3)) from @ft where Position = 2")
            ' Unlike mileage, fuel accumulates over every Fuel activity of the day.
            sb.AppendLine("    update raldaVia_WorkForce set FuelPrice = FuelPrice + @amt, FuelGallon = FuelGallon + @gal where Id = @WorkforceId")
            sb.AppendLine("end")
            sb.AppendLine("")
            ' This is the last step of the try block, so it runs only when every earlier statement
            ' succeeded and no early return happened.
            sb.AppendLine("update raldaVia_Activity set ActivityData = null where Id = @id")
            sb.AppendLine("end try")
            sb.AppendLine("begin catch")
            ' Any failure is re-raised at severity 16 with the handset number prefixed, or 'N/A'
            ' when it is unknown.
            sb.AppendLine("    set @emsg = 'Handset number: ' + coalesce(@HandsetNumber, 'N/A') + ' ' + error_message() + ' in uspUpdateWorkForce'")
            sb.AppendLine("    raiserror(@emsg, 16, 22)")
            sb.AppendLine("end catch")

        End If

        Return sb.ToString
    End Function
#End Region

End Class
