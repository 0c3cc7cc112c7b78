''' <summary>
''' Wraps a DateTime together with a null flag so that a date can be absent, and treats
''' DateTime.MinValue and several empty inputs as null. Both constructors and the Value setter feed
''' input into the two fields, and every accessor and formatter reads them. The ToString overloads
''' return an empty string when the instance is null. The SQL formatters, ToDate and Year/Month/Day
''' read the stored date directly, and that date is MinValue whenever the instance is null.
''' </summary>
Public Class DateTimeEx

#Region "Member Data"
    Private m_DateValue As DateTime = DateTime.MinValue
    Private m_IsNull As Boolean = True

#End Region
#Region "Constructors"
    Public Sub New(ByVal pDateTime As DateTime)
        ' MinValue is read as "no date", so it can never be stored as a real value. Routing it
        ' through Value resets both fields together.
        If pDateTime = DateTime.MinValue Then
            Me.Value = Nothing
        Else
            m_DateValue = pDateTime
            m_IsNull = False
        End If

    End Sub

    Public Sub New(ByVal pObject As Object)
        Me.Value = pObject
    End Sub
#End Region
#Region "Methods Shadowed"
    Public Overloads Function ToDate() As DateTime
        Return m_DateValue
    End Function
#End Region
#Region "Properties Overridden"

    Public Overloads Property IsNull() As Boolean
        Get
            Return m_IsNull
        End Get
        Set(ByVal value As Boolean)
            ' Setting True clears the stored date to MinValue. Setting False only clears the flag,
            ' so the date already held (MinValue after a clear) then reads as a real value.
            If value = True Then
                m_DateValue = DateTime.MinValue
                m_IsNull = True
            Else
                m_IsNull = False
            End If
        End Set
    End Property
#End Region
#Region "Methods Overridden"
    Public Overrides Function ToString() As String
        If m_IsNull Then
            Return String.Empty
        Else
            Return m_DateValue.ToString
        End If
    End Function
#End Region
#Region "Method Specifier"

    Public Overloads Function ToString(ByVal pProvider As IFormatProvider) As String
        If m_IsNull Then
            Return String.Empty
        Else
            Return m_DateValue.ToString(pProvider)
        End If
    End Function

    Public Overloads Function ToString(ByVal pFormat As String) As String
        If m_IsNull Then
            Return String.Empty
        Else
            Return m_DateValue.ToString(pFormat)
        End If
    End Function


    Public Overloads Function ToString(ByVal pFormat As String, ByVal pProvider As IFormatProvider) As String
        If m_IsNull Then
            Return String.Empty
        Else
            Return m_DateValue.ToString(pFormat, pProvider)
        End If
    End Function

    ''' <summary>
    ''' This has no null check, so a null instance formats as MinValue, "0001-01-01 00:00:00",
    ''' rather than as an empty string.
    ''' </summary>
    Public Function ToSqlString() As String
        Return m_DateValue.ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    Public Function ToSqlStringDateOnly() As String
        Return m_DateValue.ToString("yyyy-MM-dd")
    End Function

    Public Function ToShortDateString() As String
        ' This goes through the null-aware overload, so a null instance gives an empty string
        ' instead of a formatted MinValue.
        Return Me.ToString("d")
    End Function
#End Region
#Region "Property Value"
    Public Property Value() As Object
        Get
            If m_IsNull Then
                Return Nothing
            Else
                Return m_DateValue
            End If
        End Get
        Set(ByVal value As Object)
            If value Is Nothing Then
                m_DateValue = DateTime.MinValue
                m_IsNull = True
            Else
                ' Select Case True runs the first case whose condition is True, so the order
                ' matters: the empty and DBNull checks must come before the final conversion.
                Select Case True
                    ' The match is on the type name's suffix, so any type whose name ends in
                    ' DateTimeEx takes this branch and the CType cast.
                    Case value.GetType.Name.EndsWith("DateTimeEx")

                        Dim dte As DateTimeEx = CType(value, DateTimeEx)
                        If dte.IsNull Then
                            m_DateValue = DateTime.MinValue
                            m_IsNull = True
                        Else
                            m_DateValue = dte.ToDate
                            m_IsNull = False
                        End If
                    Case value.GetType.Equals(New DateTime(0))
                        m_DateValue = Convert.ToDateTime(value)
                        m_IsNull = False
                    Case Convert.IsDBNull(value)
                        m_DateValue = DateTime.MinValue
                        m_IsNull = True
                    ' Any value whose string form is empty, such as "", counts as null and is
                    ' never passed to Convert.
                    Case value.ToString.Length = 0
                        m_DateValue = DateTime.MinValue
                        m_IsNull = True
                    Case value.GetType.Equals(New DataValue(0))
                        m_DateValue = DateTime.MinValue
                        m_IsNull = True
                        m_DateValue = Convert.ToDateTime(value)
                        m_IsNull = False
                    ' Other values, such as a date string, go to Convert.ToDateTime. The fields
                    ' are reset to null first, so if the conversion throws, the instance is left
                    ' null.
                    Case Else
                        m_DateValue = DateTime.MinValue
                        m_IsNull = True
                        m_DateValue = Convert.ToDateTime(value)
                        m_IsNull = False
                End Select
            End If
        End Set
    End Property

#End Region
#Region "methods"

    ''' <summary>
    ''' The result is built through the DateTime constructor, so a result equal to MinValue becomes
    ''' null. A null instance plus one year gives 0002-01-01, which is not null.
    ''' </summary>
    Public Function AddYears(ByVal pYearsToAdd As Integer) As DateTimeEx
        Return New DateTimeEx(Me.m_DateValue.AddYears(pYearsToAdd))

    End Function

    Public Function Year() As Integer
        Return Me.m_DateValue.Year

    End Function

    Public Function Month() As Integer
        Return Me.m_DateValue.Month

    End Function

    Public Function Day() As Integer
        Return Me.m_DateValue.Day

    End Function


    Public Shared Function UtcNow() As DateTimeEx
        Return New DateTimeEx(DateTime.UtcNow)
    End Function
#End Region

End Class
