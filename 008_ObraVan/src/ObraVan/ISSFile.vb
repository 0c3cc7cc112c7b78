' Declares a dual COM interface over one file whose location is held in the FullPathAndName, Path
' and Name properties. Delete, Recycle, Rename, CopyFile and Exists take no path of their own, so
' they act on that held location, and the first four return an Integer. ShowSaveDialog,
' ShowOpenDialog and ShowOpenDialogEx return nothing, while ShowMultiSelectOpenDialogCsv and
' ShowFolderDialog return a string.
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("C05C38F3-AB05-4dd1-B067-EDE3279BF5E5"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface ISSFile

        <DispId(1)> Function TempPath() As String
        <DispId(2)> Function Recycle(ByVal pSilent As Boolean) As Integer
        <DispId(3)> Sub ShowSaveDialog(ByVal pTitle As String, ByVal pFilter As String)
        <DispId(4)> Sub ShowOpenDialog(ByVal pTitle As String, ByVal pFilter As String)
        ''' <summary>
        ''' pSilent has no ByVal here or on CopyFile; Visual Basic .NET passes such parameters ByVal
        ''' by default.
        ''' </summary>
        <DispId(5)> Function Delete(pSilent As Boolean) As Integer
        <DispId(6)> ReadOnly Property Exists As Boolean
        <DispId(7)> Property FullPathAndName As String
        <DispId(8)> Property Path As String
        <DispId(9)> Property Name As String
        <DispId(10)> Function Rename(ByVal pNewName As String, ByVal pSilent As Boolean) As Integer
        <DispId(11)> Function CopyFile(pNewName As String, pSilent As Boolean) As Integer
        <DispId(12)> Function ShowMultiSelectOpenDialogCsv(ByVal pTitle As String, ByVal pFilter As String) As String
        <DispId(13)> Function ShowFolderDialog(ByVal pTitle As String) As String
        <DispId(14)> Sub ShowOpenDialogEx(ByVal pTitle As String, ByVal pFilter As String, ByVal pDefaultFolder As String)
        <DispId(15)> Property ResultOK As Boolean
        <DispId(16)> Function SpecialFolder(ByVal desc As String) As String

    End Interface

End Namespace
