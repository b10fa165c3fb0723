' Converts drawing entities into Oracle Spatial (SDO) geometry objects for storage in the
' database. TORTERIOAcadElementExp wraps one entity with its extracted points, child point lists,
' layer, attributes and a linked parent element. GeomToOraObj takes such a wrapper and picks a
' private converter by the entity's runtime type. Each converter sets the SDO geometry type and
' element-info triple, then fills either the point list or the flat ordinate array of a
' TORTERIOSpatialGeom. Only X and Y are written; Z values are dropped throughout.
Imports Teigha.Geometry
Imports HMapVerkDB2
Imports HMapValisDbConnector

Public Class HMapValis2_GeomToOracle

#Region "Konstanten"
  ''' <summary>
  ''' Shared distance tolerance in drawing units: lines no longer than this are not converted, and
  ''' CmpPnts treats points closer than this as equal.
  ''' </summary>
  Private Const Tolerance As Double = 0.0001
  Private Const decimalSign As String = "."
#End Region
  ''' <summary>
  ''' Carries one drawing entity plus the data extracted for export. The short constructor records
  ''' only the entity, its layer and its type name. The long one also fills the point lists, ID,
  ''' attributes and parent element, which the curve converter relies on.
  ''' </summary>
  Public Class TORTERIOAcadElementExp
    Public FromobjID As Teigha.DatabaseServices.ObjectId
    Public pnts As Point3dCollection
    Public ChildPnts As List(Of Point3dCollection)
    Public acadType As String
    Public AcadObject As Teigha.DatabaseServices.Entity
    Public ID As String
    Public Area As Double = 0
    Public TYPE As String = ""
    Public rotation As Double = 0
    Public layer As String = ""
    Public Atts2Save As Specialized.NameValueCollection
    Public Color As Teigha.Colors.Color
    Public ParentBlock As TORTERIOAcadElementExp
    Sub New(ByVal AcadEnt As Teigha.DatabaseServices.Entity)
      Me.AcadObject = AcadEnt
      Me.layer = AcadEnt.Layer
      ' The namespace prefix is cut from the ToString text, so a full type name such as
      ' "Teigha.DatabaseServices.Polyline" becomes "Polyline".
      acadType = AcadEnt.ToString.Replace("Teigha.DatabaseServices.", "")
    End Sub

    Sub New(ByVal AcadEnt As Teigha.DatabaseServices.Entity, _
            ByVal epnts As Point3dCollection, _
            ByVal echildPnts As List(Of Point3dCollection), _
            ByVal eID As String, _
            ByVal elayer As String, _
            ByVal eatts2Save As Specialized.NameValueCollection, _
            ByVal tParentBlock As TORTERIOAcadElementExp)

      ' Only this constructor sets the ObjectId, so it keeps its default value when the short
      ' constructor is used.
      Me.FromobjID = AcadEnt.ObjectId
      acadType = AcadEnt.ToString.Replace("Teigha.DatabaseServices.", "")
      Me.pnts = epnts
      Me.ChildPnts = echildPnts
      Me.ID = eID
      Me.AcadObject = AcadEnt
      If TypeOf (AcadEnt) Is Teigha.DatabaseServices.Hatch Then
      End If
      Me.layer = elayer
      Me.Atts2Save = eatts2Save
      Me.ParentBlock = tParentBlock
    End Sub
    ''' <summary>
    ''' Casts the entity to Hatch to read its area. For any other entity type the cast throws and
    ''' the catch sets Area to 0, as it does for any other failure.
    ''' </summary>
    Private Sub SetArea()
      Try
        Area = CType(AcadObject, Teigha.DatabaseServices.Hatch).Area
      Catch ex As Exception
        Area = 0
      End Try
    End Sub
    ''' <summary>
    ''' Scans from the end and returns True at the first point CmpPnts judges equal. An empty
    ''' collection or no match falls through to the function's default result, False.
    ''' </summary>
    Private Shared Function IsPntAllreadyContained(ByVal pnt As Point3d, ByVal pnts As Point3dCollection) As Boolean
      For i As Integer = pnts.Count - 1 To 0 Step -1
        If CmpPnts(pnts(i), pnt) Then
          Return True
        End If
      Next
    End Function
    ''' <summary>
    ''' Rejects early when X or Y differs by more than Tolerance, then requires the planar distance
    ''' to be below it. Example: (0,0) and (0.00008,0.00008) pass both axis checks, but their
    ''' distance is about 0.000113, so the result is False. Z is never compared.
    ''' </summary>
    Private Shared Function CmpPnts(ByVal P1 As Point3d, ByVal p2 As Point3d) As Boolean
      If Math.Abs(P1.X - p2.X) > Tolerance Then
        Return False
      End If
      If Math.Abs(P1.Y - p2.Y) > Tolerance Then
        Return False
      End If
      If HMapValis2_GeomToOracle.getDist2d(P1, p2) < Tolerance Then
        Return True
      End If
      Return False
    End Function
  End Class
