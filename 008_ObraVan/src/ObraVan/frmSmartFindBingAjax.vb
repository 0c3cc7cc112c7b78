' Declares the controls and state shared by the form's event handlers, layout code and helpers.
' Controls are created with their fields and placed later by LoadControls.
Imports ObraVan.ObraVan.DataClasses
Imports ObraVan.ObraVan.Utilities
Imports System.Data.SqlClient
Imports MiroRia.Data
Imports ObraVan.ObraVan.CustomControls
Imports System.Threading

Namespace ObraVan
Public Class frmSmartFindBingAjax
    Inherits Form

    Private m_tblMain As New TableLayoutPanel
    Private WithEvents m_TopNav As New topNav
    Private m_cmbTimeSlot As New ComboBox
    Private m_cmbTimeRange As New ComboBox
    Private WithEvents m_cmbFor As New ComboBox
    Private m_cmbSelectedFor As New ComboBox
    Private m_txtAddress As New TextBox
    Private m_txtCity As New TextBox
    Private m_txtState As New TextBox
    Private m_txtZip As New TextBox
    Private m_radQuickMileage As New RadioButton
    Private m_radActualMileage As New RadioButton
    Private WithEvents m_btnLookupSlots As New Button
    Private WithEvents m_lvTimeSlots As New ListView
    Private WithEvents m_btnUseSlot As New Button
    Private WithEvents m_txtStartDate As New TextBox
    Private WithEvents m_txtLat As New TextBox
    Private WithEvents m_txtLong As New TextBox
    Private mbaControl As New BingAjaxControl
    ''' <summary>
    ''' Set once in Load before LoadControls runs. m_isKm picks column headers and route units, and
    ''' m_isLatLong picks the input boxes.
    ''' </summary>
    Private m_isKm As Boolean = False
    Private m_isLatLong As Boolean = False
    Private m_ListViewSorter As New ListViewSorter
    Private m_CustomerId As Guid = Nothing
    Private m_Loaded As Boolean = False
    Private showDirectionsWasSet As Boolean = False
    Private mCustomer As Customer = Nothing
    Private WithEvents btnSmartFindInfo As New Button
    Private WithEvents mTimer As New System.Windows.Forms.Timer With {.Interval = 150}
    Private mToolTip As New ToolTip
    ''' <summary>
    ''' Starts True so a lookup before the timer's first tick waits for the map page. It is cleared
    ''' when that tick finishes waiting.
    ''' </summary>
    Private PageIsInitializing As Boolean = True

End Class
End Namespace
