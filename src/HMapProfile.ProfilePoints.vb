' Converts between drawing coordinates and profile station/elevation values for an HMap profile,
' and holds the points derived from them. projectedGeomPoints reads one drawing entity inside a
' profile and turns its position or vertices into projectedGeomPoint values keyed by station,
' using the profile's Prev placement values through HMapProfilePoint.getProfCoordPrev.
' projectedGeomPoint.getXYZ maps those values back with the current placement through getCADCoord.
' HMapProfilePoint stores a station and height taken from a terrain point, a CAD point, a profile
' block or a cutting curve, caches its drawing coordinate after the first successful
' getVertexCoord, and draws helper lines from the profile axes to that coordinate.
' TypeConv_BandLabelTypes offers fixed band label choices to a property editor.
Option Explicit On
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports System.Enum
Imports System.Windows.Forms


Partial Public Class HMapObjects

    Partial Public Class HMapProfile
        Inherits HMapObjectBase


        ''' <summary>
        ''' Collects the profile coordinates of one drawing entity. The constructor does all the
        ''' work; afterwards the object only exposes the source ID, the points sorted by station and
        ''' the entity's layer name.
        ''' </summary>
        Friend Class projectedGeomPoints

            Private pGeomBaseObjID As ObjectId = ObjectId.Null

            ''' <summary>
            ''' Keyed by station, so iteration runs in ascending station order. SortedList.Add
            ''' throws on an existing key, which is why the multi-vertex cases check ContainsKey
            ''' first and keep the first vertex found at a station.
            ''' </summary>
            Private pGeomPoints As New SortedList(Of Double, projectedGeomPoint) 'nach Station sortiert'
            Private pLayerName As String = ""


            ''' <summary>
            ''' The entity is opened through TrAct, so the call must happen inside an active
            ''' transaction. profile supplies the Prev insertion point and scales that getStaElev
            ''' uses.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Transaction, ByRef ObjID As ObjectId, ByRef profile As HMapProfile)

                'Grundobjekt merken'
                pGeomBaseObjID = ObjID
                'LayerName merken'
                Dim entx As Entity = TrAct.GetObject(ObjID, OpenMode.ForRead)
                ' The layer name is captured once here, so later layer changes on the entity are
                ' not reflected.
                pLayerName = entx.Layer


                ' Dispatch compares the exact runtime type name, so a class derived from one of
                ' these types has a different name and falls through to the warning branch.
                Select Case entx.GetType.Name
                    Case GetType(DBPoint).Name
                        Dim DbP As DBPoint = entx
                        Dim gPnt As Point3d = DbP.Position
                        Dim pntProj As projectedGeomPoint = projectedGeomPoint.getStaElev(gPnt, profile)
                        ' The list is still empty here, so a single-point entity cannot hit a
                        ' duplicate key.
                        pGeomPoints.Add(pntProj.Sta, pntProj)

                    Case GetType(BlockReference).Name
                        Dim BlkRef As BlockReference = entx
                        Dim pntProj As projectedGeomPoint = projectedGeomPoint.getStaElev(BlkRef.Position, profile)
                        pGeomPoints.Add(pntProj.Sta, pntProj)

                    Case GetType(Polyline2d).Name
                        Dim plx As Polyline2d = entx
                        ' Enumerating a Polyline2d yields vertex ObjectIds, each opened through
                        ' the same transaction. Vertex Z is passed along, but getProfCoordPrev
                        ' uses only X and Y.
                        For Each idx As ObjectId In plx
                            Dim v As Vertex2d = TrAct.GetObject(idx, OpenMode.ForWrite)
                            Dim pntProj As projectedGeomPoint = projectedGeomPoint.getStaElev(v.Position, profile)
                            If Not pGeomPoints.ContainsKey(pntProj.Sta) Then
                                pGeomPoints.Add(pntProj.Sta, pntProj)
                            End If
                        Next

                    Case GetType(Polyline).Name
                        Dim plx As Polyline = entx
                        ' Only vertex positions are used and bulges are ignored, so an arc segment
                        ' contributes just its two end vertices.
                        For Its As Integer = 0 To plx.NumberOfVertices - 1
                            Dim vPnt As Point2d = plx.GetPoint2dAt(Its)
                            Dim pntProj As projectedGeomPoint = projectedGeomPoint.getStaElev(vPnt, profile)
                            If Not pGeomPoints.ContainsKey(pntProj.Sta) Then
                                pGeomPoints.Add(pntProj.Sta, pntProj)
                            End If
                        Next

                    Case GetType(Line).Name
                        Dim objX As Line = entx
                        Dim pntProj0 As projectedGeomPoint = projectedGeomPoint.getStaElev(objX.StartPoint, profile)
                        Dim pntProj1 As projectedGeomPoint = projectedGeomPoint.getStaElev(objX.EndPoint, profile)

                        ' The start point goes into the empty list unchecked; the end point is
                        ' skipped when it projects to the same station, for example a vertical
                        ' line in the profile.
                        pGeomPoints.Add(pntProj0.Sta, pntProj0)
                        If Not pGeomPoints.ContainsKey(pntProj1.Sta) Then
                            pGeomPoints.Add(pntProj1.Sta, pntProj1)
                        End If

                    Case GetType(DBText).Name
                        Dim ent As DBText = entx
                        ' Uses the X and Y of the point returned by getTextPositionPoint2 and
                        ' drops its Z.
                        Dim pnt As Point2d = New Point2d(getTextPositionPoint2(ent).X, getTextPositionPoint2(ent).Y)
                        Dim pntProj As projectedGeomPoint = projectedGeomPoint.getStaElev(pnt, profile)
                        pGeomPoints.Add(pntProj.Sta, pntProj)

                    Case GetType(MText).Name
                        Dim ent As MText = entx
                        Dim pnt As Point3d = ent.Location
                        Dim pntProj As projectedGeomPoint = projectedGeomPoint.getStaElev(pnt, profile)
                        pGeomPoints.Add(pntProj.Sta, pntProj)

                    Case Else
                        ' Unsupported types only log a warning; the object is still created, with
                        ' an empty point list and the layer name set.
                        MessageAdd2("Object inside HMap-Profile can't be evaluated, object-type not supported (" & entx.GetType.Name & ")", _
                                    Nothing, MsgTypes.Warn, False, Nothing)
                End Select

            End Sub

            Friend ReadOnly Property GeomObjID() As ObjectId
                Get
                    Return pGeomBaseObjID
                End Get
            End Property
            ''' <summary>
            ''' Returns the internal list itself, not a copy, so a caller that changes it changes
            ''' this object's points.
            ''' </summary>
            Friend ReadOnly Property GeomPoints() As SortedList(Of Double, projectedGeomPoint)
                Get
                    Return pGeomPoints
                End Get
            End Property
            Friend ReadOnly Property LayerName() As String
                Get
                    Return pLayerName
                End Get
            End Property

        End Class


        ''' <summary>
        ''' Klasse zur Speicherung der Profil-Geometriepunkte
        ''' </summary>
        Friend Class projectedGeomPoint

            Friend Sub New(ByVal Sta As Double, ByVal Elev As Double)
                pSta = Sta : pElev = Elev
            End Sub

            ''' <summary>
            ''' Also records the source entity ID; the two-argument overload leaves it at
            ''' ObjectId.Null.
            ''' </summary>
            Friend Sub New(ByVal Sta As Double, ByVal Elev As Double, ByRef ObjID As ObjectId)
                pGeomBaseObjID = ObjID
                pSta = Sta : pElev = Elev
            End Sub

            Friend ReadOnly Property Sta() As Double
                Get
                    Return pSta
                End Get
            End Property
            Friend ReadOnly Property Elev() As Double
                Get
                    Return pElev
                End Get
            End Property

            ''' <summary>
            ''' Converts a drawing point with the profile's pInsPntPrev, Prev scales and
            ''' pBaseHeightPrev via getProfCoordPrev. Its Boolean result is ignored, so if the
            ''' conversion throws, station and elevation both stay 0.
            ''' </summary>
            Friend Shared Function getStaElev(Pnt As Point3d, profile As HMapProfile) As projectedGeomPoint
                Dim staX As Double, elevX As Double
                HMapProfile.HMapProfilePoint.getProfCoordPrev(profile, Pnt, staX, elevX)
                Return New projectedGeomPoint(staX, elevX)
            End Function

            Friend Shared Function getStaElev(Pnt As Point2d, profile As HMapProfile) As projectedGeomPoint
                ' Z is set to 0, which getProfCoordPrev ignores anyway.
                Return getStaElev(New Point3d(Pnt.X, Pnt.Y, 0), profile)
            End Function

            Friend Shared Function getXY(Pnt As projectedGeomPoint, profile As HMapProfile) As Point2d
                ' Drops the Z of getXYZ's result, which equals InsPnt.Z after getCADCoord's
                ' displacement.
                Dim pnt3d As Point3d = getXYZ(Pnt, profile)
                Return New Point2d(pnt3d.X, pnt3d.Y)
            End Function

            ''' <summary>
            ''' Maps back with the current insertion point and scales, with no band offset. Because
            ''' getStaElev used the Prev values, a point read before the profile's insertion point
            ''' or scale changed is redrawn at the same station and elevation in the new placement.
            ''' If getCADCoord fails, the default Point3d at the origin is returned.
            ''' </summary>
            Friend Shared Function getXYZ(Pnt As projectedGeomPoint, profile As HMapProfile) As Point3d
                Dim pnt3d As Point3d
                HMapProfilePoint.getCADCoord(profile, Pnt.Sta, Pnt.Elev, pnt3d, 0)
                Return pnt3d
            End Function


            Private pGeomBaseObjID As ObjectId = ObjectId.Null
            Private pSta, pElev As Double

        End Class


        ''' <summary>
        ''' Punkt auf der Mittelachse, die anzuzeigen ist
        ''' (einzelner Punkt in der Liste der Profilgeometriepunkte)
        ''' </summary>
        Friend Class HMapProfilePoint

            ''' <summary>
            ''' Terrain (DGM) point. The height is the point's Z. pDist0 is the length from the
            ''' projected axis start to the closest point, measured in plan with Z forced to 0.
            ''' Setting pDgmObjID makes PntType report Dgm.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Transaction, _
                           ByRef AcadDoc As Document, _
                           ByRef Pnt As Point3d, _
                           ByRef DgmObjID As ObjectId, _
                           ByRef Achse As Curve)
                pHeight = Pnt.Z

                'geprojizierte Mittelachse verwenden für Abstand-0-Berechnung
                Dim achseProjected As Curve = CurveProject(Achse)
                ' GetClosestPointTo with extend False clamps to the curve, so a point beyond the
                ' axis end gets the full axis length, and a point before its start gets 0.
                pDist0 = achseProjected.GetDistAtPoint(achseProjected.GetClosestPointTo(New Point3d(Pnt.X, Pnt.Y, 0), False))
                ' The projected curve is disposed only when it is not database-resident; a curve
                ' with a valid ObjectId is left to the database.
                If Not achseProjected.ObjectId.IsValid Then
                    achseProjected.Dispose()
                End If

                pDgmObjID = DgmObjID
                pCadCoordOK = False
                pIsValid = True
            End Sub
            ''' <summary>
            ''' Manually placed point given in drawing coordinates. Among the ID fields only pManPnt
            ''' is set, so PntType reports unknown for such a point.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Transaction, _
                           ByRef AcadDoc As Document, _
                           ByRef PntCAD As Point3d, _
                           ByRef ObjID As ObjectId, _
                           ByRef ProfObj As HMapProfile)
                Dim hgt As Double = 0
                Dim Dist0 As Double = 0
                pManPnt = ObjID
                ' If the conversion fails, pIsValid stays False and the point carries no station
                ' or height. pDist0 is the distance along the axis, without the station offset.
                If HMapProfilePoint.getProfCoord(ProfObj, PntCAD, Dist0, hgt) Then
                    ' Subtracting the offset matches getVertexCoord, which adds StationBaseOffset
                    ' back before calling getCADCoord.
                    pDist0 = Dist0 - ProfObj.StationBaseOffset
                    pHeight = hgt
                    pCadCoordOK = False
                    pIsValid = True
                End If
            End Sub
            ''' <summary>
            ''' Profile block point. getCacheData must succeed; otherwise the object stays invalid
            ''' and pHMapBlock stays Nothing. The block's PntX and PntY give the plan position that
            ''' is projected onto the axis, and PntZ gives the height.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Transaction, _
                           ByRef AcadDoc As Document, _
                           ByRef ObjID As ObjectId, _
                           ByRef Achse As Curve)

                Dim pntProfBlock As New HMapBlock(ObjID)
                pCadCoordOK = False
                If pntProfBlock.getCacheData(TrAct) Then
                    Me.pHMapBlock = pntProfBlock
                    Dim pnt3d As New Point3d(pntProfBlock.PntX, pntProfBlock.PntY, 0)
                    Dim achseProjected As Curve = CurveProject(Achse)
                    pDist0 = achseProjected.GetDistAtPoint(achseProjected.GetClosestPointTo(pnt3d, False))
                    If Not achseProjected.ObjectId.IsValid Then
                        achseProjected.Dispose()
                    End If

                    pHeight = pntProfBlock.PntZ
                    pIsValid = True
                End If
            End Sub
            Friend Sub New(ByRef TrAct As Transaction, _
                           ByRef AcadDoc As Document, _
                           ByRef ObjID As ObjectId, _
                           ByVal Sta As Double, _
                           ByVal Z As Double)
                ' Sta is stored unchanged as pDist0, and getVertexCoord later adds
                ' StationBaseOffset to it. Setting pCurveID makes PntType report CuttingCurve.
                pDist0 = Sta
                pHeight = Z
                pCurveID = ObjID
                pIsValid = True
                pCadCoordOK = False
            End Sub


            Friend Sub myFinalize()
                pHMapBlock.myFinalize()
            End Sub
            ''' <summary>
            ''' Computes the drawing coordinate once through getCADCoord and caches it in pCadCoord.
            ''' Later calls return the cached value even if ProfObj's insertion point or scales have
            ''' changed since. On failure RetPnt is left untouched and False is returned.
            ''' </summary>
            Friend Function getVertexCoord(ByRef ProfObj As HMapProfile, _
                                           ByRef RetPnt As Point3d) As Boolean
                getVertexCoord = False
                If pCadCoordOK Then
                    RetPnt = pCadCoord
                    getVertexCoord = True
                Else
                    Dim pnt3D As Point3d
                    Try
                        ' getCADCoord subtracts StationBaseOffset again, so pDist0 ends up as the
                        ' unscaled X distance from the insertion point.
                        If getCADCoord(ProfObj, pDist0 + ProfObj.StationBaseOffset, pHeight, pnt3D, 0) Then
                            RetPnt = pnt3D
                            pCadCoord = pnt3D
                            pCadCoordOK = True
                            getVertexCoord = True
                        Else
                            getVertexCoord = False
                        End If
                    Catch ex As System.Exception
                        getVertexCoord = False
                    End Try
                End If
            End Function
            ''' <summary>
            ''' Maps station and height to drawing coordinates: subtract StationBaseOffset and
            ''' BaseHeight, scale by ScaleX or ScaleY times ScaleAll, add BandOffsetY to Y after
            ''' scaling, then move by InsPnt. Example: station 120, offset 100, height 55, base
            ''' height 50, ScaleX 1, ScaleY 10, ScaleAll 1 and InsPnt (1000,2000) give (20,5), then
            ''' (20,50), then (1020,2050).
            ''' </summary>
            Friend Shared Function getCADCoord(ByRef ProfObj As HMapProfile, _
                                               ByVal Station As Double, _
                                               ByVal Hoehe As Double, _
                                               ByRef RetPnt As Point3d, _
                                               Optional ByVal BandOffsetY As Double = 0) As Boolean
                getCADCoord = False
                Try
                    Dim v3d As New Point3d(Station - ProfObj.StationBaseOffset, Hoehe - ProfObj.BaseHeight, 0)
                    v3d = New Point3d(v3d.X * ProfObj.ScaleX * ProfObj.ScaleAll, _
                                      v3d.Y * ProfObj.ScaleY * ProfObj.ScaleAll + BandOffsetY, _
                                      0)
                    ' The displacement adds all of InsPnt's components, so the result's Z equals
                    ' InsPnt.Z rather than 0.
                    v3d = v3d.TransformBy(Matrix3d.Displacement(ProfObj.InsPnt.GetAsVector))
                    RetPnt = v3d
                    getCADCoord = True
                Catch ex As System.Exception
                    getCADCoord = False
                End Try
            End Function
            ''' <summary>
            ''' Inverse of getCADCoord with BandOffsetY 0. The X offset from InsPnt (held in
            ''' differenceY) divided by ScaleX and ScaleAll, plus StationBaseOffset, gives the
            ''' station; the Y offset divided by ScaleY and ScaleAll, plus BaseHeight, gives the
            ''' height. With the getCADCoord example, (1020,2050) yields station 120 and height 55.
            ''' A zero scale gives Infinity or NaN rather than an exception, so True is still
            ''' returned.
            ''' </summary>
            Friend Shared Function getProfCoord(ByRef ProfObj As HMapProfile, _
                                                ByRef PntCAD As Point3d, _
                                                ByRef Station As Double, _
                                                ByRef Height As Double) As Boolean
                getProfCoord = False
                Try
                    Dim differenceY As Double = PntCAD.X - ProfObj.InsPnt.X
                    Dim differenceX As Double = PntCAD.Y - ProfObj.InsPnt.Y
                    Station = differenceY / ProfObj.ScaleX / ProfObj.ScaleAll + ProfObj.StationBaseOffset
                    Height = differenceX / ProfObj.ScaleY / ProfObj.ScaleAll + ProfObj.BaseHeight
                    getProfCoord = True
                Catch ex As System.Exception
                End Try
            End Function
            ''' <summary>
            ''' Same conversion as getProfCoord, but it uses the profile's Prev insertion point,
            ''' scales and base height; StationBaseOffset is still the current value.
            ''' </summary>
            Friend Shared Function getProfCoordPrev(ByRef ProfObj As HMapProfile, _
                                                    ByRef PntCAD As Point3d, _
                                                    ByRef Station As Double, _
                                                    ByRef Height As Double) As Boolean
                getProfCoordPrev = False
                Try
                    Dim differenceY As Double = PntCAD.X - ProfObj.pInsPntPrev.X
                    Dim differenceX As Double = PntCAD.Y - ProfObj.pInsPntPrev.Y
                    Station = differenceY / ProfObj.pScaleXPrev / ProfObj.pScaleAllPrev + ProfObj.StationBaseOffset
                    Height = differenceX / ProfObj.pScaleYPrev / ProfObj.pScaleAllPrev + ProfObj.pBaseHeightPrev
                Catch ex As System.Exception
                End Try
            End Function


            ''' <summary>
            ''' Draws up to two helper lines at Z 0 ending at this point. With pPntLineXShow, a
            ''' vertical line runs from the insertion point's Y up to the point; with pPntLineYShow,
            ''' a horizontal line runs from the insertion point's X across to it. Each line is
            ''' appended to ModSp and registered with TrAct, and its ID is added to ObjIDs. Returns
            ''' False without a message when the coordinate cannot be computed.
            ''' </summary>
            Friend Function createPntLines(ByRef TrAct As Transaction, _
                                           ByRef AcadDoc As Document, _
                                           ByRef ModSp As BlockTableRecord, _
                                           ByRef ProfObj As HMapProfile, _
                                           ByRef LayID As ObjectId, _
                                           ByRef ObjIDs As ObjectIdCollection) As Boolean
                createPntLines = False
                Dim pnt3D As Point3d
                If getVertexCoord(ProfObj, pnt3D) Then
                    Try
                        If ProfObj.pPntLineXShow Then
                            Dim lnY As New Line(New Point3d(pnt3D.X, ProfObj.InsPnt.Y, 0), New Point3d(pnt3D.X, pnt3D.Y, 0))
                            ' When LayID is not valid, the layer is not set here.
                            If LayID.IsValid Then lnY.LayerId = LayID
                            ObjIDs.Add(ModSp.AppendEntity(lnY))
                            TrAct.AddNewlyCreatedDBObject(lnY, True)
                        End If
                        If ProfObj.pPntLineYShow Then
                            Dim lnX As New Line(New Point3d(ProfObj.InsPnt.X, pnt3D.Y, 0), New Point3d(pnt3D.X, pnt3D.Y, 0))
                            If LayID.IsValid Then lnX.LayerId = LayID
                            ObjIDs.Add(ModSp.AppendEntity(lnX))
                            TrAct.AddNewlyCreatedDBObject(lnX, True)
                        End If
                        createPntLines = True
                    Catch ex As System.Exception
                        MessageAdd("Fehler bei Erstellung von Punkt-Hilfslinien", _
                                   "TORTERIO.HMap.HMapObjects.HMapProfile.HMapProfilePoint.createPntLines", _
                                   ex, MsgTypes.Err, False, Nothing)
                    End Try
                End If
            End Function
            ''' <summary>
            ''' Draws the same lines as the instance overload, but the position comes straight from
            ''' a projectedGeomPoint through getXYZ, so nothing is cached.
            ''' </summary>
            Friend Shared Function createPntLines(ByRef TrAct As Transaction, _
                                           ByRef AcadDoc As Document, _
                                           ByRef ModSp As BlockTableRecord, _
                                           ByRef ProfObj As HMapProfile, _
                                           ByRef LayID As ObjectId, _
                                           ByRef ObjIDs As ObjectIdCollection, _
                                           GeomPnt As projectedGeomPoint) As Boolean
                createPntLines = False
                Try
                    Dim pnt3D As Point3d = projectedGeomPoint.getXYZ(GeomPnt, ProfObj)
                    If ProfObj.pPntLineXShow Then
                        Dim lnY As New Line(New Point3d(pnt3D.X, ProfObj.InsPnt.Y, 0), New Point3d(pnt3D.X, pnt3D.Y, 0))
                        If LayID.IsValid Then lnY.LayerId = LayID
                        ObjIDs.Add(ModSp.AppendEntity(lnY))
                        TrAct.AddNewlyCreatedDBObject(lnY, True)
                    End If
                    If ProfObj.pPntLineYShow Then
                        Dim lnX As New Line(New Point3d(ProfObj.InsPnt.X, pnt3D.Y, 0), New Point3d(pnt3D.X, pnt3D.Y, 0))
                        If LayID.IsValid Then lnX.LayerId = LayID
                        ObjIDs.Add(ModSp.AppendEntity(lnX))
                        TrAct.AddNewlyCreatedDBObject(lnX, True)
                    End If
                    createPntLines = True
                Catch ex As System.Exception
                    MessageAdd("Fehler bei Erstellung von Punkt-Hilfslinien", _
                               "TORTERIO.HMap.HMapObjects.HMapProfile.HMapProfilePoint.createPntLines", _
                               ex, MsgTypes.Err, False, Nothing)
                End Try
            End Function


            ''' <summary>
            ''' Station without StationBaseOffset. For DGM and block points it is the plan length
            ''' from the axis start.
            ''' </summary>
            Friend ReadOnly Property Dist0() As Double
                Get
                    Return pDist0
                End Get
            End Property
            Friend ReadOnly Property Height() As Double
                Get
                    Return pHeight
                End Get
            End Property
            Friend ReadOnly Property ShowInDiag() As Boolean
                Get
                    ' A point at height exactly 0 is shown only when the HMapPro_ShowHeightZero
                    ' setting is on; Or evaluates both operands.
                    Return pHeight <> 0 Or My.Settings.HMapPro_ShowHeightZero
                End Get
            End Property

            Friend ReadOnly Property isValid() As Boolean
                Get
                    Return pIsValid
                End Get
            End Property
            Friend ReadOnly Property PntType() As ProfEntityType
                Get
                    ' The checks run in a fixed order, so the first source that is set wins: the
                    ' DGM ID, then a block with a valid ID, then a curve ID.
                    If pDgmObjID.IsValid Then
                        Return ProfEntityType.Dgm
                    ElseIf pHMapBlock IsNot Nothing AndAlso pHMapBlock.ObjID.IsValid Then
                        Return ProfEntityType.Punkt
                    ElseIf pCurveID.IsValid Then
                        Return ProfEntityType.CuttingCurve
                    Else
                        Return ProfEntityType.unknown
                    End If
                End Get
            End Property
            Friend ReadOnly Property BlockObjID() As ObjectId
                Get
                    ' Left at the default ObjectId when there is no block.
                    Dim blObjID As ObjectId
                    If pHMapBlock IsNot Nothing Then
                        blObjID = pHMapBlock.ObjID
                    End If
                    Return blObjID
                End Get
            End Property
            Friend ReadOnly Property DgmObjID() As ObjectId
                Get
                    Return pDgmObjID
                End Get
            End Property
            Friend ReadOnly Property DgmHandleStr() As String
                Get
                    If pDgmObjID.IsValid Then
                        ' Hex formats the handle value as uppercase hexadecimal without a prefix.
                        Return Hex(pDgmObjID.Handle.Value)
                    Else
                        Return ""
                    End If
                End Get
            End Property
            Friend ReadOnly Property CurveID() As ObjectId
                Get
                    Return pCurveID
                End Get
            End Property
            Friend ReadOnly Property PNr() As String
                Get
                    ' Reads the PNR value from the block; if there is no block or the read throws,
                    ' the initial empty value is returned.
                    Dim pnrX As String = ""
                    Try
                        If pHMapBlock IsNot Nothing Then
                            pnrX = pHMapBlock("PNR")
                        End If
                    Catch ex As System.Exception
                        pnrX = ""
                    End Try
                    Return pnrX
                End Get
            End Property

            ''' <summary>
            ''' BLSCALEX overrides BLSCALEXDGM. Commas become dots and parsing uses the invariant
            ''' culture, so "1,5" and "1.5" both give 1.5. A missing key or unparsable text falls
            ''' back to 1.0.
            ''' </summary>
            Friend ReadOnly Property BlScaleXDgm() As Double
                Get
                    Dim blScaleX As Double = 1.0
                    Try
                        If pHMapBlock IsNot Nothing Then
                            Try
                                If pHMapBlock("BLSCALEX") IsNot Nothing Then
                                    blScaleX = Double.Parse(pHMapBlock("BLSCALEX"). _
                                    ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    blScaleX = Double.Parse(pHMapBlock("BLSCALEXDGM"). _
                                    ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            Catch ex As System.Exception
                                blScaleX = 1.0
                            End Try
                        End If
                    Catch ex As System.Exception
                        blScaleX = 1.0
                    End Try
                    Return blScaleX
                End Get
            End Property
            ''' <summary>
            ''' Same rules as BlScaleXDgm, with BLSCALEY taking precedence over BLSCALEYDGM.
            ''' </summary>
            Friend ReadOnly Property BlScaleYDgm() As Double
                Get
                    Dim blScaleY As Double = 1.0
                    Try
                        If pHMapBlock IsNot Nothing Then
                            Try
                                If pHMapBlock("BLSCALEY") IsNot Nothing Then
                                    blScaleY = Double.Parse(pHMapBlock("BLSCALEY"). _
                                    ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    blScaleY = Double.Parse(pHMapBlock("BLSCALEYDGM"). _
                                        ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                End If

                            Catch ex As System.Exception
                                blScaleY = 1.0
                            End Try
                        End If
                    Catch ex As System.Exception
                        blScaleY = 1.0
                    End Try
                    Return blScaleY
                End Get
            End Property
            Friend ReadOnly Property BlScaleXProfile() As Double
                Get
                    Dim blScaleX As Double = 1.0
                    Try
                        If pHMapBlock IsNot Nothing Then
                            Try
                                ' BLSCALEX takes precedence. Otherwise BLSCALEXPROFILE is parsed
                                ' only when present, so when that key is absent the 1.0 default
                                ' stays without going through the exception path.
                                If pHMapBlock("BLSCALEX") IsNot Nothing Then
                                    blScaleX = Double.Parse(pHMapBlock("BLSCALEX"). _
                                        ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    If pHMapBlock("BLSCALEXPROFILE") IsNot Nothing Then
                                        blScaleX = Double.Parse(pHMapBlock("BLSCALEXPROFILE"). _
                                            ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                    End If
                                End If

                            Catch ex As System.Exception
                                blScaleX = 1.0
                            End Try
                        End If
                    Catch ex As System.Exception
                        blScaleX = 1.0
                    End Try
                    Return blScaleX
                End Get
            End Property
            Friend ReadOnly Property BlScaleYProfile() As Double
                Get
                    Dim blScaleY As Double = 1.0
                    Try
                        If pHMapBlock IsNot Nothing Then
                            Try
                                ' BLSCALEY takes precedence over BLSCALEYPROFILE. Unlike the X
                                ' variant, the fallback key is parsed without a presence check,
                                ' and any failure yields 1.0.
                                If pHMapBlock("BLSCALEY") IsNot Nothing Then
                                    blScaleY = Double.Parse(pHMapBlock("BLSCALEY"). _
                                        ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    blScaleY = Double.Parse(pHMapBlock("BLSCALEYPROFILE"). _
                                        ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            Catch ex As System.Exception
                                blScaleY = 1.0
                            End Try
                        End If
                    Catch ex As System.Exception
                        blScaleY = 1.0
                    End Try
                    Return blScaleY
                End Get
            End Property
            Friend Property ProfileExtraBlockID() As ObjectId
                Get
                    Return pProfileExtraBlockID
                End Get
                Set(value As ObjectId)
                    pProfileExtraBlockID = value
                End Set
            End Property
            ''' <summary>
            ''' Each BlName and DrawFunc getter reads one block value by key and keeps its initial
            ''' empty value when there is no block or the read throws.
            ''' </summary>
            Friend ReadOnly Property BlNameDgm() As String
                Get
                    Dim BlNameX As String = ""
                    Try
                        If pHMapBlock IsNot Nothing Then
                            BlNameX = pHMapBlock("BLNAMEDGM")
                        End If
                    Catch ex As System.Exception
                        BlNameX = ""
                    End Try
                    Return BlNameX
                End Get
            End Property
            Friend ReadOnly Property BlNameProfile() As String
                Get
                    Dim BlNameX As String = ""
                    Try
                        If pHMapBlock IsNot Nothing Then
                            BlNameX = pHMapBlock("BLNAMEPROFILE")
                        End If
                    Catch ex As System.Exception
                        BlNameX = ""
                    End Try
                    Return BlNameX
                End Get
            End Property
            Friend ReadOnly Property DrawFuncDgm() As String
                Get
                    Dim NameX As String = ""
                    Try
                        If pHMapBlock IsNot Nothing Then
                            NameX = pHMapBlock("DRAWFUNCDGM")
                        End If
                    Catch ex As System.Exception
                        NameX = ""
                    End Try
                    Return NameX
                End Get
            End Property
            Friend ReadOnly Property DrawFuncProfile() As String
                Get
                    Dim NameX As String = ""
                    Try
                        If pHMapBlock IsNot Nothing Then
                            NameX = pHMapBlock("DRAWFUNCPROFILE")
                        End If
                    Catch ex As System.Exception
                        NameX = ""
                    End Try
                    Return NameX
                End Get
            End Property


            ''' <summary>
            ''' Set only by the block constructor; the getters above test it for Nothing before
            ''' using it.
            ''' </summary>
            Friend pHMapBlock As HMapBlock
            ''' <summary>
            ''' pDist0 is the station without StationBaseOffset; pHeight is the elevation used as
            ''' the profile Y value.
            ''' </summary>
            Private pDist0, pHeight As Double

            Private pIsValid As Boolean = False
            Private pDgmObjID, pCurveID, pProfileExtraBlockID As ObjectId
            Private pManPnt As ObjectId
            ''' <summary>
            ''' Cache flag for pCadCoord. getVertexCoord sets it, and no method clears it after
            ''' construction.
            ''' </summary>
            Private pCadCoordOK As Boolean = False
            Private pCadCoord As Point3d

        End Class


        Partial Private Class TypeConv_BandLabelTypes
            Inherits System.ComponentModel.StringConverter
            ''' <summary>
            ''' Seven entries, listed in the same order as the seven labels in pArr.
            ''' </summary>
            Dim pValues() As Short = {1, _
                                      2, _
                                      4, _
                                      3, _
                                      5, _
                                      6, _
                                      7}
            Dim pArr() As String = {"DGM", _
                                    "LTG", _
                                    "Interval", _
                                    "DGM+LTG", _
                                    "DGM+Interval", _
                                    "LTG+Interval", _
                                    "DGM+LTG+Interval"}
            ''' <summary>
            ''' Returning True lets a property editor such as a PropertyGrid show a drop-down list.
            ''' </summary>
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            ''' <summary>
            ''' Only the label strings are offered. GetStandardValuesExclusive is not overridden, so
            ''' StringConverter's default of False still allows typed-in text.
            ''' </summary>
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)
            End Function

        End Class

    End Class

End Class