#Region "statische Methoden"

  ''' <summary>
  ''' Builds an SDO point from bare coordinates: GTYPE 2001 is a 2D point, and element info {1,1,1}
  ''' marks a single point starting at ordinate 1. The coordinate goes into pnts, not the ordinate
  ''' array.
  ''' </summary>
  Public Shared Function convertPntToOraObj(ByVal X As Double, ByVal Y As Double) As TORTERIOSpatialItems.TORTERIOSpatialGeom
#Disable Warning BC42016 ' Implizite Konvertierung von "Double" in "Decimal".
    convertPntToOraObj = New TORTERIOSpatialItems.TORTERIOSpatialGeom With {
      .SDO_GTYPE = 2001,
      .ElemArray = {1, 1, 1},
      .pnts = New List(Of TORTERIOSpatialItems.TORTERIOSpatialPoint2D)
    }

    convertPntToOraObj.pnts.Add(New TORTERIOSpatialItems.TORTERIOSpatialPoint2D(X, Y))
#Enable Warning BC42016 ' Implizite Konvertierung von "Double" in "Decimal".
  End Function

  ''' <summary>
  ''' Order matters: Line derives from Curve, so it is tested before the Curve branch, which would
  ''' otherwise take its coordinates from the wrapper's point list. The result is Nothing for a line
  ''' no longer than Tolerance. Any type no branch matches raises an exception naming that type.
  ''' </summary>
  Public Shared Function GeomToOraObj(ByVal TrAct As Teigha.DatabaseServices.Transaction, ByVal TORTERIOGeom As TORTERIOAcadElementExp) As TORTERIOSpatialItems.TORTERIOSpatialGeom
    Dim ret As New TORTERIOSpatialItems.TORTERIOSpatialGeom
    Dim addID As Boolean = False
    Dim acadObject As Teigha.DatabaseServices.Entity = TORTERIOGeom.AcadObject

    If TypeOf (acadObject) Is Teigha.DatabaseServices.Line Then
      ret = convertLineToOraObj(TrAct, acadObject)

    ElseIf TypeOf (acadObject) Is Teigha.DatabaseServices.Polyline AndAlso addID Then
      ' bei einer Linie aus einer Kartensoftware wird als ID ein Position angegeben. Dieser Punkt
      ' hat im Plan manchmal allerdings keinen Kontakt zur Geometrie.
      ' dadurch muss die Position als Ring-Punkt eingeflochten werden. Das wird an anderer Stelle
      ' mit der Berücksichtigung von ID's gemacht.

      ret = convertPolyToOraObj(TrAct, acadObject, TORTERIOGeom.TYPE)
#Disable Warning BC42016 ' Implizite Konvertierung von "Double" in "Decimal".
    ElseIf TypeOf (acadObject) Is Teigha.DatabaseServices.Circle AndAlso addID Then

      ret = convertCircletoOraObj(TrAct, acadObject)
#Enable Warning BC42016 ' Implizite Konvertierung von "Double" in "Decimal".

    ElseIf TypeOf (acadObject) Is Teigha.DatabaseServices.Curve Then
      ret = convertCurveToOraObj(TrAct, acadObject, TORTERIOGeom)

    ElseIf TypeOf (acadObject) Is Teigha.DatabaseServices.DBPoint Then
      ret = convertDbPointToOraObj(TrAct, acadObject)


    Else
      Throw New Exception("Nicht unterstützter Typ für Konvertierung nach OracleSDO: " + acadObject.GetType.Name)
    End If


    Return ret
  End Function

  Private Overloads Shared Function convertDbPointToOraObj(ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                                           ByRef PointObj As Teigha.DatabaseServices.DBPoint) As TORTERIOSpatialItems.TORTERIOSpatialGeom

    convertDbPointToOraObj = New TORTERIOSpatialItems.TORTERIOSpatialGeom
#Disable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".
    convertDbPointToOraObj.SDO_GTYPE = 2001
