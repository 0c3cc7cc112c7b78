''' <summary>
''' Exception type that carries only a caller-supplied message, with no inner exception.
''' </summary>
Public Class SSException
	Inherits Exception
	
	Public Sub New(msg As String)
		MyBase.New(msg)
	End Sub
End Class
