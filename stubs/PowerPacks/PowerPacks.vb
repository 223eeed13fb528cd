' Stand-in for the Visual Basic PowerPacks shapes (Microsoft.VisualBasic.PowerPacks): only the
' members the designers set. The ShapeContainer is a control that draws its lines.

Public MustInherit Class Shape
    Public Property Name As String
    Public Property BorderColor As Color = SystemColors.WindowText

    Friend MustOverride Sub Zeichnen(g As Graphics)
End Class

Public Class LineShape
    Inherits Shape

    Public Property X1 As Integer
    Public Property Y1 As Integer
    Public Property X2 As Integer
    Public Property Y2 As Integer

    Friend Overrides Sub Zeichnen(g As Graphics)
        Using p As New Pen(BorderColor)
            g.DrawLine(p, X1, Y1, X2, Y2)
        End Using
    End Sub
End Class

Public Class ShapeCollection
    Inherits List(Of Shape)

    Private ReadOnly _owner As ShapeContainer

    Friend Sub New(owner As ShapeContainer)
        _owner = owner
    End Sub

    ''' <summary>
    ''' Only AddRange repaints; inherited List members like Add or Remove don't invalidate the
    ''' container, unlike the PowerPacks collection.
    ''' </summary>
    Public Overloads Sub AddRange(shapes As Shape())
        MyBase.AddRange(shapes)
        _owner.Invalidate()
    End Sub
End Class

Public Class ShapeContainer
    Inherits UserControl

    Public ReadOnly Property Shapes As ShapeCollection

    Public Sub New()
        Shapes = New ShapeCollection(Me)
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        For Each s As Shape In Shapes
            s.Zeichnen(e.Graphics)
        Next
    End Sub
End Class
