Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Class to wrap SqlDataReader object
''' </summary>
Public Class DataReaderHelper
    ''' <summary>
    ''' This class never closes or disposes the reader; whoever created it does.
    ''' </summary>
    Private mDr As SqlDataReader
    ''' <summary>
    ''' Ordinals are cached by name, ignoring case. The cache is cleared by NextResult, so each
    ''' result set looks up its own ordinals.
    ''' </summary>
    Private ColumnIndexes As New Dictionary(Of String, Integer)(25, StringComparer.OrdinalIgnoreCase)

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="dr"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal dr As SqlDataReader)
        mDr = dr
    End Sub

    ''' <summary>
    ''' Moving to the next result set clears the ordinal cache.
    ''' </summary>
    Public Function NextResult() As Boolean
        ColumnIndexes.Clear()
        Return mDr.NextResult()
    End Function

    ''' <summary>
    ''' Return true if another record exists and advances the reader one record.
    ''' </summary>
    ''' <returns></returns>
    Public Function Read() As Boolean
        ' Remembers the outcome so callers can check whether the reader is on a row without
        ' advancing it.
        mLastReadResult = mDr.Read()
        Return mLastReadResult
    End Function

    Private mLastReadResult As Boolean
    Public ReadOnly Property LastReadResult() As Boolean
        Get
            Return mLastReadResult
        End Get
    End Property

    ''' <summary>
    ''' GetOrdinal
    ''' </summary>
    ''' <param name="colName"></param>
    ''' <returns></returns>
    ''' <remarks>Will throw an exception if column does not exist!</remarks>
    Public Function GetOrdinal(ByVal colName As String) As Integer
        ' The reader is asked only on the first lookup. An unknown name throws from the reader and
        ' nothing is cached.
        If Not ColumnIndexes.ContainsKey(colName) Then
            Dim index As Integer = mDr.GetOrdinal(colName)
            ColumnIndexes.Add(colName, index)
        End If
        Return ColumnIndexes(colName)
    End Function

    ''' <summary>
    ''' IsDBNull
    ''' </summary>
    ''' <param name="colName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsDbNull(ByVal colName As String) As Boolean
        Dim ordinal As Integer = GetOrdinal(colName)
        Return mDr.IsDBNull(ordinal)
    End Function


    ''' <summary>
    ''' SqlDataReader Item for Column Name
    ''' </summary>
    ''' <param name="colName">Column Name</param>
    ''' <value>Value of column</value>
    ''' <returns>Object</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal colName As String) As Object
        Get
            Dim ordinal As Integer = GetOrdinal(colName)
            Return mDr.Item(ordinal)
        End Get
    End Property

    ''' <summary>
    ''' SqlDataReader Item for Column Index
    ''' </summary>
    ''' <param name="colIndex">Column Index</param>
    ''' <value>Value of column</value>
    ''' <returns>Object</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal colIndex As Integer) As Object
        Get
            Return mDr.Item(colIndex)
        End Get
    End Property

    ''' <summary>
    ''' SqlDataReader GetString method
    ''' </summary>
    ''' <param name="colName">Column Name</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function GetString(ByVal colName As String) As String
        Dim ordinal As Integer = GetOrdinal(colName)
        Return mDr.GetString(ordinal)
    End Function

    ''' <summary>
    ''' Automatically Checks For IsDBNull of column value and returns Nothing if IsDBNull.
    ''' </summary>
    ''' <param name="colName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetStringOrNothing(ByVal colName As String) As String
        Dim ordinal As Integer = GetOrdinal(colName)

        If mDr.IsDBNull(ordinal) Then
            Return Nothing
        Else
            Return mDr.GetString(ordinal)
        End If
    End Function

    ''' <summary>
    ''' Automatically Checks For IsDBNull of column value and returns String.Empty if IsDBNull.
    ''' </summary>
    ''' <param name="colName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetStringOrEmpty(ByVal colName As String) As String
        Dim ordinal As Integer = GetOrdinal(colName)

        If mDr.IsDBNull(ordinal) Then
            Return String.Empty
        Else
            Return mDr.GetString(ordinal)
        End If
    End Function

    ''' <summary>
    ''' A null or whitespace-only value leaves s unchanged and returns False.
    ''' </summary>
    Public Function AssignStringIfNotWhiteSpace(ByVal colName As String, ByRef s As String) As Boolean
        Dim v As String = GetStringOrEmpty(colName)
        If Not String.IsNullOrWhiteSpace(v) Then
            s = v
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' GetDouble does not convert, so the column must be float; real or decimal columns throw
    ''' InvalidCastException.
    ''' </summary>
    Public Function AssignFloatIfNotNull(ByVal colName As String, ByRef d As Double) As Boolean
        Dim ordinal As Integer = GetOrdinal(colName)
        If Not mDr.IsDBNull(ordinal) Then
            d = mDr.GetDouble(ordinal)
            Return True
        End If
        Return False
    End Function

    Public Function AssignDecimalIfNotNull(ByVal colName As String, ByRef d As Decimal) As Boolean
        Dim ordinal As Integer = GetOrdinal(colName)
        If Not mDr.IsDBNull(ordinal) Then
            d = mDr.GetDecimal(ordinal)
            Return True
        End If
        Return False
    End Function

    Public Function AssignDateIfNotNull(ByVal colName As String, ByRef d As Date) As Boolean
        Dim ordinal As Integer = GetOrdinal(colName)
        If Not mDr.IsDBNull(ordinal) Then
            d = mDr.GetDateTime(ordinal)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The column must be int; smallint or bigint columns throw InvalidCastException.
    ''' </summary>
    Public Function AssignIntegerIfNotNull(ByVal colName As String, ByRef d As Integer) As Boolean
        Dim ordinal As Integer = GetOrdinal(colName)
        If Not mDr.IsDBNull(ordinal) Then
            d = mDr.GetInt32(ordinal)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' SqlDataReader GetInt16 method
    ''' </summary>
    ''' <param name="colName">Column Name</param>
    ''' <returns>Int32 or Integer.MinValue if IsDbNull</returns>
    ''' <remarks></remarks>
    Public Function GetInt16orIntMin(ByVal colName As String) As Integer
        ' Integer.MinValue stands for null because a smallint can never hold it (its minimum is
        ' -32768).
        Dim ordinal As Integer = GetOrdinal(colName)
        If mDr.IsDBNull(ordinal) Then
            Return Integer.MinValue
        End If
        Return mDr.GetInt16(ordinal)
    End Function

    ''' <summary>
    ''' SqlDataReader GetInt16 method
    ''' </summary>
    ''' <param name="colName">Column Name</param>
    ''' <returns>Int32</returns>
    ''' <remarks></remarks>
    Public Function GetInt16(ByVal colName As String) As Integer
        Dim ordinal As Integer = GetOrdinal(colName)
        Return mDr.GetInt16(ordinal)
    End Function

    ''' <summary>
    ''' SqlDataReader GetInt32 method
    ''' </summary>
    ''' <param name="colName">Column Name</param>
    ''' <returns>Int32</returns>
    ''' <remarks></remarks>
    Public Function GetInt32(ByVal colName As String) As Integer
        Dim ordinal As Integer = GetOrdinal(colName)
        Return mDr.GetInt32(ordinal)
    End Function

    ''' <summary>
    ''' SqlDataReader GetDateTime method
    ''' </summary>
    ''' <param name="colName">Column Name</param>
    ''' <returns>DateTime</returns>
    ''' <remarks></remarks>
    Public Function GetDateTime(ByVal colName As String) As Date
        Dim ordinal As Integer = GetOrdinal(colName)
        Return mDr.GetDateTime(ordinal)
    End Function

    ''' <summary>
    ''' SqlDataReader GetDateTimeOrDateMin method
    ''' </summary>
    ''' <param name="colName">Column Name</param>
    ''' <returns>DateTime or DateTime.MinValue if IsDbNull</returns>
    ''' <remarks></remarks>
    Public Function GetDateTimeOrDateMin(ByVal colName As String) As DateTime
        ' DateTime.MinValue stands for null, so a stored value equal to it cannot be told apart
        ' from null.
        Dim ordinal As Integer = GetOrdinal(colName)
        If mDr.IsDBNull(ordinal) Then
            Return DateTime.MinValue
        End If
        Return mDr.GetDateTime(ordinal)
    End Function

    ''' <summary>
    ''' SqlDataReader GetDecimal method
    ''' </summary>
    ''' <param name="colName">Column Name</param>
    ''' <returns>Decimal</returns>
    ''' <remarks>It is up to you to handle DbNull values.</remarks>
    Public Function GetDecimal(ByVal colName As String) As Decimal
        Dim ordinal As Integer = GetOrdinal(colName)
        Return mDr.GetDecimal(ordinal)
    End Function

    ''' <summary>
    ''' GetGuid method for handling unique identifier columns.
    ''' </summary>
    ''' <param name="colName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGuid(ByVal colName As String) As Guid
        Dim ordinal As Integer = GetOrdinal(colName)
        Return mDr.GetGuid(ordinal)
    End Function

#Region "Data Trasfer"

    ''' <summary>
    ''' Data type passed via reader helper does not match MiroRia.Data because of limitiations of data reader.
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum DATA_TYPE
        ''' <summary>Record pass will be Integer data type </summary>
        typInteger = 1
        ''' <summary>Record pass will be Single or Double data type </summary>
        typFloat = 2
        ''' <summary>Record pass will be Date data type </summary>
        typDate = 3
        ''' <summary>Record pass will be String data type 255 or less</summary>
        typText = 4
        ''' <summary>Record pass will be String data type greated than 255</summary>
        typMemo = 5

    End Enum

    ''' <summary>
    ''' These are shared and public. Changing one changes the text format for every caller and for
    ''' whatever parses it.
    ''' </summary>
    Public Shared RecordDelimiter As String = "|!|"
    Public Shared FieldDelimiter As String = "|||"
    Public Shared RecordsetDelimiter As String = "|?|"

    'This creates a string from a data reader
    Public Shared Function dataReader_To_String(ByVal pDr As SqlDataReader) As String
        'REQUIRES FOR THIS TO WORK is for the calling driver must loop through recorsets with NextResult
        'so simply doing a pDr.HasRows if we do not loop through the records the reader will dispose 
        'but will leave the reader in a state that the .Close() is not needed by the calling code if that occurs
        'once the function Dispose is used the connection object cannot be used again unless it is reinitialized
        'if you must continue to use the connection there is a serious logic error in the code when this occurs


        Dim tStrngHdr As New StringBuilder()
        ' Output holds column names, then "type,size" pairs, then one line per row, each line
        ' ending with RecordDelimiter. For example, columns Id int and Name nvarchar(50) with one
        ' row give "Id|||Name|!|1,1|||4,50|!|7|||abc|!|".
        Dim tStrngTyp As New StringBuilder()
        Dim MaxBufferLen As Integer
        Dim tOutPut As StringBuilder

        Using pSchemaTable As DataTable = pDr.GetSchemaTable()
            tStrngHdr.EnsureCapacity(pSchemaTable.Rows.Count * 20)
            tStrngTyp.EnsureCapacity(pSchemaTable.Rows.Count * 9)
            Dim tDType As DATA_TYPE
            Dim intSize As Integer
            For ix As Integer = 0 To pSchemaTable.Rows.Count - 1
                Dim typ As Type = DirectCast(pSchemaTable.Rows(ix).Item("DataType"), Type)
                ' The match uses the .NET type name. Other value types such as Decimal, Double or
                ' TimeSpan fall through to typFloat.
                Select Case typ.Name.ToLower()
                    Case "guid"
                        tDType = DATA_TYPE.typText
                        intSize = 40
                    Case "datetime"
                        tDType = DATA_TYPE.typDate
                        intSize = 20
                    Case "int16"
                        tDType = DATA_TYPE.typInteger
                        intSize = 1
                    Case "int32"
                        tDType = DATA_TYPE.typInteger
                        intSize = 1
                    Case "int64"
                        tDType = DATA_TYPE.typInteger
                        intSize = 1
                    Case "boolean"
                        tDType = DATA_TYPE.typInteger
                        intSize = 1
                    Case "byte"
                        tDType = DATA_TYPE.typInteger
                        intSize = 1
                    Case "uint16"
                        tDType = DATA_TYPE.typInteger
                        intSize = 1
                    Case "uint32"
                        tDType = DATA_TYPE.typInteger
                        intSize = 1
                    Case "uint64"
                        tDType = DATA_TYPE.typInteger
                        intSize = 1
                    Case Else
                        If typ.IsEnum Then
                            tDType = DATA_TYPE.typInteger
                            intSize = 1
                        ElseIf typ.IsValueType Then
                            tDType = DATA_TYPE.typFloat
                            intSize = 1
                        ElseIf pSchemaTable.Rows(ix).Item("ColumnSize") > 255 Then
                            tDType = DATA_TYPE.typMemo
                            intSize = 1
                        Else
                            tDType = DATA_TYPE.typText
                            intSize = CInt(pSchemaTable.Rows(ix).Item("ColumnSize"))
                        End If
                End Select

                'get the header row and data type row
                If ix = 0 Then
                    tStrngHdr.Append(pSchemaTable.Rows(ix).Item("ColumnName"))
                    tStrngTyp.Append(String.Format("{0},{1}", CInt(tDType).ToString, intSize.ToString))
                Else
                    tStrngHdr.Append(String.Format("{0}{1}", FieldDelimiter, pSchemaTable.Rows(ix).Item("ColumnName")))
                    tStrngTyp.Append(String.Format("{0}{1},{2}", FieldDelimiter, CInt(tDType).ToString, intSize.ToString))
                End If
            Next
        End Using

        MaxBufferLen = 1024 * 1024 '(capacity) default value, raised below if need be
        tOutPut = New StringBuilder(MaxBufferLen) 'if the length of tOutPut is close to the capacity when checked below just keep adding to it.
        Dim StringBuff As New StringBuilder(MaxBufferLen)
        Dim FieldDelimit As String = ""
        ' Only the current result set is read; the caller moves on with NextResult.
        While pDr.Read
            'ensure the length (size of the entry filled in) is not exceeding 32K of the Max capacity.
            If MaxBufferLen - tOutPut.Length < 32768 Then
                'add at least enough space for another row.
                MaxBufferLen += 1024 * 1024
                tOutPut.EnsureCapacity(MaxBufferLen)
            End If

            StringBuff.Remove(0, StringBuff.Length)
            FieldDelimit = ""
            For ix As Integer = 0 To pDr.FieldCount - 1
                ' Null is written as the literal text NULL, and values are not escaped. A value
                ' containing a delimiter therefore splits the record when the text is parsed.
                If Information.IsDBNull(pDr.Item(ix)) Then
                    StringBuff.Append(String.Format("{0}NULL", FieldDelimit))
                Else
                    ' ToString follows the current culture for dates and numbers.
                    StringBuff.Append(String.Format("{0}{1}", FieldDelimit, pDr.Item(ix).ToString))
                End If
                If FieldDelimit = "" Then
                    FieldDelimit = FieldDelimiter
                End If
            Next
            tOutPut.Append(StringBuff.ToString)
            tOutPut.Append(RecordDelimiter)
        End While

        ' The two header lines are added only when at least one row was read, so an empty result
        ' returns "" with no column information.
        If tOutPut.Length > 0 Then
            tOutPut.Insert(0, String.Format("{0}{1}{2}{3}", tStrngHdr.ToString, RecordDelimiter, tStrngTyp.ToString, RecordDelimiter))
        End If

        Return tOutPut.ToString

    End Function

#End Region

End Class
