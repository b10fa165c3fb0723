' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices.Filters): the clip boundary of a block
' reference (kept in its extension dictionary under ACAD_FILTER / SPATIAL).
Imports Teigha.Geometry

Namespace Teigha.DatabaseServices.Filters

    Public Class SpatialFilterDefinition
        Private ReadOnly mPoints As List(Of Point2d)
        Private ReadOnly mNormal As Vector3d
        ''' <summary>
        ''' The boundary points, elevation and clip distances are stored here, but no member reads
        ''' them back, unlike the library class, which exposes them as properties.
        ''' </summary>
        Private ReadOnly mElevation As Double, mFront As Double, mBack As Double
        Private ReadOnly mEnabled As Boolean

        Public Sub New(points As Point2dCollection, normal As Vector3d, elevation As Double, frontClip As Double, backClip As Double, enabled As Boolean)
            mPoints = points.ToList()
            mNormal = normal
            mElevation = elevation
            mFront = frontClip
            mBack = backClip
            mEnabled = enabled
        End Sub

        Public ReadOnly Property Normal As Vector3d
            Get
                Return mNormal
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
        End Property
    End Class

    Public Class SpatialFilter
        Inherits DBObject

        Friend mDefinition As SpatialFilterDefinition

        Public Sub New()
        End Sub

        Public Property Definition As SpatialFilterDefinition
            Get
                Return mDefinition
            End Get
            Set(value As SpatialFilterDefinition)
                mDefinition = value
            End Set
        End Property
    End Class
End Namespace
