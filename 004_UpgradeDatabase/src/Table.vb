''' <summary>
''' Builds SQL Server scripts for three work-force tables and three scalar functions. Each class
''' passes its object name and the source and target Database to TableBase, and overrides
''' Create_Table_Sql, which calls Drop_Object and then returns the script text without running it.
''' The foreign key in raldaVia_WorkForceGPS references raldaVia_WorkForce, so the work-force table
''' has to exist before the GPS script runs. fnDateOnly builds its script only when pCheckVerision
''' is at least 1.0.134. The other classes build theirs for any version.
''' </summary>
Public Class raldaVia_WorkForceLocation
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("raldaVia_WorkForceLocation", pSource, pTarget)
        Me.IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        Call Drop_Object()
        Sql.AppendLine("SET ANSI_NULLS ON;")
        Sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        Sql.AppendLine("CREATE TABLE [dbo].[raldaVia_WorkForceLocation](")
        Sql.AppendLine("	[UserId] [int] NOT NULL,")
        Sql.AppendLine("	[ActivityID] [uniqueidentifier] NOT NULL,")
        ' The primary key is UserId alone, so the table holds at most one row per user, each with
        ' a single ActivityID.
        Sql.AppendLine(" CONSTRAINT [PK_raldaVia_WorkForceLocation] PRIMARY KEY CLUSTERED ")
        Sql.AppendLine("(")
        Sql.AppendLine("	[UserId] ASC")
        Sql.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
        Sql.AppendLine(") ON [PRIMARY]")
        Return Sql.ToString
    End Function
End Class
Public Class raldaVia_WorkForceGPS
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("raldaVia_WorkForceGPS", pSource, pTarget)
        Me.IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        Call Drop_Object()
        Sql.AppendLine("SET ANSI_NULLS ON;")
        Sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        Sql.AppendLine("CREATE TABLE [dbo].[raldaVia_WorkForceGPS](")
        ' No primary key is declared, so nothing stops the same WorkForceId and ActivityID pair
        ' from being stored more than once.
        Sql.AppendLine("	[WorkForceId] [uniqueidentifier] NOT NULL,")
        Sql.AppendLine("	[ActivityID] [uniqueidentifier] NOT NULL")
        Sql.AppendLine(") ON [PRIMARY]")
        Sql.AppendLine("")
        ' The foreign key points at [dbo].[raldaVia_WorkForce], so that table must be created
        ' before this script runs. ON DELETE CASCADE removes a work-force row's GPS rows along
        ' with it.
        Sql.AppendLine("ALTER TABLE [dbo].[raldaVia_WorkForceGPS]  WITH CHECK ADD  CONSTRAINT [FK_raldaVia_WorkForceGPS_raldaVia_WorkForce] FOREIGN KEY([WorkForceId])")
        Sql.AppendLine("REFERENCES [dbo].[raldaVia_WorkForce] ([Id])")
        Sql.AppendLine("ON DELETE CASCADE")
        Sql.AppendLine("")
        ' WITH CHECK on the ADD validates rows already in the table, and a table just created has
        ' none. This statement keeps the constraint enabled, so later inserts and updates are
        ' checked too.
        Sql.AppendLine("ALTER TABLE [dbo].[raldaVia_WorkForceGPS] CHECK CONSTRAINT [FK_raldaVia_WorkForceGPS_raldaVia_WorkForce]")

        Return Sql.ToString
    End Function
End Class

Public Class raldaVia_WorkForce
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("raldaVia_WorkForce", pSource, pTarget)
        Me.IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        Call Drop_Object()
        Sql.AppendLine("SET ANSI_NULLS ON;")
        Sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        Sql.AppendLine("CREATE TABLE [dbo].[raldaVia_WorkForce](")
        Sql.AppendLine("	[Id] [uniqueidentifier] NOT NULL,")
        Sql.AppendLine("	[UserID] [int] NOT NULL,")
        ' smalldatetime stores time only to the minute, so the seconds of an incoming timestamp
        ' are rounded away.
        Sql.AppendLine("	[ActivityTimestamp] [smalldatetime] NOT NULL,")
        Sql.AppendLine("	[ClockInStartDay] [varchar](8) NULL,")
        Sql.AppendLine("	[ClockOutEndDay] [varchar](8) NULL,")
        Sql.AppendLine("	[GPSCount] [int] NULL,")
        Sql.AppendLine("	[StartingMileage] [int] NULL,")
        Sql.AppendLine("	[EndingMileage] [int] NULL,")
        ' FuelPrice keeps four decimal places. FuelGallon keeps one decimal place and at most
        ' eight digits before the point.
        Sql.AppendLine("	[FuelPrice] [decimal](18, 4) NULL,")
        Sql.AppendLine("	[FuelGallon] [decimal](9, 1) NULL,")
        Sql.AppendLine(" CONSTRAINT [PK_raldaVia_WorkForce] PRIMARY KEY CLUSTERED ")
        Sql.AppendLine("(")
        Sql.AppendLine("	[Id] ASC")
        Sql.AppendLine(")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")
        Sql.AppendLine(") ON [PRIMARY]")
        Return Sql.ToString
    End Function