#Enable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".

    convertDbPointToOraObj.ElemArray = {1, 1, 1}

    Dim xo As New List(Of Double)
    convertDbPointToOraObj.pnts = New List(Of TORTERIOSpatialItems.TORTERIOSpatialPoint2D)
    convertDbPointToOraObj.pnts.Add(New TORTERIOSpatialItems.TORTERIOSpatialPoint2D(
            PointObj.Position.X,
            PointObj.Position.Y))

  End Function

  ''' <summary>
  ''' Returns Nothing when the line length is at most Tolerance, so degenerate lines are not stored
  ''' as zero-length strings. Otherwise it yields a 2D line string (GTYPE 2002, element info
  ''' {1,2,1}: straight segments from ordinate 1) with the start and end points in pnts.
  ''' </summary>
  Private Overloads Shared Function convertLineToOraObj(ByVal TrAct As Teigha.DatabaseServices.Transaction,
                                                        ByVal LineObj As Teigha.DatabaseServices.Line) As TORTERIOSpatialItems.TORTERIOSpatialGeom

    convertLineToOraObj = New TORTERIOSpatialItems.TORTERIOSpatialGeom

    If LineObj.Length <= Tolerance Then
      convertLineToOraObj = Nothing

    Else


      convertLineToOraObj.SDO_GTYPE = 2002

#Disable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".
      convertLineToOraObj.ElemArray = {1, 2, 1}
#Enable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".

      Dim xo As New List(Of Double)
      Dim oPoints As New List(Of TORTERIOSpatialItems.TORTERIOSpatialPoint2D)
      xo.Add(LineObj.StartPoint.X)
      xo.Add(LineObj.StartPoint.Y)
      oPoints.Add(New TORTERIOSpatialItems.TORTERIOSpatialPoint2D(LineObj.StartPoint.X, LineObj.StartPoint.Y))

      xo.Add( _
              LineObj.EndPoint.X)
      xo.Add( _
              LineObj.EndPoint.Y)
      oPoints.Add(New TORTERIOSpatialItems.TORTERIOSpatialPoint2D(LineObj.EndPoint.X, LineObj.EndPoint.Y))

      convertLineToOraObj.pnts = oPoints
    End If
  End Function


  ''' <summary>
  ''' Reads only vertex positions, so any arc segments between vertices become straight. For a
  ''' closed polyline the first vertex is appended again to close the string: a closed square with 4
  ''' vertices yields 5 points, that is 10 ordinates.
  ''' </summary>
  Private Overloads Shared Function convertPolyToOraObj(ByVal TrAct As Teigha.DatabaseServices.Transaction, _
                                                        ByVal PLineObj As Teigha.DatabaseServices.Polyline, _
                                                        ByVal Type As String) As TORTERIOSpatialItems.TORTERIOSpatialGeom

    convertPolyToOraObj = New TORTERIOSpatialItems.TORTERIOSpatialGeom

    Dim tGType As Integer = 2002

#Disable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".
    convertPolyToOraObj.SDO_GTYPE = tGType

    convertPolyToOraObj.ElemArray = {1, 2, 1}
#Enable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".


    Dim PolySdo As List(Of Double) = New List(Of Double)
#Disable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".
    For i As Integer = 0 To PLineObj.NumberOfVertices - 1
      PolySdo.Add(PLineObj.GetPoint2dAt(i).X)
      PolySdo.Add(PLineObj.GetPoint2dAt(i).Y)
    Next
    If PLineObj.Closed Then
      PolySdo.Add(PLineObj.GetPoint2dAt(0).X)
      PolySdo.Add(PLineObj.GetPoint2dAt(0).Y)
    End If


    ' The ordinates are stored as Decimal in OrdinatesArray; this converter leaves pnts unset.
    convertPolyToOraObj.OrdinatesArray = PolySdo.Select(Function(d) New Decimal(d)).ToArray
