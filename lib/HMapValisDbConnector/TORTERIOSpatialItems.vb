' HMapValisDbConnector (the maker's VALIS database library, written from its callers): a geometry
' as the program builds it for the database - Oracle SDO geometry type, element info, and its
' ordinates either as points or as a flat ordinate list.
Namespace HMapValisDbConnector.TORTERIOSpatialItems

    Public Class TORTERIOSpatialPoint2D
        Public Property X As Decimal
        Public Property Y As Decimal

        Public Sub New(x As Decimal, y As Decimal)
            Me.X = x
            Me.Y = y
        End Sub
    End Class

    Public Class TORTERIOSpatialGeom
        ''' <summary>Oracle SDO_GTYPE, e.g. 2001 point, 2002 line, 2003 polygon (first digit: dimension).</summary>
        Public Property SDO_GTYPE As Decimal
        ''' <summary>SDO_ELEM_INFO triplets (offset, etype, interpretation).</summary>
        Public Property ElemArray As Decimal()
        ''' <summary>The vertices; used when OrdinatesArray is not set.</summary>
        Public Property pnts As List(Of TORTERIOSpatialPoint2D)
        ''' <summary>Flat ordinate list x1, y1, x2, y2, ...; takes precedence over pnts.</summary>
        Public Property OrdinatesArray As Decimal()

        ''' <summary>The ordinates to store: OrdinatesArray, else the points' X/Y in order.</summary>
        Public Function getOrdinates() As Decimal()
            If OrdinatesArray IsNot Nothing Then Return OrdinatesArray
            If pnts Is Nothing Then Return Nothing
            Return pnts.SelectMany(Function(p) New Decimal() {p.X, p.Y}).ToArray
        End Function
    End Class

End Namespace
