''' <summary>
''' Defines the upgraded tblSetupUDF table and how its data comes from the source database.
''' Create_Table_Sql returns a T-SQL script for a table with an identity key, two flag columns,
''' seven tab-caption columns and fifteen numbered groups of twelve columns each. Select_Data_Sql
''' reads the matching values from the source tables tblSetup and tblSetup2. Get_Field_List runs
''' that same query against m_Source and maps each result column to the target column of the same
''' name. Insert_Initial_Data writes one default row straight into m_Target.
''' </summary>
Public Class tblSetupUDF
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblSetupUDF", pSource, pTarget)

        ' These names go to the base class's dependency lists; the class itself does not use them
        ' again.
        DependentProcs.Add("uspCheckRequiredFields")
        DependentTriggers.Add("trgSetupUDF")
    End Sub

    ''' <summary>
    ''' Builds the CREATE TABLE script as one string of statements separated by semicolons;
    ''' pCheckVerision does not affect the output.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder

        ' Drop_Object runs while the script is being built, before any CREATE is executed, so just
        ' asking for the script calls it.
        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblSetupUDF](")
        sb.AppendLine("    [Id] [int] IDENTITY(1,1) NOT NULL,")
        sb.AppendLine("    [UseDropdown] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_UseDropdown] DEFAULT ((0)),")
        sb.AppendLine("    [PUDFtoCUDF] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_PUDFtoCUDF] DEFAULT ((0)),")
        sb.AppendLine("    [CUDFTab] [nvarchar](50) NULL,")
        sb.AppendLine("    [JUDFTab] [nvarchar](50) NULL,")
        sb.AppendLine("    [PUDFTab] [nvarchar](50) NULL,")
        sb.AppendLine("    [EUDFTab] [nvarchar](50) NULL,")
        sb.AppendLine("    [AUUDFTab] [nvarchar](50) NULL,")
        sb.AppendLine("    [JItemUDFTab] [nvarchar](50) NULL,")
        sb.AppendLine("    [PJItemUDFTab] [nvarchar](50) NULL,")
        ' Each loop writes twelve columns numbered 1 to 12. The fifteen loops give 180 columns,
        ' and with Id, the two flags and seven tab columns the table has 190. Every generated line
        ' ends in a comma, which is correct only because the primary key constraint always
        ' follows.
        For i = 1 To 12
            sb.AppendLine("    [CUDF" & i.ToString & "] [nvarchar](50) NULL,")
        Next
        For i = 1 To 12
            ' Required-flag columns are NOT NULL with a named default of 0. For example, i = 3
            ' gives "[ReqCUDF3] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_ReqCUDF3] DEFAULT
            ' ((0)),". Each constraint name carries the number, so all of them stay unique.
            sb.AppendLine("    [ReqCUDF" & i.ToString & "] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_ReqCUDF" & i.ToString & "] DEFAULT ((0)),")
        Next
        For i = 1 To 12
            sb.AppendLine("    [JUDF" & i.ToString & "] [nvarchar](50) NULL,")
        Next
        For i = 1 To 12
            sb.AppendLine("    [ReqJUDF" & i.ToString & "] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_ReqJUDF" & i.ToString & "] DEFAULT ((0)),")
        Next
        For i = 1 To 12
            ' This group has no matching column in Select_Data_Sql or Get_Field_List, so its
            ' columns get only their default of 0.
            sb.AppendLine("    [ReqiFleetJUDF" & i.ToString & "] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_ReqiFleetJUDF" & i.ToString & "] DEFAULT ((0)),")
        Next
        For i = 1 To 12
            sb.AppendLine("    [PUDF" & i.ToString & "] [nvarchar](50) NULL,")
        Next
        For i = 1 To 12
            sb.AppendLine("    [ReqPUDF" & i.ToString & "] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_ReqPUDF" & i.ToString & "] DEFAULT ((0)),")
        Next
        For i = 1 To 12
            sb.AppendLine("    [EUDF" & i.ToString & "] [nvarchar](50) NULL,")
        Next
        For i = 1 To 12
            sb.AppendLine("    [ReqEUDF" & i.ToString & "] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_ReqEUDF" & i.ToString & "] DEFAULT ((0)),")
        Next
        For i = 1 To 12
            sb.AppendLine("    [AUUDF" & i.ToString & "] [nvarchar](50) NULL,")
        Next
        For i = 1 To 12
            sb.AppendLine("    [ReqAUUDF" & i.ToString & "] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_ReqAUUDF" & i.ToString & "] DEFAULT ((0)),")
        Next
        For i = 1 To 12
            sb.AppendLine("    [JItemUDF" & i.ToString & "] [nvarchar](50) NULL,")
        Next
        For i = 1 To 12
            sb.AppendLine("    [ReqJItemUDF" & i.ToString & "] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_ReqJItemUDF" & i.ToString & "] DEFAULT ((0)),")
        Next
        For i = 1 To 12
            sb.AppendLine("    [PJItemUDF" & i.ToString & "] [nvarchar](50) NULL,")
        Next
        For i = 1 To 12
            sb.AppendLine("    [ReqPJItemUDF" & i.ToString & "] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDF_ReqPJItemUDF" & i.ToString & "] DEFAULT ((0)),")
        Next

        sb.AppendLine("    CONSTRAINT [PK_tblSetupUDF] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        Create_Table_Sql = sb.ToString

    End Function

    ''' <summary>
    ''' Selects the source values that feed the new table. UseDropdown, Id and the ReqiFleetJUDF
    ''' columns are not selected.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String

        Dim sb As New System.Text.StringBuilder
        ' Columns come from both aliases. The prospect, customer and job tab and value columns are
        ' read from s, and the rest are read from s2.
        sb.AppendLine("SELECT s.PUDFtoCUDF, s.CUDFTab, s.JUDFTab, s.PUDFTab, s2.EUDFTab, s2.AUUDFTab, s2.JItemUDFTab, s2.PJItemUDFTab, ")
        sb.AppendLine("    s.CUDF1, s.CUDF2, s.CUDF3, s.CUDF4, s.CUDF5, s.CUDF6, s.CUDF7, s.CUDF8, s.CUDF9, s.CUDF10, s.CUDF11, s.CUDF12, ")
        sb.AppendLine("    s2.ReqCUDF1, s2.ReqCUDF2, s2.ReqCUDF3, s2.ReqCUDF4, s2.ReqCUDF5, s2.ReqCUDF6, s2.ReqCUDF7, s2.ReqCUDF8, s2.ReqCUDF9, s2.ReqCUDF10, s2.ReqCUDF11, s2.ReqCUDF12, ")
        sb.AppendLine("    s.JUDF1, s.JUDF2, s.JUDF3, s.JUDF4, s.JUDF5, s.JUDF6, s.JUDF7, s.JUDF8, s.JUDF9, s.JUDF10, s.JUDF11, s.JUDF12, ")
        sb.AppendLine("    s2.ReqJUDF1, s2.ReqJUDF2, s2.ReqJUDF3, s2.ReqJUDF4, s2.ReqJUDF5, s2.ReqJUDF6, s2.ReqJUDF7, s2.ReqJUDF8, s2.ReqJUDF9, s2.ReqJUDF10, s2.ReqJUDF11, s2.ReqJUDF12, ")
        sb.AppendLine("    s.PUDF1, s.PUDF2, s.PUDF3, s.PUDF4, s.PUDF5, s.PUDF6, s.PUDF7, s.PUDF8, s.PUDF9, s.PUDF10, s.PUDF11, s.PUDF12, ")
        sb.AppendLine("    s2.ReqPUDF1, s2.ReqPUDF2, s2.ReqPUDF3, s2.ReqPUDF4, s2.ReqPUDF5, s2.ReqPUDF6, s2.ReqPUDF7, s2.ReqPUDF8, s2.ReqPUDF9, s2.ReqPUDF10, s2.ReqPUDF11, s2.ReqPUDF12, ")
        sb.AppendLine("    s2.EUDF1, s2.EUDF2, s2.EUDF3, s2.EUDF4, s2.EUDF5, s2.EUDF6, s2.EUDF7, s2.EUDF8, s2.EUDF9, s2.EUDF10, s2.EUDF11, s2.EUDF12, ")
        sb.AppendLine("    s2.ReqEUDF1, s2.ReqEUDF2, s2.ReqEUDF3, s2.ReqEUDF4, s2.ReqEUDF5, s2.ReqEUDF6, s2.ReqEUDF7, s2.ReqEUDF8, s2.ReqEUDF9, s2.ReqEUDF10, s2.ReqEUDF11, s2.ReqEUDF12, ")
        sb.AppendLine("    s2.AUUDF1, s2.AUUDF2, s2.AUUDF3, s2.AUUDF4, s2.AUUDF5, s2.AUUDF6, s2.AUUDF7, s2.AUUDF8, s2.AUUDF9, s2.AUUDF10, s2.AUUDF11, s2.AUUDF12, ")
        sb.AppendLine("    s2.ReqAUUDF1, s2.ReqAUUDF2, s2.ReqAUUDF3, s2.ReqAUUDF4, s2.ReqAUUDF5, s2.ReqAUUDF6, s2.ReqAUUDF7, s2.ReqAUUDF8, s2.ReqAUUDF9, s2.ReqAUUDF10, s2.ReqAUUDF11, s2.ReqAUUDF12, ")
        sb.AppendLine("    s2.JItemUDF1, s2.JItemUDF2, s2.JItemUDF3, s2.JItemUDF4, s2.JItemUDF5, s2.JItemUDF6, s2.JItemUDF7, s2.JItemUDF8, s2.JItemUDF9, s2.JItemUDF10, s2.JItemUDF11, s2.JItemUDF12, ")
        sb.AppendLine("    s2.ReqJItemUDF1, s2.ReqJItemUDF2, s2.ReqJItemUDF3, s2.ReqJItemUDF4, s2.ReqJItemUDF5, s2.ReqJItemUDF6, s2.ReqJItemUDF7, s2.ReqJItemUDF8, s2.ReqJItemUDF9, s2.ReqJItemUDF10, s2.ReqJItemUDF11, s2.ReqJItemUDF12, ")
        sb.AppendLine("    s2.PJItemUDF1, s2.PJItemUDF2, s2.PJItemUDF3, s2.PJItemUDF4, s2.PJItemUDF5, s2.PJItemUDF6, s2.PJItemUDF7, s2.PJItemUDF8, s2.PJItemUDF9, s2.PJItemUDF10, s2.PJItemUDF11, s2.PJItemUDF12, ")
        sb.AppendLine("    s2.ReqPJItemUDF1, s2.ReqPJItemUDF2, s2.ReqPJItemUDF3, s2.ReqPJItemUDF4, s2.ReqPJItemUDF5, s2.ReqPJItemUDF6, s2.ReqPJItemUDF7, s2.ReqPJItemUDF8, s2.ReqPJItemUDF9, s2.ReqPJItemUDF10, s2.ReqPJItemUDF11, s2.ReqPJItemUDF12")
        ' The comma join is a cross join, so the result has (rows in tblSetup) × (rows in
        ' tblSetup2) rows. One row in each gives one row, and two rows in tblSetup with one in
        ' tblSetup2 gives two rows.
        sb.AppendLine("FROM tblSetup AS s, tblSetup2 AS s2;")
        Select_Data_Sql = sb.ToString

    End Function

    ''' <summary>
    ''' Builds the field map from the result-set schema, not from a fixed list, so it always matches
    ''' the columns of the query.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        Dim fields As New Hashtable

        Dim sb As New System.Text.StringBuilder
        ' The query text must match Select_Data_Sql exactly. If only one copy changes, the field
        ' map and the selected data no longer match.
        sb.AppendLine("SELECT s.PUDFtoCUDF, s.CUDFTab, s.JUDFTab, s.PUDFTab, s2.EUDFTab, s2.AUUDFTab, s2.JItemUDFTab, s2.PJItemUDFTab, ")
        sb.AppendLine("    s.CUDF1, s.CUDF2, s.CUDF3, s.CUDF4, s.CUDF5, s.CUDF6, s.CUDF7, s.CUDF8, s.CUDF9, s.CUDF10, s.CUDF11, s.CUDF12, ")
        sb.AppendLine("    s2.ReqCUDF1, s2.ReqCUDF2, s2.ReqCUDF3, s2.ReqCUDF4, s2.ReqCUDF5, s2.ReqCUDF6, s2.ReqCUDF7, s2.ReqCUDF8, s2.ReqCUDF9, s2.ReqCUDF10, s2.ReqCUDF11, s2.ReqCUDF12, ")
        sb.AppendLine("    s.JUDF1, s.JUDF2, s.JUDF3, s.JUDF4, s.JUDF5, s.JUDF6, s.JUDF7, s.JUDF8, s.JUDF9, s.JUDF10, s.JUDF11, s.JUDF12, ")
        sb.AppendLine("    s2.ReqJUDF1, s2.ReqJUDF2, s2.ReqJUDF3, s2.ReqJUDF4, s2.ReqJUDF5, s2.ReqJUDF6, s2.ReqJUDF7, s2.ReqJUDF8, s2.ReqJUDF9, s2.ReqJUDF10, s2.ReqJUDF11, s2.ReqJUDF12, ")
        sb.AppendLine("    s.PUDF1, s.PUDF2, s.PUDF3, s.PUDF4, s.PUDF5, s.PUDF6, s.PUDF7, s.PUDF8, s.PUDF9, s.PUDF10, s.PUDF11, s.PUDF12, ")
        sb.AppendLine("    s2.ReqPUDF1, s2.ReqPUDF2, s2.ReqPUDF3, s2.ReqPUDF4, s2.ReqPUDF5, s2.ReqPUDF6, s2.ReqPUDF7, s2.ReqPUDF8, s2.ReqPUDF9, s2.ReqPUDF10, s2.ReqPUDF11, s2.ReqPUDF12, ")
        sb.AppendLine("    s2.EUDF1, s2.EUDF2, s2.EUDF3, s2.EUDF4, s2.EUDF5, s2.EUDF6, s2.EUDF7, s2.EUDF8, s2.EUDF9, s2.EUDF10, s2.EUDF11, s2.EUDF12, ")
        sb.AppendLine("    s2.ReqEUDF1, s2.ReqEUDF2, s2.ReqEUDF3, s2.ReqEUDF4, s2.ReqEUDF5, s2.ReqEUDF6, s2.ReqEUDF7, s2.ReqEUDF8, s2.ReqEUDF9, s2.ReqEUDF10, s2.ReqEUDF11, s2.ReqEUDF12, ")
        sb.AppendLine("    s2.AUUDF1, s2.AUUDF2, s2.AUUDF3, s2.AUUDF4, s2.AUUDF5, s2.AUUDF6, s2.AUUDF7, s2.AUUDF8, s2.AUUDF9, s2.AUUDF10, s2.AUUDF11, s2.AUUDF12, ")
        sb.AppendLine("    s2.ReqAUUDF1, s2.ReqAUUDF2, s2.ReqAUUDF3, s2.ReqAUUDF4, s2.ReqAUUDF5, s2.ReqAUUDF6, s2.ReqAUUDF7, s2.ReqAUUDF8, s2.ReqAUUDF9, s2.ReqAUUDF10, s2.ReqAUUDF11, s2.ReqAUUDF12, ")
        sb.AppendLine("    s2.JItemUDF1, s2.JItemUDF2, s2.JItemUDF3, s2.JItemUDF4, s2.JItemUDF5, s2.JItemUDF6, s2.JItemUDF7, s2.JItemUDF8, s2.JItemUDF9, s2.JItemUDF10, s2.JItemUDF11, s2.JItemUDF12, ")
        sb.AppendLine("    s2.ReqJItemUDF1, s2.ReqJItemUDF2, s2.ReqJItemUDF3, s2.ReqJItemUDF4, s2.ReqJItemUDF5, s2.ReqJItemUDF6, s2.ReqJItemUDF7, s2.ReqJItemUDF8, s2.ReqJItemUDF9, s2.ReqJItemUDF10, s2.ReqJItemUDF11, s2.ReqJItemUDF12, ")
        sb.AppendLine("    s2.PJItemUDF1, s2.PJItemUDF2, s2.PJItemUDF3, s2.PJItemUDF4, s2.PJItemUDF5, s2.PJItemUDF6, s2.PJItemUDF7, s2.PJItemUDF8, s2.PJItemUDF9, s2.PJItemUDF10, s2.PJItemUDF11, s2.PJItemUDF12, ")
        sb.AppendLine("    s2.ReqPJItemUDF1, s2.ReqPJItemUDF2, s2.ReqPJItemUDF3, s2.ReqPJItemUDF4, s2.ReqPJItemUDF5, s2.ReqPJItemUDF6, s2.ReqPJItemUDF7, s2.ReqPJItemUDF8, s2.ReqPJItemUDF9, s2.ReqPJItemUDF10, s2.ReqPJItemUDF11, s2.ReqPJItemUDF12")
        sb.AppendLine("FROM tblSetup AS s, tblSetup2 AS s2;")

        ' The full cross-join query runs against the source here, but only its column metadata is
        ' used.
        Using dt As DataTable = m_Source.Execute_DataTable(sb.ToString)
            For Each col As DataColumn In dt.Columns
                ' Result column names carry no s. or s2. prefix, so each key is the bare name,
                ' such as CUDF1. Hashtable.Add throws if a name repeats.
                fields.Add(col.ColumnName, New TxField(col.ColumnName, col.ColumnName))
            Next
        End Using

        Return fields

    End Function

    ''' <summary>
    ''' Seeds the target with one setup row, written through m_Target rather than the mapping.
    ''' </summary>
    Public Overrides Sub Insert_Initial_Data()

        Dim sb As New System.Text.StringBuilder

        ' Values match the column list by position, so PUDFTab gets 'My Prospect Fields' even
        ' though it comes before CUDFTab. PJItemUDFTab is not listed and stays NULL. All numbered
        ' text columns stay NULL, and all Req columns take their default of 0.
        sb.AppendLine("insert into tblSetupUDF (UseDropdown, PUDFtoCUDF, PUDFTab, CUDFTab, JUDFTab, EUDFTab, AUUDFTab, JItemUDFTab)")
        ' The value -1 is stored in both smallint flag columns, UseDropdown and PUDFtoCUDF.
        sb.AppendLine("values (-1, -1, 'My Prospect Fields', 'My Customer Fields', 'My Job Fields', 'My Equipment Fields', 'My Asset Usage Fields', 'My Job Item Fields')")

        m_Target.Execute_Sql(sb.ToString)

    End Sub

End Class