#Enable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".

  End Function

  ''' <summary>
  ''' Encodes the circle as an SDO polygon (GTYPE 2003) whose exterior ring (etype 1003) uses
  ''' interpretation 4, a circle given by three points on its circumference. It takes the left,
  ''' bottom and top points: centre (10,5) with radius 2 gives the ordinates 8,5, 10,3, 10,7.
  ''' </summary>
  Private Overloads Shared Function convertCircletoOraObj(ByVal TrAct As Teigha.DatabaseServices.Transaction,
                                                        ByVal CircleObj As Teigha.DatabaseServices.Circle) As TORTERIOSpatialItems.TORTERIOSpatialGeom

    convertCircletoOraObj = New TORTERIOSpatialItems.TORTERIOSpatialGeom

    convertCircletoOraObj.SDO_GTYPE = 2003

    convertCircletoOraObj.ElemArray = {1, 1003, 4}

    Dim P1 As New Teigha.Geometry.Point2d(CircleObj.Center.X - CircleObj.Radius, CircleObj.Center.Y)
    Dim P2 As New Teigha.Geometry.Point2d(CircleObj.Center.X, CircleObj.Center.Y - CircleObj.Radius)
    Dim P3 As New Teigha.Geometry.Point2d(CircleObj.Center.X, CircleObj.Center.Y + CircleObj.Radius)

    Dim PolySdo As List(Of Double) = New List(Of Double)
    PolySdo.Add(P1.X)
    PolySdo.Add(P1.Y)

    PolySdo.Add(P2.X)
    PolySdo.Add(P2.Y)

    PolySdo.Add(P3.X)
    PolySdo.Add(P3.Y)

#Disable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".


    convertCircletoOraObj.OrdinatesArray = PolySdo.Select(Function(d) New Decimal(d)).ToArray
#Enable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".

  End Function

  ''' <summary>
  ''' Takes its coordinates from the wrapper's pnts rather than from the curve geometry, so the
  ''' output matches whatever was extracted into the wrapper beforehand.
  ''' </summary>
  Private Overloads Shared Function convertCurveToOraObj(ByVal TrAct As Teigha.DatabaseServices.Transaction, _
                                                        ByVal CurveObj As Teigha.DatabaseServices.Curve,
                                                        TORTERIOGeom As TORTERIOAcadElementExp) As TORTERIOSpatialItems.TORTERIOSpatialGeom
    Dim ret As New TORTERIOSpatialItems.TORTERIOSpatialGeom


#Disable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".
    Dim oElemInfo As Long

    Dim xo As New List(Of Double)
    Dim oPoints As New List(Of TORTERIOSpatialItems.TORTERIOSpatialPoint2D)

    ' Both branches give a 2D line string with straight segments, so a closed curve is not
    ' turned into a polygon. TORTERIOGeom.pnts must be set, as the second constructor does, or
    ' Count throws.
    If CurveObj.Closed AndAlso TORTERIOGeom.pnts.Count > 2 Then
      ret.SDO_GTYPE = 2002

    ret.ElemArray={ 1, 2, 1}

    Else
      ret.SDO_GTYPE = 2002

    ret.ElemArray={ 1, 2, 1}

    End If


    ' Each extracted point becomes one 2D entry in pnts; 4 points give 4 entries, with their Z
    ' values discarded.
    Dim a_3dp3 As Teigha.Geometry.Point3dCollection = TORTERIOGeom.pnts
    For i As Integer = 0 To a_3dp3.Count - 1

      xo.Add(a_3dp3(i).X)
      xo.Add(a_3dp3(i).Y)
      oPoints.Add(New TORTERIOSpatialItems.TORTERIOSpatialPoint2D(TORTERIOGeom.pnts(i).X, TORTERIOGeom.pnts(i).Y))
    Next

    oElemInfo = (a_3dp3.Count * 2) + 1

    ret.pnts = oPoints
#Enable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Decimal".


    Return ret
  End Function


  ''' <summary>
  ''' Planar distance between two points: (0,0) to (3,4) gives 5.
  ''' </summary>
  Private Overloads Shared Function getDist2d(ByRef P1 As Point2d, ByRef P2 As Point2d) As Double

    Dim ret As Double = 0

    ret = Math.Sqrt((Math.Pow(P2.X - P1.X, 2) + Math.Pow(P2.Y - P1.Y, 2)))


    Return ret


  End Function

  ''' <summary>
  ''' Same planar distance for 3D points. Z is ignored, so points stacked vertically are at distance
  ''' 0.
  ''' </summary>
  Private Overloads Shared Function getDist2d(ByRef P1 As Point3d, ByRef P2 As Point3d) As Double

    Dim ret As Double = 0

    ret = Math.Sqrt((Math.Pow(P2.X - P1.X, 2) + Math.Pow(P2.Y - P1.Y, 2)))


    Return ret


  End Function


  ''' <summary>
  ''' Formats with at most four decimals and no trailing zeros, so 2 gives "2" and 3.14159 is
  ''' rounded to four decimals.
  ''' </summary>
  Private Shared Function dbl2StrOr(val As Double) As String
    dbl2StrOr = val.ToString("0.####").Replace(".", decimalSign)
  End Function

#End Region

End Class
