' Declares an empty class in the fleet namespace with no members.
Imports ObraVan.ObraVan.ServiceAgreements

Namespace ObraVan.Fleet
    Public Class OfflineFleet

    End Class
End Namespace
