' Editing control for DataGridView combo-box cells: Delete moves focus to a neighbouring column
' and clears the edited cell, and leaving a cell whose value is empty fills it from the combo's
' selected value.
Imports System.Windows.Forms

Public Class ComboBoxEditControl
    Inherits DataGridViewComboBoxEditingControl

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)

        If e.KeyCode = Keys.Delete Then
            Dim Col = EditingControlDataGridView.CurrentCell.ColumnIndex
            ' The target is the column to the left, or column 1 when editing column 0 (3 gives 2,
            ' 0 gives 1); focus moves before the clear, so the edit ends first.
            Dim NewCol = IIf(Col <= 0, 1, Col - 1)
            If (EditingControlDataGridView.Columns.Count > NewCol) Then
                Try
                    EditingControlDataGridView.CurrentCell = EditingControlDataGridView.CurrentRow.Cells(NewCol)
                    EditingControlDataGridView.CurrentRow.Cells(Col).Value = Nothing
                Catch
                    ' Who Cares.
                End Try
            End If
        End If
    End Sub

    Protected Overrides Sub OnLeave(e As EventArgs)
        MyBase.OnLeave(e)

        If String.IsNullOrEmpty(EditingControlDataGridView.CurrentCell.Value) Then
            Try
                EditingControlDataGridView.CurrentCell.Value = Me.SelectedValue
            Catch
            End Try
        End If
    End Sub
End Class
