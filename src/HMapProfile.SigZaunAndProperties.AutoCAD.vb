' Builds and configures drawing geometry in AutoCAD for two nested object types. The fence
' signature type samples its border curve at a fixed spacing. It then draws short tick lines at
' the sampled points into a freshly created block definition, with one reference in model space
' per annotation scale. It also copies its three signature settings to and from the user settings.
' The profile type keeps a sorted station list and many diagram, label and band options behind
' property-grid properties, some of which reject or clamp input. MassstabX and MassstabY translate
' a 1:n scale into the internal factors pScaleX and pScaleY.
Option Infer Off
Imports System.ComponentModel

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports TORTERIO.GlobalDefinitions
Imports System.Runtime.InteropServices

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIO_RegUpdate


Partial Public Class HMapObjects

    Partial Public Class HMapSigZaun
        Inherits HMapSigBase

        ''' <summary>
        ''' Returns False when pBorderObjID1 is invalid, when deleteSigLines fails, or when no scale
        ''' pass yields at least two sample points. Otherwise it returns True, because each such
        ''' pass adds one block reference to pSigLines. Nothing here catches exceptions, so a
        ''' failing AutoCAD call propagates to the caller with the transaction still open.
        ''' </summary>
        Private Function createSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            '----------------------------------------------------------------------------
            ' Zeichen der Signaturlinien
            '----------------------------------------------------------------------------
            ' für das übergebene Objekt, welches eine HMapObject-Object sein sollte
            ' überprüfe auf die pBorderObjID1
            '----------------------------------------------------------------------------
            ' Argumente:
            '       TrAct       Ref    aktive Transaction
            '
            ' Rückgabewert: TRUE/FALSE
            '----------------------------------------------------------------------------

            Dim retBOOL As Boolean = False
            Dim actBlockRecord As BlockTableRecord
            Dim actCurve As Curve
            Dim linienPt As Point3dCollection
            Dim actAnnoScale As Double
            Dim iP As Integer

            Dim actNewBlockRef As BlockReference
            Dim actNewBlockRec As BlockTableRecord
            Dim actNewBlockPos As Point3d
            Dim actNewBlockVector As Vector3d
            Dim actNewLine As Line
            Dim actLayerID As ObjectId
            Dim actZeroLayerID As ObjectId
            Dim angAddOff As Double
            Dim angNegOff As Double
            Dim actNewLine2 As Line

            ' Without a valid border curve nothing is deleted or drawn, and the result stays
            ' False.
            If pBorderObjID1.IsValid Then
                '----------------------------------------------------------------------------
                ' Objekt hat gültige HMapBorderObjectID, prüfe auf gültige pProfileLines
                ' falls vorhanden, dann lösche diese, und initialisiere neu
                '----------------------------------------------------------------------------
                If deleteSigLines(TrAct, AcadDoc) = True Then

                    ' Starts a debug message line that is completed with " finished" after all
                    ' scale passes.
                    If My.Settings.HMapDebugOutput = True Then
                        Call TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Key, False, False, True)
                    End If

                    '####### aktuellen pProfileLines initialisieren
                    If pSigLines Is Nothing = False Then
                        ' The old ID collection is released and replaced, so after this call
                        ' pSigLines holds only the block references created here.
                        pSigLines.Dispose()
                        pSigLines = Nothing
                    End If
                    '####### aktuellen BorderObjekte initialisieren
                    pSigLines = New ObjectIdCollection
                    ' A Nothing block record is the signal to create a new block definition at the
                    ' first drawn point of a scale pass; it is reset to Nothing after every pass.
                    actNewBlockRec = Nothing

                    ' Without annotative scaling there is exactly one pass, using the drawing
                    ' scale divided by 1000; for example, drawing scale 500 gives 0.5, so pSigDist
                    ' 10 becomes a point spacing of 5 drawing units.
                    Dim tmpAnnoScales() As Double = {AppGlobal.HMapDWGMassstab / 1000}
                    ' With annotative scaling active, the single value is replaced by the list of
                    ' scales from the database, and each scale gets its own block definition and
                    ' reference.
                    If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then
                        tmpAnnoScales = F_HMapScaleListEdit.getAnnoScales_asValueArray(AcadDoc.Database).ToArray
                    End If

                    ' Each pass samples the border curve at pSigDist times the scale; passes with
                    ' fewer than two points are skipped and leave the result unchanged.
                    For Each actAnnoScale In tmpAnnoScales
                        '
                        ' iterate through each distinct Annotation-Scale !!!
                        '

                        linienPt = TORTERIOAcTools.CurveToPoints(TrAct, pBorderObjID1, pSigDist * actAnnoScale, True, False)
                        '
                        If Not linienPt Is Nothing AndAlso linienPt.Count >= 2 Then
                            '
                            actBlockRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)

                            ' The curve supplies both the angle at each sample point and the
                            ' handle that goes into the block name.
                            actCurve = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForRead), Curve)

                            ' The block reference goes on the configured signature layer, while
                            ' the lines inside the block go on layer 0. AutoCAD displays layer-0
                            ' entities in a block with the layer of the reference.
                            actLayerID = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_ZaunSigLineLayer, My.Settings.HMapSig_ZaunSigLineLayerColor, -1, 0.0, "", True, True, 0)
                            actZeroLayerID = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0.0, "", True, True, 0)
                            ' Declared with an initialiser inside the scale loop, so the side
                            ' offset, including any alternation, restarts at every scale pass.
                            Dim addAng As Double = 0.0

                            ' 22.5 degrees in radians (π/8, about 0.3927), used to splay the
                            ' paired ticks of the EW/NS types symmetrically about the unrotated
                            ' direction.
                            angAddOff = 2 * System.Math.PI / 360 * 22.5
                            angNegOff = -1 * (2 * System.Math.PI / 360 * 22.5)

                            ' normal and normalEW place ticks at +90° to the angle CurvePointAngle
                            ' reports. Every other type, including normalNS and alternating,
                            ' starts at 270°, the opposite side.
                            Select Case pCalcType
                                Case PnLCalcTyp.normal, PnLCalcTyp.normalEW
                                    addAng = System.Math.PI / 2
                                Case Else
                                    addAng = 3 * System.Math.PI / 2
                            End Select
                            '
                            For iP = 0 To linienPt.Count - 1

                                ' The tick runs from the sample point to a point that
                                ' getPolarPoint derives from pSigDist2 times the scale and this
                                ' angle. For example, angle 0 with type normal gives π/2.
                                Dim calcVektor1 As Double = TORTERIOAcTools.CurvePointAngle(actCurve, linienPt(iP)) + addAng
                                Dim nullPt As Point3d = linienPt(iP)
                                Dim actPlotPt As Point3d = TORTERIOAcTools.getPolarPoint(linienPt(iP), pSigDist2 * actAnnoScale, calcVektor1)

                                actNewLine = New Line(nullPt, actPlotPt)
                                If actNewLine Is Nothing = False Then

                                    '------ if block not yet created, then create a new one
                                    If actNewBlockRec Is Nothing Then

                                        ' The block name combines the "HMapZaun" prefix, the
                                        ' hexadecimal handle of the border curve and the current
                                        ' scale, so each curve and scale pair is named separately.
                                        Dim actNewBlockName As String = CreateBlockName("HMapZaun", CStr(Hex(actCurve.Handle.Value)), actAnnoScale)

                                        actNewBlockRec = createBlockDef(TrAct, AcadDoc.Database, actNewBlockName, AcadDoc.Database.Insunits, Nothing, True)
                                        ' The first tick's start point becomes the insertion
                                        ' point. Its position vector is later subtracted from
                                        ' every tick, so the block geometry is relative to it. For
                                        ' example, with insertion (100,50), a tick from (120,60)
                                        ' to (121,62) is stored as (20,10) to (21,12).
                                        actNewBlockPos = actNewLine.StartPoint
                                        actNewBlockVector = actNewLine.StartPoint.GetAsVector
                                        actNewBlockRef = New BlockReference(actNewBlockPos, actNewBlockRec.ObjectId)

                                        If actLayerID.IsValid Then actNewBlockRef.LayerId = actLayerID

                                        ' Only the block reference is recorded in pSigLines; the
                                        ' lines inside the block definition are not tracked there.
                                        pSigLines.Add(actBlockRecord.AppendEntity(actNewBlockRef))
                                        TrAct.AddNewlyCreatedDBObject(actNewBlockRef, True)
                                        '
                                        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then
                                            Call F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, actNewBlockRef, actAnnoScale)
                                        End If

                                    End If

                                    ' This moves the tick from model coordinates into block
                                    ' coordinates around the insertion point, which is now the
                                    ' origin.
                                    actNewLine.TransformBy(Matrix3d.Displacement(actNewBlockVector.Negate))
                                    If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then
                                        ' Under annotative scaling, block geometry is stored
                                        ' divided by the scale around the origin (the insertion
                                        ' point). For example, at scale 0.5 a 5-unit tick is
                                        ' stored 10 units long.
                                        actNewLine.TransformBy(Matrix3d.Scaling(1 / actAnnoScale, Point3d.Origin))
                                    End If

                                    actNewLine.LayerId = actZeroLayerID

                                    ' createBlockDef may hand back a record that is not open for
                                    ' writing; after the first upgrade the later ticks find it
                                    ' already write-enabled.
                                    If actNewBlockRec.IsWriteEnabled = False Then
                                        actNewBlockRec.UpgradeOpen()
                                    End If

                                    ' normalEW and normalNS draw two lines per point, rotated
                                    ' −22.5° and +22.5° about the shared start point; all other
                                    ' types draw one line.
                                    If pCalcType = PnLCalcTyp.normalEW OrElse pCalcType = PnLCalcTyp.normalNS Then


                                        ' The clone is taken before the original is rotated, so
                                        ' both lines start from the same unrotated direction and
                                        ' end 45° apart.
                                        actNewLine2 = CType(actNewLine.Clone, Line)

                                        actNewLine2.TransformBy(Matrix3d.Rotation(angNegOff, Vector3d.ZAxis, actNewLine.StartPoint))

                                        actNewLine.TransformBy(Matrix3d.Rotation(angAddOff, Vector3d.ZAxis, actNewLine.StartPoint))

                                        actNewBlockRec.AppendEntity(actNewLine)
                                        TrAct.AddNewlyCreatedDBObject(actNewLine, True)

                                        actNewBlockRec.AppendEntity(actNewLine2)
                                        TrAct.AddNewlyCreatedDBObject(actNewLine2, True)

                                    Else
                                        actNewBlockRec.AppendEntity(actNewLine)
                                        TrAct.AddNewlyCreatedDBObject(actNewLine, True)

                                    End If

                                End If  '-- end of actNewLine.IsNothing = False

                                ' For alternating, each point flips to the other side by adding π.
                                ' Starting from 270°, points get 270°, 450° (that is, 90°), 630°,
                                ' and so on.
                                If pCalcType = PnLCalcTyp.alternating Then
                                    addAng += 180 / 180 * System.Math.PI
                                End If


                            Next

                            '
                            retBOOL = (pSigLines Is Nothing = False AndAlso pSigLines.Count > 0)

                        End If '-- End of Not myLinienPt.IsNull and not myLinienPt.count < 2
                        '
                        actNewBlockRec = Nothing

                    Next

                    ' Closes the debug line begun before the scale passes.
                    If My.Settings.HMapDebugOutput = True Then
                        Call TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
                    End If

                End If '--- end of deleteSigLines(TrAct, AcadDoc) = True Then

            End If  '--- end of Object has valid pBorderObjID1


            '------------------------------------
            ' return Value
            '------------------------------------
            Return retBOOL

        End Function


        ''' <summary>
        ''' Writes this object's calculation type and both distances to the user settings and
        ''' persists them. Any exception, for example from Save, yields False; values assigned
        ''' before the failure stay in the in-memory settings.
        ''' </summary>
        Public Function savePropertiesAsDefaults() As Boolean

            Dim ret As Boolean = True

            Try
                My.Settings.HMapSig_ZaunCalcType = Me.pCalcType
                My.Settings.HMapSig_ZaunDist = Me.pSigDist
                My.Settings.HMapSig_ZaunDist2 = Me.pSigDist2
                My.Settings.Save()

            Catch ex As Exception
                ret = False
            End Try

            Return ret

        End Function
        ''' <summary>
        ''' Same as the instance version but reads from the passed object. A Nothing argument raises
        ''' inside the Try block and is reported as False.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults(ByRef ZaunObj As HMapSigZaun) As Boolean

            Dim ret As Boolean = True

            Try
                My.Settings.HMapSig_ZaunCalcType = ZaunObj.pCalcType
                My.Settings.HMapSig_ZaunDist = ZaunObj.pSigDist
                My.Settings.HMapSig_ZaunDist2 = ZaunObj.pSigDist2
                My.Settings.Save()

            Catch ex As Exception
                ret = False
            End Try

            Return ret

        End Function

        ''' <summary>
        ''' Copies the three stored defaults into this object without any range check and always
        ''' returns True; getDefaults and savePropertiesAsDefaults use the same three setting names,
        ''' so they round-trip.
        ''' </summary>
        Public Function getDefaults() As Boolean

            Me.pCalcType = My.Settings.HMapSig_ZaunCalcType
            Me.pSigDist = My.Settings.HMapSig_ZaunDist
            Me.pSigDist2 = My.Settings.HMapSig_ZaunDist2

            Return True

        End Function


    End Class 'HMapSigZaun

    Partial Public Class HMapProfile
        Inherits HMapObjectBase

        ''' <summary>
        ''' Entries stay sorted ascending by their Double key, so iteration follows key order;
        ''' adding an existing key to a SortedList throws.
        ''' </summary>
        Protected pStations As SortedList(Of Double, HMapProfilePoint)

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
        ''' <summary>
        ''' Exposed through PntLineRasterXCUT, which stores any Short without a range check.
        ''' </summary>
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
        ''' <summary>
        ''' Set to an empty string by the constructor; no property in this class exposes it.
        ''' </summary>
        Dim pProfileLayer As String
        Dim pQuerProfilHandles As String
        '
        Dim pBaseHeightPrev, pScaleAllPrev, pScaleXPrev, pScaleYPrev As Double

        ''' <summary>
        ''' Returns the live list, not a copy, so callers change this object's stations directly;
        ''' after myFinalizes it returns Nothing.
        ''' </summary>
        Friend ReadOnly Property Stations() As SortedList(Of Double, HMapProfilePoint)
            Get
                Return pStations
            End Get
        End Property

        ''' <summary>
        ''' Both fields are checked for Nothing before release, so they are only released once;
        ''' myFinalize is then called in every case.
        ''' </summary>
        Public Sub myFinalizes()
            '
            If Not pSlaveObjectIDs Is Nothing Then
                pSlaveObjectIDs.Dispose()
                pSlaveObjectIDs = Nothing
            End If
            '
            If Not pStations Is Nothing Then
                pStations.Clear()
                pStations = Nothing
            End If
            '
            Call myFinalize()
            '
        End Sub
        ''' <summary>
        ''' Fields not assigned here keep the .NET defaults, for example pTicsXInterval and the text
        ''' scales at 0 and every Show flag False. The -999 base height and the Prev fields start
        ''' equal to the current values.
        ''' </summary>
        Sub New(ByRef ParentClassType As System.Type)
            MyBase.New(ParentClassType)

            ' basishöhe
            pBaseHeight = -999
            Me.pScaleAll = 1.0
            Me.pScaleX = 1.0
            Me.pScaleY = 1.0
            Me.pStationBaseOffset = 0.0
            Me.pBlRefTEXT1 = ""
            Me.pBlRefTEXT2 = ""
            Me.pBandOffset = 0.0
            Me.pBandBaseBlockName = ""
            Me.pBandPntBlockNameDGM = ""
            Me.pBandPntBlockNameLTG = ""
            Me.pBandPntBlockNameINTERVAL = ""
            Me.pProfileIndex = 0
            Me.pProfileLayer = ""
            Me.pQuerProfilHandles = ""

            Me.pBaseHeightPrev = -999
            Me.pScaleAllPrev = 1.0
            Me.pScaleXPrev = 1.0
            Me.pScaleYPrev = 1.0

            Me.pBandLabelType = 1
            '
            Me.pSectionPoint_AddDistY = 0.0
            Me.pSectionPoint_BlockName = ""
            Me.pSectionPoint_BlockPosition = 0
            Me.pSectionPoint_SourceCurveLayer = ""

        End Sub

        ''' <summary>
        ''' Hidden from the property grid; the value is stored unchanged.
        ''' </summary>
        <Browsable(False)> Public Overridable Property InsPnt() As Point3d
            Get
                Return Me.pInsPnt
            End Get
            Set(ByVal value As Point3d)
                Me.pInsPnt = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts any value, including the initial -999, without validation.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(-999), _
        DisplayName("Basishöhe"), _
        Description("Höhenangabe, welche Höhe im Diagramm-Y = 0 gelten soll"), _
        Category("HMapProfil-allgemein")> _
        Public Overridable Property BaseHeight() As Double
            Get
                Return Me.pBaseHeight
            End Get
            Set(ByVal value As Double)
                Me.pBaseHeight = value
            End Set
        End Property

        ''' <summary>
        ''' Values of zero or below are ignored silently, leaving the previous factor in place;
        ''' MassstabX and MassstabY show a message instead.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(1.0), _
        DisplayName("Skalierung gesamt"), _
         Description("Skalierfaktor des Diagramms im Modellbereich"), _
         Category("HMapProfil-Maßstab")> _
        Public Overridable Property ScaleAll() As Double
            Get
                Return Me.pScaleAll
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then
                    Me.pScaleAll = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid. A non-positive value is dropped without notice, which keeps
        ''' pScaleX positive for the division in MassstabX.
        ''' </summary>
        <Browsable(False)> Public Overridable Property ScaleX() As Double
            Get
                Return Me.pScaleX
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then
                    Me.pScaleX = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same rule as ScaleX: only positive values are stored, so MassstabY never divides by
        ''' zero.
        ''' </summary>
        <Browsable(False)> Public Overridable Property ScaleY() As Double
            Get
                Return Me.pScaleY
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then
                    Me.pScaleY = value
                End If
            End Set
        End Property


        ''' <summary>
        ''' Converts between the 1:n length scale and the internal factor: 1:500 stores pScaleX =
        ''' 1000/500 = 2.0, and the getter returns 1000/2.0 = 500. With the initial factor 1.0 it
        ''' reports 1000.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(100.0), _
         DisplayName("Maßstab Länge"), _
          Description("Längenmaßstab 1:xxx"), _
          Category("HMapProfil-Maßstab")> _
         Public Overridable Property MassstabX() As Double
            Get
                Return 1000.0 / pScaleX
            End Get
            Set(ByVal value As Double)
                ' A rejected value shows a message box and leaves pScaleX unchanged.
                If value > 0.0 Then
                    pScaleX = 1000.0 / value
                Else
                    MsgBox("Ungültiger Wert, muß > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                End If

            End Set
        End Property

        ''' <summary>
        ''' Height counterpart of MassstabX: 1:100 stores pScaleY = 10.0, and the getter turns it
        ''' back into 100.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(100.0), _
        DisplayName("Maßstab Höhe"), _
        Description("Höhenmaßstab 1:xxx"), _
        Category("HMapProfil-Maßstab")> _
        Public Overridable Property MassstabY() As Double
            Get
                Return 1000.0 / pScaleY
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then
                    pScaleY = 1000.0 / value
                Else
                    MsgBox("Ungültiger Wert, muß > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Stored as given, with no range check; negative station values are accepted.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(0), _
        DisplayName("Stationierung 0"), _
        Description("Stationierungswert, welcher am Startpunkt der Achse gültig sein soll"), _
        Category("HMapProfil-allgemein")> _
        Public Overridable Property StationBaseOffset() As Double
            Get
                Return Me.pStationBaseOffset
            End Get
            Set(ByVal value As Double)
                Me.pStationBaseOffset = value
            End Set
        End Property
        ''' <summary>
        ''' Plain flag, stored unchanged.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(True), _
        DisplayName("Achsen anzeigen"), _
        Description("gibt an, ob Diagrammachsen erstellt werden sollen"), _
         Category("HMapProfil-Linien")> _
        Public Overridable Property AxisLineShow() As Boolean
            Get
                Return Me.pAxisLinesShow
            End Get
            Set(ByVal value As Boolean)
                Me.pAxisLinesShow = value
            End Set
        End Property
        ''' <summary>
        ''' Negative input is clamped rather than rejected, for example -2 is stored as 0.0.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(1.0), _
        DisplayName("TextSkalierung X-Achse"), _
        Description("bestimmt die Skalierung der X-Achsen-bezogenen Beschriftung, wenn <= 0.0, dann erfolgt keine Beschriftung an der X-Achse"), _
         Category("HMapProfil-Beschriftung")> _
        Public Overridable Property AxisTextXScale() As Double
            Get
                Return Me.pAxisTextXScale
            End Get
            Set(ByVal value As Double)
                If value < 0 Then
                    value = 0.0
                End If
                Me.pAxisTextXScale = value
            End Set
        End Property

        ''' <summary>
        ''' Same clamping as AxisTextXScale, applied to the Y-axis text scale.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(1.0), _
        DisplayName("TextSkalierung Y-Achse"), _
        Description("bestimmt die Skalierung der Y-Achsen-bezogenen Beschriftung, wenn  <= 0.0, dann erfolgt keine Beschriftung an der Y-Achse"), _
         Category("HMapProfil-Beschriftung")> _
        Public Overridable Property AxisTextYScale() As Double
            Get
                Return Me.pAxisTextYScale
            End Get
            Set(ByVal value As Double)
                If value < 0 Then
                    value = 0.0
                End If
                Me.pAxisTextYScale = value
            End Set
        End Property
        <Browsable(True), _
        DefaultValue(True), _
        DisplayName("Hilfslinie Punkt-Stationierung"), _
        Description("Hilfslinien von Punkt auf Profillinie zu X-Achse/Stationierung anzeigen"), _
         Category("HMapProfil-Linien")> _
        Public Overridable Property PntLineXShow() As Boolean
            Get
                Return Me.pPntLineXShow
            End Get
            Set(ByVal value As Boolean)
                Me.pPntLineXShow = value
            End Set
        End Property

        <Browsable(True), _
        DefaultValue(True), _
        DisplayName("Hilfslinie Punkt-Höhe"), _
         Description("Hilfslinien von Punkt auf Profillinie zu Y-Achse/Höhe anzeigen"), _
         Category("HMapProfil-Linien")> _
        Public Overridable Property PntLineYShow() As Boolean
            Get
                Return Me.pPntLineYShow
            End Get
            Set(ByVal value As Boolean)
                Me.pPntLineYShow = value
            End Set
        End Property

        ''' <summary>
        ''' Plain flag, stored unchanged.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(False), _
        DisplayName("Hilfslinie Raster-X"), _
         Description("Hilfslinien an Raster von DiagrammBasis zu DGM (1)"), _
         Category("HMapProfil-Linien")> _
        Public Overridable Property PntLineRasterXShow() As Boolean
            Get
                Return Me.pPntLineRasterXShow
            End Get
            Set(ByVal value As Boolean)
                Me.pPntLineRasterXShow = value
            End Set
        End Property

        <Browsable(True), _
        DefaultValue(False), _
        DisplayName("Hilfslinie Raster-Y"), _
         Description("Hilfslinien an Raster von DiagrammSeite/Höhe"), _
         Category("HMapProfil-Linien")> _
        Public Overridable Property PntLineRasterYShow() As Boolean
            Get
                Return Me.pPntLineRasterYShow
            End Get
            Set(ByVal value As Boolean)
                Me.pPntLineRasterYShow = value
            End Set
        End Property
        ''' <summary>
        ''' Stored as given; no range of allowed values is enforced here.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(1), _
       DisplayName("Hilfslinie Raster-X bis ..."), _
        Description("Hilfslinien an Raster von DiagrammBasis bis zu DGM oder höchstem Objekt oder Diagramm Max-Y"), _
        Category("HMapProfil-Linien")> _
        Public Overridable Property PntLineRasterXCUT() As Short
            Get
                Return Me.pPntLineRasterXCUT
            End Get
            Set(ByVal value As Short)
                Me.pPntLineRasterXCUT = value
            End Set
        End Property

        ''' <summary>
        ''' Despite its shorter name, this property reads and writes pPntTextScaleDGM, clamping
        ''' negative input to 0.0.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(1.0), _
         DisplayName("TextSkalierung Punktbeschriftung DGM"), _
          Description("bestimmt die Skalierung der Punkt-bezogenen Beschriftung an Profillinie, wenn  <= 0.0, dann erfolgt keine Beschriftung"), _
           Category("HMapProfil-Beschriftung")> _
         Public Overridable Property PntTextScale() As Double
            Get
                Return Me.pPntTextScaleDGM
            End Get
            Set(ByVal value As Double)
                If value < 0 Then
                    value = 0.0
                End If
                Me.pPntTextScaleDGM = value
            End Set
        End Property
        ''' <summary>
        ''' Clamps negative input to 0.0 like the DGM text scale.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(1.0), _
         DisplayName("TextSkalierung Punktbeschriftung LTG"), _
          Description("bestimmt die Skalierung der Punkt-bezogenen Beschriftung an leitungslinie, wenn  <= 0.0, dann erfolgt keine Beschriftung"), _
           Category("HMapProfil-Beschriftung")> _
         Public Overridable Property PntTextScaleLTG() As Double
            Get
                Return Me.pPntTextScaleLTG
            End Get
            Set(ByVal value As Double)
                If value < 0 Then
                    value = 0.0
                End If
                Me.pPntTextScaleLTG = value
            End Set
        End Property
        ''' <summary>
        ''' Values of zero or below are refused with a message box. Because the constructor leaves
        ''' the field at 0, the interval is 0 until a positive value is set.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(True), _
       DisplayName("Skala X Interval"), _
        Description("gibt an, in welchen Abständen eine Skalabeschriftung für Stationierung erstellt werden soll"), _
        Category("HMapProfil-Beschriftung")> _
        Public Overridable Property TicsXInterval() As Double
            Get
                Return Me.pTicsXInterval
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then
                    Me.pTicsXInterval = value
                Else
                    MsgBox("Ungültiger Wert, muß > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                End If

            End Set
        End Property

        <Browsable(True), _
        DefaultValue(True), _
        DisplayName("Skala X anzeigen"), _
        Description("gibt an, ob eine Skalabeschriftung für Stationierung erstellt werden soll"), _
        Category("HMapProfil-Beschriftung")> _
        Public Overridable Property TicsXShow() As Boolean
            Get
                Return Me.pTicsXShow
            End Get
            Set(ByVal value As Boolean)
                Me.pTicsXShow = value
            End Set
        End Property
        ''' <summary>
        ''' Same validation as TicsXInterval for the height labels.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(True), _
       DisplayName("Skala Y Interval"), _
        Description("gibt an, in welchen Abständen eine Skalabeschriftung für Höhen erstellt werden soll"), _
        Category("HMapProfil-Beschriftung")> _
        Public Overridable Property TicsYInterval() As Double
            Get
                Return Me.pTicsYInterval
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then
                    Me.pTicsYInterval = value
                Else
                    MsgBox("Ungültiger Wert, muß > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                End If
            End Set
        End Property
        <Browsable(True), _
        DefaultValue(True), _
        DisplayName("Skala Y anzeigen"), _
        Description("gibt an, ob eine Skalabeschriftung für Höhen erstellt werden soll"), _
         Category("HMapProfil-Beschriftung")> _
        Public Overridable Property TicsYShow() As Boolean
            Get
                Return Me.pTicsYShow
            End Get
            Set(ByVal value As Boolean)
                Me.pTicsYShow = value
            End Set
        End Property

        <Browsable(True), _
        DefaultValue(True), _
        DisplayName("Basisblock anzeigen"), _
        Description("Basisbeschrigtungsblock anzeigen"), _
        Category("HMapProfil-Beschriftung")> _
        Public Overridable Property BlRefShow() As Boolean
            Get
                Return Me.pBlRefShow
            End Get
            Set(ByVal value As Boolean)
                Me.pBlRefShow = value
            End Set
        End Property
        ''' <summary>
        ''' Stored exactly as given, including empty strings or Nothing.
        ''' </summary>
        <Browsable(True), _
       DefaultValue(""), _
       DisplayName("Beschriftung A"), _
        Description("Beschriftungstext A"), _
        Category("HMapProfil-Beschriftung")> _
       Public Overridable Property BlRefTEXT1() As String
            Get
                Return Me.pBlRefTEXT1
            End Get
            Set(ByVal value As String)
                Me.pBlRefTEXT1 = value
            End Set
        End Property
        <Browsable(True), _
        DefaultValue(""), _
        DisplayName("Beschriftung B"), _
        Description("Beschriftungstext B"), _
        Category("HMapProfil-Beschriftung")> _
        Public Overridable Property BlRefTEXT2() As String
            Get
                Return Me.pBlRefTEXT2
            End Get
            Set(ByVal value As String)
                Me.pBlRefTEXT2 = value
            End Set
        End Property
        ''' <summary>
        ''' Sign is kept as given; no clamping.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(0.0), _
        DisplayName("Versatz Beschriftungsband"), _
        Description("Versatz des Beschriftungsbandes (positiver Wert ==> nach unten, negativer Wert nach oben)"), _
        Category("HMapProfil-Beschriftung")> _
        Public Overridable Property BandOffset() As Double
            Get
                Return Me.pBandOffset
            End Get
            Set(ByVal value As Double)
                Me.pBandOffset = value
            End Set
        End Property

        ''' <summary>
        ''' The name is trimmed before storing, and blank input shows a message and keeps the old
        ''' name. Callers must pass a non-Nothing string, since Trim is called on it.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(""), _
        DisplayName("Blockname Basisblock"), _
        Description("Blockname, der für das Beschriftungsband verwendet werden soll (Blockdefinition muß existieren)"), _
         Category("HMapProfil-Beschriftung")> _
        Public Overridable Property BandBaseBlockName() As String
            Get
                Return Me.pBandBaseBlockName
            End Get
            Set(ByVal value As String)
                If value.Trim.Length > 0 Then
                    Me.pBandBaseBlockName = value.Trim
                Else
                    MsgBox("Blockname muß zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same trim-and-reject rule as BandBaseBlockName, applied to the DGM point label block.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(""), _
        DisplayName("Blockname Punktbeschriftung DGM"), _
        Description("Blockname, der für das Beschriftungsband als Punktbeschriftung für DGM verwendet werden soll (Blockdefinition muß existieren)"), _
        Category("HMapProfil-Beschriftung")> _
        Public Overridable Property BandPntBlockNameDGM() As String
            Get
                Return Me.pBandPntBlockNameDGM
            End Get
            Set(ByVal value As String)
                If value.Trim.Length > 0 Then
                    Me.pBandPntBlockNameDGM = value.Trim
                Else
                    MsgBox("Blockname muß zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                End If
            End Set
        End Property
        '
        <Browsable(True), _
        DefaultValue(""), _
        DisplayName("Blockname Punktbeschriftung LTG"), _
        Description("Blockname, der für das Beschriftungsband als Punktbeschriftung für LEITUNG verwendet werden soll (Blockdefinition muß existieren)"), _
        Category("HMapProfil-Beschriftung")> _
        Public Overridable Property BandPntBlockNameLTG() As String
            Get
                Return Me.pBandPntBlockNameLTG
            End Get
            Set(ByVal value As String)
                ' Same trim-and-reject rule for the LTG point label block name.
                If value.Trim.Length > 0 Then
                    Me.pBandPntBlockNameLTG = value.Trim
                Else
                    MsgBox("Blockname muß zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                End If
            End Set
        End Property


        <Browsable(True), _
        DefaultValue(""), _
        DisplayName("Blockname Punktbeschriftung an Intervall"), _
        Description("Blockname, der für das Beschriftungsband als Punktbeschriftung für INTERVALL verwendet werden soll (Blockdefinition muß existieren)"), _
        Category("HMapProfil-Beschriftung")> _
        Public Overridable Property BandPntBlockNameINTERVAL() As String
            Get
                Return Me.pBandPntBlockNameINTERVAL
            End Get
            Set(ByVal value As String)
                ' Same trim-and-reject rule for the interval point label block name.
                If value.Trim.Length > 0 Then
                    Me.pBandPntBlockNameINTERVAL = value.Trim
                Else
                    MsgBox("Blockname muß zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Any Short is accepted and stored without checking it against the label combinations the
        ''' description names.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(1), _
        DisplayName("Bandbeschriftung Typ"), _
        Description("Definition, welche Punkte im Band beschriftet werden (DGM-Kanten,Leitungspunkte,an Interval oder Kombinationen daraus"), _
        Category("HMapProfil-Beschriftung")> _
        Public Overridable Property BandLabelType() As Short
            Get
                Return Me.pBandLabelType
            End Get
            Set(ByVal value As Short)
                Me.pBandLabelType = value
            End Set
        End Property

        ''' <summary>
        ''' Plain flag backed by pPntSymbDraw, stored unchanged.
        ''' </summary>
        <Browsable(True), _
       DefaultValue(False), _
       DisplayName("Profil-PunktSymbol aus Vermessungspunkt auswerten"), _
       Description("aus den Vermessungspunktattributen soll Blockname eines einzusetzenden Symbols ausgewertete werden (z.B. Mast auf Profillinie anzeigen)"), _
       Category("HMapProfil-PunktSymbol")> _
        Public Overridable Property PntSymbDraw() As Boolean
            Get
                Return Me.pPntSymbDraw
            End Get
            Set(ByVal value As Boolean)
                Me.pPntSymbDraw = value
            End Set
        End Property

    End Class

End Class    'HMapObjects
