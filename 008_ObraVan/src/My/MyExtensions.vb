Imports MiroRia.Data

Namespace My
    ''' <summary>
    ''' The part's shared state and helpers: the SQL Server connection that the front end hands in
    ''' (QBFunctions, UploadFiles, SSCopyXML set ConnectionString; every other class reads it), the
    ''' Access temporary database, message boxes, icons and resources.
    ''' </summary>
    <HideModuleName()>
    Public Module MyExtensions
        Private m_ConnectionString As String = String.Empty

        ''' <summary>
        ''' The front end passes its ODBC connection string; it is kept as a SqlClient connection
        ''' string. A string that is already a SqlClient one is kept as it is.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return m_ConnectionString
            End Get
            Set(value As String)
                If value Is Nothing Then value = String.Empty
                If value.StartsWith("ODBC;", StringComparison.OrdinalIgnoreCase) Then value = value.Substring(5)
                If value.IndexOf("DRIVER=", StringComparison.OrdinalIgnoreCase) >= 0 _
                    OrElse value.IndexOf("DSN=", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    value = Database.SQLServer_ODBC_to_OLEDB(value)
                End If
                m_ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property DatabaseType As DataObject.DATABASE_TYPE
            Get
                Return DataObject.DATABASE_TYPE.SQL
            End Get
        End Property

        Public Function Get_Database() As Database
            Return New Database(DatabaseType, ConnectionString)
        End Function

        Public Function Get_DataObject() As DataObject
            Return New DataObject(DatabaseType, ConnectionString)
        End Function

        ''' <summary>
        ''' The front end's temporary Access database: an ODBC connection string goes through ODBC
        ''' (one whose driver is SQL Server through SqlClient, as ConnectionString does), anything
        ''' else is taken as the database file.
        ''' </summary>
        Public Function GetAccessTempDatabase(pConnectionString As String) As Database
            If pConnectionString.StartsWith("ODBC;", StringComparison.OrdinalIgnoreCase) Then pConnectionString = pConnectionString.Substring(5)
            If pConnectionString.IndexOf("DRIVER=", StringComparison.OrdinalIgnoreCase) >= 0 _
                OrElse pConnectionString.IndexOf("DSN=", StringComparison.OrdinalIgnoreCase) >= 0 Then
                If pConnectionString.IndexOf("SQL Server", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Return New Database(DataObject.DATABASE_TYPE.SQL, Database.SQLServer_ODBC_to_OLEDB(pConnectionString))
                End If
                Return New Database(DataObject.DATABASE_TYPE.ODBC, pConnectionString)
            End If
            Return New Database(DataObject.DATABASE_TYPE.MSAccess, pConnectionString)
        End Function

        ''' <summary>
        ''' A new id in the braced form Access stores in its GUID columns.
        ''' </summary>
        Public Function GetAccessNewGuid() As String
            Return Guid.NewGuid.ToString("B").ToUpper
        End Function

        Public ReadOnly Property TLSVersion As Net.SecurityProtocolType
            Get
                Return Net.SecurityProtocolType.Tls12
            End Get
        End Property

        Public Function StringToGuid(value As String) As Guid
            Try
                If String.IsNullOrEmpty(value) Then Return Nothing
                Return New Guid(value)
            Catch ex As FormatException
                Return Nothing
            End Try
        End Function

        Public Function MsgBox(pText As String, pButtons As MessageBoxButtons, pIcon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(pText, System.Windows.Forms.Application.ProductName, pButtons, pIcon)
        End Function

        Public ReadOnly Property ApplicationIcon As Icon
            Get
                Return Icon.ExtractAssociatedIcon(System.Windows.Forms.Application.ExecutablePath)
            End Get
        End Property

        ''' <summary>
        ''' Art shipped in the assembly, found by the end of its manifest name (e.g. "Close.ico").
        ''' </summary>
        Public Function Get_Resource_Icon(pName As String) As Icon
            Using s = get_Resource_Stream(pName)
                Return New Icon(s)
            End Using
        End Function

        Public Function Get_Resource_Bitmap(pName As String) As Bitmap
            Using s = get_Resource_Stream(pName)
                Return New Bitmap(s)
            End Using
        End Function

        Private Function get_Resource_Stream(pName As String) As IO.Stream
            Dim asm = GetType(MyExtensions).Assembly
            Dim name = asm.GetManifestResourceNames.First(Function(n) n.EndsWith(pName, StringComparison.OrdinalIgnoreCase))
            Return asm.GetManifestResourceStream(name)
        End Function

        ''' <summary>
        ''' True when the address answers at all (any HTTP status).
        ''' </summary>
        Public Function Connection_Is_Available(pUrl As String) As Boolean
            Try
                Dim req = Net.WebRequest.Create(pUrl)
                req.Timeout = 10000
                Using resp = req.GetResponse()
                End Using
                Return True
            Catch ex As Net.WebException
                Return ex.Response IsNot Nothing
            End Try
        End Function

        ''' <summary>
        ''' The address lines that hold text, joined by ", ".
        ''' </summary>
        Public Function AddressLineEx(ParamArray pLines() As String) As String
            Return String.Join(", ", pLines.Where(Function(l) Not String.IsNullOrWhiteSpace(l)).Select(Function(l) l.Trim))
        End Function

        ''' <summary>
        ''' Where Survey sends its requests; set by the caller that knows the service.
        ''' </summary>
        Public Property SurveyURL As String = String.Empty

        ''' <summary>
        ''' The Google OAuth application's client id and secret are hidden values that are not in
        ''' the repository: they hold none here.
        ''' </summary>
        Public ReadOnly Property GCIClientId As String
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property GCIClientSecret As String
            Get
                Return String.Empty
            End Get
        End Property
    End Module
End Namespace
