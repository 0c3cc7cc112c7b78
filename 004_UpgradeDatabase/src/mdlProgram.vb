''' <summary>
''' Holds a global cancel flag and returns the executable's folder, trailing backslash included.
''' </summary>
Module mdlProgram
    Public CancelOp As Boolean = False
    Public Function AppPath() As String
        Dim sTmp As String = Application.ExecutablePath
        sTmp = sTmp.Substring(0, sTmp.LastIndexOf("\") + 1)
        Return sTmp
    End Function
End Module
