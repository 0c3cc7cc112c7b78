''' <summary>
''' Link cell whose content click opens a web or email address, and whose key presses open an edit
''' dialog for the link.
''' </summary>
Public Class LinkCell
    Inherits System.Windows.Forms.DataGridViewLinkCell
    Implements IPJCellInterface

    ''' <summary>
    ''' Flag to prevent the link from being edited when the cell is read-only.
    ''' Preemptively set to True in case users act before events fire.
    ''' </summary>
    Private IsReadOnly As Boolean = True

    Private WithEvents MyItem As ItemBase = Nothing

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Mouse Click
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <param name="throughMouseClick"></param>
    Protected Overrides Sub OnEnter(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)
    End Sub

    ''' <summary>
    ''' Item has been assigned to the cell Tag property.
    ''' </summary>
    ''' <param name="item"></param>
    Public Sub ApplyStyles(ByVal item As ItemBase) Implements IPJCellInterface.ApplyStyles
        Me.Style.WrapMode = DataGridViewTriState.True
        ' Registers against the current MyItem, which only ApplyFormats assigns. The item argument
        ' is not used here.
        UIHelper.OnEnabledChanged(Me.MyItem, AddressOf Me.OnEnabledChanged)
    End Sub

    ''' <summary>
    ''' Item has been assigned to the cell Tag property.
    ''' </summary>
    ''' <param name="item"></param>
    Public Sub ApplyFormats(ByVal item As ItemBase) Implements IPJCellInterface.ApplyFormats
        ' Grid tracking is off, and the visited colour comes from the state stored on the item.
        Me.TrackVisitedState = False
        Me.MyItem = item
        If MyItem IsNot Nothing AndAlso TypeOf MyItem Is LinkItem Then
            Dim visited As Boolean
            ' LinkVisited is stored as text. "True" and "False" parse in any case, and anything
            ' else shows as not visited.
            If Boolean.TryParse(CType(MyItem, LinkItem).LinkVisited, visited) Then
                Me.LinkVisited = visited
            Else
                Me.LinkVisited = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts the hyperlink process for the link -- 
    '''   1) Starts the web browser for the URL
    '''   2) Starts email client for the email URL
    ''' </summary>
    ''' <param name="e" />
    ''' <remarks></remarks>
    Protected Overrides Sub OnContentClick(ByVal e As DataGridViewCellEventArgs)
        MyBase.OnContentClick(e)

        ' launch web browser or default application with value string, 
        ' which should be the URL
        If Not String.IsNullOrEmpty(CStr(Me.Value)) Then
            Dim linkUri As Uri = Nothing
            If Not TryGetWebOrMailUri(CStr(Me.Value), linkUri) Then
                Me.ErrorText = "The link is not a web or email address."
                Me.Selected = False
                Exit Sub
            End If

            Try
                ' On .NET Framework this opens the address with its default handler. A failure,
                ' such as no handler, is shown as the cell's error text.
                Process.Start(linkUri.OriginalString)
            Catch ex As Exception
                Me.ErrorText = ex.Message
                Me.Selected = False
                Exit Sub
            End Try

            Me.LinkVisited = True
            Me.Selected = False

            If Me.DataGridView.CurrentRow IsNot Nothing Then
                Dim li As LinkItem = TryCast(Me.DataGridView.CurrentRow.Tag, LinkItem)
                If li IsNot Nothing Then
                    ' Stored as "True" so ApplyFormats can parse it back later.
                    li.LinkVisited = Boolean.TrueString
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Parses the link as a web (http/https) or email (mailto) address.
    ''' A link without a scheme is treated as a web address.
    ''' </summary>
    Private Shared Function TryGetWebOrMailUri(ByVal text As String, ByRef result As Uri) As Boolean
        Dim target As String = text.Trim()
        If Not Uri.TryCreate(target, UriKind.Absolute, result) Then
            If Not Uri.TryCreate(Uri.UriSchemeHttp & Uri.SchemeDelimiter & target, UriKind.Absolute, result) Then
                Return False
            End If
        End If
        Return result.Scheme = Uri.UriSchemeHttp OrElse
            result.Scheme = Uri.UriSchemeHttps OrElse
            result.Scheme = Uri.UriSchemeMailto
    End Function

    ''' <summary>
    ''' Updates the read-only state when the Item's enabled state changes.
    ''' </summary>
    ''' <param name="enabled"></param>
    Private Sub OnEnabledChanged(enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        Me.IsReadOnly = UIHelper.CellIsReadOnly(Me.MyItem, enabled <> PreReqEvalResult.PRFalse, Me.DataGridView)
    End Sub

    ''' <summary>
    ''' Opens the link edit dialog and updates the cell and its Item.
    ''' </summary>
    Public Sub BeginEdit()
        ' Edits only when the cell is not read-only and is in a grid with rows and a valid row
        ' index.
        If Not Me.IsReadOnly AndAlso Me.RowIndex >= 0 AndAlso
            Me.DataGridView IsNot Nothing AndAlso Me.DataGridView.Rows IsNot Nothing AndAlso
                Me.DataGridView.Rows.Count > 0 Then
            Dim dlg As New EditLinkForm
            dlg.LinkText = Convert.ToString(Me.GetValue(Me.RowIndex))
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                'Update the itembase tag property
                Dim rowItem As ItemBase = TryCast(Me.DataGridView.Rows(Me.RowIndex).Tag, ItemBase)
                If rowItem IsNot Nothing Then
                    rowItem.IValue = dlg.LinkText
                    'Update the cell value
                    Me.SetValue(Me.RowIndex, dlg.LinkText)

                    'Update the database
                    If Me.DataGridView.ParentProjectManagerControl().EditMode = FormEditMode.DataEntry Then
                        rowItem.Save()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Provide parameterless override for cells not requiring argument(s)
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="rowIndex"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal rowIndex As Integer)
        ' Space and Tab go to the base link cell. Any other key opens the edit dialog, which
        ' returns at once when the cell is read-only.
        If e.KeyChar = " "c OrElse e.KeyChar = ControlChars.Tab Then
            MyBase.OnKeyPress(e, rowIndex)
        Else
            Me.BeginEdit()
        End If
    End Sub

    ''' <summary>
    ''' Sets the cell value through the base cell.
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean Implements IPJCellInterface.SetValue
        Return MyBase.SetValue(rowIndex, value)
    End Function
End Class
