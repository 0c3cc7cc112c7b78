Imports MiroRia
Imports SSEncrypt

Namespace MySmart
    ''' <summary>
    ''' Helpers for working with RouteSavvy and data rows.
    ''' </summary>
    ''' <remarks></remarks>
    <HideModuleName>
    Public Module MySmart
        Private mRSKey As String = Nothing
        Private mRSKeyRead As Boolean = False
        Private mRSUrl As String = Nothing
        Private mRSUrlRead As Boolean = False
        Private mRSRealRoadUrl As String = Nothing
        Private mRSRealRoadUrlRead As Boolean = False
        Private mCrypt As Encryption = Nothing

        ''' <summary>
        ''' Returns integer value for row column.
        ''' </summary>
        ''' <param name="row"></param>
        ''' <param name="field"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function RowInt(row As DataRow, field As String) As Integer
            If (row.IsNull(field)) Then
                Return 0
            Else
                Return row(field)
            End If
        End Function


        ''' <summary>
        ''' If field null, returns null, otherwise returns GUID column value as a string.
        ''' </summary>
        ''' <param name="row"></param>
        ''' <param name="field"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function RowGuidStr(row As DataRow, field As String) As String
            If (row.IsNull(field)) Then
                Return Nothing
            Else
                Return CType(row(field), Guid).ToString()
            End If
        End Function

        ''' <summary>
        ''' Returns decimal value for row column.
        ''' </summary>
        ''' <param name="row"></param>
        ''' <param name="field"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function RowDec(row As DataRow, field As String) As Decimal
            If (row.IsNull(field)) Then
                Return 0
            Else
                Return row(field)
            End If
        End Function

        ''' <summary>
        ''' If field null, returns null, otherwise returns column value as a string.
        ''' </summary>
        ''' <param name="row"></param>
        ''' <param name="field"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function RowStr(row As DataRow, field As String) As String
            If (row.IsNull(field)) Then
                Return Nothing
            Else
                Return row(field).ToString()
            End If
        End Function


        ''' <summary>
        ''' Converts by definition integer values from 1 to 26 into letters from A to Z,
        ''' 27 is AA, 28 is AB and so on.  Taken from a Stack Overflow thread.
        ''' </summary>
        ''' <param name="i"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IntToLetters(i As Integer) As String
            Dim letters As String = String.Empty
            i -= 1
            While (i >= 0)
                letters = Chr(AscW("A"c) + (i Mod 26)) & letters
                i = CInt(Math.Floor(i / 26) - 1)
            End While
            Return letters
        End Function

        ''' <summary>
        ''' Routesavvy key is correct, unexpired, and of the correct length and format.
        ''' </summary>
        ''' <remarks></remarks>
        Private ReadOnly Property SmartRoutesKeyIsValid As Boolean
            Get
                Dim skey As String = SmartRoutesKey
                If (String.IsNullOrWhiteSpace(skey)) Then
                    Return False
                End If
                'Stored as a string YYMMLLL. We need to check that YYMM parses to a date no later than now
                skey = skey.Trim()
                If (skey.Length <> 7) Then
                    Return False
                End If

                Dim s As String = String.Format("20{1}-{0}-01", Left(skey, 2), Mid(skey, 3, 2))
                Dim dt As Date
                If Not (Date.TryParse(s, dt)) Then
                    Return False
                Else
                    dt = dt.AddMonths(1).AddDays(-1)
                    Dim l As Integer = 0
                    If Not (Integer.TryParse(Mid(skey, 5, 3), l)) Then
                        Return False
                    Else
                        If (dt < Date.Now OrElse l <= 0) Then
                            Return False
                        End If
                        Return True
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Reads the RouteSavvy license key from dbo.USysInfo.
        ''' If not null then decrypts it.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property SmartRoutesKey As String
            Get
                Dim key As String = Nothing
                If (mCrypt Is Nothing) Then mCrypt = New Encryption()
                Using dba As MiroRia.Data.Database = My.MyExtensions.Get_Database()
                    'Get key from Savvy.
                    Dim k As String = dba.Execute_Scalar_String("select top 1 db_routesavvykey from dbo.USysInfo")
                    If Not (String.IsNullOrWhiteSpace(k)) Then
                        key = mCrypt.Decrypt(k)
                    End If
                End Using
                Return key
            End Get
        End Property


        ''' <summary>
        ''' Gets the real road web service URL.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property RSRealRoadUrl As String
            Get
                If Not (mRSRealRoadUrlRead) Then
                    Using sets As New SSSettings.UserSettings()
                        mRSRealRoadUrl = sets.AppSetting("RSRealRoadUrl")
                        If Not (String.IsNullOrWhiteSpace(mRSRealRoadUrl)) Then
                            mRSRealRoadUrlRead = True
                            Return mRSRealRoadUrl
                        End If
                    End Using
                    Using dba As MiroRia.Data.Database = My.MyExtensions.Get_Database()
                        mRSRealRoadUrl = dba.Execute_Scalar_String("select top 1 db_savvyrealroadurl from dbo.USysInfo")
                        If Not (String.IsNullOrWhiteSpace(mRSRealRoadUrl)) Then
                            mRSRealRoadUrlRead = True
                            Return mRSRealRoadUrl
                        End If
                    End Using
                    'Default to where the RS real road service is to be found.
                    mRSRealRoadUrl = "http://optimizer.routesavvy.com/RouteSavvyRealRoad.svc?wsdl"
                    mRSRealRoadUrlRead = True
                End If
                Return mRSRealRoadUrl
            End Get
        End Property


        ''' <summary>
        ''' Gets the web service URL.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property RSUrl As String
            Get
                If Not (mRSUrlRead) Then
                    Using sets As New SSSettings.UserSettings()
                        mRSUrl = sets.AppSetting("RSUrl")
                        If Not (String.IsNullOrWhiteSpace(mRSUrl)) Then
                            mRSUrlRead = True
                            Return mRSUrl
                        End If
                    End Using
                    Using dba As MiroRia.Data.Database = My.MyExtensions.Get_Database()
                        mRSUrl = dba.Execute_Scalar_String("select top 1 db_savvyserviceurl from dbo.USysInfo")
                        If Not (String.IsNullOrWhiteSpace(mRSUrl)) Then
                            mRSUrlRead = True
                            Return mRSUrl
                        End If
                    End Using
                    'Default service URL
                    mRSUrl = "http://optimizer.routesavvy.com/onterrastopopt.svc"
                    mRSUrlRead = True
                End If
                Return mRSUrl
            End Get
        End Property
        ''' <summary>
        ''' Reads the key from the settings or from dbo.USysInfo and decrypts it.
        ''' Gets our service key used for communicating with Soap API for RS.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property RSKey As String
            Get
                If Not (mRSKeyRead) Then
                    If (mCrypt Is Nothing) Then mCrypt = New Encryption()
                    Using sets As New SSSettings.UserSettings()
                        Dim ks As String = sets.AppSetting("RSKey")
                        If Not (String.IsNullOrWhiteSpace(ks)) Then
                            mRSKey = mCrypt.Decrypt(ks)
                            mRSKeyRead = True
                            Return mRSKey
                        End If
                    End Using
                    Using dba As MiroRia.Data.Database = My.MyExtensions.Get_Database()
                        Dim fs As String = dba.Execute_Scalar_String("select top 1 db_savvyservicekey from dbo.USysInfo")
                        If Not (String.IsNullOrWhiteSpace(fs)) Then
                            mRSKey = mCrypt.Decrypt(fs)
                            mRSKeyRead = True
                            Return mRSKey
                        End If
                    End Using
                    mRSKey = mCrypt.Decrypt("")
                    mRSKeyRead = True
                End If
                Return mRSKey
            End Get
        End Property

        Private mSmartRoutesCharactersToReplace As String = Nothing
        Private mSmartRoutesCharactersToReplaceRead As Boolean = False

        ''' <summary>
        ''' Characters to replace with a space from a string before using it locations sent for fuel optimization.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property SmartRoutesCharactersToReplace As String
            Get
                If Not (mSmartRoutesCharactersToReplaceRead) Then
                    Using sets As SSSettings.UserSettings = New SSSettings.UserSettings()
                        mSmartRoutesCharactersToReplace = sets.AppSetting("SmartRoutesCharactersToReplace")
                        If (mSmartRoutesCharactersToReplace Is Nothing) Then
                            'default
                            mSmartRoutesCharactersToReplace = "+;/&,"
                        Else
                            If (String.IsNullOrWhiteSpace(mSmartRoutesCharactersToReplace)) Then
                                mSmartRoutesCharactersToReplace = String.Empty
                            ElseIf (mSmartRoutesCharactersToReplace.Length > 20) Then
                                mSmartRoutesCharactersToReplace = "+;/&,"
                            End If
                        End If
                    End Using
                    mSmartRoutesCharactersToReplaceRead = True
                End If
                Return mSmartRoutesCharactersToReplace
            End Get
        End Property

    End Module
End Namespace
