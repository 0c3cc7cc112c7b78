' Lets the user edit the prerequisites of one phase or phase item in a project through an embedded
' prerequisite control. The constructor only stores the project and item. On Load the form sets
' its title, fetches the item's prerequisites from the project and hands them, with the project
' and item id, to the control. When the control reports an edit, the save button is enabled, and
' both buttons show a highlight image while hovered.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms

Public Class PreRequisitesDialog
    ''' <summary>
    ''' Stays Nothing until Load runs with both a project and an item set, then holds the dictionary
    ''' given to the embedded control.
    ''' </summary>
    Public Property PreReqs As Dictionary(Of DoubleGuid, PreReq) = Nothing
    ''' <summary>
    ''' Read only once, during Load, and copied to the embedded control, so it must be set before
    ''' the form loads.
    ''' </summary>
    Public Property ParentControl As ProjectManagerControl = Nothing
    Dim Proj As Project = Nothing
    Dim MyItem As ItemBase = Nothing

    '*****************************************************************************************
    '*****************************************************************************************
    '*****************************************************************************************
    Sub New(project As Project, item As ItemBase)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Proj = project
        MyItem = item
    End Sub

    '*****************************************************************************************
    '*****************************************************************************************
    '*****************************************************************************************
    Private Sub btn_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.MouseEnter, btnCancel.MouseEnter
        'raises when the mouse enters the button
        Dim b As Button = DirectCast(sender, Button)
        ' Paired with btn_MouseLeave, which clears the image so the button goes back to having no
        ' background.
        b.BackgroundImage = My.Resources.Highlight
    End Sub

    '*****************************************************************************************
    '*****************************************************************************************
    '*****************************************************************************************
    Private Sub btn_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.MouseLeave, btnCancel.MouseLeave
        'raises when the mouse goes outside the button
        Dim b As Button = DirectCast(sender, Button)
        b.BackgroundImage = Nothing
    End Sub


    '*****************************************************************************************
    '*****************************************************************************************
    '*****************************************************************************************
    Private Sub PreReqsEdited() Handles PreReqControl.PreReqsEdited
        ' Prereqs have been edited, make sure the save
        ' button is enabled!
        btnSave.Enabled = True
    End Sub

    '*****************************************************************************************
    '*****************************************************************************************
    '*****************************************************************************************
    Private Sub PreRequisitesDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' If the project or item is Nothing, Load does nothing: the title is unchanged, PreReqs
        ' stays Nothing and the control is never initialized.
        If Proj IsNot Nothing Then
            If MyItem IsNot Nothing Then
                ' Only a PhaseItem is called "Phase"; any other ItemBase is "Phase Item", so a
                ' PhaseItem labeled X gives "Prerequisites for Phase: X".
                Text = String.Format("Prerequisites for {0}: {1}", IIf(TypeOf MyItem Is PhaseItem, "Phase", "Phase Item"), MyItem.ILabel)
                ' Assigned before Initialize, because this dictionary is the one the control is
                ' given.
                PreReqs = Proj.GetItemPreReqsClones(MyItem, MyItem)
                PreReqControl.ParentControl = Me.ParentControl
                PreReqControl.Initialize(PreReqs, Proj, MyItem.Id)
            End If
        End If
    End Sub
End Class
