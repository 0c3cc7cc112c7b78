' Draws each list entry itself, as one or more text columns. Entries are expected to be
' ListViewItem objects. With Columns below 2 only the item text is drawn. Otherwise each sub-item
' is drawn at a running x offset taken from ColumnWidths, with a light gray divider between
' columns. If drawing fails, such as for an entry that is not a ListViewItem, the entry's ToString
' text is drawn instead.
Imports System.Windows.Forms

Namespace ObraVan.CustomControls
    Public Class MultiColumnListBox
        Inherits ListBox

        ''' <summary>
        ''' Number of sub-items drawn per row. From 2 upward, each item needs this many sub-items
        ''' and ColumnWidths needs this many widths, or the draw drops into the fallback text.
        ''' </summary>
        Public Columns As Integer = 1

        Public ColumnWidths As New List(Of Integer)

        Private m_ItemHeightSet As Boolean = False

        Public Sub New()
            DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)

            e.DrawBackground()
            e.DrawFocusRectangle()


            'Set Height
            If Not m_ItemHeightSet Then
                ' Measured once from a sample with tall and descending letters so rows fit the
                ' font. The flag stops this from being measured again on every draw.
                ItemHeight = e.Graphics.MeasureString("AWqyp", Font).Height
                m_ItemHeightSet = True
            End If

            Dim lListItem As ListViewItem
            Dim lBounds As Rectangle

            lBounds = e.Bounds

            Try
                lListItem = Items.Item(e.Index)


                ' If more than one column, do it this way...
                If Columns < 2 Then
                    Using lBrush As New SolidBrush(e.ForeColor)
                        e.Graphics.DrawString(lListItem.Text, e.Font, lBrush, lBounds.Left, lBounds.Top)
                    End Using
                Else

                    Dim x As Integer = lBounds.Left

                    For lCounter As Integer = 0 To Columns - 1

                        Using lBrush As New SolidBrush(e.ForeColor)
                            e.Graphics.DrawString(lListItem.SubItems(lCounter).Text, e.Font, lBrush, x, lBounds.Top)
                        End Using
                        x += ColumnWidths(lCounter)

                        If lCounter < Columns - 1 Then
                            e.Graphics.DrawLine(Pens.LightGray, x - 2, lBounds.Top, x - 2, lBounds.Bottom)
                        End If

                    Next

                End If

            Catch ex As Exception
                ' An index of -1 means there is no item to draw, so the control's own Text is
                ' drawn instead.
                If e.Index <> -1 Then
                    e.Graphics.DrawString(Items.Item(e.Index).ToString, e.Font, New SolidBrush(e.ForeColor), lBounds.Left, lBounds.Top)
                Else
                    e.Graphics.DrawString(Text, e.Font, New SolidBrush(e.ForeColor), lBounds.Left, lBounds.Top)
                End If

            End Try

            MyBase.OnDrawItem(e)

        End Sub

    End Class

End Namespace
