' Maps points between drawing coordinates and a profile's station/elevation system, and gathers
' profile points from drawing entities. projectedGeomPoint is a station/elevation pair with shared
' helpers for converting in both directions. projectedGeomPoints opens one entity in a caller's
' transaction and projects its vertices into a station-keyed list. HMapProfilePoint is built from
' a terrain point on an axis curve, a picked point, an HMap block or a direct station/height; it
' caches its drawing coordinate and draws helper lines back to the profile axes. Reading back
' through getStaElev uses the profile's pInsPntPrev and ...Prev scales, while getXYZ and
' getCADCoord use the current InsPnt and scales.
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOAcDbBlocks
Imports TORTERIO.TORTERIOTypes
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools.TORTERIOTypeConversions

Imports Autodesk
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class HMapObjects
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

        ''' <summary>
        ''' Station/elevation pair with no setters; the ObjectId given to the second constructor is
        ''' stored but exposed by no member.
        ''' </summary>
        Friend Class projectedGeomPoint
            Private pGeomBaseObjID As ObjectId = ObjectId.Null
            Private pSta As Double
            Private pElev As Double

            Friend Sub New(Sta As Double, Elev As Double)
                pSta = Sta
                pElev = Elev
            End Sub
            Friend Sub New(Sta As Double, Elev As Double, ByRef ObjID As ObjectId)
                pGeomBaseObjID = ObjID
                pSta = Sta
                pElev = Elev
            End Sub
            Friend ReadOnly Property Sta As Double
                Get
                    Return pSta
                End Get
            End Property
            Friend ReadOnly Property Elev As Double
                Get
                    Return pElev
                End Get
            End Property
            ''' <summary>
            ''' The Boolean from getProfCoordPrev is not checked, so when the conversion throws, re
            ''' and rh keep their initial 0 and the result is station 0, elevation 0.
            ''' </summary>
            Friend Shared Function getStaElev(Pnt As Point3d, profile As HMapProfile) As projectedGeomPoint
                Dim re As Double, rh As Double
                HMapProfilePoint.getProfCoordPrev(profile, Pnt, re, rh)
                Return New projectedGeomPoint(re, rh)
            End Function
            ''' <summary>
            ''' Lifts the 2D point to Z = 0; the conversion reads only X and Y anyway.
            ''' </summary>
            Friend Shared Function getStaElev(Pnt As Point2d, profile As HMapProfile) As projectedGeomPoint
                Return getStaElev(New Point3d(Pnt.X, Pnt.Y, 0), profile)
            End Function
            ''' <summary>
            ''' Same projection as getXYZ with Z dropped; getCADCoord always returns Z = 0.
            ''' </summary>
            Friend Shared Function getXY(Pnt As projectedGeomPoint, profile As HMapProfile) As Point2d
                Dim ptxyz = projectedGeomPoint.getXYZ(Pnt, profile)
                Return New Point2d(ptxyz.X, ptxyz.Y)
            End Function
            ''' <summary>
            ''' Uses the current scales and insertion point with BandOffsetY 0; on a failed
            ''' conversion re keeps its default value, the origin.
            ''' </summary>
            Friend Shared Function getXYZ(Pnt As projectedGeomPoint, profile As HMapProfile) As Point3d
                Dim re As Point3d
                HMapProfilePoint.getCADCoord(profile, Pnt.Sta, Pnt.Elev, re)
                Return re
            End Function
        End Class

        ''' <summary>
        ''' Projects one drawing entity into profile space. It holds the entity's id, its layer name
        ''' and its projected points ordered by station.
        ''' </summary>
        Friend Class projectedGeomPoints
            Private pGeomBaseObjID As ObjectId = ObjectId.Null
            ''' <summary>
            ''' Keyed by station, so GeomPoints enumerates in ascending station and each station
            ''' holds one point; for a repeated station the first vertex's elevation wins.
            ''' </summary>
            Private pGeomPoints As New Generic.SortedList(Of Double, projectedGeomPoint)

            Private pLayerName As String = ""

            ''' <summary>
            ''' Dispatch compares the exact runtime class name, so a class derived from one of the
            ''' listed types falls to Case Else. Points are projected with the profile's Prev
            ''' settings through getStaElev.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Transaction, ByRef ObjID As ObjectId, ByRef profile As HMapProfile)
                pGeomBaseObjID = ObjID
                Dim e0 As Entity = TrAct.GetObject(ObjID, OpenMode.ForRead)
                pLayerName = e0.Layer
                Dim etyp As String = e0.GetType.Name
                Select Case etyp
                    Case GetType(DBPoint).Name
                        Dim cape As DBPoint = e0
                        Dim pt As Point3d = cape.Position
                        Dim pg = projectedGeomPoint.getStaElev(pt, profile)
                        ' The list is still empty for single-point entities, so Add cannot hit a
                        ' duplicate key here.
                        pGeomPoints.Add(pg.Sta, pg)
                    Case GetType(BlockReference).Name
                        Dim cape As BlockReference = e0
                        Dim pg = projectedGeomPoint.getStaElev(cape.Position, profile)
                        pGeomPoints.Add(pg.Sta, pg)
                    Case GetType(Polyline2d).Name
                        Dim cape As Polyline2d = e0
                        ' Enumerating a Polyline2d yields vertex ObjectIds, which are opened one
                        ' by one in the caller's transaction.
                        For Each item In cape
                            Dim alvertId As ObjectId = item
                            Dim alvert As Vertex2d = TrAct.GetObject(alvertId, OpenMode.ForWrite)
                            Dim pg = projectedGeomPoint.getStaElev(alvert.Position, profile)
                            ' Vertices projecting to an existing station are skipped. Example with
                            ' pInsPntPrev X 0 and scales 1: vertices (10,5) and (10,8) both give
                            ' station 10 plus StationBaseOffset, so only elevation 5 is kept.
                            If Not pGeomPoints.ContainsKey(pg.Sta) Then
                                pGeomPoints.Add(pg.Sta, pg)
                            End If
                        Next
                    Case GetType(Polyline).Name
                        Dim cape As Polyline = e0
                        For ct As Integer = 0 To cape.NumberOfVertices - 1
                            Dim alvert As Point2d = cape.GetPoint2dAt(ct)
                            Dim pg = projectedGeomPoint.getStaElev(alvert, profile)
                            If Not pGeomPoints.ContainsKey(pg.Sta) Then
                                pGeomPoints.Add(pg.Sta, pg)
                            End If
                        Next
                    Case GetType(Line).Name
                        Dim cape As Line = e0
                        Dim pg As projectedGeomPoint
                        ' The start point goes into an empty list, so only the end point needs the
                        ' duplicate check; a vertical line yields one point.
                        pg = projectedGeomPoint.getStaElev(cape.StartPoint, profile)
                        pGeomPoints.Add(pg.Sta, pg)
                        pg = projectedGeomPoint.getStaElev(cape.EndPoint, profile)
                        If Not pGeomPoints.ContainsKey(pg.Sta) Then
                            pGeomPoints.Add(pg.Sta, pg)
                        End If
                    Case GetType(DBText).Name
                        Dim cape As DBText = e0
                        ' The position is taken from getTextPositionPoint2 rather than from the
                        ' text's Position property.
                        Dim pg = projectedGeomPoint.getStaElev(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getTextPositionPoint2(cape), profile)
                        pGeomPoints.Add(pg.Sta, pg)
                    Case GetType(MText).Name
                        Dim cape As MText = e0
                        ' MText is projected from its Location point.
                        Dim tpos = cape.Location
                        Dim pg = projectedGeomPoint.getStaElev(tpos, profile)
                        pGeomPoints.Add(pg.Sta, pg)
                    Case Else
                        ' Logged as Information plus DebugMode; Exit Sub leaves GeomPoints empty
                        ' while GeomObjID and LayerName are already set.
                        TORTERIOMessaging.MessageAdd2("Object inside HMap-Profile can't be evaluated, object-type not supported (" & e0.GetType.Name & ")", _
                                                 Nothing, TORTERIOMessaging.MsgTypes.Information + TORTERIOMessaging.MsgTypes.DebugMode, False)
                        Exit Sub
                End Select
            End Sub

            Friend ReadOnly Property GeomObjID As ObjectId
                Get
                    Return pGeomBaseObjID
                End Get
            End Property
            ''' <summary>
            ''' Returns the internal list itself, so changes made by callers alter this object's
            ''' points.
            ''' </summary>
            Friend ReadOnly Property GeomPoints As Generic.SortedList(Of Double, projectedGeomPoint)
                Get
                    Return pGeomPoints
                End Get
            End Property
            Friend ReadOnly Property LayerName As String
                Get
                    Return pLayerName
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Profile point kept as pDist0, a distance relative to the profile's StationBaseOffset,
        ''' plus pHeight. Which constructor ran decides the source fields and so PntType.
        ''' </summary>
        Friend Class HMapProfilePoint
            Private pIsValid As Boolean = False
            Private pDist0 As Double
            Private pHeight As Double
            Private pDgmObjID As ObjectId
            Private pHMapBlock As HMapBlock
            Private pCurveID As ObjectId
            Private pManPnt As ObjectId
            ''' <summary>
            ''' pCadCoord is valid only while pCadCoordOK is True; getVertexCoord fills both on
            ''' first success.
            ''' </summary>
            Private pCadCoord As Point3d
            Private pCadCoordOK As Boolean = False
            Private pProfileExtraBlockID As ObjectId

            ''' <summary>
            ''' Height comes from the point's Z. Distance is the length along the projected axis
            ''' curve up to the closest point to the flattened XY; passing False to
            ''' GetClosestPointTo keeps the match within the curve's ends rather than on its
            ''' extension.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef Pnt As Point3d, ByRef DgmObjID As ObjectId, ByRef Achse As Curve)
                pHeight = Pnt.Z

                Dim lpn As Curve = CurveProject(CType(Achse, Entity))
                pDist0 = lpn.GetDistAtPoint(lpn.GetClosestPointTo(New Point3d(Pnt.X, Pnt.Y, 0), False))
                ' A curve with an invalid ObjectId is not database-resident and is disposed here;
                ' a resident curve is left to its owner.
                If Not lpn.ObjectId.IsValid Then lpn.Dispose()

                pDgmObjID = DgmObjID
                pCadCoordOK = False
                pIsValid = True
            End Sub

            ''' <summary>
            ''' Converts a picked drawing point with the current scales. If getProfCoord fails,
            ''' pIsValid stays False and distance and height stay 0.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef PntCAD As Point3d, ByRef ObjID As ObjectId, ByRef ProfObj As HMapProfile)

                Dim rh As Double = 0
                Dim pSta As Double = 0
                pManPnt = ObjID
                If getProfCoord(ProfObj, PntCAD, pSta, rh) Then
                    ' Stored relative to the station base like the other constructors, e.g. offset
                    ' 100 and station 125 give Dist0 25.
                    pDist0 = pSta - ProfObj.StationBaseOffset
                    pHeight = rh
                    pCadCoordOK = False
                    pIsValid = True
                End If
            End Sub

            ''' <summary>
            ''' Reads the block's cached coordinates and projects X/Y onto the axis like the terrain
            ''' constructor. If getCacheData fails, pHMapBlock stays Nothing and the point is
            ''' invalid with PntType unknown.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ObjID As ObjectId, ByRef Achse As Curve)
                Dim aHMapBlock = New HMapBlock(ObjID)
                pCadCoordOK = False
                If aHMapBlock.getCacheData(TrAct) Then
                    pHMapBlock = aHMapBlock
                    Dim pnt3d = New Point3d(aHMapBlock.PntX, aHMapBlock.PntY, 0)

                    Dim lpn As Curve = CurveProject(CType(Achse, Entity))
                    pDist0 = lpn.GetDistAtPoint(lpn.GetClosestPointTo(pnt3d, False))
                    If Not lpn.ObjectId.IsValid Then lpn.Dispose()
                    pHeight = aHMapBlock.PntZ
                    pIsValid = True
                End If
            End Sub
            ''' <summary>
            ''' Sta is stored as Dist0 unchanged and getVertexCoord later adds StationBaseOffset, so
            ''' callers pass a distance relative to the station base.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ObjID As ObjectId, Sta As Double, Z As Double)
                pDist0 = Sta
                pHeight = Z
                pCurveID = ObjID
                pIsValid = True
                pCadCoordOK = False
            End Sub

            ''' <summary>
            ''' Needs pHMapBlock, which only the HMap-block constructor sets; on points from the
            ''' other constructors it is Nothing and the call throws.
            ''' </summary>
            Friend Sub myFinalize()
                pHMapBlock.myFinalize()
            End Sub

            ''' <summary>
            ''' Computes the drawing point once, from Dist0 plus StationBaseOffset and the height,
            ''' and caches it. Later calls return the cache whatever ProfObj is passed, so changed
            ''' profile scales are not picked up.
            ''' </summary>
            Friend Function getVertexCoord(ByRef ProfObj As HMapProfile, ByRef RetPnt As Point3d) As Boolean
                getVertexCoord = False
                If pCadCoordOK Then
                    RetPnt = pCadCoord
                    Return True
                End If
                Try
                    Dim BasisPt As Point3d
                    If getCADCoord(ProfObj, pDist0 + ProfObj.StationBaseOffset, pHeight, BasisPt) Then
                        RetPnt = BasisPt
                        pCadCoord = BasisPt
                        pCadCoordOK = True
                        Return True
                    End If
                Catch ex As Exception
                    Return False
                End Try
            End Function

            ''' <summary>
            ''' Forward mapping to drawing coordinates: subtract station base and base height,
            ''' scale, add BandOffsetY, then shift by InsPnt. Example: station 150, offset 100,
            ''' height 320, base 300, ScaleX 1, ScaleY 10, ScaleAll 2, InsPnt (1000,500) give
            ''' (50,20), then (100,400), then (1100,900). BandOffsetY is added after scaling, so it
            ''' is in drawing units.
            ''' </summary>
            Friend Shared Function getCADCoord(ByRef ProfObj As HMapProfile, _
                             Station As Double, _
                             Hoehe As Double, _
                             ByRef RetPnt As Point3d, _
                             Optional BandOffsetY As Double = 0 _
                             ) As Boolean
                getCADCoord = False
                Try
                    ' Basiswert der Points loeschen um relativ rechnen zu können 
                    Dim BasisPt As New Point3d(Station - ProfObj.StationBaseOffset, Hoehe - ProfObj.BaseHeight, 0)

                    '' Invers zu getStationHoehe - SCALE inklusive Globalskalierung anwenden
                    BasisPt = New Point3d(BasisPt.X * ProfObj.ScaleX * ProfObj.ScaleAll, BasisPt.Y * ProfObj.ScaleY * ProfObj.ScaleAll + BandOffsetY, 0)

                    ' Jetzt den entsprechenden Punkt errechnen 
                    BasisPt = BasisPt.TransformBy(Matrix3d.Displacement(ProfObj.InsPnt.GetAsVector))

                    RetPnt = BasisPt
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End Function
            ''' <summary>
            ''' Inverse of getCADCoord with the current settings: (1100,900) with the values above
            ''' gives station 150 and height 320. BandOffsetY is not taken back out. A zero scale
            ''' gives infinity or NaN rather than an exception, so the result is still True.
            ''' </summary>
            Friend Shared Function getProfCoord(ByRef ProfObj As HMapProfile, _
                                       ByRef PntCAD As Point3d, _
                                       ByRef Station As Double, ByRef Height As Double _
                                       ) As Boolean
                getProfCoord = False
                Try
                    ' Punkteingabe und Distanz aufzeichnen 
                    Dim deltaX As Double = PntCAD.X - ProfObj.InsPnt.X
                    Dim deltaY As Double = PntCAD.Y - ProfObj.InsPnt.Y
                    Station = (deltaX / ProfObj.ScaleX / ProfObj.ScaleAll) + ProfObj.StationBaseOffset
                    Height = (deltaY / ProfObj.ScaleY / ProfObj.ScaleAll) + ProfObj.BaseHeight
                    getProfCoord = True
                Catch ex As Exception
                End Try
            End Function
            ''' <summary>
            ''' Same formula as getProfCoord but with the profile's pInsPntPrev, pScaleXPrev,
            ''' pScaleYPrev, pScaleAllPrev and pBaseHeightPrev; StationBaseOffset is the current
            ''' value in both.
            ''' </summary>
            Friend Shared Function getProfCoordPrev(ByRef ProfObj As HMapProfile, _
                                       ByRef PntCAD As Point3d, _
                                       ByRef Station As Double, ByRef Height As Double _
                                       ) As Boolean
                getProfCoordPrev = False
                Try
                    ' Punkteingabe und Distanz aufzeichnen 
                    Dim deltaX As Double = PntCAD.X - ProfObj.pInsPntPrev.X
                    Dim deltaY As Double = PntCAD.Y - ProfObj.pInsPntPrev.Y
                    Station = (deltaX / ProfObj.pScaleXPrev / ProfObj.pScaleAllPrev) + ProfObj.StationBaseOffset
                    Height = (deltaY / ProfObj.pScaleYPrev / ProfObj.pScaleAllPrev) + ProfObj.pBaseHeightPrev
                    getProfCoordPrev = True
                Catch ex As Exception
                End Try
            End Function

            ''' <summary>
            ''' Draws up to two helper lines from the point's drawing position: a vertical one down
            ''' to the insertion point's Y and a horizontal one across to its X. New ids are
            ''' appended to ObjIDs. Returns False if the position cannot be computed or drawing
            ''' throws; lines appended before the exception stay in the transaction.
            ''' </summary>
            Friend Function createPntLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document, _
                                   ByRef ModSp As BlockTableRecord, _
                                   ByRef ProfObj As HMapProfile, _
                                   ByRef LayID As ObjectId, _
                                   ByRef ObjIDs As ObjectIdCollection) As Boolean
                createPntLines = False
                Dim ProjBasisPt As Point3d
                If getVertexCoord(ProfObj, ProjBasisPt) Then
                Else
                    Return False
                End If

                Try
                    ' HilfsLine in X Richtung 
                    If ProfObj.pPntLineXShow Then
                        Dim lne As New Line(New Point3d(ProjBasisPt.X, ProfObj.InsPnt.Y, 0), New Point3d(ProjBasisPt.X, ProjBasisPt.Y, 0))
                        If LayID.IsValid Then
                            lne.LayerId = LayID
                        End If
                        ' The line is appended to the block before being registered with the
                        ' transaction, the usual AutoCAD order for new entities.
                        ObjIDs.Add(ModSp.AppendEntity(lne))
                        TrAct.AddNewlyCreatedDBObject(lne, True)
                    End If
                    ' HilfsLine in Y Richtung 
                    If ProfObj.pPntLineYShow Then
                        Dim lne As New Line(New Point3d(ProfObj.InsPnt.X, ProjBasisPt.Y, 0), New Point3d(ProjBasisPt.X, ProjBasisPt.Y, 0))
                        If LayID.IsValid Then
                            lne.LayerId = LayID
                        End If
                        ObjIDs.Add(ModSp.AppendEntity(lne))
                        TrAct.AddNewlyCreatedDBObject(lne, True)
                    End If

                    Return True
                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Erstellung von Punkt-Hilfslinien", "TORTERIO.HMap.HMapObjects.HMapProfile.HMapProfilePoint.createPntLines", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.FktResult + TORTERIOTools.TORTERIOMessaging.MsgTypes.MOutput + TORTERIOTools.TORTERIOMessaging.MsgTypes.FCall + TORTERIOTools.TORTERIOMessaging.MsgTypes.pExc)
                End Try
            End Function
            ''' <summary>
            ''' Same helper lines for a projectedGeomPoint. The position comes from getXYZ, which
            ''' reports no failure, so an unconvertible point is drawn at the origin.
            ''' </summary>
            Friend Shared Function createPntLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document, _
                                           ByRef ModSp As BlockTableRecord, _
                                           ByRef ProfObj As HMapProfile, _
                                           ByRef LayID As ObjectId, _
                                           ByRef ObjIDs As ObjectIdCollection, _
                                           GeomPnt As projectedGeomPoint) As Boolean
                Dim exportOk As Boolean = False
                Try
                    Dim ProjBasisPt As Point3d = projectedGeomPoint.getXYZ(GeomPnt, ProfObj)
                    ' HilfsLine in X Richtung 
                    If ProfObj.pPntLineXShow Then
                        Dim lne As New Line(New Point3d(ProjBasisPt.X, ProfObj.InsPnt.Y, 0), New Point3d(ProjBasisPt.X, ProjBasisPt.Y, 0))
                        If LayID.IsValid Then
                            lne.LayerId = LayID
                        End If
                        ObjIDs.Add(ModSp.AppendEntity(lne))
                        TrAct.AddNewlyCreatedDBObject(lne, True)
                    End If
                    ' HilfsLine in Y Richtung 
                    If ProfObj.pPntLineYShow Then
                        Dim lne As New Line(New Point3d(ProfObj.InsPnt.X, ProjBasisPt.Y, 0), New Point3d(ProjBasisPt.X, ProjBasisPt.Y, 0))
                        If LayID.IsValid Then
                            lne.LayerId = LayID
                        End If
                        ObjIDs.Add(ModSp.AppendEntity(lne))
                        TrAct.AddNewlyCreatedDBObject(lne, True)
                    End If

                    exportOk = True
                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Erstellung von Punkt-Hilfslinien", "TORTERIO.HMap.HMapObjects.HMapProfile.HMapProfilePoint.createPntLines", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.FktResult + TORTERIOTools.TORTERIOMessaging.MsgTypes.MOutput + TORTERIOTools.TORTERIOMessaging.MsgTypes.FCall + TORTERIOTools.TORTERIOMessaging.MsgTypes.pExc)
                End Try
                Return exportOk
            End Function
            Friend ReadOnly Property Dist0 As Double
                Get
                    Return pDist0
                End Get
            End Property
            Friend ReadOnly Property Height As Double
                Get
                    Return pHeight
                End Get
            End Property
            ''' <summary>
            ''' True for any nonzero height; zero heights are shown only when the
            ''' HMapPro_ShowHeightZero setting is on.
            ''' </summary>
            Friend ReadOnly Property ShowInDiag As Boolean
                Get
                    Return (pHeight <> 0 Or My.Settings.HMapPro_ShowHeightZero)
                End Get
            End Property
            Friend ReadOnly Property isValid As Boolean
                Get
                    Return pIsValid
                End Get
            End Property
            ''' <summary>
            ''' Checked in order terrain object, HMap block, cutting curve. The picked-point
            ''' constructor sets none of these, so such points report unknown.
            ''' </summary>
            Friend ReadOnly Property PntType As ProfEntityType
                Get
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
            ''' <summary>
            ''' With no block the getter ends without Return and yields the default ObjectId,
            ''' ObjectId.Null.
            ''' </summary>
            Friend ReadOnly Property BlockObjID As ObjectId
                Get
                    If pHMapBlock IsNot Nothing Then
                        Return pHMapBlock.ObjID
                    End If
                End Get
            End Property
            Friend ReadOnly Property DgmObjID As ObjectId
                Get
                    Return pDgmObjID
                End Get
            End Property
            Friend ReadOnly Property DgmHandleStr As String
                Get
                    If pDgmObjID.IsValid Then
                        ' Upper-case hexadecimal of the handle with no prefix, e.g. handle value
                        ' 255 gives "FF".
                        Return Hex(pDgmObjID.Handle.Value)
                    Else
                        Return ""
                    End If
                End Get
            End Property
            Friend ReadOnly Property CurveID As ObjectId
                Get
                    Return pCurveID
                End Get
            End Property

            ''' <summary>
            ''' Reads the block's PNR attribute through its indexer; any exception from the lookup
            ''' yields an empty string.
            ''' </summary>
            Friend ReadOnly Property PNr As String
                Get
                    Dim re As String = ""
                    Try
                        If pHMapBlock IsNot Nothing Then
                            re = pHMapBlock("PNR")
                        End If
                    Catch ex As Exception
                        re = ""
                    End Try
                    Return re
                End Get
            End Property
            ''' <summary>
            ''' BLSCALEX, when present, overrides BLSCALEXDGM. A comma separator is turned into a
            ''' dot before parsing with the invariant culture. A missing attribute or a value that
            ''' does not convert yields 1.0.
            ''' </summary>
            Friend ReadOnly Property BlScaleXDgm As Double
                Get
                    Dim re As Double = 1.0
                    Try
                        If pHMapBlock IsNot Nothing Then
                            Try
                                If pHMapBlock("BLSCALEX") IsNot Nothing Then
                                    re = Double.Parse(pHMapBlock("BLSCALEX").ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    re = Double.Parse(pHMapBlock("BLSCALEXDGM").ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            Catch ex As Exception
                                re = 1.0
                            End Try
                        End If
                    Catch ex As Exception
                        re = 1.0
                    End Try
                    Return re
                End Get
            End Property
            ''' <summary>
            ''' BLSCALEY overrides BLSCALEYDGM; a comma becomes a dot before invariant parsing, so
            ''' "1,5" gives 1.5. A missing attribute or unparsable value gives 1.0.
            ''' </summary>
            Friend ReadOnly Property BlScaleYDgm As Double
                Get
                    Dim re As Double = 1.0
                    Try
                        If pHMapBlock IsNot Nothing Then
                            Try
                                If pHMapBlock("BLSCALEY") IsNot Nothing Then
                                    re = Double.Parse(pHMapBlock("BLSCALEY").ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    re = Double.Parse(pHMapBlock("BLSCALEYDGM").ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            Catch ex As Exception
                                re = 1.0
                            End Try
                        End If
                    Catch ex As Exception
                        re = 1.0
                    End Try
                    Return re
                End Get
            End Property
            ''' <summary>
            ''' BLSCALEX overrides BLSCALEXPROFILE. Here the fallback attribute is checked for
            ''' Nothing first, so when both are missing the default 1.0 stays without going through
            ''' the Catch.
            ''' </summary>
            Friend ReadOnly Property BlScaleXProfile As Double
                Get
                    Dim re As Double = 1.0
                    Try
                        If pHMapBlock IsNot Nothing Then
                            Try
                                If pHMapBlock("BLSCALEX") IsNot Nothing Then
                                    re = Double.Parse(pHMapBlock("BLSCALEX").ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    If pHMapBlock("BLSCALEXPROFILE") IsNot Nothing Then re = Double.Parse(pHMapBlock("BLSCALEXPROFILE").ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            Catch ex As Exception
                                re = 1.0
                            End Try
                        End If
                    Catch ex As Exception
                        re = 1.0
                    End Try
                    Return re
                End Get
            End Property
            ''' <summary>
            ''' BLSCALEY overrides BLSCALEYPROFILE; a missing fallback throws inside the inner Try
            ''' and so also gives 1.0.
            ''' </summary>
            Friend ReadOnly Property BlScaleYProfile As Double
                Get
                    Dim re As Double = 1.0
                    Try
                        If pHMapBlock IsNot Nothing Then
                            Try
                                If pHMapBlock("BLSCALEY") IsNot Nothing Then
                                    re = Double.Parse(pHMapBlock("BLSCALEY").ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    re = Double.Parse(pHMapBlock("BLSCALEYPROFILE").ToString.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            Catch ex As Exception
                                re = 1.0
                            End Try
                        End If
                    Catch ex As Exception
                        re = 1.0
                    End Try
                    Return re
                End Get
            End Property
            ''' <summary>
            ''' Plain storage set by callers; nothing else in this class reads it.
            ''' </summary>
            Friend Property ProfileExtraBlockID As ObjectId
                Get
                    Return pProfileExtraBlockID
                End Get
                Set(value As ObjectId)
                    pProfileExtraBlockID = value
                End Set
            End Property
            ''' <summary>
            ''' Reads the block's BLNAMEDGM attribute; an exception during lookup gives an empty
            ''' string, and without a block the result is empty.
            ''' </summary>
            Friend ReadOnly Property BlNameDgm As String
                Get
                    Dim re As String = ""
                    Try
                        If pHMapBlock IsNot Nothing Then
                            re = pHMapBlock("BLNAMEDGM")
                        End If
                    Catch ex As Exception
                        re = ""
                    End Try
                    Return re
                End Get
            End Property

        End Class

    End Class

End Class
