Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace ObraVan
''' <summary>
''' COM clients reach members only through ISSPrintDialog; keep the Guid and ProgId fixed or
''' existing registrations break.
''' </summary>
<Guid("779E5CAC-A15A-40db-ADAD-700EBCDFE231")> <ClassInterface(ClassInterfaceType.None)> <ProgId("ObraVan.SSPrintDialog")> Public Class SSPrintDialog
    Implements ISSPrintDialog

#Region " Declarations "

    ''' <summary>
    ''' Until a dialog ends with OK, callers read an empty name and one copy.
    ''' </summary>
    Private m_PrinterName As String = String.Empty
    Private m_Copies As Integer = 1

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' This will initiate the shared dialog box to let the user set the print options.
    ''' </summary>
    ''' <returns>Returns True if the user clicks 'OK' or False if the user clicks 'Cancel'.</returns>
    Public Function Show() As Boolean Implements ISSPrintDialog.Show

        Dim PDialog As New PrintDialog

        PDialog.AllowCurrentPage = False
        PDialog.AllowSelection = False
        PDialog.AllowSomePages = False
        PDialog.AllowPrintToFile = False
        ' Uses the newer-style dialog, which the older one's failure to appear on 64-bit Windows
        ' requires.
        PDialog.UseEXDialog = True

        If PDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            m_PrinterName = PDialog.PrinterSettings.PrinterName
            m_Copies = PDialog.PrinterSettings.Copies
            Return True
        Else
            ' Cancel keeps values from the last accepted dialog.
            Return False
        End If

    End Function

#End Region

#Region " Public Properties "

    Public ReadOnly Property PrinterName() As String Implements ISSPrintDialog.PrinterName
        Get
            Return m_PrinterName
        End Get
    End Property

    Public ReadOnly Property Copies() As Integer Implements ISSPrintDialog.Copies
        Get
            Return m_Copies
        End Get
    End Property

#End Region

End Class
End Namespace
