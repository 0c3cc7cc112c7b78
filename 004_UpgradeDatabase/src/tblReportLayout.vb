Imports System.Text

''' <summary>
''' Builds and seeds tblReportLayout; each row is one saved report layout keyed by rptName. Column
''' names and counts are written twice: once in Create_Table_Sql, and again by hand in every INSERT
''' column list. Any column change has to be made in both places.
''' </summary>
Public Class tblReportLayout
  Inherits TableBase

  ''' <summary>
  ''' Both databases are passed straight to the base class; this class keeps no fields of its own.
  ''' </summary>
  Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    ' The name passed to the base class must match the table name spelled out by hand in the
    ' CREATE and INSERT text below. Renaming one without the others leaves them pointing at
    ' different tables.
    MyBase.New("tblReportLayout", pSource, pTarget)

  End Sub


  ''' <summary>
  ''' Returns the script text without running it; the caller executes it. Calling this method still
  ''' has a side effect, because Drop_Object runs at once.
  ''' </summary>
  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    ' SB collects the whole CREATE script as one string. AppendLine ends each piece with a line
    ' break, so each column definition sits on its own line of the returned text. Nothing in this
    ' method sends SB's contents to a server; the caller runs what is returned.
    Dim SB As New StringBuilder
    ' One counter is shared by the four For loops below. Each For statement assigns its start
    ' value again, so the value left over from one loop (14 after the cmbField loop, 13 after each
    ' of the others) never carries into the next.
    Dim lField As Integer

    ' Drop_Object is called while the script is being built, before the returned text reaches the
    ' server. The CREATE TABLE has no existence check, and SQL Server requires the named default
    ' constraints to be unique within the schema. The script therefore fails if tblReportLayout or
    ' any of those constraint names is still present when it runs.
    Drop_Object()

    ' SQL Server records the ANSI_NULLS setting in force when a table is created. It is set at the
    ' top of the script rather than taken from whatever the connection happens to use.
    SB.AppendLine("SET ANSI_NULLS ON;")
    ' QUOTED_IDENTIFIER ON makes double quotes delimit identifiers rather than strings for the
    ' rest of the script. The names below are all delimited with square brackets, which work the
    ' same under either setting.
    SB.AppendLine("SET QUOTED_IDENTIFIER ON;")
    ' The table is created in the dbo schema, but the INSERTs in Insert_Initial_Data name it
    ' without a schema. SQL Server resolves an unqualified name in the caller's default schema
    ' first and then in dbo, so those INSERTs reach this table unless the default schema holds a
    ' table of the same name.
    SB.AppendLine("CREATE TABLE [dbo].[tblReportLayout](")
    ' rptName is the primary key (see the constraint at the end), so every seed name must be
    ' present, unique and no longer than 50 characters. The longest one, 'Un-scheduled active jobs
    ' in detail by job type', is 46.
    SB.AppendLine("    [rptName] [nvarchar](50) NOT NULL,")
    ' rptType is nullable, but every seed row fills it. The values used are History,
    ' Correspondence, Customer, Job, Scheduling, Quality Assurance Survey and Timesheet. The
    ' longest, Quality Assurance Survey, is 24 characters, well inside the 50 allowed here.
    SB.AppendLine("    [rptType] [nvarchar](50) NULL,")
    ' Every seed row gives a one-sentence description that starts with 'A detailed listing of'.
    ' Because the type is nvarchar(max), its length is not limited the way the 50-character
    ' columns are.
    SB.AppendLine("    [rptDescription] [nvarchar](max) NULL,")
    ' Every seed row passes NULL for rptCriteria. The seeded filter conditions are held in the fld
    ' and fltr columns further down instead.
    SB.AppendLine("    [rptCriteria] [nvarchar](max) NULL,")
    ' These four layout columns are NOT NULL but have defaults, so an INSERT may leave them out.
    ' The seed rows set all four anyway: 1, 1, Arial and 8 in most rows; the taxes and timesheet
    ' rows use orientation 2, and the timesheet row uses size 10.
    SB.AppendLine("    [rptPaperSize] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_rptPaperSize] DEFAULT ((1)),")
    ' A smallint column, so any value from -32768 to 32767 is accepted. The table itself places no
    ' further limit on which orientation codes are stored; the seed rows use only 1 and 2.
    SB.AppendLine("    [rptOrientation] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_rptOrientation] DEFAULT ((1)),")
    ' The DEFAULT is a plain string literal that SQL Server converts to nvarchar when it fills the
    ' column. Every seed row passes 'Arial' explicitly, so the default only takes effect for an
    ' INSERT that leaves rptFont out.
    SB.AppendLine("    [rptFont] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblReportLayout_rptFont] DEFAULT ('Arial'),")
    ' rptSize closes the four layout columns. Each definition line ends with a comma because more
    ' items follow. The last item inside the parentheses is the PRIMARY KEY constraint, so even
    ' the fltr4 line before it keeps its comma.
    SB.AppendLine("    [rptSize] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_rptSize] DEFAULT ((8)),")

    ' Produces cmbField1 through cmbField13. Every INSERT column list names all thirteen
    ' literally, so changing this bound also means editing every column list and every values list
    ' below.
    For lField = 1 To 13
      ' Worked example: with lField = 1 this appends "    [cmbField1] [nvarchar](50) NULL,", and
      ' with lField = 10 it appends "[cmbField10]". Integer.ToString adds no leading zeros, so the
      ' names run cmbField1 to cmbField13 exactly as the INSERT column lists spell them.
      SB.AppendLine("    [cmbField" & lField.ToString & "] [nvarchar](50) NULL,")
    Next
    ' The default constraint is named DF_tblReportLayout_chkTotalsOnly while the column is
    ' ckTotalsOnly. Any script that drops or alters this default by name must use the constraint
    ' name as spelled here.
    SB.AppendLine("    [ckTotalsOnly] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_chkTotalsOnly] DEFAULT ((0)),")
    ' The four group columns are written out by hand rather than looped. The seed rows fill at
    ' most two of them: only the Correspondence-by-employee row and the Timesheet row set
    ' cmbGroup2, and no row sets cmbGroup3 or cmbGroup4.
    SB.AppendLine("    [cmbGroup1] [nvarchar](50) NULL,")
    SB.AppendLine("    [cmbGroup2] [nvarchar](50) NULL,")
    SB.AppendLine("    [cmbGroup3] [nvarchar](50) NULL,")
    SB.AppendLine("    [cmbGroup4] [nvarchar](50) NULL,")
    ' The sort columns are nullable, and a row may leave all four NULL. The taxes, un-scheduled
    ' and QA-by-customer-name rows do so. Only the Timesheet row fills cmbSort2.
    SB.AppendLine("    [cmbSort1] [nvarchar](50) NULL,")
    SB.AppendLine("    [cmbSort2] [nvarchar](50) NULL,")
    SB.AppendLine("    [cmbSort3] [nvarchar](50) NULL,")
    SB.AppendLine("    [cmbSort4] [nvarchar](50) NULL,")
    ' Every seed row sets all four cmbOrder values to 0, the same as the column default.
    SB.AppendLine("    [cmbOrder1] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_cmbOrder1] DEFAULT ((0)),")
    ' cmbOrder2 to cmbOrder4 are NOT NULL. An INSERT that leaves one of them out gets 0 from the
    ' default, but an INSERT that passes NULL for it explicitly is rejected, because a default
    ' does not replace an explicit NULL. That is why the seed values lists write 0 in these places
    ' rather than NULL.
    SB.AppendLine("    [cmbOrder2] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_cmbOrder2] DEFAULT ((0)),")
    SB.AppendLine("    [cmbOrder3] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_cmbOrder3] DEFAULT ((0)),")
    SB.AppendLine("    [cmbOrder4] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_cmbOrder4] DEFAULT ((0)),")

    ' This loop and the next two each produce twelve columns (cmbTotal1 to 12, cmbFormat1 to 12,
    ' txtAliasField1 to 12), one fewer than the thirteen cmbField columns. The INSERT lists below
    ' depend on exactly these counts.
    For lField = 1 To 12
      ' Worked example: lField = 12 gives "[cmbTotal12]". The seed rows put Count, Sum, First or
      ' Avg here. A total at position n of this block lines up with the cmbField at position n of
      ' the field block.
      SB.AppendLine("    [cmbTotal" & lField.ToString & "] [nvarchar](50) NULL,")
    Next

    For lField = 1 To 12
      ' cmbFormat values line up with cmbTotal by number. Every seed row that sets a total also
      ' sets a format in the same slot, except the QA rows. Those rows set First and Avg with
      ' every format NULL.
      SB.AppendLine("    [cmbFormat" & lField.ToString & "] [nvarchar](50) NULL,")
    Next

    For lField = 1 To 12
      ' Alias slots line up by number with cmbField1 to cmbField12. cmbField13 has no alias
      ' column, since this loop stops at 12.
      SB.AppendLine("    [txtAliasField" & lField.ToString & "] [nvarchar](50) NULL,")
    Next
    ' ck1 defaults to -1, while ck2, ck3 and ck4 default to 0. Only the timesheet INSERT names
    ' ck1, so every other seeded row that gets inserted takes -1 here.
    SB.AppendLine("    [ck1] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_ck1] DEFAULT ((-1)),")
    ' fld1 names the column tested by the first condition. Across the seed rows it holds Job
    ' Status, Sales Rep, Active, Job Amount, Class, Type, Job Type or Scheduled Employee, and it
    ' is NULL in the 12 rows that set no filter.
    SB.AppendLine("    [fld1] [nvarchar](50) NULL,")
    ' The seed rows use two operators here: '=' with a value in fld1Val1, and 'Not Blank' with
    ' fld1Val1 left NULL. For a Not Blank row, fltr1 holds the condition as an Is Not Null test,
    ' for example ([Sales Rep] Is Not Null).
    SB.AppendLine("    [fld1Op] [nvarchar](50) NULL,")
    ' Condition values hold up to 255 characters, and the fltr1 to fltr4 texts below hold up to
    ' 1000.
    SB.AppendLine("    [fld1Val1] [nvarchar](255) NULL,")
    ' fld1Val2 is NULL in every seed row; none of the seeded conditions uses a second value.
    SB.AppendLine("    [fld1Val2] [nvarchar](255) NULL,")
    ' ck2 opens the second condition group. ck2, ck3 and ck4 are each given 0 explicitly by every
    ' seed row, the same value as their defaults.
    SB.AppendLine("    [ck2] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_ck2] DEFAULT ((0)),")
    ' The second group repeats the shape of the first: a check flag, a column name, an operator
    ' and up to two values. Every seed row leaves fld2, fld2Val1 and fld2Val2 NULL.
    SB.AppendLine("    [fld2] [nvarchar](50) NULL,")
    SB.AppendLine("    [fld2Op] [nvarchar](50) NULL,")
    SB.AppendLine("    [fld2Val1] [nvarchar](255) NULL,")
    SB.AppendLine("    [fld2Val2] [nvarchar](255) NULL,")
    ' Third condition group, with the same shape. Every seed row leaves its field and both values
    ' NULL.
    SB.AppendLine("    [ck3] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_ck3] DEFAULT ((0)),")
    SB.AppendLine("    [fld3] [nvarchar](50) NULL,")
    SB.AppendLine("    [fld3Op] [nvarchar](50) NULL,")
    SB.AppendLine("    [fld3Val1] [nvarchar](255) NULL,")
    SB.AppendLine("    [fld3Val2] [nvarchar](255) NULL,")
    ' Fourth and last condition group. Its five columns plus the fifteen before it make the twenty
    ' filter columns from ck1 to fld4Val2.
    SB.AppendLine("    [ck4] [smallint] NOT NULL CONSTRAINT [DF_tblReportLayout_ck4] DEFAULT ((0)),")
    SB.AppendLine("    [fld4] [nvarchar](50) NULL,")
    SB.AppendLine("    [fld4Op] [nvarchar](50) NULL,")
    SB.AppendLine("    [fld4Val1] [nvarchar](255) NULL,")
    SB.AppendLine("    [fld4Val2] [nvarchar](255) NULL,")
    ' fltr1 to fltr4 hold a condition as text, for example ([Job Status] = 'Completed'). In most
    ' seed rows that set fld1, fltr1 spells out the same condition given in parts by fld1, fld1Op
    ' and fld1Val1.
    SB.AppendLine("    [fltr1] [nvarchar](1000) NULL,")
    ' fltr2, fltr3 and fltr4 are NULL in every seed row; only fltr1 is filled, and only in the 25
    ' rows that set fld1.
    SB.AppendLine("    [fltr2] [nvarchar](1000) NULL,")
    SB.AppendLine("    [fltr3] [nvarchar](1000) NULL,")
    SB.AppendLine("    [fltr4] [nvarchar](1000) NULL,")
    ' SQL Server accepts TEXTIMAGE_ON only when the table has a large-value column; here those are
    ' rptDescription and rptCriteria, both nvarchar(max). If both ever lose max, this clause has
    ' to go or the CREATE is rejected. The clustered primary key on rptName is what turns a
    ' duplicated seed name into a failed INSERT.
    SB.AppendLine("    CONSTRAINT [PK_tblReportLayout] PRIMARY KEY CLUSTERED ([rptName] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

    ' The returned text ends with the line break that AppendLine adds after the PRIMARY KEY line.
    ' Its first two lines set ANSI_NULLS and QUOTED_IDENTIFIER before the CREATE TABLE.
    Return SB.ToString

  End Function


  ''' <summary>
  ''' Sends 37 INSERT statements against m_Target, one Execute_Sql call per report. The table must
  ''' already exist there, so this has to run after the script from Create_Table_Sql has been
  ''' executed. Nothing checks for existing rows, so running it again against a table that still
  ''' holds them hits the rptName primary key.
  ''' </summary>
  Public Overrides Sub Insert_Initial_Data()
    ' Holds one INSERT at a time. Each report row is built from two AppendLine calls, the column
    ' list and the values list. The text passed to Execute_Sql is therefore one statement over two
    ' lines, with the semicolon at the end of the values line.
    Dim SB As New StringBuilder

    ' SQL Server only sees one statement once the pieces are joined with &. Nothing is added
    ' between pieces, so each must end with its own ", " or two names fuse. rptType comes before
    ' rptName here, so each values list starts with the type and then the name. ck1 is not listed,
    ' so any row this statement inserts gets the ck1 default of -1, while ck2 to ck4 are set
    ' explicitly.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")
    ' The doubled quotes are SQL escapes inside one string literal. The text '([Job Status] =
    ' ''Completed'')' is stored in fltr1 as ([Job Status] = 'Completed'). The same condition is
    ' held in parts in fld1, fld1Op and fld1Val1, so an edit to one form needs the matching edit
    ' to the other. In this row the fifth field is Job Amount, and the fifth total and format
    ' slots are Sum and Currency. Slot one holds Count and Fixed beside Customer Name.
    SB.AppendLine("values ('History', 'Completed jobs in detail by class', " &
                  "'A detailed listing of completed, cancelled and skipped jobs grouped by class.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Class', 'Job Type', 'Job Status', 'Job Amount', 'Completed Date', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Class', NULL, NULL, NULL, " &
                  "'Completed Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Status', '=', 'Completed', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Status] = ''Completed'')', NULL, NULL, NULL);")


    ' Sends the first of the 37 rows. Every value is a literal written in this method, so the
    ' statements take no parameters and depend on no input. The method reads nothing back from
    ' Execute_Sql and goes straight on to build the next row.
    m_Target.Execute_Sql(SB.ToString)
    ' A fresh builder is needed before each report. Reusing the old one would send the previous
    ' INSERT again with the next one, and the repeated rptName would violate the primary key. The
    ' same reset follows every Execute_Sql call below.
    SB = New StringBuilder

    ' The column list repeats the first one word for word. Counting rptType as position 1:
    ' cmbField1 is 9, ckTotalsOnly 22, cmbTotal1 35, cmbFormat1 47, txtAliasField1 59, fld1 71 and
    ' fltr1 90, for 93 columns in all. The values list must supply exactly 93 values in that
    ' order, or SQL Server rejects the statement.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Type here is the customer type column, the same name the customer and scheduling layouts
    ' use. It fills field slot two and is the only group level. Everything else matches the class
    ' row value for value, down to the Completed Date sort and the Completed filter.
    SB.AppendLine("values ('History', 'Completed jobs in detail by customer type', " &
                  "'A detailed listing of completed jobs grouped by customer type.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Type', 'Job Type', 'Job Status', 'Job Amount', 'Completed Date', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Type', NULL, NULL, NULL, " &
                  "'Completed Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Status', '=', 'Completed', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Status] = ''Completed'')', NULL, NULL, NULL);")


    ' The rows are sent in a fixed order, but no row depends on an earlier one. The clustered
    ' primary key on rptName stores the rows by name whatever order they arrive in.
    m_Target.Execute_Sql(SB.ToString)
    SB = New StringBuilder

    ' Position 2 of this list is rptName, so the second value below, 'Completed jobs in detail by
    ' job type', is this row's key. The first value, 'History', goes to rptType.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Job Type is both field slot three and the group column. Completed By takes slot six, where
    ' the class and customer type rows show Completed Date, and the date moves up to slot two.
    ' Sorting stays on Completed Date.
    SB.AppendLine("values ('History', 'Completed jobs in detail by job type', " &
                  "'A detailed listing of completed jobs grouped by job type.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Completed Date', 'Job Type', 'Job Status', 'Job Amount', 'Completed By', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Job Type', NULL, NULL, NULL, " &
                  "'Completed Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Status', '=', 'Completed', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Status] = ''Completed'')', NULL, NULL, NULL);")


    ' Third row sent. It and the two before it carry the same Job Status = Completed test, both in
    ' parts (fld1, fld1Op, fld1Val1) and as text in fltr1.
    m_Target.Execute_Sql(SB.ToString)
    SB = New StringBuilder

    ' Values are matched to columns by position in this list, not by name. A value written one
    ' place too early or too late is stored in the neighbouring column without error whenever the
    ' types convert. It fails only where the text can't convert, for example a name landing in a
    ' smallint column such as ckTotalsOnly.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Unlike most completed-job rows, this one and the service city row sort on Customer Name
    ' rather than Completed Date.
    SB.AppendLine("values ('History', 'Completed jobs in detail by recurrence', " &
                  "'A detailed listing of completed jobs grouped by recurrence.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Recurring', 'Job Type', 'Job Status', 'Job Amount', 'Completed By', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Recurring', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Status', '=', 'Completed', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Status] = ''Completed'')', NULL, NULL, NULL);")


    ' Fourth row sent, the recurrence layout, which groups on Recurring in field slot two.
    m_Target.Execute_Sql(SB.ToString)
    SB = New StringBuilder

    ' The column names in these INSERT lists are not bracketed. None of them is a reserved word or
    ' contains a space, so SQL Server reads them as plain identifiers, unlike the bracketed names
    ' in Create_Table_Sql.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Sales Rep fills field slot two and is the group column; the sort is Completed Date. This
    ' values list is indented one space further than its neighbours, but the extra spaces are VB
    ' source layout only and never reach the SQL text.
    SB.AppendLine("values ('History', 'Completed jobs in detail by sales rep', " &
                   "'A detailed listing of completed jobs grouped by sales rep.', " &
                   "NULL, 1, 1, 'Arial', 8, " &
                   "'Customer Name', 'Sales Rep', 'Job Type', 'Job Status', 'Job Amount', 'Completed Date', " &
                   "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                   "'Sales Rep', NULL, NULL, NULL, " &
                   "'Completed Date', NULL, NULL, NULL, " &
                   "0, 0, 0, 0, " &
                   "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                   "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                   "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                   "'Job Status', '=', 'Completed', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                   "'([Job Status] = ''Completed'')', NULL, NULL, NULL);")


    ' Fifth row sent. If the server rejects this INSERT, for example because a row with this
    ' rptName is still present, what happens next depends on how Execute_Sql handles the error;
    ' this method reads no result.
    m_Target.Execute_Sql(SB.ToString)
    SB = New StringBuilder

    ' Same 93-name list again. Because every statement carries its own copy, a column added to the
    ' table and to only some of these lists leaves the other rows taking that column's default or
    ' NULL.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Service City groups the row and fills field slot two, while slot six holds Completed By
    ' rather than Completed Date. Count sits in slot one beside Customer Name and Sum in slot five
    ' beside Job Amount, as in the other completed-job rows.
    SB.AppendLine("values ('History', 'Completed jobs in detail by service city', " &
                  "'A detailed listing of completed jobs grouped by service city.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Service City', 'Job Type', 'Job Status', 'Job Amount', 'Completed By', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Service City', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Status', '=', 'Completed', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Status] = ''Completed'')', NULL, NULL, NULL);")


    ' Sixth row sent. The text values in these statements are not N-prefixed, so SQL Server
    ' converts them to nvarchar on insert. All the seed text is plain ASCII, so the conversion
    ' changes no character.
    m_Target.Execute_Sql(SB.ToString)
    SB = New StringBuilder

    ' The column list is fixed text. Its trailing closing parenthesis ends the column list, and
    ' the values keyword that follows it comes from the next AppendLine.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' The group column and field slot two are both Completed By. Apart from that, the shape
    ' matches the class row: Completed Date sort, Count and Fixed in slot one, Sum and Currency in
    ' slot five, and the Completed filter.
    SB.AppendLine("values ('History', 'Completed jobs in detail by technician', " &
                  "'A detailed listing of completed jobs grouped by scheduled employee.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Completed By', 'Job Type', 'Job Status', 'Job Amount', 'Completed Date', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Completed By', NULL, NULL, NULL, " &
                  "'Completed Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Status', '=', 'Completed', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Status] = ''Completed'')', NULL, NULL, NULL);")


    ' Seventh row sent, the last of the completed-job History rows that open this method. The next
    ' two are the Correspondence layouts.
    m_Target.Execute_Sql(SB.ToString)
    SB = New StringBuilder

    ' For the correspondence row below, position 21, cmbField13, receives 'Correspondence Notes',
    ' and position 22, ckTotalsOnly, receives 0. Positions 15 to 20, cmbField7 to cmbField12, are
    ' NULL between them.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Correspondence rows total only slot one, with Count and Fixed, and leave every amount slot
    ' empty. Correspondence Notes sits in the thirteenth field slot, which has no matching total,
    ' format or alias column. This row groups on two levels: assigned employee, then
    ' correspondence type.
    SB.AppendLine("values ('Correspondence', 'Correspondence in detail by employee assigned', " &
                  "'A detailed listing of customer correspondence grouped by the assigned employee.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Phone', 'Correspondence Type', 'Correspondence Assigned To', 'Correspondence Due Date', 'Correspondence Complete', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, 'Correspondence Notes', 0, " &
                  "'Correspondence Assigned To', 'Correspondence Type', NULL, NULL, " &
                  "'Correspondence Due Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' First of the two Correspondence rows sent. Neither sets a filter, so fld1 and fltr1 stay
    ' NULL in both.
    m_Target.Execute_Sql(SB.ToString)


    ' Blank lines around this reset are layout only; the builder is replaced exactly as after the
    ' other calls.
    SB = New StringBuilder

    ' Column list for the second Correspondence row. Its last value group, positions 90 to 93,
    ' will be NULL, since the row has no filter text.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Same fields as the employee layout, with slots four and five swapped so Correspondence Due
    ' Date comes before Correspondence Assigned To. It groups on type alone, sorts on the due
    ' date, and sets no filter, so fld1 is NULL and ck2 to ck4 are 0.
    SB.AppendLine("values ('Correspondence', 'Correspondence in detail by type', " &
                  "'A detailed listing of customer correspondence grouped by type of correspondence.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Phone', 'Correspondence Type', 'Correspondence Due Date', 'Correspondence Assigned To', 'Correspondence Complete', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, 'Correspondence Notes', 0, " &
                  "'Correspondence Type', NULL, NULL, NULL, " &
                  "'Correspondence Due Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' Second Correspondence row sent. The six Customer rows follow.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Worked example for the customer row below: positions 35 and 47, cmbTotal1 and cmbFormat1,
    ' get 'Count' and 'Fixed'. Positions 36 to 46 and 48 to 58 are all NULL, so no other column is
    ' totalled.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Customer rows put Count and Fixed in slot one beside Customer Name and set no Sum, since
    ' none of their fields is Job Amount.
    SB.AppendLine("values ('Customer', 'Customers in detail by class', " &
                  "'A detailed listing of customers grouped by class and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Phone', 'Alternate Phone', 'Alternate Contact', " &
                  "'Class', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Class', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' First of the six Customer rows sent. Four of the six set no filter; the sales rep and type
    ' rows are the exceptions.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' For the customer-name row below, positions 23 to 26, cmbGroup1 to cmbGroup4, are all NULL,
    ' and position 27, cmbSort1, is 'Customer Name'.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' The only customer row with no grouping, so all twelve cmbTotal and cmbFormat values are NULL
    ' and the report is sorted only.
    SB.AppendLine("values ('Customer', 'Customers in detail by name', " &
                  "'A detailed listing of customers sorted by name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Phone', 'Alternate Contact', 'Alternate Phone', " &
                  "'Fax', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "NULL, NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' Second Customer row sent. Its field list puts Contact before Phone and Alternate Contact
    ' before Alternate Phone, with Fax in slot six.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' In the row below, position 71, fld1, gets 'Sales Rep', and position 72, fld1Op, gets 'Not
    ' Blank'. Position 90, fltr1, gets the matching text test, while positions 73 and 74 stay
    ' NULL.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")


    ' Leaves out customers with no sales rep, through fld1 'Not Blank' and fltr1 '([Sales Rep] Is
    ' Not Null)'. It is one of only two customer rows that filter at all.
    SB.AppendLine("values ('Customer', 'Customers in detail by sales rep', " &
                    "'A detailed listing of customers grouped by sales rep and sorted by customer name.', " &
                    "NULL, 1, 1, 'Arial', 8, " &
                    "'Customer Name', 'Contact', 'Phone', 'Alternate Phone', 'Alternate Contact', 'Sales Rep', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                    "'Sales Rep', NULL, NULL, NULL, " &
                    "'Customer Name', NULL, NULL, NULL, " &
                    "0, 0, 0, 0, " &
                    "'Count', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                    "'Fixed', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                    "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                    "'Sales Rep', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                    "'([Sales Rep] Is Not Null)', NULL, NULL, NULL);")

    ' Third Customer row sent, the sales rep layout.
    m_Target.Execute_Sql(SB.ToString)


    SB = New StringBuilder

    ' Column list for the service city customer row. Positions 71 to 93 will receive only NULLs
    ' and the three zeros for ck2, ck3 and ck4.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Service City is field slot six and the group column, with Customer Name as the sort. There
    ' is no filter, so every fld and fltr value is NULL and only the three ck values are 0.
    SB.AppendLine("values ('Customer', 'Customers in detail by service city', " &
                  "'A detailed listing of customers grouped by service city and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Phone', 'Alternate Phone', 'Alternate Contact', 'Service City', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Service City', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' Fourth Customer row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the zip code customer row, identical to the others. The group name 'Service
    ' Zip Code' goes to position 23, cmbGroup1.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Service Zip Code is field slot six and the single group level. Customer Name is the sort,
    ' Count and Fixed sit in slot one, and no filter is set.
    SB.AppendLine("values ('Customer', 'Customers in detail by service zip code', " &
                  "'A detailed listing of customers grouped by service zip code and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Phone', 'Alternate Phone', 'Alternate Contact', 'Service Zip Code', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Service Zip Code', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' Fifth Customer row sent. Only the type layout remains among the customer rows.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' The filter block from fld1 to fld4Val2 covers positions 71 to 89, 19 columns: four per
    ' condition group plus ck2, ck3 and ck4 between them. ck1 is not in this list, so it takes its
    ' column default.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' The only customer row that filters on Active, comparing it to the text Yes. fltr1 keeps the
    ' two spaces after the equals sign exactly as written.
    SB.AppendLine("values ('Customer', 'Customers in detail by type', " &
                  "'A detailed listing of customers grouped by type and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Phone', 'Alternate Phone', 'Alternate Contact', 'Type', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Type', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Active', '=', 'Yes', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Active] =  ''Yes'')', NULL, NULL, NULL);")


    ' Sixth and last Customer row sent. The nine Job rows follow.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' In the job row below, position 39, cmbTotal5, gets 'Sum', and position 51, cmbFormat5, gets
    ' 'Currency'. Both line up with position 13, cmbField5.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")


    ' Job rows pair Count and Fixed in slot one with Sum and Currency in slot five, which is where
    ' Job Amount sits in each job row's field list.
    SB.AppendLine("values ('Job', 'Jobs in detail by class', " &
                  "'A detailed listing of jobs grouped by class and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Job Type', 'Job Status', 'Job Amount', 'Class', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Class', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' First Job row sent. This one and the job type row are the only Job rows with no filter.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' In the customer-name job row below, positions 39 and 40 (cmbTotal5 and cmbTotal6) both get
    ' 'Sum', and positions 51 and 52 (cmbFormat5 and cmbFormat6) both get 'Currency'.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Also totals slot six, Balance, with Sum and Currency, giving two summed columns. It has no
    ' grouping and sorts on customer name only.
    SB.AppendLine("values ('Job', 'Jobs in detail by customer name', " &
                  "'A detailed listing of jobs sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Job Type', 'Job Status', 'Job Amount', 'Balance', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "NULL, NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Amount', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Amount] Is Not Null)', NULL, NULL, NULL);")


    ' Second Job row sent. It is the only seed row that totals two columns with Sum.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the customer type job row. The group value 'Type' goes to position 23.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Groups on Type in field slot six, with Customer Name as the sort. Rows with no Job Amount
    ' are dropped through fld1 Not Blank and the matching fltr1 text. Unlike the customer-name
    ' layout, it sums only slot five.
    SB.AppendLine("values ('Job', 'Jobs in detail by customer type', " &
                  "'A detailed listing of jobs grouped by customer type and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Job Type', 'Job Status', 'Job Amount', 'Type', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Type', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Amount', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Amount] Is Not Null)', NULL, NULL, NULL);")


    ' Third Job row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the job type row; positions 71 to 93 receive only NULLs and zeros in that
    ' row.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")


    ' Job Type appears twice in the field list, in slot three and again in slot six, and the group
    ' column is Job Type. Count and Sum stay in slots one and five, and no filter is set.
    SB.AppendLine("values ('Job', 'Jobs in detail by job type', " &
                  "'A detailed listing of jobs grouped by job type and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Job Type', 'Job Status', 'Job Amount', 'Job Type', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Job Type', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' Fourth Job row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the recurrence job row.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Groups on Recurring in field slot six and drops rows with no Job Amount through the Not
    ' Blank test. The Count, Sum and Currency settings are the same as in the other grouped Job
    ' rows.
    SB.AppendLine("values ('Job', 'Jobs in detail by recurrence', " &
                  "'A detailed listing of jobs grouped by recurrence and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Job Type', 'Job Status', 'Job Amount', 'Recurring', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Recurring', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Amount', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Amount] Is Not Null)', NULL, NULL, NULL);")


    ' Fifth Job row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the sales rep job row. Its fld1 value, position 71, is 'Sales Rep' rather
    ' than 'Job Amount'.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")


    ' The Not Blank test here is on Sales Rep, the group column, rather than on Job Amount as in
    ' the customer type, recurrence, service city and zip code Job rows. Jobs with no sales rep
    ' are therefore left out even when they have an amount.
    SB.AppendLine("values ('Job', 'Jobs in detail by sales rep', " &
                  "'A detailed listing of jobs grouped by sales rep and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Job Type', 'Job Status', 'Job Amount', 'Sales Rep', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Sales Rep', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Sales Rep', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Sales Rep] Is Not Null)', NULL, NULL, NULL);")


    ' Sixth Job row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the scheduled employee job row.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")


    ' Groups on Scheduled Employee in field slot six and filters on that same column being Not
    ' Blank. Scheduled Employee is also one of the column names the Scheduling rows use.
    SB.AppendLine("values ('Job', 'Jobs in detail by scheduled employee', " &
                  "'A detailed listing of jobs grouped by scheduled employee and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Job Type', 'Job Status', 'Job Amount', 'Scheduled Employee', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Scheduled Employee', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Scheduled Employee', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Scheduled Employee] Is Not Null)', NULL, NULL, NULL);")


    ' Seventh Job row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the service city job row.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Groups on Service City in field slot six and keeps only jobs with a Job Amount. Apart from
    ' the group name, it matches the zip code row that follows.
    SB.AppendLine("values ('Job', 'Jobs in detail by service city', " &
                  "'A detailed listing of jobs grouped by service city and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Job Type', 'Job Status', 'Job Amount', 'Service City', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Service City', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Amount', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Amount] Is Not Null)', NULL, NULL, NULL);")


    ' Eighth Job row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the zip code job row, the last of the nine Job rows.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Groups on Service Zip Code in field slot six and keeps only jobs with a Job Amount. Customer
    ' Name is the sort, as in every other Job row.
    SB.AppendLine("values ('Job', 'Jobs in detail by service zip code', " &
                  "'A detailed listing of jobs grouped by service zip code and sorted by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Contact', 'Job Type', 'Job Status', 'Job Amount', 'Service Zip Code', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Service Zip Code', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Amount', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Amount] Is Not Null)', NULL, NULL, NULL);")


    ' Ninth and last Job row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the job status row, which is typed History even though it follows the Job
    ' rows.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")


    ' This is the only row whose fld2Op, fld3Op and fld4Op hold '=' while fld2 to fld4, their
    ' values and fltr2 to fltr4 stay NULL. It groups on Job Status while fld1 and fltr1 keep only
    ' Completed jobs. Its fields and sort match the completed-by-job-type row.
    SB.AppendLine("values ('History', 'Jobs in detail by status', " &
                  "'A detailed listing of jobs grouped by status.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Completed Date', 'Job Type', 'Job Status', 'Job Amount', 'Completed By', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Job Status', NULL, NULL, NULL, " &
                  "'Completed Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Status', '=', 'Completed', NULL, 0, NULL, '=', NULL, NULL, 0, NULL, '=', NULL, NULL, 0, NULL, '=', NULL, NULL, " &
                  "'([Job Status] = ''Completed'')', NULL, NULL, NULL);")


    ' Sent as a History row. Its rptName begins with Jobs, but its rptType places it with the
    ' completed-job layouts sent first.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Position 15, cmbField7, is filled by a name in only four seed rows. The scheduled class row
    ' below puts 'Job Type' there.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Seven fields are named here, so six NULLs follow them to fill the thirteen field slots
    ' before ckTotalsOnly.
    SB.AppendLine("values ('Scheduling', 'Scheduled jobs in detail by class', " &
                  "'A detailed listing of scheduled jobs grouped by class.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Class', 'Scheduled Date', 'Scheduled Employee', 'Sales Rep', 'Job Amount', 'Job Type', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Class', NULL, NULL, NULL, " &
                  "'Scheduled Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Class', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Class] Is Not Null)', NULL, NULL, NULL);")


    ' First of the seven Scheduling rows sent. The un-scheduled row, also typed Scheduling, comes
    ' later, after the taxes row.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the scheduled customer type row, which, like the class row, names seven
    ' fields.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Seven fields ending with Recurring in slot seven, then six NULLs to fill the thirteen slots.
    ' It groups on Type, sorts on Scheduled Date, and drops rows with no Type through fld1 Not
    ' Blank and the matching fltr1 text.
    SB.AppendLine("values ('Scheduling', 'Scheduled jobs in detail by customer type', " &
                  "'A detailed listing of scheduled jobs grouped by customer type.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Type', 'Scheduled Date', 'Job Type', 'Scheduled Employee', 'Job Amount', 'Recurring', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Type', NULL, NULL, NULL, " &
                  "'Scheduled Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Type', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Type] Is Not Null)', NULL, NULL, NULL);")


    ' Second Scheduling row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the scheduled job type row.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Six fields, with Job Amount in slot five under Sum and Currency. Job Type fills slot two, is
    ' the group column, and is the column tested Not Blank. Sorting is on Scheduled Date.
    SB.AppendLine("values ('Scheduling', 'Scheduled jobs in detail by job type', " &
                  "'A detailed listing of scheduled jobs grouped by job type.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Job Type', 'Scheduled Date', 'Scheduled Employee', 'Job Amount', 'Sales Rep', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Job Type', NULL, NULL, NULL, " &
                  "'Scheduled Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Type', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Type] Is Not Null)', NULL, NULL, NULL);")


    ' Third Scheduling row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the scheduled recurrence row. Position 73, fld1Val1, receives 'Active' in
    ' that row.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' This scheduling row filters on Job Status = Active rather than on a Not Blank test like most
    ' other scheduling rows.
    SB.AppendLine("values ('Scheduling', 'Scheduled jobs in detail by recurrence', " &
                  "'A detailed listing of scheduled jobs grouped by recurrence.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Recurring', 'Scheduled Date', 'Scheduled Employee', 'Job Amount', 'Job Type', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Recurring', NULL, NULL, NULL, " &
                  "'Scheduled Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Status', '=', 'Active', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Status] = ''Active'')', NULL, NULL, NULL);")


    ' Fourth Scheduling row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Column list for the scheduled sales rep row.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Service Address 2 and Service City fill slots two and three where other scheduling rows put
    ' dates. The sort is Customer Name rather than Scheduled Date, and the filter drops jobs with
    ' no sales rep.
    SB.AppendLine("values ('Scheduling', 'Scheduled jobs in detail by sales rep', " &
                  "'A detailed listing of scheduled jobs grouped by sales rep.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Service Address 2', 'Service City', 'Sales Rep', 'Job Amount', 'Job Type', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Sales Rep', NULL, NULL, NULL, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Sales Rep', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Sales Rep] Is Not Null)', NULL, NULL, NULL);")


    ' Fifth Scheduling row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Positions 75, 80 and 85 (ck2, ck3 and ck4) are NOT NULL. Even in a row with no filter, such
    ' as the one below, they take 0; an explicit NULL there would be rejected despite the column
    ' defaults.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' The only scheduling row with no filter at all.
    SB.AppendLine("values ('Scheduling', 'Scheduled jobs in detail by service city', " &
                  "'A detailed listing of scheduled jobs grouped by service city.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Service Address 2', 'Service City', 'Scheduled Employee', 'Job Amount', 'Scheduled Date', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Service City', NULL, NULL, NULL, " &
                  "'Scheduled Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' Sixth Scheduling row sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' Position 13, cmbField5, receives 'Job Amount' in the technician row, its last named field.
    ' It lines up with the 'Sum' at position 39 and the 'Currency' at position 51.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")


    ' Only five fields are named, so eight NULLs fill the remaining field slots before
    ' ckTotalsOnly.
    SB.AppendLine("values ('Scheduling', 'Scheduled jobs in detail by technician', " &
                  "'A detailed listing of scheduled jobs grouped by technician.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Scheduled Date', 'Job Type', 'Scheduled Employee', 'Job Amount', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Scheduled Employee', NULL, NULL, NULL, " &
                  "'Scheduled Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, 'Sum', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, 'Currency', NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Scheduled Employee', 'Not Blank', NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Scheduled Employee] Is Not Null)', NULL, NULL, NULL);")


    ' Seventh Scheduling row sent. The taxes History row comes next.
    m_Target.Execute_Sql(SB.ToString)


    SB = New StringBuilder

    ' For the taxes row below, positions 62 to 65 are txtAliasField4 to txtAliasField7. They line
    ' up with positions 12 to 15, cmbField4 to cmbField7.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Sets rptOrientation to 2 where most rows use 1. It groups on Item Sales Tax Code with no
    ' sort, totals or formats. It is the only seeded row that sets txtAliasField values, in
    ' slots 4 to 7 beside the fields they rename.
    SB.AppendLine("values ('History', 'Taxes collected on completed jobs', " &
                  "'A detailed listing of taxes collect grouped by tax type.', " &
                  "NULL, 1, 2, 'Arial', 8, " &
                  "'Customer Name', 'Job Status', 'Job Amount', 'Completed Date', 'Item Sales Tax Code', " &
                  "'Job Taxable Amount', 'Job Non Taxable Amount', 'Job Total', NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Item Sales Tax Code', NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, 'Completed Date', 'Sales Tax Code', 'Taxable Amount', 'Non Taxable Amount', NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Status', '=', 'Completed', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Status] = ''Completed'')', NULL, NULL, NULL);")


    ' Taxes row sent. It is the last row typed History.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' The row below puts 'Service Zip Code' and 'Job Status' into positions 12 and 13, cmbField4
    ' and cmbField5, and 'Job Type' into position 14, cmbField6.
    SB.AppendLine("insert into tblReportLayout (rptType, rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' The totals and formats are each split over two lines, 4 + 8 = 12 values. It groups on Job
    ' Type but sets no sort.
    SB.AppendLine("values ('Scheduling', 'Un-scheduled active jobs in detail by job type', " &
                  "'A detailed listing of active but un-scheduled jobs.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Service Address 2', 'Service City', 'Service Zip Code', 'Job Status', 'Job Type', " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Job Type', NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'Count', NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Fixed', NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "'Job Status', '=', 'Active', NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "'([Job Status] = ''Active'')', NULL, NULL, NULL);")


    ' Un-scheduled row sent. Its rptName is the longest of the seed names.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' This list has two spaces after rptType. SQL Server treats that the same as one, and the same
    ' spacing in the last three lists changes nothing about which column gets which value.
    SB.AppendLine("insert into tblReportLayout (rptType,  rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' QA rows use First and Avg as totals and set no formats. Here First is in slot one beside
    ' Customer Name, the group column, and Avg is in slot six beside QA Score.
    SB.AppendLine("values ('Quality Assurance Survey', 'QA survey in detail by customer name', " &
                  "'A detailed listing of customer QA survey grouped by customer name.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Correspondence Assigned To', 'Correspondence Due Date', 'Correspondence Complete', 'QA Question', " &
                  "'QA Score', NULL, NULL, NULL, NULL, NULL, NULL, 'Correspondence Notes', 0, " &
                  "'Customer Name', NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "'First', NULL, NULL, NULL, NULL, 'Avg', NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' First of the two Quality Assurance Survey rows sent.
    m_Target.Execute_Sql(SB.ToString)

    SB = New StringBuilder

    ' In the row below, 'First' lands at position 36, cmbTotal2, and 'Avg' at position 40,
    ' cmbTotal6. Positions 47 to 58 (every cmbFormat) are NULL.
    SB.AppendLine("insert into tblReportLayout (rptType,  rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' First moves to slot two, beside Correspondence Assigned To, the column this row groups on.
    ' Avg stays in slot six beside QA Score.
    SB.AppendLine("values ('Quality Assurance Survey', 'QA survey in detail by employee assigned', " &
                  "'A detailed listing of customer QA survey grouped by the assigned employee.', " &
                  "NULL, 1, 1, 'Arial', 8, " &
                  "'Customer Name', 'Correspondence Assigned To', 'Correspondence Due Date', 'Correspondence Complete', " &
                  "'QA Question', 'QA Score', NULL, NULL, NULL, NULL, NULL, NULL, 'Correspondence Notes', 0, " &
                  "'Correspondence Assigned To', NULL, NULL, NULL, " &
                  "'Correspondence Due Date', NULL, NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "NULL, 'First', NULL, NULL, NULL, 'Avg', NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' Second QA row sent. Both QA rows leave every filter column NULL apart from the zero ck
    ' values.
    m_Target.Execute_Sql(SB.ToString)

    ' The last builder is created for the Timesheet row, whose column list differs from every
    ' other one by naming ck1.
    SB = New StringBuilder

    ' This is the only column list that names ck1. Its values list carries 20 filter values (ck1
    ' plus the fld1 to fld4 groups) instead of 19, and ck1 is stored as 0 rather than its default
    ' of -1.
    SB.AppendLine("insert into tblReportLayout (rptType,  rptName, rptDescription, rptCriteria, rptPaperSize, " &
                  "rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, " &
                  "cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, " &
                  "cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, " &
                  "cmbSort1, cmbSort2, cmbSort3, cmbSort4, " &
                  "cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, " &
                  "cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, " &
                  "cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, " &
                  "txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, " &
                  "ck1, fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, " &
                  "fltr1, fltr2, fltr3, fltr4)")

    ' Groups on two levels (employee, then date) and sorts on two (date, then start time). It uses
    ' orientation 2 and font size 10, has no totals and no filter.
    SB.AppendLine("values ('Timesheet', 'Timesheet by employee', " &
                  "'A detailed listing of timesheets by employee.', " &
                  "NULL, 1, 2, 'Arial', 10, " &
                  "'Timesheet Type', 'Timesheet Employee', 'Timesheet Date', 'Timesheet Start', 'Timesheet End', " &
                  "'Timesheet Minutes', 'Timesheet Description', 'Job Name', NULL, NULL, NULL, NULL, NULL, 0, " &
                  "'Timesheet Employee', 'Timesheet Date', NULL, NULL, " &
                  "'Timesheet Date', 'Timesheet Start', NULL, NULL, " &
                  "0, 0, 0, 0, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, " &
                  "0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, " &
                  "NULL, NULL, NULL, NULL);")


    ' Sends the Timesheet row, the 37th and last. After this call the method ends without a
    ' summary or count of rows stored; any check that all 37 rptName values exist has to be made
    ' by reading the table.
    m_Target.Execute_Sql(SB.ToString)

  End Sub
End Class
