Imports System.Runtime.CompilerServices

Namespace Global.MiroRia.Extensions

    ''' <summary>
    ''' Extension methods AdvancedRouting imports for values it writes to the Access temporary database.
    ''' </summary>
    Public Module MiroRiaExtensions

        ''' <summary>
        ''' The braced, upper-case text form Access keeps GUIDs in, e.g. {0A1B…}.
        ''' </summary>
        <Extension()>
        Public Function ToAccessGuid(pValue As Guid) As String
            Return pValue.ToString("B").ToUpper
        End Function

    End Module

End Namespace
