Imports System.Runtime.CompilerServices

''' <summary>
''' Parse helpers that never throw. Nothing or unparsable input yields errorValue, or False from
''' the Is* checks. Parsing uses the current culture.
''' </summary>
Module Extensions
    <Extension()>
    Public Function ToInteger(ByVal value As String, ByVal errorValue As Integer) As Integer
        Dim intVal As Integer = Nothing
        If (Integer.TryParse(value, intVal)) Then
            Return intVal
        Else
            Return errorValue
        End If
    End Function

    <Extension()>
    Public Function IsInteger(ByVal value As String) As Boolean
        Dim intVal As Integer = Nothing
        Return Integer.TryParse(value, intVal)
    End Function


    <Extension()>
    Public Function ToDate(ByVal value As String, ByVal errorValue As Date) As Date
        Dim dtmVal As Date = Nothing
        If (Date.TryParse(value, dtmVal)) Then
            Return dtmVal
        Else
            Return errorValue
        End If
    End Function

    <Extension()>
    Public Function IsDate(ByVal value As String) As Boolean
        Dim dtmVal As Date = Nothing
        Return Date.TryParse(value, dtmVal)
    End Function

    <Extension()>
    Public Function ToBoolean(ByVal value As String, ByVal errorValue As Boolean) As Boolean
        Dim blnVal As Boolean = Nothing
        If (Boolean.TryParse(value, blnVal)) Then
            Return blnVal
        Else
            Return errorValue
        End If
    End Function
    <Extension()>
    Public Function IsBoolean(ByVal value As String) As Boolean
        Dim blnVal As Boolean = Nothing
        Return Boolean.TryParse(value, blnVal)
    End Function

    ''' <summary>
    ''' Thousands separators and exponents are accepted, so under a culture using commas for
    ''' grouping, "1,000" parses as 1000.
    ''' </summary>
    <Extension()>
    Public Function ToDouble(ByVal value As String, ByVal errorValue As Double) As Double
        Dim dblVal As Double = Nothing
        If (Double.TryParse(value, dblVal)) Then
            Return dblVal
        Else
            Return errorValue
        End If
    End Function

    <Extension()>
    Public Function IsDouble(ByVal value As String) As Boolean
        Dim dblVal As Double = Nothing
        Return Double.TryParse(value, dblVal)
    End Function


    ''' <summary>
    ''' Returns the ProjectManagerControl that parents the passed control
    ''' </summary>
    ''' <param name="ctl">Control to return the parent of.  Commonly will be the control from which a dialog is launched.</param>
    ''' <remarks>
    ''' It is also possible the control may reside on a form that's not a ProjectManagerControl.
    ''' NOTE: If we end up referencing a PreRequisites dialog then return the same parent control as what launched the dialog.   This way when the Customer Name
    ''' gets changed in the DB, then the PreRequisites dialog will read the same value as the main dialog.
    ''' </remarks>
    <Extension()>
    Public Function ParentProjectManagerControl(ctl As System.Windows.Forms.Control) As ProjectManagerControl
        ' Walks up Parent until it reaches a ProjectManagerControl or the top control. A null
        ' input returns Nothing.
        If (ctl Is Nothing) Then Return Nothing
        While TypeOf ctl IsNot ProjectManagerControl _
            AndAlso ctl.Parent IsNot Nothing
            ctl = ctl.Parent
        End While

        If (TypeOf ctl Is ProjectManagerControl) Then
            Return CType(ctl, ProjectManagerControl)
        ElseIf TypeOf ctl Is PreRequisitesDialog Then
            Dim preReqDialog = CType(ctl, PreRequisitesDialog)
            If (preReqDialog).ParentControl IsNot Nothing Then
                Return preReqDialog.ParentControl
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function


End Module
