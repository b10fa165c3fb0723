' Stand-in for the BricsCAD .NET API (Teigha.Geometry collections: Point3dCollection, Point2dCollection,
' DoubleCollection, Curve2dCollection): the host can't be had here. They behave like lists.
Imports System.Collections.ObjectModel

Namespace Teigha.Geometry

    Public Class Point3dCollection
        Inherits Collection(Of Point3d)

        Public Sub New()
        End Sub

        ''' <summary>A collection holding a copy of the given points.</summary>
        Public Sub New(points As Point3d())
            MyBase.New(New List(Of Point3d)(points))
        End Sub
    End Class

    Public Class Point2dCollection
        Inherits Collection(Of Point2d)

        Public Sub New()
        End Sub

        Public Sub New(points As Point2d())
            MyBase.New(New List(Of Point2d)(points))
        End Sub
    End Class

    Public Class DoubleCollection
        Inherits Collection(Of Double)

        Public Sub New()
        End Sub

        Public Sub New(values As Double())
            MyBase.New(New List(Of Double)(values))
        End Sub
    End Class

    Public Class Curve2dCollection
        Inherits Collection(Of Curve2d)

        Public Sub New()
        End Sub

        Public Sub New(curves As Curve2d())
            MyBase.New(New List(Of Curve2d)(curves))
        End Sub
    End Class

End Namespace
