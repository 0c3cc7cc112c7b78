''' <summary>
''' Creates a uniquely named scratch table for customer rows on the given SQL Server connection, and
''' drops it again on disposal. The constructor first picks a random name, then drops any table that
''' already has that name, then creates the table. Both statements are built from the name, so it
''' must be set before either runs. Callers get the name through TableName so they can fill and
''' query the table. The connection must stay open until Dispose, which reuses the same drop
''' statement unless a module-level setting says to keep the table.
''' </summary>
Public Class tmpCustomerSync
    Implements IDisposable
    Public ReadOnly Property TableName As String
        Get
            Return m_CleanTableName
        End Get
    End Property

    Private m_CleanTableName As String
    Private m_Disposed As Boolean = False
    Private m_Connection As SqlClient.SqlConnection
    ''' <summary>
    ''' Shared by all instances and seeded from a new GUID's hash rather than the clock, so
    ''' instances created close together get different sequences; Random is not thread-safe, which
    ''' is why the constructor locks it.
    ''' </summary>
    Private Shared ReadOnly s_Random As New Random(Guid.NewGuid().GetHashCode())

    Sub New(pConnection As SqlClient.SqlConnection)
        m_Connection = pConnection
        SyncLock s_Random
            ' Next excludes its upper bound, so the suffix runs from 100 to 99999998, giving names
            ' such as tmpCustomerSync4821.
            m_CleanTableName = "tmpCustomerSync" & s_Random.Next(100, 99999999).ToString
        End SyncLock
        ' Dropping first clears any table left under the same name, for example one kept by an
        ' earlier instance, so the CREATE below does not fail on an existing object.
        Using LCommand As New SqlClient.SqlCommand(delete_Table_Sql, m_Connection)
            LCommand.ExecuteNonQuery()
        End Using
        Using LCommand As New SqlClient.SqlCommand(create_Table_Sql, m_Connection)
            LCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Builds a conditional DROP that runs only if sys.objects holds a user table (type U) of this
    ''' name in dbo, so it succeeds when the table is absent; both the constructor and Dispose use
    ''' it.
    ''' </summary>
    Private Function delete_Table_Sql() As String
        Dim lSB As New System.Text.StringBuilder
        lSB.AppendLine("IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & m_CleanTableName & "]') AND type in (N'U'))")
        lSB.AppendLine("DROP TABLE [dbo].[" & m_CleanTableName & "];")
        Return lSB.ToString
    End Function

    ''' <summary>
    ''' Every constraint name includes the table name, because constraint names must be unique
    ''' within a schema and several scratch tables may exist at once. CListID is the clustered
    ''' primary key, so inserting two rows with the same CListID fails.
    ''' </summary>
    Private Function create_Table_Sql() As String
        Dim lSB As New System.Text.StringBuilder
        lSB.AppendLine("SET ANSI_NULLS ON;")
        lSB.AppendLine("SET QUOTED_IDENTIFIER ON;")
        lSB.AppendLine("CREATE TABLE [dbo].[" & m_CleanTableName & "](")
        lSB.AppendLine("    [CListID] [nvarchar](4000) NOT NULL,")
        lSB.AppendLine("    [CEditSequence] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CParentRefID] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CName] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CFullName] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CClass] [nvarchar](4000) NULL,")
        ' When an insert omits this column it becomes -1, whereas the other smallint flag columns
        ' default to 0.
        lSB.AppendLine("    QboBillParentCustomer smallint not null constraint DF_" & m_CleanTableName & "_QboBillParentCustomer default (-1),")
        lSB.AppendLine("    [COpenBalance] [decimal](18, 4) NOT NULL CONSTRAINT [DF_" & m_CleanTableName & "_COpenBalance] DEFAULT ((0)),")
        lSB.AppendLine("    [CCompanyName] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSalutation] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CFirstName] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CMiddleName] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CLastName] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CBAddr1] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CBAddr2] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CBAddr3] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CBAddr4] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CBCity] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CBState] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CBPostalCode] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CBCountry] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSAddr1] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSAddr2] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSAddr3] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSAddr4] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSCity] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSState] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSPostalCode] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSCountry] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSShipToAddressName] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CPhone] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CAltPhone] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CFax] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CEMail] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CContact] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CAltContact] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CIsActive] [smallint] NOT NULL CONSTRAINT [DF_" & m_CleanTableName & "_CIsActive] DEFAULT ((0)),")
        lSB.AppendLine("    [CTypeRef] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CTermsRef] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CSalesRepRef] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CPreferredSendMethod] [nvarchar](4000) NOT NULL CONSTRAINT [DF_" & m_CleanTableName & "CPreferredSendMethod] DEFAULT ('None'),")
        lSB.AppendLine("    [CSalesTaxCodeRef] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CItemSalesTaxRef] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CResaleNumber] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CCreditLimit] [decimal](18, 4) NOT NULL CONSTRAINT [DF_" & m_CleanTableName & "_CCreditLimit] DEFAULT ((0)),")
        lSB.AppendLine("    [CJobStatus] [smallint] NOT NULL CONSTRAINT [DF_" & m_CleanTableName & "_CJobStatus] DEFAULT ((0)),")
        lSB.AppendLine("    [CJobStartDate] [datetime] NULL,")
        lSB.AppendLine("    [CJobProjEndDate] [datetime] NULL,")
        lSB.AppendLine("    [CJobEndDate] [datetime] NULL,")
        lSB.AppendLine("    [CJobDesc] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CJobTypeRef] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CNote] [nvarchar](max) NULL,")
        lSB.AppendLine("    [SchedRecurDesc] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CPriceLevel] [nvarchar](4000) NULL,")
        lSB.AppendLine("    [CAccountNumber] [nvarchar](4000) NULL,")
        ' Each inserted row starts with 0 here unless the insert supplies a value.
        lSB.AppendLine("    [AlreadyInDatabase] [smallint] NOT NULL CONSTRAINT [DF_" & m_CleanTableName & "_AlreadyInDatabase] DEFAULT ((0)),")
        lSB.AppendLine("    CONSTRAINT [PK_" & m_CleanTableName & "] PRIMARY KEY CLUSTERED ([CListID] Asc)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
        Return lSB.ToString
    End Function

    ''' <summary>
    ''' The drop runs at most once per instance, because m_Disposed is set after the first call
    ''' whether or not the table was dropped. The disposing argument is not read.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not m_Disposed Then
            ' When KeepTmpCustomerSync is set the table stays in the database; a later instance
            ' that draws the same name drops it in its constructor.
            If Not MyQbo.MyQboModule.KeepTmpCustomerSync Then
                Using LCommand As New SqlClient.SqlCommand(delete_Table_Sql, m_Connection)
                    LCommand.ExecuteNonQuery()
                End Using
            End If
        End If
        m_Disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' method
        Dispose(True)
        ' Tells the runtime to skip finalization for this object, since its cleanup has already
        ' run.
        GC.SuppressFinalize(Me)
    End Sub
End Class
