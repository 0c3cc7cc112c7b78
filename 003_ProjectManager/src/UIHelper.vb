' Shared helpers for project grid cells. One helper lets edit controls broadcast right-clicks
' through a single shared event. The others decide whether a cell is read-only and bring an item's
' stored enabled state up to date, calling the cell's handler directly when the stored state needs
' no change.
Imports MiroRiaAPI

Public Class UIHelper

    Friend Delegate Sub CustomEditControlRightClickEventHandler(isPhaseItems As Boolean,
                                                               nowhere As Boolean,
                                                               grid As DataGridView,
                                                               clickedControl As Control,
                                                               location As Point)
    ''' <summary>
    ''' Declared Shared, so every subscriber hears right-clicks from all grids.
    ''' </summary>
    Friend Shared Event CustomEditControlRightClick As CustomEditControlRightClickEventHandler
    Friend Shared Sub RaiseCustomEditControlRightClick(isPhaseItems As Boolean,
                                                      nowhere As Boolean,
                                                      grid As DataGridView,
                                                      clickedControl As Control,
                                                      location As Point)
        RaiseEvent CustomEditControlRightClick(isPhaseItems, nowhere, grid, clickedControl, location)
    End Sub

    Friend Delegate Sub OnEnabledChangedSub(enabled As PreReqEvalResult)

    ''' <summary>
    ''' Starts as read-only and stays so unless the control, its project manager control, the item,
    ''' its project and ProjItem all exist. After that, a template is always read-only, design mode
    ''' is always editable, and any other case follows itemEnabled.
    ''' </summary>
    Friend Shared Function CellIsReadOnly(item As ItemBase, itemEnabled As Boolean, ctl As Control) As Boolean
        Dim RV As Boolean = True

        If ctl IsNot Nothing AndAlso ctl.ParentProjectManagerControl IsNot Nothing Then
            If item IsNot Nothing AndAlso item.ParentProject IsNot Nothing AndAlso item.ParentProject.ProjItem IsNot Nothing Then
                If item.ParentProject.ProjItem.IsTemplate Then
                    RV = True
                Else
                    If ctl.ParentProjectManagerControl.EditMode = FormPermission.Design Then
                        RV = False
                    Else
                        RV = Not itemEnabled
                    End If
                End If
            End If
        End If

        Return RV
    End Function

    Friend Shared Sub OnEnabledChanged(item As ItemBase, handler As OnEnabledChangedSub)

        If item IsNot Nothing Then
            ' A changed result is stored in IEnabled and the handler is skipped here; an unchanged
            ' result goes to the handler directly, so the caller still updates.
            Dim etemp As PreReqEvalResult = item.IEnabledCalculated
            If etemp <> item.IEnabled Then
                item.IEnabled = etemp
            Else
                If handler IsNot Nothing Then handler(etemp)
            End If
        End If

    End Sub

End Class
