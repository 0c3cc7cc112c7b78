''' <summary>
''' Generates a SQL Server scalar function that returns the great-circle distance in miles between
''' two latitude/longitude pairs given in degrees, rounded to four decimal places. It converts each
''' coordinate to radians and applies the haversine formula to get the central angle. It then scales
''' that angle by the earth radius converted to miles. A null coordinate yields -1 instead.
''' </summary>
Public Class fnGpsDistanceBetweenPoints
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnGpsDistanceBetweenPoints", pSource, pTarget)
        IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim result As New Text.StringBuilder
        Drop_Object()
        result.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        result.AppendLine("CREATE FUNCTION [dbo].[fnGpsDistanceBetweenPoints] ")
        result.AppendLine("(")
        ' decimal(15,12) keeps 12 decimal places, so values from the 15-place Latitude and
        ' Longitude columns of raldaVia_Activity are rounded on the way in.
        result.AppendLine("    @lat1Degrees decimal(15,12),")
        result.AppendLine("    @lon1Degrees decimal(15,12),")
        result.AppendLine("    @lat2Degrees decimal(15,12),")
        result.AppendLine("    @lon2Degrees decimal(15,12)")
        result.AppendLine(")")
        result.AppendLine("RETURNS decimal(9,4)")
        result.AppendLine("AS")
        result.AppendLine("BEGIN")
        result.AppendLine("")
        result.AppendLine("    declare @returnval decimal(9,4)")
        result.AppendLine("")
        ' A single null among the four inputs skips the calculation and falls to the else branch.
        result.AppendLine("    if ((@lat1Degrees is not null) and (@lon1Degrees is not null) and (@lat2Degrees is not null) and (@lon2Degrees is not null)) begin")
        result.AppendLine("")
        result.AppendLine("        DECLARE @earthSphereRadiusKilometers as decimal(10,6)")
        result.AppendLine("        DECLARE @kilometerConversionToMilesFactor as decimal(7,6)")
        ' Multiplied together below, these give a radius of about 3956.09 miles, so the result is
        ' in miles, not kilometers.
        result.AppendLine("        SELECT @earthSphereRadiusKilometers = 6366.707019")
        result.AppendLine("        SELECT @kilometerConversionToMilesFactor = .621371")
        result.AppendLine("")
        result.AppendLine("        -- convert degrees to radians")
        result.AppendLine("        DECLARE @lat1Radians decimal(15,12)")
        result.AppendLine("        DECLARE @lon1Radians decimal(15,12)")
        result.AppendLine("        DECLARE @lat2Radians decimal(15,12)")
        result.AppendLine("        DECLARE @lon2Radians decimal(15,12)")
        ' 180 degrees becomes 3.141592653590 once PI() is rounded to the 12 places of
        ' decimal(15,12).
        result.AppendLine("        SELECT @lat1Radians = (@lat1Degrees / 180) * PI()")
        result.AppendLine("        SELECT @lon1Radians = (@lon1Degrees / 180) * PI()")
        result.AppendLine("        SELECT @lat2Radians = (@lat2Degrees / 180) * PI()")
        result.AppendLine("        SELECT @lon2Radians = (@lon2Degrees / 180) * PI()")
        result.AppendLine("")
        result.AppendLine("        -- formula for distance from [lat1,lon1] to [lat2,lon2]")
        ' 2 * ASIN(SQRT(...)) is the central angle in radians; two points one degree of latitude
        ' apart on one meridian give 0.017453, which times 3956.09 miles is about 69.05.
        result.AppendLine("        set @returnval =  ROUND(2 * ASIN(SQRT(POWER(SIN((@lat1Radians - @lat2Radians) / 2) ,2)")
        result.AppendLine("            + COS(@lat1Radians) * COS(@lat2Radians) * POWER(SIN((@lon1Radians - @lon2Radians) / 2), 2)))")
        ' Rounding to 4 places matches decimal(9,4), whose largest value, 99999.9999, is above the
        ' half-circumference of about 12428 miles.
        result.AppendLine("            * (@earthSphereRadiusKilometers * @kilometerConversionToMilesFactor), 4)")
        result.AppendLine("")
        result.AppendLine("    end")
        result.AppendLine("    else begin")
        ' The formula never yields a negative value, so -1 marks missing coordinates.
        result.AppendLine("        set @returnval = -1")
        result.AppendLine("    end")
        result.AppendLine("")
        result.AppendLine("    return @returnval")
        result.AppendLine("")
        result.AppendLine("END")

        Return result.ToString
    End Function
End Class
