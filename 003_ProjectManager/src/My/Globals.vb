' Shared helpers used across the project manager: message codes for interop, a prompt loop for
' unique project names, Int32/Guid conversions, tolerant Guid parsing, a Nz default helper and
' debug-only tracing. The item classes read their stored ids through Nz and StringToGuid, so
' missing or malformed text becomes Guid.Empty rather than an exception.
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace My
<HideModuleName()>
Module Globals
    Public Enum InteropMsgType
        [DoNothing] = -1
        CloseMe = 0
        OpenCustomerLocationOrJob = 1
        CreateNewCustomer = 2
        CreateNewLocation = 3
        CreateNewJob = 4
        RefreshTemplateList = 5
        SetCaption = 6
        OpenNewCopy = 7
        CloseProject = 8
        ReplaceProjectId = 9
        SendProjectEmailAsync = 10
        EditEmailTemplates = 11
        SendProjectEmailSync = 12
    End Enum

    Public IsTestApp As Boolean = False

#Region "Common - but could be moved to shared library"

    ''' <summary>
    ''' Prompts until the user enters a name that ProjectList reports as unique. Because newName is
    ''' ByRef, the last entry becomes the default on retry and is handed back to the caller. Blank
    ''' input, or Cancel on the duplicate prompt, returns False.
    ''' </summary>
    Public Function GetNewProjectName(ByRef newName As String, prompt As String, dl As PJDAL) As Boolean
        Do
            newName = (InputBox(prompt, "Enter Project Name", newName)).Trim()
            If newName.Length = 0 Then Return False
            If (Not ProjectList.IsProjectNameUnique(newName, dl)) Then
                If MsgBox($"The '{newName}' project already exists.  Try again?", MsgBoxStyle.RetryCancel Or MsgBoxStyle.Question, "Project Already Exists") = MsgBoxResult.Retry Then
                    Continue Do
                Else
                    Return False
                End If
            Else
                Exit Do
            End If
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Puts the four bytes of the integer at the start of a 16-byte array, zero-padded, so
    ''' GuidToInt32 reads the same value back. For example, on a little-endian machine, 1 becomes a
    ''' Guid whose first byte is 1 and whose other bytes are all 0.
    ''' </summary>
    Public Function Int32ToGuid(ByVal value As Integer) As Guid
        Dim bytes() As Byte = BitConverter.GetBytes(value)
        ReDim Preserve bytes(15)
        Return New Guid(bytes)
    End Function

    Public Function GuidToInt32(value As Guid) As Integer
        Return BitConverter.ToInt32(value.ToByteArray, 0)
    End Function


    <DebuggerNonUserCode>
    Public Function StringToGuid(value As String) As Guid
        Try
            ' Returning Nothing from a Guid function yields Guid.Empty. Badly formatted text is
            ' caught below and gives the same result.
            If value Is Nothing Then Return Nothing
            If value.Length = 0 Then Return Nothing
            Return New Guid(value)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function Nz(obj As Object, objIfNothing As Object) As Object
        Return IIf(obj Is Nothing, objIfNothing, obj)
    End Function

    ''' <summary>
    ''' Calls to this are dropped entirely from builds where DEBUG is not defined.
    ''' </summary>
    <Conditional("DEBUG")>
    Public Sub StackDump(msg As String, Optional maxDepth As Integer = 10)
        Dim sb As New StringBuilder
        Dim st As New StackTrace(1, True)
        Dim depth As Integer = 0
        sb.AppendLine("Msg: " & msg)
        For Each frame As StackFrame In st.GetFrames()
            depth += 1
            If depth > maxDepth Then Exit For
            sb.AppendLine(String.Format("File: {0}, Line: {1}, Method: {2}", frame.GetFileName(), frame.GetFileLineNumber(), frame.GetMethod().Name))
        Next
    End Sub

    <Conditional("DEBUG")>
    Public Sub dbm(obj As Control, msg As String)
    End Sub

    Public Function GenericToStringDebugPrint(Of T)(ByRef obj As T, label As String, Optional useAlt As Boolean = False, Optional altObj As Object = Nothing) As T
        Dim objX As Object
        If useAlt Then objX = altObj Else objX = obj

        If Not objX Is Nothing Then
            Try
                objX.ToString()

            Catch
            End Try
        End If

        Return obj
    End Function

#End Region

End Module
End Namespace
