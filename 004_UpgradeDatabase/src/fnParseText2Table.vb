''' <summary>
''' Builds the T-SQL for a table-valued function that splits text on a delimiter, a comma by
''' default, into numbered rows. The script's loop keeps a start position in the trimmed text and
''' finds the next delimiter relative to it. It inserts the trimmed piece and steps past the
''' delimiter, and it stops after inserting the piece that has no delimiter after it.
''' Create_Table_Sql calls Drop_Object before building the script.
''' </summary>
Public Class fnParseText2Table
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnParseText2Table", pSource, pTarget)
        IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lRet As New Text.StringBuilder

        Drop_Object()
        lRet.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & (DateTime.Now).ToString & "   Version: " & pCheckVerision & " ******/")
        lRet.AppendLine("CREATE  function [dbo].[fnParseText2Table] ")
        lRet.AppendLine(" ( @p_SourceText  nvarchar(max)")
        lRet.AppendLine(" ,@p_Delimeter nvarchar(100) = ',' --default to comma delimited.")
        lRet.AppendLine(" )")
        ' Position is an identity column, so rows are numbered from 1 in the order the pieces are
        ' inserted.
        lRet.AppendLine("RETURNS @retTable TABLE ( Position  int identity(1,1) ,txt_value nvarchar(2000) )")
        lRet.AppendLine("AS")
        lRet.AppendLine("BEGIN")
        lRet.AppendLine(" DECLARE @w_Continue  int")
        lRet.AppendLine("  ,@w_StartPos  int")
        lRet.AppendLine("  ,@w_Length  int")
        lRet.AppendLine("  ,@w_Delimeter_pos int")
        lRet.AppendLine("  ,@w_tmp_int  int")
        lRet.AppendLine("  ,@w_tmp_num  numeric(18,3)")
        lRet.AppendLine("  ,@w_tmp_txt   nvarchar(2000)")
        lRet.AppendLine("  ,@w_Delimeter_Len tinyint")
        ' LEN ignores trailing spaces, so empty or all-space text leaves @w_Continue at 0 and
        ' returns no rows.
        lRet.AppendLine(" if len(@p_SourceText) = 0")
        lRet.AppendLine(" begin")
        lRet.AppendLine("  SET  @w_Continue = 0 -- force early exit")
        lRet.AppendLine(" end ")
        lRet.AppendLine(" else")
        lRet.AppendLine(" begin")
        lRet.AppendLine(" -- parse the original @p_SourceText array into a temp table")
        lRet.AppendLine("  SET  @w_Continue = 1")
        lRet.AppendLine("  SET @w_StartPos = 1")
        lRet.AppendLine("  SET @p_SourceText = RTRIM( LTRIM( @p_SourceText))")
        lRet.AppendLine("  SET @w_Length   = DATALENGTH( RTRIM( LTRIM( @p_SourceText)))")
        ' DATALENGTH counts bytes and nvarchar uses two per character, so halving gives the
        ' delimiter length in characters, which the step past each delimiter needs.
        lRet.AppendLine("  SET @w_Delimeter_Len = DATALENGTH(@p_Delimeter) / 2")
        lRet.AppendLine(" end")
        lRet.AppendLine(" WHILE @w_Continue = 1")
        lRet.AppendLine(" BEGIN")
        ' CHARINDEX searches only the text from @w_StartPos on, so the position it returns is
        ' relative to the start position, with 1 meaning the delimiter begins there.
        lRet.AppendLine("  SET @w_Delimeter_pos = CHARINDEX( @p_Delimeter")
        lRet.AppendLine("      ,(SUBSTRING( @p_SourceText, @w_StartPos")
        lRet.AppendLine("      ,((@w_Length - @w_StartPos) + @w_Delimeter_Len)))")
        lRet.AppendLine("      )")
        lRet.AppendLine(" ")
        lRet.AppendLine("  IF @w_Delimeter_pos > 0  -- delimeter(s) found, get the value")
        lRet.AppendLine("  BEGIN")
        lRet.AppendLine("   SET @w_tmp_txt = LTRIM(RTRIM( SUBSTRING( @p_SourceText, @w_StartPos ")
        lRet.AppendLine("        ,(@w_Delimeter_pos - 1)) ))")
        lRet.AppendLine("  ")
        lRet.AppendLine("   begin")
        lRet.AppendLine("    set @w_tmp_int =  null")
        lRet.AppendLine("    set @w_tmp_num =  null")
        lRet.AppendLine("   end")
        ' For 'a,bb,c' the first pass finds the comma at 2, stores 'a' and moves to 3. The second
        ' pass finds it at 3 of 'bb,c', stores 'bb' and moves to 6. The third finds none and
        ' stores 'c'.
        lRet.AppendLine("   SET @w_StartPos = @w_Delimeter_pos + @w_StartPos + (@w_Delimeter_Len- 1)")
        lRet.AppendLine("  END")
        lRet.AppendLine("  ELSE -- No more delimeters, get last value")
        lRet.AppendLine("  BEGIN")
        lRet.AppendLine("   SET @w_tmp_txt = LTRIM(RTRIM( SUBSTRING( @p_SourceText, @w_StartPos ")
        lRet.AppendLine("      ,((@w_Length - @w_StartPos) + @w_Delimeter_Len)) ))")
        lRet.AppendLine("   begin")
        lRet.AppendLine("    set @w_tmp_int =  null")
        lRet.AppendLine("    set @w_tmp_num =  null")
        lRet.AppendLine("   end")
        lRet.AppendLine("   SELECT @w_Continue = 0")
        lRet.AppendLine("  END")
        ' This insert runs on every pass, so two delimiters in a row, or a trailing one, produce a
        ' row that holds an empty string.
        lRet.AppendLine("  INSERT INTO @retTable VALUES(@w_tmp_txt )")
        lRet.AppendLine(" END")
        lRet.AppendLine("RETURN")
        lRet.AppendLine("END")

        Return lRet.ToString
    End Function
End Class
