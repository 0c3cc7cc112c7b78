' Lists, adds, copies, renames and deletes projects through a DL object, and reports changes as
' events carrying (ProjectItem, label) pairs. PListItems reloads the list each time it is read.
' Shared members take a DL argument and raise no events. Instance members use the DL property and
' raise ListItemAddEvent, ListItemDeleteEvent or ListItemRenameEvent after acting.
Imports SSDB

Public Class ProjectList
    Public Event ListItemAddEvent(ByRef listItem As KeyValuePair(Of ProjectItem, String))
    Public Event ListItemDeleteEvent(ByRef listItem As KeyValuePair(Of ProjectItem, String))
    Public Event ListItemRenameEvent(ByRef oldItem As KeyValuePair(Of ProjectItem, String), ByRef newItem As KeyValuePair(Of ProjectItem, String))

    Public Property DL As PJDAL

    ''' <summary>
    ''' Private, so every instance is created with a DL.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub New(DL As PJDAL)
        Me.DL = DL
    End Sub

    Public ReadOnly Property PListItems As List(Of KeyValuePair(Of ProjectItem, String))
        Get
            Dim items As New List(Of KeyValuePair(Of ProjectItem, String))
            ' Each read reloads the table and builds new ProjectItem objects; an empty or missing
            ' table gives an empty list, never Nothing.
            DL.LoadProjectList()
            Dim item As ProjectItem
            If DL.ProjectListTable IsNot Nothing AndAlso DL.ProjectListTable.Rows IsNot Nothing AndAlso DL.ProjectListTable.Rows.Count <> 0 Then
                item = Nothing
                For Each row In DL.ProjectListTable.Rows
                    ' IExtraInfo is read with ToString rather than CStr, so a DBNull there does
                    ' not throw the way it would for ILabel.
                    item = New ProjectItem(Nothing, CType(row("Id"), Guid), CStr(row("ILabel")), row("IExtraInfo").ToString(), DL)
                    items.Add(New KeyValuePair(Of ProjectItem, String)(item, item.ILabel))
                Next
            End If
            Return items
        End Get
    End Property

    Public Shared Sub DeleteProject(id As Guid, DL As PJDAL)
        DL.DeleteItem(id)
    End Sub

    Public Sub DeleteProject(ByRef item As KeyValuePair(Of ProjectItem, String))
        DL.DeleteItem(item.Key.Id)
        RaiseEvent ListItemDeleteEvent(item)
    End Sub

    Public Sub RenameProject(ByRef item As KeyValuePair(Of ProjectItem, String), ByRef newProjectName As String)
        ' Only the label is changed; nothing is saved here. Because the Key is a shared object,
        ' the event's old pair already holds the new label, and only its Value string keeps the
        ' old name.
        item.Key.ILabel = newProjectName
        RaiseEvent ListItemRenameEvent(item, New KeyValuePair(Of ProjectItem, String)(item.Key, newProjectName))
    End Sub

    Public Shared Function CopyProject(id As Guid, ByRef newProjectName As String, customerId As Guid, DL As PJDAL) As Guid
        Dim newId As Guid = DL.CopyCollection(id, False, newProjectName)
        Dim newItem As New ProjectItem(Nothing, newId, newProjectName, Nothing, DL)
        newItem.Refresh()
        Dim changed As Boolean = False
        ' A copied template becomes a normal project. For example, copying a template that has no
        ' customer, with a non-empty customerId given, clears IsTemplate and sets CustomerId with
        ' a single Save; if neither changes, nothing is saved.
        If newItem.IsTemplate Then
            newItem.IsTemplate = False
            changed = True
        End If
        If newItem.CustomerId = Guid.Empty Then
            If customerId <> Guid.Empty Then
                newItem.CustomerId = customerId
                changed = True
            End If
        End If
        If changed Then
            newItem.Save()
        End If
        Return newId
    End Function

    Public Sub CopyProject(ByRef item As KeyValuePair(Of ProjectItem, String), ByRef newProjectName As String)
        ' Unlike the shared overload, this one never sets a customer; it only clears the template
        ' flag before raising the add event.
        Dim newId As Guid = DL.CopyCollection(item.Key.Id, False, newProjectName)
        Dim newItem As New ProjectItem(Nothing, newId, newProjectName, Nothing, DL)
        newItem.Refresh()
        If newItem.IsTemplate Then
            newItem.IsTemplate = False
            newItem.Save()
        End If
        RaiseEvent ListItemAddEvent(New KeyValuePair(Of ProjectItem, String)(newItem, newProjectName))
    End Sub

    Public Sub AddNewProject(theName As String)
        Dim newId As Guid = Guid.NewGuid()
        Dim newItem As New ProjectItem(Nothing, newId, theName, Nothing, DL)
        ' Saved before the event is raised, so listeners receive a project that already exists.
        newItem.Save()
        RaiseEvent ListItemAddEvent(New KeyValuePair(Of ProjectItem, String)(newItem, theName))
    End Sub

    Public Shared Function IsProjectNameUnique(theName As String, DL As PJDAL) As Boolean
        Return DL.IsProjectNameUnique(theName)
    End Function
End Class
