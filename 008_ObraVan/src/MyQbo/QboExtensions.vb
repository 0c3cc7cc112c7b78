Imports System.Runtime.CompilerServices
Imports Intuit.Ipp.Data

''' <summary>
''' Extension methods the QuickBooks Online files call on entity parts, strings and numbers.
''' "OrDBNull" gives DBNull for a SQL parameter or data row when there is no value.
''' </summary>
Public Module QboExtensions

    ''' <summary>
    ''' The object, created first when it is Nothing, so that its members can be set in place:
    ''' invoice.CustomerRef.ObjectOrNew.Value = id.
    ''' </summary>
    <Extension()>
    Public Function ObjectOrNew(Of T As New)(ByRef pObject As T) As T
        If pObject Is Nothing Then pObject = New T
        Return pObject
    End Function

    <Extension()>
    Public Function ToStringOrDBNull(pValue As Object) As Object
        If pValue Is Nothing OrElse IsDBNull(pValue) OrElse String.IsNullOrWhiteSpace(pValue.ToString) Then Return DBNull.Value
        Return pValue.ToString
    End Function

    ''' <summary>
    ''' At most pLength characters from the left.
    ''' </summary>
    <Extension()>
    Public Function ToStringLeftOrDBNull(pValue As String, pLength As Integer) As Object
        If String.IsNullOrWhiteSpace(pValue) Then Return DBNull.Value
        Return Left(pValue, pLength)
    End Function

    <Extension()>
    Public Function ToSubStringOrEmpty(pValue As String, pStart As Integer, pLength As Integer) As String
        If String.IsNullOrEmpty(pValue) OrElse pStart >= pValue.Length Then Return String.Empty
        Return pValue.Substring(pStart, Math.Min(pLength, pValue.Length - pStart))
    End Function

    <Extension()>
    Public Function ToBoolOrFalse(pValue As String) As Boolean
        Dim b As Boolean
        Return Boolean.TryParse(If(pValue, String.Empty).Trim, b) AndAlso b
    End Function

    <Extension()>
    Public Function FreeFormNumberToStringOrDBNull(pPhone As TelephoneNumber) As Object
        If pPhone Is Nothing Then Return DBNull.Value
        Return pPhone.FreeFormNumber.ToStringOrDBNull
    End Function

    <Extension()>
    Public Function AddressToStringOrDBNull(pEmail As EmailAddress) As Object
        If pEmail Is Nothing Then Return DBNull.Value
        Return pEmail.Address.ToStringOrDBNull
    End Function

    <Extension()>
    Public Function AddressToStringLeftOrDBNull(pEmail As EmailAddress, pLength As Integer) As Object
        If pEmail Is Nothing Then Return DBNull.Value
        Return pEmail.Address.ToStringLeftOrDBNull(pLength)
    End Function

    <Extension()>
    Public Function ValueToStringOrEmpty(pRef As ReferenceType) As String
        If pRef Is Nothing OrElse pRef.Value Is Nothing Then Return String.Empty
        Return pRef.Value
    End Function

    ''' <summary>
    ''' Rounds to a multiple of pStep: to the nearest one, or up to the next one when pRoundUp.
    ''' </summary>
    <Extension()>
    Public Function RoundToNearest(pValue As Decimal, pStep As Decimal, pRoundUp As Boolean) As Decimal
        If pRoundUp Then Return Math.Ceiling(pValue / pStep) * pStep
        Return Math.Round(pValue / pStep, MidpointRounding.AwayFromZero) * pStep
    End Function

End Module

Namespace My

    Partial Public Module MyExtensions

        Public Function IsDBObjectStringEqual(pDbValue As Object, pValue As String) As Boolean
            If pDbValue Is Nothing OrElse IsDBNull(pDbValue) Then Return pValue Is Nothing
            Return String.Equals(pDbValue.ToString, pValue)
        End Function

        Public Function IsDBObjectIntEqual(pDbValue As Object, pValue As Integer) As Boolean
            If pDbValue Is Nothing OrElse IsDBNull(pDbValue) Then Return False
            Return Convert.ToInt64(pDbValue) = pValue
        End Function

        Public Function IsDBObjectDateEqual(pDbValue As Object, pValue As Date?) As Boolean
            If pDbValue Is Nothing OrElse IsDBNull(pDbValue) Then Return Not pValue.HasValue
            Return pValue.HasValue AndAlso Convert.ToDateTime(pDbValue) = pValue.Value
        End Function

        ''' <summary>
        ''' A database flag (bit, or an Access boolean of 0/-1) as Boolean; DBNull is False.
        ''' </summary>
        Public Function ToBoolean(pDbValue As Object) As Boolean
            If pDbValue Is Nothing OrElse IsDBNull(pDbValue) Then Return False
            Return Convert.ToInt64(Convert.ToDecimal(pDbValue)) <> 0 OrElse (TypeOf pDbValue Is Boolean AndAlso CBool(pDbValue))
        End Function

        ''' <summary>
        ''' True when the user settings give HelperDbCommandTimeoutSeconds, which then wins over the
        ''' timeouts the code picks.
        ''' </summary>
        Public ReadOnly Property IsHelperDbCommandTimeoutSecondsConfigured As Boolean
            Get
                Try
                    Using uset As New SSSettings.UserSettings
                        Dim seconds As Integer
                        Return Integer.TryParse(uset.AppSetting("HelperDbCommandTimeoutSeconds"), seconds) AndAlso seconds > 0
                    End Using
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property

    End Module

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Lets the front end's window repaint during long list imports.
        ''' </summary>
        Public Sub DoEvents()
            System.Windows.Forms.Application.DoEvents()
        End Sub

    End Class

End Namespace
