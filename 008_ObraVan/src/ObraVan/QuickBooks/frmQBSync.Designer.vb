Namespace ObraVan.QuickBooks
    Partial Public Class frmQBSync
        Inherits System.Windows.Forms.Form

        Private m_Label As System.Windows.Forms.Label

    End Class
End Namespace