End Class
Public Class fnTimeOnly
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnTimeOnly", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        Call Drop_Object()
        ' The header is a T-SQL comment, so it can sit ahead of CREATE function without breaking
        ' the rule that CREATE FUNCTION starts its batch. Date.Now.ToString formats the stamp with
        ' the current culture.
        Sql.AppendLine("/****** Object:  Function " + TableName + "    Script Date: " + Date.Now.ToString + "   Version: " + pCheckVerision + " ******/")
        Sql.AppendLine("CREATE function [dbo].[fnTimeOnly](@Date DateTime) returns Varchar(25)")
        Sql.AppendLine("as")
        Sql.AppendLine("begin")
        Sql.AppendLine("    declare @ResultVar Varchar(25)")
        Sql.AppendLine("    declare @hourVar int")
        Sql.AppendLine("    select @hourVar = Convert(int,DatePart(hh,@Date))")
        Sql.AppendLine("    ")
        ' Hours become 1-12 with a leading zero by adding 100 and keeping the last two digits:
        ' 15 gives 103 and then "03", 9 gives "09", and 0 gives "12".
        Sql.AppendLine("    if @hourVar> 12")
        Sql.AppendLine("         Select @hourVar = @hourVar-12 + 100")
        Sql.AppendLine("    else")
        Sql.AppendLine("         Select @hourVar = case when @hourVar = 0 then 12 else @hourVar end + 100")
        ' Style 108 gives hh:mi:ss, so characters 3 to 5 are ':mi'. Style 100 ends in AM or PM,
        ' which Right(...,2) keeps. At 15:07 the result is '03:07 PM', and at 00:30 it is '12:30
        ' AM'.
        Sql.AppendLine("    Select @ResultVar = right(convert(varchar(25),@hourVar),2) + SubString(convert(varchar(25),@Date,108),3,3) + ' ' + Right(convert(varchar(25),@Date,100),2)")
        Sql.AppendLine("    return @ResultVar")
        Sql.AppendLine("end")
        Return Sql.ToString
    End Function
End Class
Public Class fnTimeMath
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnTimeMath", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        Call Drop_Object()
        Sql.AppendLine("/****** Object:  Function " + TableName + "    Script Date: " + Date.Now.ToString + "   Version: " + pCheckVerision + " ******/")
        Sql.AppendLine("CREATE function [dbo].[fnTimeMath](@Time int) returns Varchar(25)")
        Sql.AppendLine("as")
        Sql.AppendLine("begin")
        Sql.AppendLine("    declare @ResultVar Varchar(25)")
        Sql.AppendLine("    declare @hourVar int")
        Sql.AppendLine("    declare @MinVar int")
        ' Integer division gives whole hours, and the two steps after it leave the remainder as
        ' minutes. For 135 they give 2, then 120, then 15, returning '2h 15m'. T-SQL division
        ' truncates toward zero, so -75 returns '-1h -15m'.
        Sql.AppendLine("    set @hourVar = @Time/60")
        Sql.AppendLine("    set @MinVar = @hourVar*60")
        Sql.AppendLine("    set @MinVar = @Time-@MinVar ")
        Sql.AppendLine("    ")
        Sql.AppendLine("    Set @ResultVar = CONVERT(Varchar(25),@hourVar) + 'h ' + CONVERT(Varchar(25),@MinVar ) + 'm'")
        Sql.AppendLine("    return @ResultVar")
        Sql.AppendLine("end")
        Return Sql.ToString
    End Function
End Class

Public Class fnDateOnly
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnDateOnly", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim Sql As New Text.StringBuilder()
        ' System.Version compares each part as a number, so 1.0.90 counts as lower than 1.0.134
        ' even though it sorts higher as text. A string that is not a valid version makes the
        ' constructor throw.
        If New Version(pCheckVerision) >= New Version("1.0.134") Then
            Call Drop_Object()
            Sql.AppendLine("/****** Object:  Function " + TableName + "    Script Date: " + Date.Now.ToString + "   Version: " + pCheckVerision + " ******/")
            Sql.AppendLine("CREATE function [dbo].[fnDateOnly](@Date DateTime) returns DateTime")
            Sql.AppendLine("as")
            Sql.AppendLine("begin")
            Sql.AppendLine("    declare @ResultVar Varchar(25)")
            Sql.AppendLine("    declare @hourVar int")
            Sql.AppendLine("    select @hourVar = Convert(int,DatePart(hh,@Date))")
            ' Style 101 gives mm/dd/yyyy, so characters 7 to 10 are the year and characters 1 to 5
            ' are mm/dd. The string is rebuilt as yyyy/mm/dd, and style 111 converts it back to a
            ' DateTime at midnight, which drops the time.
            Sql.AppendLine("    Select @ResultVar = SubString(convert(varchar(25),@Date,101),7,4) +'/' + SubString(convert(varchar(25),@Date,101),1,5) ")
            Sql.AppendLine("    return Convert(Datetime,@ResultVar,111)")
            Sql.AppendLine("end")

        End If
        ' Below 1.0.134 nothing is appended and Drop_Object is not called, so the caller receives
        ' an empty string.
        Return Sql.ToString
    End Function
End Class
