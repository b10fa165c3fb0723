' Draws the decorations of a height profile into model space: an axis cross, per-point lines,
' tick-mark blocks, raster grid lines and label blocks in the band below the base line. Each
' routine fetches or creates its layer from My.Settings and maps profile station and elevation to
' drawing coordinates through HMapProfilePoint.getCADCoord. It then appends a line or inserts a
' block, registers the new object with the transaction and adds its id to ObjIDs so the caller can
' gather the whole profile. All routines share the profile state (pStations, pInsPnt, pBaseHeight,
' pStationBaseOffset, show flags and scales) and must run inside an open transaction, which they
' never commit. Each returns True when its feature is switched off.
Imports System.Math

Imports Bricscad.ApplicationServices
Imports Teigha
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOTools
Imports clsTORTERIOAcad = TORTERIO.TORTERIOAcadConn

Partial Public Class HMapObjects
Partial Public Class HMapProfile
    Inherits HMapObjectBase
#Region "Profil erzeugen"
    ''' <summary>
    ''' Draws a horizontal and a vertical axis line crossing at pInsPnt, sized from AllExtents,
    ''' where indices 0 and 1 are the lower X and Y bounds and indices 2 and 3 the upper ones.
    ''' </summary>
    Private Function createAxisLines(ByRef TrAct As Transaction,
                                        ByRef AcadDoc As Document,
                                        ByRef ModSp As BlockTableRecord,
                                        ByRef ObjIDs As ObjectIdCollection,
                                        ByVal AllExtents() As Double) As Boolean
        ' The result stays True when axis lines are switched off, so a disabled feature is not
        ' reported as a failure.
        createAxisLines = True
        If pAxisLinesShow Then
            Try
                Dim AxisLineLayer As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_AxisLineLayer, My.Settings.HMapPro_AxisLineLayerColor)
                With AllExtents
#Region "Achsenkreuz zeichnen, falls Objekte dies erlauben "
                    ' An upper bound still at Double.MinValue means no extent was collected, so no
                    ' cross is drawn and the method reports False.
                    If AllExtents(2) > Double.MinValue AndAlso AllExtents(3) > Double.MinValue Then
#Region "minima Ausdehnungen relativ zum ev. verschobenen Anfangspunkt festlegen"
                        ' The lower bounds are pulled back to the insertion point so the axes
                        ' always reach it. For example, pInsPnt.X = 100 with AllExtents(0) = 120
                        ' gives 100. The array is a reference, so the caller sees this change too.
                        If AllExtents(0) > pInsPnt.X Then AllExtents(0) = pInsPnt.X
                        If AllExtents(1) > pInsPnt.Y Then AllExtents(1) = pInsPnt.Y
#End Region
#Region "X- Linie zeichnen"
                        ' The X axis runs along the insertion point's Y from the lower to the
                        ' upper X bound, at Z = 0.
                        Dim newLine0 As New Line(New Point3d(AllExtents(0), pInsPnt.Y, 0.0), New Point3d(AllExtents(2), pInsPnt.Y, 0.0))
                        ' If the layer could not be created, the line is left on its default layer
                        ' instead of getting an invalid id.
                        If AxisLineLayer.IsValid Then newLine0.LayerId = AxisLineLayer
                        ObjIDs.Add(ModSp.AppendEntity(newLine0))
                        TrAct.AddNewlyCreatedDBObject(newLine0, True)
#End Region
#Region "Y- Linie zeichnen"
                        ' The Y axis runs along the insertion point's X from the lower to the
                        ' upper Y bound.
                        Dim newLine1 As New Line(New Point3d(pInsPnt.X, AllExtents(1), 0.0), New Point3d(pInsPnt.X, AllExtents(3), 0.0))
                        If AxisLineLayer.IsValid Then newLine1.LayerId = AxisLineLayer
                        ObjIDs.Add(ModSp.AppendEntity(newLine1))
                        TrAct.AddNewlyCreatedDBObject(newLine1, True)
#End Region
                    Else
                        createAxisLines = False
                    End If
