' Stand-in for the BricsCAD .NET API (Teigha.Geometry collections: Point3dCollection, Point2dCollection,
' DoubleCollection, Curve2dCollection): the host can't be had here. They behave like lists.
Imports System.Collections.ObjectModel

Namespace Teigha.Geometry

    Public Class Point3dCollection
        Inherits Collection(Of Point3d)

        Public Sub New()
        End Sub

    End Class

    Public Class Point2dCollection
        Inherits Collection(Of Point2d)

        Public Sub New()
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

    End Class

End Namespace
