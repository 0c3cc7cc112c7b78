' Defines the schema, field map, read query and seed rows for the tblIPMIntegration table by
' overriding members of TableBase, working with a source Database and a target Database.
' Create_Table_Sql returns a T-SQL script for the table and its grouping index. Get_Field_List
' reads column names from m_Source into a name-keyed map of TxField entries. Select_Data_Sql gives
' a query for rows whose grouping and description are both present, and Insert_Initial_Data writes
' a fixed list of grouping/description rows to m_Target. The table name is spelled out in the
' constructor and again inside the SQL strings, so a rename has to change every copy.
Imports System
Imports System.Data
Imports System.Text

''' <summary>
''' The members m_Source, m_Target, TableName, UseDefaultIfNull and Drop_Object come from TableBase.
''' This class supplies only what is specific to this one table.
''' </summary>
Public Class tblIPMIntegration
    Inherits TableBase

    ''' <summary>
    ''' Both databases go to the base constructor with the literal table name. The SQL text further
    ''' down spells the name out again rather than reading it back from the base class.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblIPMIntegration", pSource, pTarget)
        ' This is assigned after MyBase.New has returned, so it replaces whatever value the base
        ' constructor left in UseDefaultIfNull.
        UseDefaultIfNull = True
    End Sub

    ''' <summary>
    ''' Builds and returns the script text without running it. The statements end in semicolons and
    ''' form one batch; T-SQL accepts CREATE TABLE and CREATE INDEX together in a batch, so no GO
    ''' separator is needed.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim resultsql As New StringBuilder
        ' Drop_Object runs while the string is being assembled, before the caller receives or
        ' executes it. Whatever it does therefore happens when the script is built, not when the
        ' CREATE statements run.
        Drop_Object()
        ' The session options are set inside the same batch, so they apply to the CREATE that
        ' follows whatever the connection's own settings are.
        resultsql.AppendLine("SET ANSI_NULLS ON;")
        resultsql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        resultsql.AppendLine("CREATE TABLE [dbo].[tblIPMIntegration](")
        ' Inserts need not supply Id because the DF_tblIPMIntegration_Id default fills it with
        ' newid(). Insert_Initial_Data relies on this when it lists only IPMGrouping and
        ' IPMDescription.
        resultsql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblIPMIntegration_Id]  DEFAULT (newid()),")
        ' Every grouping code seeded below is two characters, for example '1P' or 'TP', so five
        ' leaves room. A longer code would not fit the column.
        resultsql.AppendLine("    [IPMGrouping] [nvarchar](5) NOT NULL,")
        ' The longest seeded description, 'Tick - Black-legged Tick (a.k.a. Deer Tick)', is 43
        ' characters, so any new entry must stay within the 50 declared here.
        resultsql.AppendLine("    [IPMDescription] [nvarchar](50) NOT NULL,")
        ' SQL Server sets a timestamp (rowversion) value itself on every insert and update, and
        ' the column cannot be given an explicit value. Insert column lists must therefore leave
        ' RowVer out.
        resultsql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        ' The clustered key is a random GUID, so the physical order of rows bears no relation to
        ' the order of the seed statements. No column records that order, and rows read back
        ' without ORDER BY come in no guaranteed order.
        resultsql.AppendLine("    CONSTRAINT [PK_tblIPMIntegration] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        ' The index is not unique, so many rows can share one code. For example, 'TP' is shared by
        ' 131 seeded rows.
        resultsql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblIPMIntegration_IPMGrouping] ON [dbo].[tblIPMIntegration] ([IPMGrouping] ASC) ON [PRIMARY];")
        Return resultsql.ToString

    End Function

    ''' <summary>
    ''' Maps each column name of the source table to a TxField. The names come from the source
    ''' schema, not from the CREATE script above, so a column that exists only in the source still
    ''' gets an entry.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Collections.Hashtable

        ' The condition 1 = 2 is never true, so the query returns no rows but still carries the
        ' full column schema, which is all this method reads.
        Dim strSql As String = "select top 1 * from [" & TableName & "] where 1 = 2"
        Dim loopField As DataColumn
        Dim FieldList As New Collections.Hashtable
        ' The Using block disposes the DataTable from m_Source once the loop ends; only the
        ' Hashtable leaves the method.
        Using loopTable = m_Source.Execute_DataTable(strSql)
            For Each loopField In loopTable.Columns
                ' Only IPMCounter is paired with String.Empty as its second TxField argument;
                ' every other column is paired with its own name. The CREATE script defines no
                ' IPMCounter column, so this branch matters only when the source table has one.
                Select Case loopField.ColumnName
                    Case "IPMCounter"
                        FieldList.Add(loopField.ColumnName, New TxField(loopField.ColumnName, String.Empty))
                    Case Else
                        ' Hashtable.Add throws if the key is already present, so this relies on
                        ' each column name appearing once in the schema.
                        FieldList.Add(loopField.ColumnName, New TxField(loopField.ColumnName, loopField.ColumnName))
                End Select

            Next
        End Using
        ' A Hashtable keeps no insertion order, so callers cannot rely on the source's column
        ' order when they walk this map.
        Return FieldList
    End Function

    ''' <summary>
    ''' Returns every column of each row, but only for rows that can meet the NOT NULL rules the
    ''' CREATE script declares on IPMGrouping and IPMDescription.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim result As New StringBuilder

        result.AppendLine("SELECT *")
        result.AppendLine("FROM tblIPMIntegration")
        ' Only a NULL in either column drops a row. Empty strings are not NULL and pass this
        ' filter.
        result.AppendLine("WHERE IPMGrouping is not null and IPMDescription is not null")

        Return result.ToString

    End Function

    ''' <summary>
    ''' Seeds the target with 181 rows across five codes: 6 for '1P', 16 for '2L', 12 for '3S', 16
    ''' for '4M' and 131 for 'TP'. The inserts run unconditionally and nothing in the table is
    ''' unique apart from Id, so running this twice stores every row twice. The method opens no
    ''' transaction around its 18 Execute_Sql calls.
    ''' </summary>
    Public Overrides Sub Insert_Initial_Data()
        Dim sb As StringBuilder

        ' A new builder is started for each batch instead of clearing the old one. Each
        ' Execute_Sql call therefore receives only the statements appended since the previous
        ' call.
        sb = New StringBuilder

        ' Values are written straight into the SQL text as quoted literals. A description that
        ' contains an apostrophe must have it doubled, or the literal would end early. Id and
        ' RowVer are left to the server.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('1P', 'Borid Turbo');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('1P', 'Suspend');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('1P', 'MaxForce Gel');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('1P', 'Invader');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('1P', 'Telstar');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('1P', 'Termidor');")

        ' First call: sends the six '1P' rows.
        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' The '2L' batch holds 16 statements, all sent by one call.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Kitchen');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Attic');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Office');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Bathrooms');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Living Room');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Other');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Dining Room');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Garage');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Dumpster Area');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Rodent Burrow');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Family Room/Den');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Bed Room(s)');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Crawlspace');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Basement');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Rodent Pathway');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('2L', 'Laundry/Utility');")

        ' Second call: sends the '2L' batch.
        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' The '3S' batch holds 12 statements, including two identical entries at its end.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Baseboards');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Sill Area');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Outside');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Perimeter');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Cabinets');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Eaves');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Beddings');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Carpeting');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Wall Voids');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Furniture');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Other ________');")
        ' This repeats the previous line exactly. With no unique constraint on grouping or
        ' description, both rows are stored and differ only by their generated Id.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('3S', 'Other ________');")

        ' Third call: sends the '3S' batch.
        m_Target.Execute_Sql(sb.ToString)
        sb = New StringBuilder

        ' The '4M' batch holds 16 statements and is the last group before 'TP'.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Spot Treatment');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Space Spray');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Fumigation');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Actisol Machine');")
        ' This 'Other' entry has six underscores while the '3S' ones have eight. Code that matches
        ' on the literal text must use the exact string for each group.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Other ______');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'ULV Machine');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'C & C Aerosol');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Granulate');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Drill/Treat Voids');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Broadcast');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Duster');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Slab Injector');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Fan Spray');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Air Spray');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Mouse/Rat Station');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('4M', 'Bait Gun');")

        ' Fourth call: sends the '4M' batch. Every batch after this one uses 'TP'.
        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' The 131 'TP' rows are spread over 14 batches of at most ten statements; one batch has 7,
        ' one has 8 and the last has 6. The split only affects how the text is sent, not which
        ' rows are stored.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Acrobat');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Allegheny Mound');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Argentine');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Big-headed');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Carpenter');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Citronella');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Crazy');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Field');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Fire');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Ghost');")

        ' Fifth call: sends the first ten 'TP' statements.
        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' A second batch of ten finishes the 'Ant - ' entries.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Harvester');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Little Black');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Moisture');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Odorous House');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Pavement');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Pharaoh');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Texas Leaf Cutter');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Thief');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - Velvety Tree');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ant - White-footed');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' 'Flea - Cat' here and 'Cat Flea' in a later batch are different strings, so both are
        ' stored. The same holds for 'Ant - Fire' and 'Fire Ant'.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Asian Tiger Mosquito');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Bed Bugs');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Flea - Cat');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'House Mosquito');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Thrips');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - American');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - Asian');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - Australian');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - Brown Banded');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - Cuban');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' This batch has seven statements, fewer than its neighbours; batches are not required to
        ' share a size.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - Florida Woods');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - German');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - Oriental');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - Smoky Brown');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - Surinam Cockroach');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - Woods - Female');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cockroach - Woods - Male');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' Parentheses, slashes and ampersands in values such as 'Fly - Blow/Bottle' or 'Slug &
        ' Snail' are ordinary characters inside a T-SQL string literal and are stored as written.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Carpet Beetle');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Webbing Clothes Moth');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fly - Blow/Bottle');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fly - Cluster');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fly - Crane');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fly - Face');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fly - Flesh');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fly - Fruit');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fly - Fungus Gnat');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fly - Housefly');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' This batch mixes several pest families under the one 'TP' code. Nothing in the table
        ' groups rows below the grouping code, so sub-kinds exist only as description prefixes
        ' such as 'Beetle - '.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fly - Moth (Drain)');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fly - Phorid');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Amphipod');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Weevil - Black Vine');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Box Elder Bug');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Centipede');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cricket');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Earwig');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Elm Leaf');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Ground');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' Ten more 'TP' rows; the description prefixes here, such as 'Beetle - Plaster', are plain
        ' text and are not a separate column.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Horntail');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'House Centipede');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Ladybug');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Leaf-footed Bug');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Millipede');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Pillbug');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Plaster');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Silverfish');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Slug & Snail');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Sowbug');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' Some descriptions repeat a word from their prefix, such as 'Moth - Indian Meal Moth'.
        ' The text is stored exactly as written here, with no normalising.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Weevil - Strawberry Root');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - American Spider');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Weevil - Bean');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Weevil - Cowpea');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Cigarette');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Dried Fruit');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Drugstore');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Foreign Grain');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Moth - Indian Meal Moth');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Larder');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' 'Beetle - Sawtoothed & Merchant Grain' is 36 characters and 'Moth - Mediterranean Flour
        ' Moth' is 31, both within the nvarchar(50) limit.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Moth - Mediterranean Flour Moth');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Red or Confused Flour');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Weevil - Rice & Granary Weevils');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Sawtoothed & Merchant Grain');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Shiny Spider');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Beetle - Warehouse & Cabinet');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Mouse - Deer');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Mouse - House');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Rat - Norway');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Rat - Pack');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' Ten more 'TP' rows, moving from rodents to spiders.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Rat - Roof');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Vole');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Mouse - White-footed Mouse');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Black Widow');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Brown Recluse');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Cellar');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Crab');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Domestic House');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Funnelweb');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Garden');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' This batch has eight statements; 'Spider - Spiny-backed Orb Weaver' is 32 characters.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Ground');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Hobo');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - House');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Jumping');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Spiny-backed Orb Weaver');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Tarantula');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Wolf');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Spider - Yellow Sac');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' These names need no escaping because none contains an apostrophe.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Africanized Honeybee');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Bald-faced Hornet');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Lice - Bird');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Bumblebee');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Carpenter Bee');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Cat Flea');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'European Hornet');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Fire Ant');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Honeybee');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Lice - Human Head');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' Ten statements; the '(Crab)' suffix is part of the stored description.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Kissing Bug');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Paper Wasp');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Lice - Pubic (Crab)');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Scorpion');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Yellow Jacket');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Termite - Dampwood');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Termite - Drywood');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Termite - Formosan Subterranean');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Termite - Subterranean');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Tick - American Dog');")

        m_Target.Execute_Sql(sb.ToString)

        sb = New StringBuilder

        ' The last batch has six statements and brings the 'TP' total to 131.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Mite - Bird');")
        ' At 43 characters this is the longest seeded value, seven short of the nvarchar(50)
        ' limit.
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Tick - Black-legged Tick (a.k.a. Deer Tick)');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Tick - Brown Dog');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Mite - Clover');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Tick - Lone Star');")
        sb.AppendLine("insert into tblIPMIntegration (IPMGrouping, IPMDescription) values ('TP', 'Tick - Soft');")

        ' Eighteenth and final call. If any earlier Execute_Sql call throws, the batches after it
        ' are never sent, while the ones before it have already gone to the target.
        m_Target.Execute_Sql(sb.ToString)
    End Sub


End Class