#End Region
                End With
            Catch ex As Exception
                ' Any exception from layer creation or entity appending is logged and turned into
                ' a False result; lines already appended stay in the transaction.
                TORTERIOMessaging.MessageAdd("Fehler bei Erstellung von Profilachslinien", "TORTERIO.HMap.HMapObjects.HMapProfile.createAxisLines", ex)
                createAxisLines = False
            End Try
        End If

    End Function
    ''' <summary>
    ''' Draws the point lines for each profile station, then for each point of each projected
    ''' geometry, using a second layer for the projected points.
    ''' </summary>
    Private Function createPntLines(ByRef TrAct As Transaction,
                                        ByRef AcadDoc As Document, _
                                        ByRef ModSp As BlockTableRecord,
                                        ByRef ObjIDs As ObjectIdCollection,
                                        ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
        createPntLines = True

        If pPntLineXShow OrElse pPntLineYShow Then
            Dim PntLineLayer As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_PntLineLayer, My.Settings.HMapPro_PntLineLayerColor)
            ' Each station draws its own lines through its instance method. The loop stops at the
            ' first station that fails.
            For Each HMapProfileStp As HMapProfilePoint In pStations.Values
                If Not HMapProfileStp.createPntLines(TrAct, AcadDoc, ModSp, Me, PntLineLayer, ObjIDs) Then
                    createPntLines = False
                    Exit For
                End If
            Next
            ' Projected points are handled even if a station failed, using the shared overload of
            ' createPntLines that takes the point explicitly.
            If Not projectedGeoms Is Nothing Then
                Dim PntLineLayer2 As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfLineLayer2, My.Settings.HMapPro_ProfLineLayerColor2)
                For Each projGeomObj As projectedGeomPoints In projectedGeoms.Values
                    For Each projectedGeomPt As projectedGeomPoint In projGeomObj.GeomPoints.Values
                        If Not HMapProfilePoint.createPntLines(TrAct, AcadDoc, ModSp, Me, PntLineLayer2, ObjIDs, projectedGeomPt) Then
                            createPntLines = False
                            ' Exit For leaves only the inner loop, so the remaining projected
                            ' geometries are still processed.
                            Exit For
                        End If
                    Next projectedGeomPt
                Next projGeomObj
            End If
        End If
    End Function

    ''' <summary>
    ''' Inserts tick blocks along the base line at regular station steps and up the start station at
    ''' regular elevation steps, and sets each block's attributes through calcAttributes.
    ''' </summary>
    Private Function createTics(ByRef TrAct As Transaction,
                                        ByRef AcadDoc As Document, _
                                        ByRef ModSp As BlockTableRecord,
                                        ByRef ObjIDs As ObjectIdCollection,
                                        ByVal AllExents() As Double) As Boolean
        ' Starts as False and is set to True only once a tick side is enabled and its layer
        ' exists, or when both sides are disabled.
        createTics = False

        If (Me.pTicsXShow AndAlso pAxisTextXScale > 0.0) OrElse _
            ((Me.pTicsYShow AndAlso (pAxisTextYScale > 0.0))) Then
            ' Sentinel start values for the min/max scan. With no stations, MinSTA stays above
            ' MaxSTA, so the station loop below never runs.
            Dim MinSTA As Double = 9999999
            Dim MaxSTA As Double = -9999999
            Dim MinELEV As Double = 9999999
            Dim MaxELEV As Double = -9999999

            For Each HMapProfileStp As HMapProfilePoint In pStations.Values
                If HMapProfileStp.Dist0 < MinSTA Then MinSTA = HMapProfileStp.Dist0
                If HMapProfileStp.Dist0 > MaxSTA Then MaxSTA = HMapProfileStp.Dist0
                If HMapProfileStp.Height < MinELEV Then MinELEV = HMapProfileStp.Height
                If HMapProfileStp.Height > MaxELEV Then MaxELEV = HMapProfileStp.Height
            Next
            ' Stations are shifted by pStationBaseOffset so ticks match the station numbering used
            ' by the label blocks, which also add this offset.
            MinSTA += pStationBaseOffset
            MaxSTA += pStationBaseOffset
            ' The elevation range is extended down to the base height so Y ticks start at the base
            ' line even when every point lies higher.
            If pBaseHeight < MinELEV Then MinELEV = pBaseHeight

            ' First multiple of the interval strictly above MinSTA. For example, MinSTA = 12.3 and
            ' an interval of 10 give Int(22.3 / 10) * 10 = 20, while MinSTA = 20 gives 30, so a
            ' minimum exactly on a multiple gets no tick.
            Dim SymbolOffset As Double = pTicsXInterval * Int((MinSTA + pTicsXInterval) / pTicsXInterval)
            ' The same rounding is used for elevation. For example, MinELEV = 431.7 and an
            ' interval of 5 give Int(436.7 / 5) * 5 = 435.
            Dim SymbolOffsetELEV As Double = pTicsYInterval * Int((MinELEV + pTicsYInterval) / pTicsYInterval)

            Dim APPSLayer As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_AxisTicsLayer, My.Settings.HMapPro_AxisTicsLayerColor)
            createTics = True
            If Me.pTicsXShow AndAlso pAxisTextXScale > 0.0 Then
                ' The block is searched in two symbol folders with the <TORTERIOAcadAppsPath>
                ' placeholder replaced. The preferred folder is upper-cased first because Replace
                ' compares case-sensitively by default.
                Dim BlkPath As String = clsTORTERIOAcad.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, My.Settings.HMapPro_AxisTicsXBlockName, _
                                                                  {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), _
                                                                  Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)})
                If BlkPath.Length > 0 Then
                    ' Ticks run from the first rounded station up to the highest station,
                    ' including it when it falls on a step.
                    For StaIdx = SymbolOffset To MaxSTA Step pTicsXInterval
                        Dim InsPt As Point3d
                        ' Stations that getCADCoord cannot map are skipped silently and do not
                        ' make the result False.
                        If HMapProfilePoint.getCADCoord(Me, StaIdx, pBaseHeight, InsPt) Then
                            Dim blid As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, BlkPath, InsPt, APPSLayer, pAxisTextXScale * ScaleAll)
                            If blid.IsValid Then
                                ObjIDs.Add(blid)
                                ' Passing Double.MinValue as the elevation marks this as a station
                                ' tick for the attribute text.
                                calcAttributes(TrAct, AcadDoc, blid, StaIdx, Double.MinValue)
                            Else
                                createTics = False
                                Exit For
                            End If
                        End If
                    Next
                Else
                    TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & My.Settings.HMapPro_AxisTicsXBlockName & "')",
                                               "TORTERIO.HMap.HMapObjects.HMapProfile.createTics")
                    createTics = False
                End If
            End If
            ' The Y ticks are handled even when the X ticks failed, so one call can produce
            ' partial output and still return False.
            If Me.pTicsYShow AndAlso pAxisTextYScale > 0.0 Then
                Dim BlkPath As String = clsTORTERIOAcad.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, My.Settings.HMapPro_AxisTicsYBlockName, _
                                                                  {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), _
                                                                  Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)})
                If BlkPath.Length > 0 Then
                    For Idx1 = SymbolOffsetELEV To MaxELEV Step pTicsYInterval
                        Dim InsPt As New Point3d
                        ' Y ticks are placed at station pStationBaseOffset, that is, on the
                        ' vertical axis of the profile start.
                        If HMapProfilePoint.getCADCoord(Me, pStationBaseOffset, Idx1, InsPt) Then
                            Dim blid As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, BlkPath, InsPt, APPSLayer, pAxisTextYScale * ScaleAll)
                            If blid.IsValid Then
                                ObjIDs.Add(blid)
                                ' The station argument is omitted so that only the elevation feeds
                                ' the attribute values.
                                calcAttributes(TrAct, AcadDoc, blid, , Idx1)
                            Else
                                createTics = False
                                Exit For
                            End If
                        End If
                    Next
                Else
                    TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & My.Settings.HMapPro_AxisTicsYBlockName & "')",
                                               "TORTERIO.HMap.HMapObjects.HMapProfile.createTics")
                    createTics = False
                End If
            End If
        Else
            ' Both tick sides are disabled, which counts as success.
            createTics = True
        End If

    End Function
    ''' <summary>
    ''' Draws grid lines: vertical lines at the interval stations and horizontal lines at the
    ''' interval elevations. This routine never returns False.
    ''' </summary>
    Private Function createRasterLines(ByRef TrAct As Transaction, _
                                                                                  ByRef AcadDoc As Document, _
                                                                                  ByRef ModSp As BlockTableRecord, _
                                                                                  ByRef ObjIDs As ObjectIdCollection, ByVal AllExents() As Double) As Boolean
        createRasterLines = True

        Dim PntRasterLineLayer As ObjectId
        If pPntLineRasterXShow OrElse pPntLineRasterYShow Then
            createRasterLines = True
            If pPntLineRasterXShow Then
                PntRasterLineLayer = clsTORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_PntLineRasterX_Layer, My.Settings.HMapPro_PntLineRasterX_LayerColor)
                ' Each vertical raster line starts at the base height of its interval station.
                For Each ProfileStaIdx As Double In getProfileIntervalsSTA()
                    Dim pt1 As New Point3d
                    Dim pt2 As New Point3d
                    If HMapProfilePoint.getCADCoord(Me, ProfileStaIdx, pBaseHeight, pt1) Then
                        Dim HMapELEV_Messen As Double = Double.MinValue
                        ' The top of the vertical line depends on the cut mode. Modes 1 and 2 both
                        ' stop at the terrain elevation from getElevAtStationDGM, mode 3 goes up
                        ' to the profile's highest elevation, and any other value draws nothing.
                        Select Case pPntLineRasterXCUT
                            Case 1
                                HMapELEV_Messen = getElevAtStationDGM(ProfileStaIdx, 1)
                            Case 2
                                HMapELEV_Messen = getElevAtStationDGM(ProfileStaIdx, 1)
                            Case 3
                                HMapELEV_Messen = getProfileElevMax()
                        End Select

                        ' Double.MinValue means no elevation was found at this station, so the
                        ' line is skipped.
                        If HMapELEV_Messen > Double.MinValue Then
                            If HMapProfilePoint.getCADCoord(Me, ProfileStaIdx, HMapELEV_Messen, pt2) Then
                                Dim aKreisLine As New Line(pt1, pt2)
                                ' The layer id is assigned without the IsValid check that the axis
                                ' lines use.
                                aKreisLine.LayerId = PntRasterLineLayer
                                ObjIDs.Add(ModSp.AppendEntity(aKreisLine))
                                TrAct.AddNewlyCreatedDBObject(aKreisLine, True)
                            End If
                        End If
                    End If
                Next
            End If
            If pPntLineRasterYShow Then
                PntRasterLineLayer = clsTORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_PntLineRasterY_Layer, My.Settings.HMapPro_PntLineRasterY_LayerColor)
                ' Horizontal raster lines span the full station range at each interval elevation.
                ' The bounds are read once, outside the loop.
                Dim ProfileSTAMin As Double = getProfileSTAMin()
                Dim ProfileSTAMax As Double = getProfileSTAMax()
                For Each ProfileElevIdx As Double In getProfileIntervalsELEV()
                    Dim pt1 As New Point3d
                    Dim pt2 As New Point3d
                    ' Both ends must map to drawing coordinates, otherwise that elevation gets no
                    ' line.
                    If HMapProfilePoint.getCADCoord(Me, ProfileSTAMin, ProfileElevIdx, pt1) _
                                        AndAlso HMapProfilePoint.getCADCoord(Me, ProfileSTAMax, ProfileElevIdx, pt2) Then
                        Dim aKreisLine As New Line(pt1, pt2)
                        aKreisLine.LayerId = PntRasterLineLayer
                        ObjIDs.Add(ModSp.AppendEntity(aKreisLine))
                        TrAct.AddNewlyCreatedDBObject(aKreisLine, True)
                    End If
                Next
            End If
        End If

    End Function
    ''' <summary>
    ''' Inserts label blocks in the band below the base line in up to three modes, which can be
    ''' combined: one per profile station, one per projected geometry point, and one per interval
    ''' station.
    ''' </summary>
    Private Function createStationBlocks(ByRef TrAct As Transaction, _
                                                                                  ByRef AcadDoc As Document, _
                                                                                  ByRef ModSp As BlockTableRecord, _
                                                                                  ByRef ObjIDs As ObjectIdCollection, _
                                                                                  ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
        createStationBlocks = True

        ' Without stations or with a zero text scale nothing is labelled, and the method still
        ' succeeds.
        If Not pStations Is Nothing AndAlso pStations.Count > 0 AndAlso pAxisTextXScale > 0.0 Then
            If BandLabelType_DGM Then
                Dim BlkPath As String = clsTORTERIOAcad.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, pBandPntBlockNameDGM, _
                                              {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), _
                                              Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)})
                If BlkPath.Length > 0 Then
                    Dim ProfTextLayer As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayer, My.Settings.HMapPro_ProfTextLayerColor)
                    For Each ProfileStp As HMapProfilePoint In pStations.Values
                        Dim InsPt As New Point3d
                        ' The last argument shifts the insertion point by pBandOffset below the
                        ' base line, which places the block in the label band.
                        If HMapProfilePoint.getCADCoord(Me, ProfileStp.Dist0 + pStationBaseOffset, pBaseHeight, InsPt, -1 * pBandOffset) Then
                            Dim blid As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, BlkPath, InsPt, ProfTextLayer, pAxisTextXScale * ScaleAll)
                            If blid.IsValid Then
                                ObjIDs.Add(blid)
                                ' Passes the offset station, the point number, the station object
                                ' and the projected geometries, so that calcAttributes can fill
                                ' the block attributes.
                                calcAttributes(TrAct, AcadDoc, blid, ProfileStp.Dist0 + pStationBaseOffset, Double.MinValue, ProfileStp.PNr, , , ProfileStp, projectedGeoms)
                            Else
                                createStationBlocks = False
                                Exit For
                            End If
                        End If
                    Next
                Else
                    TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & pBandPntBlockNameDGM & "')",
                                               "TORTERIO.HMap.HMapObjects.HMapProfile.createStationBlocks")
                    createStationBlocks = False
                End If
            End If
            ' Projected-geometry labels need the projectedGeoms dictionary. When it is Nothing
            ' this mode is skipped without a message.
            If BandLabelType_LTG AndAlso Not projectedGeoms Is Nothing Then
                Dim BlkPath As String = clsTORTERIOAcad.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, pBandPntBlockNameLTG, _
                                                  {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), _
                                                  Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)})
                If BlkPath.Length > 0 Then
                    Dim ProfTextLayer As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayerLTG, My.Settings.HMapPro_ProfTextLayerColorLTG)
                    For Each projGeomCADObjID As projectedGeomPoints In projectedGeoms.Values
                        ' Geometry whose source object is invalid or erased gets no labels.
                        If projGeomCADObjID.GeomObjID.IsValid AndAlso Not projGeomCADObjID.GeomObjID.IsErased Then
                            For Each projGeomPt As projectedGeomPoint In projGeomCADObjID.GeomPoints.Values
                                Dim InsPt As New Point3d
                                If HMapProfilePoint.getCADCoord(Me, projGeomPt.Sta, pBaseHeight, InsPt, -1 * pBandOffset) Then
                                    Dim blid As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, BlkPath, InsPt, ProfTextLayer, pAxisTextXScale * ScaleAll)
                                    If blid.IsValid Then
                                        ObjIDs.Add(blid)
                                        ' An empty point number is passed because projected points
                                        ' have no station number of their own.
                                        calcAttributes(TrAct, AcadDoc, blid, projGeomPt.Sta, Double.MinValue, "", , , , projectedGeoms)
                                    Else
                                        createStationBlocks = False
                                        ' This leaves only the point loop, so labelling continues
                                        ' with the next geometry.
                                        Exit For
                                    End If
                                End If
                            Next projGeomPt
                        End If
                    Next projGeomCADObjID
                Else
                    TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & pBandPntBlockNameLTG & "')",
                                               "TORTERIO.HMap.HMapObjects.HMapProfile.createStationBlocks")
                    createStationBlocks = False
                End If
            End If
            ' Interval labels use the same station list as the vertical raster lines, so labels
            ' and grid lines line up.
            If BandLabelType_INTERVAL Then
                Dim BlkPath As String = clsTORTERIOAcad.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, pBandPntBlockNameINTERVAL, _
                                                                  {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), _
                                                                  Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)})
                If BlkPath.Length > 0 Then
                    Dim ProfTextLayer As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayerINT, My.Settings.HMapPro_ProfTextLayerColorINT)
                    For Each ProfileStaIdx As Double In getProfileIntervalsSTA()
                        Dim InsPt As New Point3d
                        If HMapProfilePoint.getCADCoord(Me, ProfileStaIdx, pBaseHeight, InsPt, -1 * pBandOffset) Then
                            Dim blid As ObjectId = clsTORTERIOAcad.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, BlkPath, InsPt, ProfTextLayer, pAxisTextXScale * ScaleAll)
                            If blid.IsValid Then
                                ObjIDs.Add(blid)
                                ' No station object is passed, so the attributes are built from
                                ' the interval station and the projected geometries alone.
                                calcAttributes(TrAct, AcadDoc, blid, ProfileStaIdx, Double.MinValue, , , , , projectedGeoms)
                            Else
                                createStationBlocks = False
                                Exit For
                            End If
                        End If
                    Next
                Else
                    TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & pBandPntBlockNameINTERVAL & "')",
                                               "TORTERIO.HMap.HMapObjects.HMapProfile.createStationBlocks")
                    createStationBlocks = False
                End If
            End If

        Else
            '   Keine Daten = Kein Bild
            createStationBlocks = True
        End If
    End Function

#End Region
End Class
End Class
