' Extends the nested profile and terrain-model classes of HMapObjects. For HMapProfile it stores
' and restores display settings through My.Settings, copies them from another profile, and works
' on the station list pStations: it collects point block ids, computes extents and an automatic
' base height, and interpolates elevation and percent slope at a station. The same elevation and
' slope lookups are done for projected object points held in projectedGeomPoints. The station
' lookups take the last point below and the first point above a station, so they rely on points
' being enumerated in ascending station order. For HMapDGM it sets constructor defaults and
' exposes property-grid properties whose setters refuse invalid values with a message box and keep
' the old value.
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.ComponentModel
Imports TORTERIO.TORTERIOTools.TORTERIOGeometry
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOCadTools
Imports Autodesk.AutoCAD.ApplicationServices
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOAcadTextLesbar
Imports TORTERIO.HMap.HMapConst
Imports TORTERIO.HMap.HMapDefinitions
Imports TORTERIO.HMap.HMapDefinitions.ChangeStatus

Partial Public Class HMapObjects

    Partial Public Class HMapProfile
        Inherits HMapObjectBase

        ''' <summary>Gibt die aktuellen Eigenschaften für das Profile als BenutzerDefault aus</summary>
        Public Function savePropertiesAsDefaults() As Boolean
            ' Starts True and turns False only when an assignment or Save throws; settings
            ' assigned before such a failure stay changed in memory but this call does not persist
            ' them.
            Dim boolResult As Boolean = True
            Try
                ' The DGM and LTG point block names go to AxisPntXBlockName and
                ' AxisPntXBlockName2, and getDefaults reads them back from the same names, so both
                ' methods must be kept in step when a setting is added.
                My.Settings.HMapPro_AxisLineShow = pAxisLinesShow
                My.Settings.HMapPro_AxisTextXScale = pAxisTextXScale
                My.Settings.HMapPro_AxisTextYScale = pAxisTextYScale
                My.Settings.HMapPro_AxisTicsXInterval = pTicsXInterval
                My.Settings.HMapPro_AxisTicsXShow = pTicsXShow
                My.Settings.HMapPro_AxisTicsYInterval = pTicsYInterval
                My.Settings.HMapPro_AxisTicsYShow = pTicsYShow
                My.Settings.HMapPro_BlrefShow = pBlRefShow
                My.Settings.HMapPro_DiagScaleAll = pScaleAll
                My.Settings.HMapPro_DiagScaleX = pScaleX
                My.Settings.HMapPro_DiagScaleY = pScaleY
                My.Settings.HMapPro_PntLineXShow = pPntLineXShow
                My.Settings.HMapPro_PntLineYShow = pPntLineYShow
                My.Settings.HMapPro_PntTextScaleDGM = pPntTextScaleDGM
                My.Settings.HMapPro_PntTextScaleLTG = pPntTextScaleLTG
                My.Settings.HMapPro_PntLineRasterXShow = pPntLineRasterXShow
                My.Settings.HMapPro_PntLineRasterYShow = pPntLineRasterYShow
                ' This flag is derived rather than held in a field: it is True when either text
                ' scale is above zero, e.g. DGM scale 0 and LTG scale 1.5 give True, and both 0
                ' give False.
                My.Settings.HMapPro_PntTextShow = (pPntTextScaleDGM > 0 OrElse pPntTextScaleLTG > 0)
                My.Settings.HMapPro_BaseBlockName = pBandBaseBlockName
                My.Settings.HMapPro_AxisPntXBlockName = pBandPntBlockNameDGM
                My.Settings.HMapPro_AxisPntXBlockName2 = pBandPntBlockNameLTG
                My.Settings.HMapPro_AxisPntXBlockNameINTERVAL = pBandPntBlockNameINTERVAL
                My.Settings.HMapPro_BandLabelType = pBandLabelType
                My.Settings.HMapPro_PntLineRasterXCUT = pPntLineRasterXCUT
                My.Settings.HMapPro_SectionPoint_AddDistY = pSectionPoint_AddDistY
                My.Settings.HMapPro_SectionPoint_BlockName = pSectionPoint_BlockName
                My.Settings.HMapPro_SectionPoint_BlockPosition = pSectionPoint_BlockPosition
                My.Settings.HMapPro_SectionPoint_SourceCurveLayer = pSectionPoint_SourceCurveLayer
                ' Save persists the whole set at once, so a failure here reports False even though
                ' every value above was already assigned.
                My.Settings.Save()
            Catch ex As System.Exception
                boolResult = False
            End Try
            Return boolResult
        End Function

        ''' <summary>Setzt die gespeicherten BenutzerDefaults als aktuelle Eigenschaften</summary>
        ''' <remarks>wenn Defaults nicht vorhanden sind, werden Classen-Defaults verwendet</remarks>
        Public Function getDefaults() As Boolean
            ' An exception stops at the failing assignment, so fields before it are already
            ' updated, fields after it keep their old values, and the result is False.
            Dim boolResult As Boolean = True
            Try
                pAxisLinesShow = My.Settings.HMapPro_AxisLineShow
                pAxisTextXScale = My.Settings.HMapPro_AxisTextXScale
                pAxisTextYScale = My.Settings.HMapPro_AxisTextYScale
                pTicsXInterval = My.Settings.HMapPro_AxisTicsXInterval
                pTicsXShow = My.Settings.HMapPro_AxisTicsXShow
                pTicsYInterval = My.Settings.HMapPro_AxisTicsYInterval
                pTicsYShow = My.Settings.HMapPro_AxisTicsYShow
                pBlRefShow = My.Settings.HMapPro_BlrefShow
                pScaleAll = My.Settings.HMapPro_DiagScaleAll
                pScaleX = My.Settings.HMapPro_DiagScaleX
                pScaleY = My.Settings.HMapPro_DiagScaleY
                pPntLineXShow = My.Settings.HMapPro_PntLineXShow
                pPntLineYShow = My.Settings.HMapPro_PntLineYShow
                pPntLineRasterXShow = My.Settings.HMapPro_PntLineRasterXShow
                pPntLineRasterYShow = My.Settings.HMapPro_PntLineRasterYShow
                pPntTextScaleDGM = My.Settings.HMapPro_PntTextScaleDGM
                pPntTextScaleLTG = My.Settings.HMapPro_PntTextScaleLTG
                ' pPntSymbDraw and, below, pProfileLayer are read from settings that
                ' savePropertiesAsDefaults does not write, so this pair of methods does not
                ' round-trip them.
                pPntSymbDraw = My.Settings.HMapPro_PntSymbEval
                ' Index and band offset are reset to fixed values rather than read, so loading
                ' defaults always starts at profile index 0 with no band offset.
                pProfileIndex = 0
                pProfileLayer = My.Settings.HMapPro_ProfLineLayer
                pBandOffset = 0.0
                pBandBaseBlockName = My.Settings.HMapPro_BaseBlockName
                pBandPntBlockNameDGM = My.Settings.HMapPro_AxisPntXBlockName
                pBandPntBlockNameLTG = My.Settings.HMapPro_AxisPntXBlockName2
                pBandPntBlockNameINTERVAL = My.Settings.HMapPro_AxisPntXBlockNameINTERVAL
                pBandLabelType = My.Settings.HMapPro_BandLabelType
                pPntLineRasterXCUT = My.Settings.HMapPro_PntLineRasterXCUT
                pSectionPoint_AddDistY = My.Settings.HMapPro_SectionPoint_AddDistY
                pSectionPoint_BlockName = My.Settings.HMapPro_SectionPoint_BlockName
                pSectionPoint_BlockPosition = My.Settings.HMapPro_SectionPoint_BlockPosition
                pSectionPoint_SourceCurveLayer = My.Settings.HMapPro_SectionPoint_SourceCurveLayer
            Catch ex As System.Exception
                boolResult = False
            End Try
            Return boolResult
        End Function

        ''' <summary>Übergibt Eigenschaften von einem Prof. Objekt</summary>
        Public Function getPropertiesFromProfile(ByRef ProfObj As HMapObjects.HMapProfile, onlyPropertiesToTransfer As Boolean) As Boolean
            ' Returns False and leaves this profile untouched when ProfObj is Nothing; otherwise
            ' every listed field is copied and the result is True.
            Dim boolresult As Boolean = False
            If Not ProfObj Is Nothing Then
                With Me
                    'Profilidentifikation
                    If Not onlyPropertiesToTransfer Then
                        .pAchseObjID = ProfObj.pAchseObjID
                        .pInsPnt = ProfObj.pInsPnt
                    End If
                    'Diagramm
                    .pBaseHeight = ProfObj.pBaseHeight
                    .pAxisLinesShow = ProfObj.pAxisLinesShow
                    .pAxisTextXScale = ProfObj.pAxisTextXScale
                    .pAxisTextYScale = ProfObj.pAxisTextYScale
                    .pTicsXInterval = ProfObj.pTicsXInterval
                    .pTicsXShow = ProfObj.pTicsXShow
                    .pTicsYInterval = ProfObj.pTicsYInterval
                    .pTicsYShow = ProfObj.pTicsYShow
                    .pBlRefShow = ProfObj.pBlRefShow
                    .pScaleAll = ProfObj.pScaleAll
                    .pScaleX = ProfObj.pScaleX
                    .pScaleY = ProfObj.pScaleY
                    'LinienPunkte
                    .pPntLineXShow = ProfObj.pPntLineXShow
                    .pPntLineYShow = ProfObj.pPntLineYShow
                    .pPntLineRasterXShow = ProfObj.pPntLineRasterXShow
                    .pPntLineRasterYShow = ProfObj.pPntLineRasterYShow
                    .pPntTextScaleDGM = ProfObj.pPntTextScaleDGM
                    .pPntTextScaleLTG = ProfObj.pPntTextScaleLTG
                    .pPntSymbDraw = ProfObj.pPntSymbDraw
                    'Wire Profilinie
                    .pProfileIndex = ProfObj.pProfileIndex
                    ' The layer is taken through the ProfileLayerName property of the source, not
                    ' its backing field.
                    .pProfileLayer = ProfObj.ProfileLayerName

                    .pBandOffset = ProfObj.pBandOffset
                    .pBandBaseBlockName = ProfObj.pBandBaseBlockName
                    .pBandPntBlockNameDGM = ProfObj.pBandPntBlockNameDGM
                    .pBandPntBlockNameLTG = ProfObj.pBandPntBlockNameLTG
                    .pBandPntBlockNameINTERVAL = ProfObj.pBandPntBlockNameINTERVAL
                    .pBandLabelType = ProfObj.pBandLabelType
                    .pPntLineRasterXCUT = ProfObj.pPntLineRasterXCUT
                    .pSectionPoint_AddDistY = ProfObj.pSectionPoint_AddDistY
                    .pSectionPoint_BlockName = ProfObj.pSectionPoint_BlockName
                    .pSectionPoint_BlockPosition = ProfObj.pSectionPoint_BlockPosition
                    .pSectionPoint_SourceCurveLayer = ProfObj.pSectionPoint_SourceCurveLayer
                    boolresult = True
                End With
            End If
            Return boolresult

        End Function

        ''' <summary>Erzeugt eine Liste entlang des Profiles von ObjectIds der eingelesenen DB-Symbolblöcke</summary>
        Public Function getStationBlockRefs() As ObjectIdCollection
            ' Returns an empty collection, never Nothing, when there are no stations; only entries
            ' of type Punkt contribute, in the enumeration order of pStations.Values.
            Dim o As New ObjectIdCollection
            If pStations IsNot Nothing AndAlso pStations.Count > 0 Then
                For Each pt As HMapProfilePoint In pStations.Values
                    If pt.PntType = ProfEntityType.Punkt Then
                        o.Add(pt.BlockObjID)
                    End If
                Next
            End If
            Return o
        End Function

        ''' <summary>fügt manuell einen Punkt aus der CAD-Zeichnung hinzu</summary>
        Public Function ManualPointAdd(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef PntCAD As Point3d) As Boolean
        End Function

        ''' <summary>löscht manuell einen zuvor hinzugefügten Punkt aus der CAD-Zeichnung</summary>
        Public Function ManualPointRemove(ByRef Pnt As Point3d) As Boolean
        End Function

        ''' <summary>ermittelt den untersten Höhenpunkt und rundet auf Zehnerstelle vom Höhenpunkt für die DiagrammBasis</summary>
        ''' <returns>gerundete Baseheight</returns>
        Private Function getBaseHeightAuto() As Double
            ' The result stays 0.0 when pStations is Nothing or holds fewer than two points.
            getBaseHeightAuto = 0.0
            If Not pStations Is Nothing AndAlso pStations.Count > 1 Then
                ' Sentinel start for the minimum; heights at or above it are ignored, and if none
                ' is lower the result stays 0.0.
                Dim MinWert As Double = 99999999
                For Each pt As HMapProfilePoint In pStations.Values
                    If pt.Height < MinWert Then MinWert = pt.Height
                Next
                If MinWert < 99999999 Then
                    ' Fix drops the fraction and a negative value with a fraction is lowered by
                    ' one, so the result is the whole unit below, e.g. a lowest height of 123.7
                    ' gives 123.
                    getBaseHeightAuto = Fix(MinWert)
                    ' For a negative lowest height with a fraction, e.g. -12.3, Fix gives -12 and
                    ' this step lowers it to -13, so the base lies below every point; a whole
                    ' negative such as -12.0 stays -12.
                    If MinWert < 0.0 AndAlso MinWert <> Fix(MinWert) Then getBaseHeightAuto = getBaseHeightAuto - 1
                End If
            End If

        End Function

        ''' <summary>gibt das Profilextrent zurück (oben links nach unten rechts (Xmin,Ymin,Xmax,Ymax)</summary>
        ''' <returns>Extent Array</returns>
        Friend Function getProfileExtents() As Double()
            ' The initial value is an inverted box with the minima at MaxValue and the maxima at
            ' MinValue; it comes back unchanged when no vertex coordinate can be found, and
            ' callers can recognise it by MinX > MaxX.
            getProfileExtents = {Double.MaxValue, Double.MaxValue, Double.MinValue, Double.MinValue}
            Dim MaxX As Double = Double.MinValue
            Dim MaxY As Double = Double.MinValue
            Dim MinX As Double = Double.MaxValue
            Dim MinY As Double = Double.MaxValue
            Dim tmpPnt3d As Point3d
            Try


                'Punkte
                For Each pt As HMapProfilePoint In pStations.Values
                    With pt
                        ' getVertexCoord fills tmpPnt3d with the drawing position of the point for
                        ' this profile; points for which it returns False are left out of the
                        ' extents.
                        If .getVertexCoord(Me, tmpPnt3d) Then
                            If tmpPnt3d.X > MaxX Then MaxX = tmpPnt3d.X
                            If tmpPnt3d.Y > MaxY Then MaxY = tmpPnt3d.Y
                            If tmpPnt3d.X < MinX Then MinX = tmpPnt3d.X
                            If tmpPnt3d.Y < MinY Then MinY = tmpPnt3d.Y
                        End If
                    End With
                Next

                'Ergebnis
                If MaxX > Double.MinValue AndAlso MaxY > Double.MinValue Then
                    getProfileExtents = {MinX, MinY, MaxX, MaxY}
                End If

            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Ermittlung der Profile-Extents", "TORTERIO.HMap.HMapObjects.HMapProfile.getProfileExtents", ex)
                ' Any exception, including a Nothing pStations, is logged and yields the inverted
                ' sentinel box rather than partial extents.
                getProfileExtents = {Double.MaxValue, Double.MaxValue, Double.MinValue, Double.MinValue}
            End Try
        End Function

        ''' <summary>Gibt die Neigung in % an einen bestimm Station zurück</summary>
        ''' <param name="DgmIndex">Nummer des Dgm's (index 1-x)</param>
        ''' <returns>Double (1) oder Double(2) mit Neigung vor der Station und/oder ab Station</returns>
        Private Function getSlopeAtStationDGM(ByVal Sta As Double, ByVal DgmIndex As Integer) As Double()
            ' Returns an empty array when no slope can be formed, a two-element array when a
            ' station lies within 0.001 of Sta, and a one-element array when Sta falls between two
            ' stations.
            getSlopeAtStationDGM = {}
            Dim PntStaVor As New Point2d
            Dim bolVorh As Boolean = False
            Dim PntStaAkt As New Point2d
            Dim bolAktuell As Boolean = False
            Dim PntStaNach As New Point2d
            Dim bolNach As Boolean = False
            If DgmIndex = 1 Then
                'Punkt-Stationierungen durchlaufen
                For Each pt As HMapProfilePoint In pStations.Values
                    With pt
                        ' The station is the point distance shifted by pStationBaseOffset, so Sta
                        ' must be given in the same offset station system.
                        Dim Staloc As Double = .Dist0 + pStationBaseOffset
                        If Math.Abs(Sta - Staloc) < 0.001 Then
                            PntStaAkt = New Point2d(Staloc, .Height)
                            bolAktuell = True
                        ElseIf Staloc < Sta Then
                            ' Each lower point overwrites the previous one, so this ends as the
                            ' nearest lower neighbour only if pStations.Values runs in ascending
                            ' station order.
                            PntStaVor = New Point2d(Staloc, .Height)
                            bolVorh = True
                        ElseIf Staloc > Sta Then
                            PntStaNach = New Point2d(Staloc, .Height)
                            bolNach = True
                            ' Stops at the first point beyond Sta, which is the nearest following
                            ' neighbour under the same ascending-order assumption.
                            Exit For
                        End If
                    End With
                Next

                If bolAktuell Then
                    ' Slot 0 holds the slope into the station and slot 1 the slope out of it; a
                    ' side without a neighbour keeps Double.MinValue, e.g. at the first profile
                    ' point only slot 1 is filled.
                    getSlopeAtStationDGM = {Double.MinValue, Double.MinValue}
                    If bolVorh AndAlso bolNach Then
                        getSlopeAtStationDGM(0) = getSlopePercent(PntStaVor, PntStaAkt)
                        getSlopeAtStationDGM(1) = getSlopePercent(PntStaAkt, PntStaNach)
                    ElseIf bolVorh Then
                        getSlopeAtStationDGM(0) = getSlopePercent(PntStaVor, PntStaAkt)
                    ElseIf bolNach Then
                        getSlopeAtStationDGM(1) = getSlopePercent(PntStaAkt, PntStaNach)
                    End If
                ElseIf bolVorh AndAlso bolNach Then
                    ' Between stations the single value is the chord slope, e.g. neighbours at
                    ' station 0 with height 100 and station 10 with height 101 give 1/10*100 =
                    ' 10%.
                    ReDim getSlopeAtStationDGM(0)
                    getSlopeAtStationDGM(0) = getSlopePercent(PntStaVor, PntStaNach)
                End If
            Else
                ' Only DGM index 1 is evaluated; any other index logs a message and returns the
                ' empty array.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Mehrfache DGM im Profil noch nicht unterstützt (aktuell abgefragt: DGM" & DgmIndex.ToString & ")")
            End If
        End Function

        ''' <summary>Gibt die Neigung in % an einen bestimmt Station eines Objektes anhand einer Projektion zurück</summary>
        ''' <param name="projectedGeomItem">ByRef übergabeparameter</param>
        ''' <returns>Double-Array(1)->Neigung bis einschl. Station, Double-Array(2)-> Neigung nach Station</returns>
        Private Function getSlopeAtStationLTG(ByRef projectedGeomItem As projectedGeomPoints, ByVal Sta As Double) As Double()
            ' Same lookup as getSlopeAtStationDGM, but over the projected points' own Sta and
            ' Elev, with no base offset and no DGM index restriction.
            getSlopeAtStationLTG = {}
            Dim PntStaVor As New Point2d
            Dim bolVorh As Boolean = False
            Dim PntStaAkt As New Point2d
            Dim bolAktuell As Boolean = False
            Dim PntStaNach As New Point2d
            Dim bolNach As Boolean = False
            'Sta.Punkte durchlaufen
            For Each projPt As projectedGeomPoint In projectedGeomItem.GeomPoints.Values
                With projPt
                    Dim Staloc As Double = .Sta
                    If Math.Abs(Sta - Staloc) < 0.001 Then
                        PntStaAkt = New Point2d(Staloc, .Elev)
                        bolAktuell = True
                    ElseIf Staloc < Sta Then
                        PntStaVor = New Point2d(Staloc, .Elev)
                        bolVorh = True
                    ElseIf Staloc > Sta Then
                        PntStaNach = New Point2d(Staloc, .Elev)
                        bolNach = True
                        Exit For
                    End If
                End With
            Next
            If bolAktuell Then
                ' Same array layout as the DGM variant: slot 0 is the slope into the station, slot
                ' 1 the slope out, and Double.MinValue marks a missing neighbour.
                getSlopeAtStationLTG = {Double.MinValue, Double.MinValue}
                If bolVorh AndAlso bolNach Then
                    getSlopeAtStationLTG(0) = getSlopePercent(PntStaVor, PntStaAkt)
                    getSlopeAtStationLTG(1) = getSlopePercent(PntStaAkt, PntStaNach)
                ElseIf bolVorh Then
                    getSlopeAtStationLTG(0) = getSlopePercent(PntStaVor, PntStaAkt)
                ElseIf bolNach Then
                    getSlopeAtStationLTG(1) = getSlopePercent(PntStaAkt, PntStaNach)
                End If
            ElseIf bolVorh AndAlso bolNach Then
                ' ReDim replaces the array with a single slot holding the chord slope between the
                ' two neighbours.
                ReDim getSlopeAtStationLTG(0)
                getSlopeAtStationLTG(0) = getSlopePercent(PntStaVor, PntStaNach)
            End If
        End Function

        ''' <summary>Gibt die Neigung in % an einen bestimmt Station eines Objektes anhand einer Projektion zurück</summary>
        ''' <param name="projectedGeoms">Referenz</param>
        ''' <param name="ObjectIndex">Nummer des Objektes (index 1-x)</param>
        ''' <returns>Double-Array(1)->Neigung bis einschl. Station, Double-Array(2)-> Neigung nach Station</returns>
        Private Function getSlopeAtStationLTG(ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints), ByVal Sta As Double, ByVal ObjectIndex As Integer) As Double()
            ' Unlike the single-item overload, which returns an empty array when nothing matches,
            ' this one returns {MinValue, MinValue} when the dictionary is Nothing or too small.
            getSlopeAtStationLTG = {Double.MinValue, Double.MinValue}
            ' The Count check treats the keys as running from 1 to Count; ObjectIndex is then used
            ' directly as the key.
            If Not projectedGeoms Is Nothing AndAlso projectedGeoms.Count >= ObjectIndex Then
                getSlopeAtStationLTG = getSlopeAtStationLTG(projectedGeoms(ObjectIndex), Sta)
            End If
        End Function

        ''' <summary>Ermittelt Neigung in % du bestimmt kürzester Distanz</summary>
        ''' <param name="PntSta1">Ausgangspunkt</param>
        ''' <param name="PntSta2">Zielpunkt</param>
        ''' <returns>Neigungswert in %</returns>
        Private Function getSlopePercent(ByVal PntSta1 As Point2d, ByVal PntSta2 As Point2d) As Double
            ' Both results are 0.0 for identical points, because neither branch below then
            ' applies.
            getSlopePercent = 0.0
            ' Differences are rounded to six decimals so that tiny floating-point noise counts as
            ' zero before the case is chosen.
            Dim d1 As Double = Math.Round(PntSta2.X - PntSta1.X, 6)
            Dim d2 As Double = Math.Round(PntSta2.Y - PntSta1.Y, 6)
            If Math.Abs(d1) > 0 AndAlso Math.Abs(d2) > 0 Then
                ' Normal case is rise over run times 100, e.g. from (0,100) to (20,99) gives
                ' -1/20*100 = -5%.
                getSlopePercent = (d2 / d1) * 100.0
            ElseIf Math.Abs(d1) > 0 Then
                ' A zero rise over a non-zero run is flat, 0%.
                getSlopePercent = 0.0
            ElseIf Math.Abs(d2) > 0 Then
                ' A zero run with a non-zero rise is vertical and is marked as Double.MaxValue
                ' whatever its direction.
                getSlopePercent = Double.MaxValue
            End If
        End Function

        ''' <summary>Ermittelt die Höhe eines Höhenproguls an einer Stationierung aus Punkten</summary>
        ''' <param name="Sta">zu ermittelnde Sta</param>
        ''' <param name="DgmIndex">Nummer des Dgm's (index 1-x)</param>
        ''' <returns>Höhe</returns>
        Private Function getElevAtStationDGM(ByVal Sta As Double, ByVal DgmIndex As Integer) As Double
            ' Returns Double.MinValue when Sta lies before the first or after the last station, or
            ' when DgmIndex is not 1.
            getElevAtStationDGM = Double.MinValue
            Dim PntStaVor As New Point2d
            Dim bolVorh As Boolean = False
            Dim PntStaNach As New Point2d
            Dim bolNach As Boolean = False
            If DgmIndex = 1 Then
                'Punkt-Stationierungen durchlaufen
                For Each pt As HMapProfilePoint In pStations.Values
                    With pt
                        Dim Staloc As Double = .Dist0 + pStationBaseOffset
                        ' A point exactly at Sta satisfies both tests, so it becomes both
                        ' neighbours and the loop stops there.
                        If Staloc <= Sta Then
                            PntStaVor = New Point2d(Staloc, .Height)
                            bolVorh = True
                        End If
                        If Staloc >= Sta Then
                            PntStaNach = New Point2d(Staloc, .Height)
                            bolNach = True
                            ' Leaving at the first point at or beyond Sta gives the nearest
                            ' following neighbour only if stations are enumerated in ascending
                            ' order.
                            Exit For
                        End If
                    End With
                Next

                If bolVorh AndAlso bolNach Then
                    Dim diffSta As Double = PntStaNach.X - PntStaVor.X
                    If diffSta > 0 Then
                        Dim diffElev As Double = PntStaNach.Y - PntStaVor.Y
                        ' Linear interpolation, e.g. station 10 at height 200 and station 30 at
                        ' height 210 give at Sta 15: 200 + 10 * 5/20 = 202.5.
                        getElevAtStationDGM = PntStaVor.Y + (diffElev * ((Sta - PntStaVor.X) / diffSta))
                    Else
                        ' A zero span means Sta hit a station exactly, so its height is returned
                        ' without dividing.
                        getElevAtStationDGM = PntStaVor.Y
                    End If


                End If
            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Mehrfache DGM im Profil noch nicht unterstützt (aktuell abgefragt: DGM" & DgmIndex.ToString & ")")
            End If

        End Function

        ''' <summary>Ermittelt die Höhe eines Höhenproguls an einer Stationierung aus Punkten</summary>
        ''' <param name="projectedGeomItem">ByRef Übergabeparemeter</param>
        ''' <returns>Double</returns>
        Private Function getElevAtStationLTG(ByRef projectedGeomItem As projectedGeomPoints, ByVal Sta As Double) As Double
            ' Same interpolation as getElevAtStationDGM, using projected Sta and Elev directly; a
            ' Nothing item leaves Double.MinValue.
            getElevAtStationLTG = Double.MinValue
            Dim PntStaVor As New Point2d
            Dim bolVorh As Boolean = False
            Dim PntStaNach As New Point2d
            Dim bolNach As Boolean = False

            If projectedGeomItem IsNot Nothing Then

                'Punkt-Stationierungen durchlaufen
                For Each projPt As projectedGeomPoint In projectedGeomItem.GeomPoints.Values
                    With projPt
                        Dim Staloc As Double = .Sta
                        If Staloc <= Sta Then
                            PntStaVor = New Point2d(Staloc, .Elev)
                            bolVorh = True
                        End If
                        If Staloc >= Sta Then
                            PntStaNach = New Point2d(Staloc, .Elev)
                            bolNach = True
                            Exit For
                        End If
                    End With
                Next

                If bolVorh AndAlso bolNach Then
                    Dim diffSta As Double = PntStaNach.X - PntStaVor.X
                    If diffSta > 0 Then
                        Dim diffElev As Double = PntStaNach.Y - PntStaVor.Y
                        getElevAtStationLTG = PntStaVor.Y + (diffElev * ((Sta - PntStaVor.X) / diffSta))
                    Else
                        ' An exact station hit returns that point's elevation, avoiding a division
                        ' by zero.
                        getElevAtStationLTG = PntStaVor.Y
                    End If
                End If
            End If
        End Function

        ''' <summary>Ermittelt die Höhe eines Höhenproguls an einer Stationierung aus Punkten</summary>
        ''' <param name="projectedGeoms">Eingabedictionary</param>
        ''' <param name="ObjectIndex">Nummer des Objektes (index 1-x)</param>
        ''' <returns>Double</returns>
        Private Function getElevAtStationLTG(ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints), ByVal Sta As Double, ByVal ObjectIndex As Integer) As Double
            ' Double.MinValue also comes back when the dictionary is Nothing or has fewer entries
            ' than ObjectIndex.
            getElevAtStationLTG = Double.MinValue
            If Not projectedGeoms Is Nothing AndAlso projectedGeoms.Count >= ObjectIndex Then
                getElevAtStationLTG = getElevAtStationLTG(projectedGeoms(ObjectIndex), Sta)
            End If
        End Function

        Private ReadOnly Property BandLabelType_DGM As Boolean
            Get
                ' Bit test, True only when all bits of BandLabel_DGM are set in pBandLabelType;
                ' several label types can be active at once, and the LTG and INTERVAL properties
                ' below test their own flags the same way.
                Return (pBandLabelType And HMapProfile.eProfLabelType.BandLabel_DGM) = HMapProfile.eProfLabelType.BandLabel_DGM
            End Get
        End Property
        Private ReadOnly Property BandLabelType_LTG As Boolean
            Get
                Return (pBandLabelType And HMapProfile.eProfLabelType.BandLabel_LTG) = HMapProfile.eProfLabelType.BandLabel_LTG
            End Get
        End Property
        Private ReadOnly Property BandLabelType_INTERVAL As Boolean
            Get
                Return (pBandLabelType And HMapProfile.eProfLabelType.BandLabel_INTERVAL) = HMapProfile.eProfLabelType.BandLabel_INTERVAL
            End Get
        End Property

    End Class

    Partial Public Class HMapDGM
        Inherits HMapObjectBase

        ''' <summary>
        ''' Only label texts, decimal places and the two colour values are set here; the
        ''' DefaultValue attributes below do not assign the fields, they only tell the property grid
        ''' which value counts as default.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As System.Type)
            MyBase.New(ParentClassType)
            pContourLabelPrefix = ""
            pContourLabelSuffix = ""
            pContourDezPlaces = 2
            pContourColA = 1
            pContourColB = 2
        End Sub

        Public Sub myFinalizes()
            ' Only forwards to myFinalize.
            myFinalize()
        End Sub

        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Grenzen anzeigen")>
        <Description("DGM-Begrenzung als Polylinie anzeigen")>
        <Category("HMapDgm-Grenze")>
        Public Property BoundaryShow As Boolean
            Get
                Return pBoundaryShow
            End Get
            Set(value As Boolean)
                pBoundaryShow = value
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Schichtlinien anzeigen")>
        <Description("Höhenschichtlinien anzeigen")>
        <Category("HMapDgm-Höhenschichten")>
        Public Property ContourShow As Boolean
            Get
                Return pContourShow
            End Get
            Set(value As Boolean)
                pContourShow = value
            End Set
        End Property

        ''' <summary>
        ''' Browsable(False) hides this from the property grid, so it can only be set in code.
        ''' </summary>
        <Browsable(False)>
        <DefaultValue(10.0)>
        <DisplayName("Schichtlinien Abstand A")>
        <Description("Abstand Hauptschichtlinien")>
        <Category("HMapDgm-Höhenschichten")>
        Public Property ContourADist As Double
            Get
                Return pContourADist
            End Get
            Set(value As Double)

                ' The main interval must exceed ContourBDist and be positive; a refused value
                ' shows a message box and leaves pContourADist unchanged, e.g. with ContourBDist
                ' at 1.0 a value of 0.5 is refused.
                If value <= pContourBDist Then
                    MsgBox("Wert muss > Abstand Nebenschichtlinien sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                ElseIf value > 0.0 Then
                    pContourADist = value
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue(1.0)>
        <DisplayName("Schichtlinien Abstand")>
        <Description("Abstand der Schichtlinien")>
        <Category("HMapDgm-Höhenschichten")>
        Public Property ContourBDist As Double
            Get
                Return pContourBDist
            End Get
            Set(value As Double)
                ' Only positivity is checked here; the relation to ContourADist is checked only in
                ' that property's setter, so set this one first when changing both.
                If value > 0.0 Then
                    pContourBDist = value
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue(1.8)>
        <DisplayName("Textgröße")>
        <Description("Textgrösse für Schichtlinienbeschriftung (mm am Plot), zeichnungsbezogene Einstellung gültig für alle Dgm's")>
        <Category("DWG: HMapDgm-Höhenschichten-Beschriftung")>
        Public Property ContourTextSize As Double
            Get
                Return pContourTextSize
            End Get
            Set(value As Double)
                ' Zero and negative sizes are refused with a message box, and the previous size
                ' stays.
                If value <= 0.0 Then
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                Else
                    pContourTextSize = value
                End If
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue(2)>
        <DisplayName("Anzahl Dezimalstellen")>
        <Description("Anzahl der angezeigten Dezimalstellen")>
        <Category("DWG: HMapDgm-Höhenschichten-Beschriftung")>
        Public Property ContourDezPlaces As Integer
            Get
                Return pContourDezPlaces
            End Get
            Set(value As Integer)
                ' Zero decimal places is allowed; negative counts are refused and the old count is
                ' kept.
                If value < 0 Then
                    MsgBox("Wert muss >= 0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                Else
                    pContourDezPlaces = value
                End If
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Prefix")>
        <Description("Text, der der Höhenlinienbeschriftung vorangestellt wird")>
        <Category("DWG: HMapDgm-Höhenschichten-Beschriftung")>
        Public Property ContourLabelPrefix As String
            Get
                Return pContourLabelPrefix
            End Get
            Set(value As String)
                ' No validation is done; the text is stored as given, as is the suffix below.
                pContourLabelPrefix = value
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Suffix")>
        <Description("Text, der der Höhenlinienbeschriftung hintenangestellt wird")>
        <Category("DWG: HMapDgm-Höhenschichten-Beschriftung")>
        Public Property ContourLabelSuffix As String
            Get
                Return pContourLabelSuffix
            End Get
            Set(value As String)
                pContourLabelSuffix = value
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Schichtlinien glätten")>
        <Description("Höhenschichtlinien glätten")>
        <Category("HMapDgm-Höhenschichten")>
        Public Property ContourSmooth As Boolean
            Get
                Return pContourSmooth
            End Get
            Set(value As Boolean)
                pContourSmooth = value
            End Set
        End Property

        ''' <summary>
        ''' Also hidden from the property grid, so breakline calculation is switched only from code.
        ''' </summary>
        <Browsable(False)>
        <DefaultValue(False)>
        <DisplayName("Schichtlinien knicken")>
        <Description("Höhenschichtlinien mit Knickung rechnen")>
        <Category("HMapDgm-Höhenschichten")>
        Public Property ContourBreaklineCalc As Boolean
            Get
                Return pContourBreaklineCalc
            End Get
            Set(value As Boolean)
                pContourBreaklineCalc = value
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Vermaschung anzeigen")>
        <Description("Dreiecksvermaschung anzeigen")>
        <Category("HMapDgm-Vermaschung")>
        Public Property FaceShow As Boolean
            Get
                Return pFaceShow
            End Get
            Set(value As Boolean)
                pFaceShow = value
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Raster anzeigen")>
        <Description("Raster/Grid anzeigen")>
        <Category("HMapDgm-Raster")>
        Public Property GridShow As Boolean
            Get
                Return pGridShow
            End Get
            Set(value As Boolean)
                pGridShow = value
            End Set
        End Property


    End Class


End Class
