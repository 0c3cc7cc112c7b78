Namespace ObraVan

''' <summary>
''' SmartFind.ShowSmartFind's dialog: the static-map Smart Find form (frmSmartFindStaticBing, whose handlers still carry
''' this name) on the database of the connection string the front end hands in.
''' </summary>
Public Class frmSmartFind : Inherits frmSmartFindStaticBing

    Sub New(ByVal pOdbcConnectionString As String, ByVal pCustomerGuid As String)
        MyBase.New(pCustomerGuid)
        My.MyExtensions.ConnectionString = pOdbcConnectionString
    End Sub

End Class

End Namespace
