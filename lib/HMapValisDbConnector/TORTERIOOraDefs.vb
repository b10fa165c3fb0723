' HMapValisDbConnector (the maker's VALIS database library, written from its callers): the Oracle
' object MDSYS.SDO_GEOMETRY as a class, and a named geometry parameter of a statement.
Imports HMapValisDbConnector.TORTERIOSpatialItems
Imports Oracle.DataAccess.Types

Namespace HMapValisDbConnector.TORTERIOOraDefs

    <OracleCustomTypeMapping("MDSYS.SDO_GEOMETRY")>
    Public Class SdoGeometry
        Inherits OracleCustomTypeBase(Of SdoGeometry)

        <OracleObjectMapping("SDO_GTYPE")>
        Public Property SdoGType As Decimal?
        <OracleObjectMapping("SDO_SRID")>
        Public Property SdoSrid As Decimal?
        ''' <summary>The MDSYS.SDO_POINT_TYPE value (the class mapped to it), or Nothing.</summary>
        <OracleObjectMapping("SDO_POINT")>
        Public Property SdoPoint As Object
        <OracleObjectMapping("SDO_ELEM_INFO")>
        Public Property ElemInfo As Decimal()
        <OracleObjectMapping("SDO_ORDINATES")>
        Public Property Ordinates As Decimal()

        Public Overrides Sub MapFromCustomObject()
            SetValue("SDO_GTYPE", SdoGType)
            SetValue("SDO_SRID", SdoSrid)
            SetValue("SDO_POINT", SdoPoint)
            SetValue("SDO_ELEM_INFO", ElemInfo)
            SetValue("SDO_ORDINATES", Ordinates)
        End Sub

        Public Overrides Sub MapToCustomObject()
            SdoGType = GetValue(Of Decimal?)("SDO_GTYPE")
            SdoSrid = GetValue(Of Decimal?)("SDO_SRID")
            SdoPoint = GetValue(Of Object)("SDO_POINT")
            ElemInfo = GetValue(Of Decimal())("SDO_ELEM_INFO")
            Ordinates = GetValue(Of Decimal())("SDO_ORDINATES")
        End Sub

        ''' <summary>The SDO geometry of a spatial item (no SRID, no SDO_POINT: ordinates only).</summary>
        Public Shared Function fromSpatialGeom(geom As TORTERIOSpatialGeom) As SdoGeometry
            If geom Is Nothing Then Return Nothing
            Return New SdoGeometry With {.SdoGType = geom.SDO_GTYPE, .ElemInfo = geom.ElemArray, .Ordinates = geom.getOrdinates}
        End Function
    End Class

    ''' <summary>A geometry, or another value, bound to the statement's variable :ParamName.</summary>
    Public Class TORTERIOOraParameter
        Public ReadOnly Property ParamName As String
        Public ReadOnly Property Geom As TORTERIOSpatialGeom
        Public ReadOnly Property Value As Object

        Public Sub New(paramName As String, geom As TORTERIOSpatialGeom)
            Me.ParamName = paramName
            Me.Geom = geom
        End Sub

        Public Sub New(paramName As String, value As Object)
            Me.ParamName = paramName
            Me.Value = value
        End Sub
    End Class

End Namespace
