' Stand-in for Microsoft.VisualBasic.PowerPacks (Visual Basic Power Packs), which no package serves:
' a ShapeContainer control that draws the LineShapes put in it, with the members 003's designers set.

''' <summary>A shape drawn by the ShapeContainer that holds it.</summary>
Public MustInherit Class Shape
    Private MyVisible As Boolean = True
    Private MyBorderColor As Color = SystemColors.WindowText

    Public Property Name As String
    Public Property Enabled As Boolean = True
    Public Property BorderWidth As Integer = 1
    Public Property Parent As ShapeContainer

    Public Property Visible As Boolean
        Get
            Return MyVisible
        End Get
        Set(value As Boolean)
            MyVisible = value
            Invalidate()
        End Set
    End Property

    Public Property BorderColor As Color
        Get
            Return MyBorderColor
        End Get
        Set(value As Color)
            MyBorderColor = value
            Invalidate()
        End Set
    End Property

    Protected Sub Invalidate()
        If Parent IsNot Nothing Then Parent.Invalidate()
    End Sub

    Protected Friend MustOverride Sub Draw(g As Graphics)
End Class

''' <summary>A straight line from (X1, Y1) to (X2, Y2) in the container's coordinates.</summary>
Public Class LineShape
    Inherits Shape

    Private MyX1, MyY1, MyX2, MyY2 As Integer

    Public Property X1 As Integer
        Get
            Return MyX1
        End Get
        Set(value As Integer)
            MyX1 = value
            Invalidate()
        End Set
    End Property

    Public Property Y1 As Integer
        Get
            Return MyY1
        End Get
        Set(value As Integer)
            MyY1 = value
            Invalidate()
        End Set
    End Property

    Public Property X2 As Integer
        Get
            Return MyX2
        End Get
        Set(value As Integer)
            MyX2 = value
            Invalidate()
        End Set
    End Property

    Public Property Y2 As Integer
        Get
            Return MyY2
        End Get
        Set(value As Integer)
            MyY2 = value
            Invalidate()
        End Set
    End Property

    Protected Friend Overrides Sub Draw(g As Graphics)
        Using p As New Pen(BorderColor, BorderWidth)
            g.DrawLine(p, X1, Y1, X2, Y2)
        End Using
    End Sub
End Class

''' <summary>The shapes of one container; adding a shape makes the container its parent.</summary>
Public Class ShapeCollection
    Inherits ObjectModel.Collection(Of Shape)

    Private ReadOnly Owner As ShapeContainer

    Public Sub New(owner As ShapeContainer)
        Me.Owner = owner
    End Sub

    Public Sub AddRange(shapes As Shape())
        For Each s In shapes
            Add(s)
        Next
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As Shape)
        MyBase.InsertItem(index, item)
        item.Parent = Owner
        Owner.Invalidate()
    End Sub
End Class

''' <summary>The control, behind the form's other controls, on which its shapes are drawn.</summary>
Public Class ShapeContainer
    Inherits UserControl

    Public ReadOnly Property Shapes As ShapeCollection

    Public Sub New()
        Shapes = New ShapeCollection(Me)
        SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        BackColor = Color.Transparent
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        For Each s In Shapes
            If s.Visible Then s.Draw(e.Graphics)
        Next
    End Sub
End Class
