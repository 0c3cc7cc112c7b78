' Callback signatures that report email errors per message id, and authentication errors or tokens
' as strings.
Namespace ObraVan
Public Delegate Sub EmailErrorDelegate(ByVal id As String, ByVal errorMsg As String)
Public Delegate Sub GmailAuthErrorDelegate(ByVal errorMsg As String)
Public Delegate Sub GmailAuthTokenDelegate(ByVal token As String)
Public Delegate Sub GoogleErrorDelegate(ByVal errorMsg As String)
End Namespace
