Imports Teigha.DatabaseServices
Imports Teigha.Geometry

' Declarations of the HMapObjects classes that the first commit's files use but that none of them
' holds: backing fields, nested enums and the base members that the derived classes override.
' Types, names and values follow the code that uses them.
Partial Public Class HMapObjects

    Partial Public Class HMapObjectBase

        ''' <summary>
        ''' Reads the values every HMap object shares (entity and layer). Classes with their own
        ''' values override this and read them on top.
        ''' </summary>
        Public Overridable Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            ' An already valid cache is kept as it is.
            If CacheValuesOK Then Return True
            If getCacheData(TrAct) Is Nothing Then Return False
            CacheValuesOK = True
            Return True
        End Function

        ''' <summary>
        ''' Writes the values every HMap object shares (the layer). Nothing to write counts as
        ''' success.
        ''' </summary>
        Public Overridable Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            If Not isChanged Then Return True
            If saveCacheData(TrAct) Is Nothing Then Return False
            isChanged = False
            Return True
        End Function

    End Class

#Region "HMapBlock"

    Partial Public Class HMapBlock

        ''' <summary>Wraps the block reference ObjID; its handle is the object's key.</summary>
        Public Sub New(ByVal ObjID As ObjectId)
            Me.New(GetType(HMapBlock))
            pObjID = ObjID
            If Not ObjID.IsNull Then Key = Hex(ObjID.Handle.Value)
        End Sub

        ''' <summary>Extended data of the block reference, ISHXData items keyed by their Key.</summary>
        Protected pEEDDataCached As Collection
        ''' <summary>Symbol definition of the block before a change of the block name.</summary>
        Protected pBlockPrev As Type2Block

        Partial Public Class TORTERIOAttRef
            Private pBlRefObjID As ObjectId
            Private pAttObjID As ObjectId
            Private pAttVisible As Boolean
            Private pAttConst As Boolean
            Private pAttValue As String = ""
            Private pAttTag As String = ""
            Private pHMapAtt As Type2BlockAttributes
        End Class

        Partial Class ISHXData
            Private pBlRefObjID As ObjectId
            Private pXDIndex As Integer
            Private pXDTag As String = ""
            Private pXDValue As TypedValue
        End Class

    End Class

#End Region

#Region "Signaturen"

    Partial Public MustInherit Class HMapSigBase

        ''' <summary>
        ''' Role of an entity in a signature, written as 1071 value right after the signature key.
        ''' </summary>
        Public Enum SigEntityType
            SubEnt = 1000
            Border1 = 1001
            Border2 = 1002
        End Enum

        Protected Friend pSigLines As ObjectIdCollection
        Protected Friend pSideDir As Integer
        Protected Friend pBorderObjID1 As ObjectId
        Protected Friend pBorderObjID2 As ObjectId

    End Class

    Partial Public Class HMapSigBoesch
        ''' <summary>Signature whose first border is ObjID, stored under Key.</summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            Me.New(GetType(HMapSigBoesch))
            pObjID = ObjID
            Me.Key = Key
        End Sub
        Protected Friend pCalcType As Integer
        Protected Friend pLenType As Integer
        Protected Friend pSigDist As Double
        Protected Friend pSigLenLong As Double
        Protected Friend pSigLenShort As Double
        Protected Friend pStep As Integer
    End Class

    Partial Public Class HMapSigMauer
        ''' <summary>Signature whose first border is ObjID, stored under Key.</summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            Me.New(GetType(HMapSigMauer))
            pObjID = ObjID
            Me.Key = Key
        End Sub
        Protected Friend pCalcType As Integer
        Protected Friend pSigDist As Double
        Protected Friend pSigDist2 As Double
    End Class

    Partial Public Class HMapSigTreppe
        ''' <summary>Signature whose first border is ObjID, stored under Key.</summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            Me.New(GetType(HMapSigTreppe))
            pObjID = ObjID
            Me.Key = Key
        End Sub
        Protected Friend pCalcType As Integer
        Protected Friend pDist As Double
    End Class

    Partial Public Class HMapSigZaun
        ''' <summary>Signature whose first border is ObjID, stored under Key.</summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            Me.New(GetType(HMapSigZaun))
            pObjID = ObjID
            Me.Key = Key
        End Sub
        Protected Friend pCalcType As Integer
        Protected Friend pSigDist As Double
        Protected Friend pSigDist2 As Double
        ''' <summary>Values of CalcType: 0 to 4, drawn by createSigZaun0 to createSigZaun4.</summary>
        Public Enum CalcTypeEnum
            SeLaenge = 0
            AbstandUndTick = 1
            AbstandSeitenMaßstab = 2
            Abstand = 3
            Tick = 4
        End Enum
    End Class

#End Region

#Region "DGM"

    Partial Public Class HMapDGM
        Protected Friend pBoundaryShow As Boolean
        Protected Friend pContourShow As Boolean
        Protected Friend pContourADist As Double
        Protected Friend pContourBDist As Double
        Protected Friend pContourTextSize As Double
        Protected Friend pContourDezPlaces As Integer
        Protected Friend pContourLabelPrefix As String = ""
        Protected Friend pContourLabelSuffix As String = ""
        Protected Friend pContourSmooth As Boolean
        Protected Friend pContourBreaklineCalc As Boolean
        Protected Friend pContourColA As Integer
        Protected Friend pContourColB As Integer
        Protected Friend pFaceShow As Boolean
        Protected Friend pGridShow As Boolean
        Protected Friend pGridADist As Double
        Protected Friend pGridBDist As Double
        Protected Friend pSlopeShow As Boolean
        Protected Friend pSlopeArrowSize As Double
        Protected Friend pMinHeight As Double
    End Class

    Partial Public Class HMapBCDGM
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapBCDGM), ObjID, Key)
        End Sub
        Private pBorderShow As Boolean
        Private pPointsShow As Boolean
        Private pTriangleShow As Boolean
        Private pContourShow As Boolean
        Private pContourADist As Double
        Private pContourBDist As Double
        Private pContourAColor As String = ""
        Private pContourBColor As String = ""
    End Class

    Partial Public Class HMapRasterDGM
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapRasterDGM), ObjID, Key)
        End Sub
        Private pDgmRaster As TORTERIO.TORTERIOAcadConn.TORTERIODgmRaster
        Private pRasterDist As Double
        Private pRasterAng360 As Double
        Private pTriangleShow As Boolean
        Private pContourShow As Boolean
        Private pContourDistMnr As Double
        Private pContourDistMjr As Double
        Private pSmoothing As Boolean
        Private pColorShow As Boolean
        Private pColor1 As System.Drawing.Color
        Private pColor2 As System.Drawing.Color
    End Class

#End Region

#Region "Profil"

    Partial Public Class HMapProfile

        ''' <summary>Profile whose profile line is ObjID, stored under Key.</summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            Me.New(GetType(HMapProfile))
            pObjID = ObjID
            Me.Key = Key
        End Sub

        ''' <summary>
        ''' Role of an entity in a profile, written as 1071 value right after the profile key. The
        ''' values are the geometry types that getAllSlaveGeom and getAllBaseGeom read back
        ''' (TORTERIOTools.xData.GeomType).
        ''' </summary>
        Public Enum ProfEntityType
            unknown = 0
            Achse = TORTERIO.TORTERIOTools.xData.GeomType.Achse
            ProfilLine = TORTERIO.TORTERIOTools.xData.GeomType.Achsprofil
            SubEnt = TORTERIO.TORTERIOTools.xData.GeomType.Charakteristisch
            Punkt = TORTERIO.TORTERIOTools.xData.GeomType.HMapStationierung
            CuttingCurve = TORTERIO.TORTERIOTools.xData.GeomType.EigeneDefinition
            Dgm = TORTERIO.TORTERIOTools.xData.GeomType.HMap_AECH_Pnt
        End Enum

        ''' <summary>
        ''' Application name of the settings record of types derived from HMapProfile (see
        ''' saveCacheData2).
        ''' </summary>
        Protected Const ObjectName2 As String = HMapProfSec_XDataAppName

        Protected pInsPnt As Point3d
        Protected pInsPntPrev As Point3d
        Protected pAchseObjID As ObjectId
        Protected pProfileLineObjID As ObjectId
        Protected pSlaveObjectIDs As ObjectIdCollection
        Protected pGeomInsideProfileObjIDs As ObjectIdCollection
        Protected pPntSymbDraw As Boolean

        ' Fields as in the AutoCAD copy of this class (HMapProfile.SigZaunAndProperties.AutoCAD.vb,
        ' HMapObjects.Profile.CacheData.AutoCAD.vb).
        ''' <summary>
        ''' Keyed by station value, so the points are always ordered by ascending station.
        ''' </summary>
        Friend pStations As SortedList(Of Double, HMapProfilePoint)

        ' welcher Wert liegt am linken Rand (X)
        Dim pBaseHeight As Double
        ' welche Höhe wird als Null für das Diagramm (Y) herangezogen
        Dim pScaleAll, pScaleX, pScaleY As Double
        ' welcher Skalierfaktor wird beim erzeugen im Modellbereich angewendet
        Dim pStationBaseOffset As Double
        '
        Dim pAxisLinesShow As Boolean
        ' (X)/(Y)-Achse werden angelegt
        Dim pAxisTextXScale, pAxisTextYScale As Double
        ' welche Skalierung wird für Textbeschriftung (X)/(Y) verwendet , <= 0.0 keine Beschriftung
        '
        Dim pPntLineXShow, pPntLineYShow As Boolean
        ' Hilfslinien an Punktposition (X)/(Y) erzeugen, Juni 2014 erweitern um Raster

        Dim pPntLineRasterXShow, pPntLineRasterYShow As Boolean
        Dim pPntLineRasterXCUT As Short
        '
        Dim pPntTextScaleDGM, pPntTextScaleLTG As Double
        ' welche Skalierung wird für Textbeschriftung pro Punkt (DGM) verwendet
        Dim pTicsXInterval, pTicsYInterval As Double
        ' wieviele (X)/(Y)-Skalabeschriftungen/Linien sollen erstellt werden
        Dim pTicsXShow, pTicsYShow As Boolean
        ' (X)/(Y)-Skalabeschriftungen/Linien sollen erstellt werden
        Dim pBlRefShow As Boolean
        ' basisblockreferenz anzeigen
        Dim pBlRefTEXT1 As String
        Dim pBlRefTEXT2 As String
        ' (A)/(B)-Beschriftung im pBlockRef selbst
        Dim pBandOffset As Double
        ' vertikaler Versatz des pBlockRef
        Dim pBandBaseBlockName As String
        ' Blockname des Basisblocks (Beschriftungs-Band)
        Dim pBandPntBlockNameDGM As String
        ' Blockname der Punktbeschriftung DGM am Basisblock (Beschriftungs-Band)
        Dim pBandPntBlockNameLTG As String
        ' Blockname der Punktbeschriftung Leitungsverlauf (Stationierung-Plus/Minus begrenzt) am Basisblock (Beschriftungs-Band)
        Dim pBandPntBlockNameINTERVAL As String
        ' Blockname der Punktbeschriftung Leitungsverlauf (Intervall-Punkt) am Basisblock (Beschriftungs-Band)
        Dim pBandLabelType As Short
        ' Definition, welche Punkte im Band beschriftet werden DGM / LTG / INTERVAL
        '
        Dim pProfileIndex As Long
        Dim pProfileLayer As String
        Dim pQuerProfilHandles As String
        '
        Dim pBaseHeightPrev, pScaleAllPrev, pScaleXPrev, pScaleYPrev As Double

        Private pSectionPoint_SourceCurveLayer As String
        Private pSectionPoint_BlockName As String
        Private pSectionPoint_BlockPosition As Integer
        Private pSectionPoint_AddDistY As Double

        ''' <summary>
        ''' Loads the profile from the drawing, its geometry read anew (the callers pass a profile
        ''' just built from its entity).
        ''' </summary>
        Public Overrides Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            Return getCacheData(TrAct, AcadDoc, True)
        End Function

        ''' <summary>
        ''' Redraws the profile from its cached values and saves them (the callers change a
        ''' setting, or which blocks carry the profile's key, first and then call this: the
        ''' stations are read anew from the tagged objects).
        ''' </summary>
        Public Overrides Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            Return saveCacheData(TrAct, AcadDoc, True, True)
        End Function

    End Class

#End Region

#Region "Verkehr"

    Partial Public MustInherit Class HMapVerkBase

        Protected Friend pVerkTypeID As Short
        Protected Friend pVerkTypeDef As HMapVerkTypeDef
        Protected Friend pLineObjID As ObjectId
        Protected Friend pCurveID2 As ObjectId
        Protected Friend pCurveID3 As ObjectId
        Protected Friend pCurveID4 As ObjectId
        Protected Friend pBlRefObjID As ObjectId
        Protected Friend pDispLines As ObjectIdCollection

        ''' <summary>Loads the default settings of the object type.</summary>
        Public MustOverride Function getDefaults() As Boolean

        ''' <summary>Creates the display entities (pDispLines) from the object's geometry.</summary>
        Public MustOverride Function createDispElements(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean

    End Class

    Partial Public Class HMapVerkLinie
        ''' <summary>Traffic line whose main line is ObjID, stored under Key.</summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapVerkLinie), ObjID, Key)
        End Sub

        ''' <summary>
        ''' Draws the marking of the line type TypeDef along the curve CurveID into model space and
        ''' adds the new entities to DispLines.
        ''' SubType SYMBFOLLOWLINE (type LS): the block BlName every LDistA along the curve, turned
        ''' with the curve plus BlRotate degrees, scaled BlScaleX/BlScaleY, on layer ALayerName0.
        ''' Other line types (L, PPL): up to three parallel markings, (offset, width) = (LDistA, LDistB),
        ''' (LDistC, LDistD), (LDistE, LDistF), on the layers ALayerName0..2; offsets count to the left
        ''' of the curve. A marking with a width is drawn as its two edges, one without as a single
        ''' line; the second and third are drawn only when they have an offset or a width.
        ''' </summary>
        Friend Shared Sub createLineObjs(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Transaction,
                                         ByVal CurveID As ObjectId, ByVal TypeDef As HMapVerkTypeDef, ByRef DispLines As ObjectIdCollection)
            If TypeDef Is Nothing OrElse Not CurveID.IsValid OrElse CurveID.IsErased Then Exit Sub
            If DispLines Is Nothing Then DispLines = New ObjectIdCollection
            Try
                Dim BaseCurve As Curve = TryCast(TrAct.GetObject(CurveID, OpenMode.ForRead), Curve)
                If BaseCurve Is Nothing Then Exit Sub
                Dim ModSp As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                Dim Layer0 As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, TypeDef.ALayerName0, TypeDef.ALayerColor0, -1, 0, "", True, True, 0)
                If TypeDef.SubType.ToUpper = "SYMBFOLLOWLINE" Then
                    If TypeDef.LDistA <= 0 OrElse TypeDef.BlName.Trim.Length = 0 Then Exit Sub
                    Dim FullName As String = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, TypeDef.BlName,
                        {Replace(My.Settings.HMapSymbolDirPreferred, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath, Compare:=CompareMethod.Text),
                         Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath, Compare:=CompareMethod.Text)}, True)
                    If FullName Is Nothing OrElse FullName.Length = 0 Then Exit Sub
                    Dim Length As Double = BaseCurve.GetDistanceAtParameter(BaseCurve.EndParam)
                    Dim Dist As Double = 0
                    While Dist <= Length
                        Dim Pnt As Point3d = BaseCurve.GetPointAtDist(Dist)
                        Dim Dir As Vector3d = BaseCurve.GetFirstDerivative(Pnt)
                        Dim Rot As Double = Math.Atan2(Dir.Y, Dir.X) + TypeDef.BlRotate * Math.PI / 180.0
                        Dim BlID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, ModSp, FullName, Pnt, Layer0,
                                                    New Scale3d(TypeDef.BlScaleX, TypeDef.BlScaleY, 1.0), Rot)
                        If BlID.IsValid Then DispLines.Add(BlID)
                        Dist += TypeDef.LDistA
                    End While
                Else
                    Dim Offsets() As Double = {TypeDef.LDistA, TypeDef.LDistC, TypeDef.LDistE}
                    Dim Widths() As Double = {TypeDef.LDistB, TypeDef.LDistD, TypeDef.LDistF}
                    Dim LayerNames() As String = {TypeDef.ALayerName0, TypeDef.ALayerName1, TypeDef.ALayerName2}
                    Dim LayerColors() As Short = {TypeDef.ALayerColor0, TypeDef.ALayerColor1, TypeDef.ALayerColor2}
                    For i As Integer = 0 To 2
                        If i > 0 AndAlso Offsets(i) = 0 AndAlso Widths(i) = 0 Then Continue For
                        Dim LayerID As ObjectId = Layer0
                        If i > 0 AndAlso LayerNames(i) IsNot Nothing AndAlso LayerNames(i).Trim.Length > 0 Then
                            LayerID = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, LayerNames(i), LayerColors(i), -1, 0, "", True, True, 0)
                        End If
                        Dim EdgeOffsets As New List(Of Double)
                        If Widths(i) > 0 Then
                            EdgeOffsets.Add(Offsets(i) + Widths(i) / 2) : EdgeOffsets.Add(Offsets(i) - Widths(i) / 2)
                        Else
                            EdgeOffsets.Add(Offsets(i))
                        End If
                        For Each EdgeOffset As Double In EdgeOffsets
                            Dim NewCurves As New List(Of Curve)
                            If EdgeOffset = 0 Then
                                NewCurves.Add(CType(BaseCurve.Clone(), Curve))
                            Else
                                ' GetOffsetCurves offsets to the right for positive values.
                                For Each Obj As DBObject In BaseCurve.GetOffsetCurves(-EdgeOffset)
                                    If TypeOf Obj Is Curve Then NewCurves.Add(CType(Obj, Curve))
                                Next
                            End If
                            For Each NewCurve As Curve In NewCurves
                                NewCurve.LayerId = LayerID
                                DispLines.Add(ModSp.AppendEntity(NewCurve))
                                TrAct.AddNewlyCreatedDBObject(NewCurve, True)
                            Next
                        Next
                    Next
                End If
            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der Verkehrslinie (Typ '" & TypeDef.Name & "')", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createLineObjs", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            End Try
        End Sub
    End Class

    Partial Public Class HMapVerkFlaeche
        ''' <summary>Traffic object whose main line is ObjID, stored under Key.</summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapVerkFlaeche), ObjID, Key)
        End Sub
        ''' <summary>The clipped fill block created by createDispElements.</summary>
        Protected Friend pBlRefID As ObjectId

        Partial Private Class CalcTypeConverter
            Private pID() As Integer
            Private pArr() As String
        End Class
    End Class

    Partial Public Class HMapVerkParkplatzFlaeche
        ''' <summary>Traffic object whose main line is ObjID, stored under Key.</summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapVerkParkplatzFlaeche), ObjID, Key)
        End Sub
        ''' <summary>
        ''' Position of the vehicle-count block before its display was rebuilt; set by
        ''' deleteDispLines and used once by createDispElements.
        ''' </summary>
        Friend pPreviousPos_FzgAnzahl As Point3d
        Friend pPreviousPos_FzgAnzahl_IsCached As Boolean = False
        ''' <summary>A rebuilt block further away than this from its previous position is moved back.</summary>
        Friend Const pPreviousPos_FzgAnzahl_Tolerance As Double = 0.001

        ' Last result of getFzgList and the inputs it was built from.
        Private pFzgCollPrev As Collection
        Private pFzgStrPrev As String = ""
        Private pFzgBeschraenkungPrevious As String = ""

        Partial Private Class CalcTypeConverter
            Private pID() As Integer
            Private pArr() As String
        End Class
    End Class

#End Region

End Class
