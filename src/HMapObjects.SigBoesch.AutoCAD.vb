' Builds and maintains a slope signature between two picked curves: tick lines drawn from the top
' edge toward the bottom edge, grouped into one block reference in model space for each annotation
' scale. createSig prompts for both edges, loads the settings defaults and calls saveCacheData.
' saveCacheData deletes the old lines, runs createSigLines and writes XData that ties both edges
' and every block reference to the signature key. The XData on the references also stores the
' calculation code, the spacing and the long and short lengths, and getCacheData reads these back
' from the first reference. The fields pCalcType, pLenType, pStep, pSigDist, pSigLenLong and
' pSigLenShort are shared state: getDefaults or getCacheData fills them, and createSigLines and
' saveCacheData use them.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Public Class HMapObjects
    Partial Public Class HMapSigBoesch
#Region "subclass of HMapSigBase"
        Inherits HMapSigBase
        ''' <summary>
        ''' Restores the signature fields from the "HMapSig" XData group on the first signature
        ''' reference. It returns True only when getAllGeom succeeds and a group is decoded without
        ''' an exception. If the group is missing or unreadable, the fields keep whatever values
        ''' they already had.
        ''' </summary>
        Public Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            getCacheData = False
            If Not getAllGeom(TrAct, AcadDoc, ReInit) Then
                Return getCacheData
            End If
            ' Only pSigLines(0) is read, because saveCacheData writes identical XData onto every
            ' reference in pSigLines.
            Dim OneSigLine As DBObject = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pSigLines(0), OpenMode.ForRead)
            If Not OneSigLine Is Nothing AndAlso Not OneSigLine.XData Is Nothing Then
                Dim xdTv() As TypedValue = OneSigLine.XData.AsArray
                Dim t As Integer
                For t = 0 To xdTv.GetUpperBound(0)
                    ' The offsets below count from the 1001 entry. They match the ValuesA2 layout
                    ' in saveCacheData, where index 0 is the application name and index 3 is the
                    ' combined code.
                    If xdTv(t).TypeCode = 1001 AndAlso xdTv(t).Value.ToString = "HMapSig" Then
                        Try
                            ' The code is stored as a string, so Val turns it back into a number.
                            ' Tens hold pStep and the units digit holds the calculation variant.
                            ' For example, "23" gives pStep = Int(2.3) = 2 and CalcType 3. A code
                            ' below 10 leaves pStep unchanged.
                            Dim CalcType As Integer = Val(xdTv(t + 3).Value)
                            If CalcType >= 10 Then
                                pStep = Int(CalcType / 10)
                                CalcType -= pStep * 10
                            End If
                            ' Units 0 and 2 map to variant 0, and 1 and 3 map to variant 1. Every
                            ' other digit maps to variant 4, which reverses the encoding in
                            ' saveCacheData.
                            Select Case CalcType
                                Case 0, 2
                                    pCalcType = 0
                                Case 1, 3
                                    pCalcType = 1
                                Case Else
                                    pCalcType = 4
                            End Select
                            ' The length type is 1 for units 2, 3 and 5, and 0 for units 0, 1 and
                            ' 4. For example, code 5 decodes to pCalcType 4 with pLenType 1.
                            Select Case CalcType
                                Case 0, 1, 4
                                    pLenType = 0
                                Case Else
                                    pLenType = 1
                            End Select
                            ' Entries t+5 and t+6 are the fixed integers that saveCacheData
                            ' writes, and they are skipped here.
                            pSigDist = xdTv(t + 4).Value
                            ' If the group is too short to hold the long and short lengths, those
                            ' values come from the settings defaults instead.
                            If xdTv.GetUpperBound(0) >= t + 7 Then
                                pSigLenLong = xdTv(t + 7).Value
                            Else
                                pSigLenLong = My.Settings.HMapSig_BoeschDistLong
                            End If
                            If xdTv.GetUpperBound(0) >= t + 8 Then
                                pSigLenShort = xdTv(t + 8).Value
                            Else
                                pSigLenShort = My.Settings.HMapSig_BoeschDistShort
                            End If
                            getCacheData = True
                        Catch ex As Exception
                            Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Daten der Signatur nicht konsistent, Detailinformation Abrufen wurde abgebrochen " & _
                                                            "(SignaturID: '" & Key & "', " & _
                                                            "Element-Handle: '" & Hex(pSigLines(0).Handle.Value) & "')", _
                                                            "TORTERIO.HMap.HMapObjects.HMapSigBoesch.getCacheData", ex, _
                                                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                            ' A malformed group is logged and the loop goes on, so a later
                            ' "HMapSig" group in the same XData can still be decoded.
                            Continue For
                        End Try
                        ' Stops at the first group that was decoded successfully.
                        Exit For
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' The lines are regenerated and the XData is written only when both edge ids are valid.
        ''' Otherwise nothing is done and the function returns True. It returns False only when an
        ''' exception is thrown while the XData is written. A failed generation is logged as a
        ''' message.
        ''' </summary>
        Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            saveCacheData = True
            If pBorderObjID1.IsValid AndAlso pBorderObjID2.IsValid Then
                ' Removes the existing signature references before createSigLines builds new ones
                ' from the current field values.
                deleteSigLines(TrAct, AcadDoc)
                If createSigLines(TrAct, AcadDoc) Then
                    Dim TypesA1(2) As Short
                    Dim ValuesA1(2) As Object
                    Dim TypesA2(8) As Short
                    Dim ValuesA2(8) As Object
                    Try
                        ' Layout of the edge XData: the application group named by Key, then the
                        ' entity role (Border1 or Border2), then the integer 1.
                        TypesA1(0) = 1001
                        ValuesA1(0) = Key
                        TypesA1(1) = 1071
                        ValuesA1(1) = HMapSigBase.SigEntityType.Border1
                        TypesA1(2) = 1070
                        ValuesA1(2) = 1
                        CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForWrite).AcadObject, Interop.Common.IAcadEntity).SetXData(TypesA1, ValuesA1)
                        If pBorderObjID2.IsValid Then
                            ' Reuses the same arrays, so only the role entry changes for the
                            ' bottom edge.
                            TypesA1(1) = 1071
                            ValuesA1(1) = HMapSigBase.SigEntityType.Border2
                            CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForWrite).AcadObject, Interop.Common.IAcadEntity).SetXData(TypesA1, ValuesA1)
                        End If

                        ' The reference XData under Key uses role SubEnt and integer 2. This marks
                        ' the entity as generated geometry, not as a picked edge.
                        If Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then
                            TypesA1(0) = 1001
                            ValuesA1(0) = Key
                            TypesA1(1) = 1071
                            ValuesA1(1) = HMapSigBase.SigEntityType.SubEnt
                            TypesA1(2) = 1070
                            ValuesA1(2) = 2
                            ' Layout of the second group: "HMapSig", the key, "HMapBoesch", the
                            ' code string, the spacing, the integers 0 and 4, the long length and
                            ' the short length. getCacheData reads from these same positions.
                            TypesA2(0) = 1001
                            ValuesA2(0) = "HMapSig"
                            TypesA2(1) = 1000
                            ValuesA2(1) = Key
                            TypesA2(2) = 1000
                            ValuesA2(2) = "HMapBoesch"
                            TypesA2(3) = 1000
                            ' The code is pStep * 10 plus a units digit chosen from the variant
                            ' and the length type. For example, pStep 2, pCalcType 1 and pLenType
                            ' 1 give "23".
                            Select Case pCalcType
                                Case 0
                                    If pLenType = 0 Then
                                        ValuesA2(3) = (pStep * 10).ToString
                                    Else
                                        ValuesA2(3) = (pStep * 10 + 2).ToString
                                    End If
                                Case 1
                                    If pLenType = 0 Then
                                        ValuesA2(3) = (pStep * 10 + 1).ToString
                                    Else
                                        ValuesA2(3) = (pStep * 10 + 3).ToString
                                    End If
                                Case Else
                                    If pLenType = 0 Then
                                        ValuesA2(3) = (pStep * 10 + 4).ToString
                                    Else
                                        ValuesA2(3) = (pStep * 10 + 5).ToString
                                    End If
                            End Select
                            TypesA2(4) = 1040
                            ValuesA2(4) = pSigDist
                            TypesA2(5) = 1070
                            ValuesA2(5) = 0
                            TypesA2(6) = 1070
                            ValuesA2(6) = 4
                            TypesA2(7) = 1040
                            ValuesA2(7) = pSigLenLong
                            TypesA2(8) = 1040
                            ValuesA2(8) = pSigLenShort
                            ' Each reference gets two SetXData calls, one for each application
                            ' name, so it carries both the Key group and the "HMapSig" group.
                            For Each SigLID As ObjectId In pSigLines
                                CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, SigLID, OpenMode.ForWrite).AcadObject, Interop.Common.IAcadEntity).SetXData(TypesA1, ValuesA1)
                                CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, SigLID, OpenMode.ForWrite).AcadObject, Interop.Common.IAcadEntity).SetXData(TypesA2, ValuesA2)
                            Next
                        End If
                    Catch ex As Exception
                        Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen " & _
                                                        "(SignaturID: '" & Key & "')", _
                                                        "TORTERIO.HMap.HMapObjects.HMapSigBoesch.saveCacheData", ex, _
                                                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                        saveCacheData = False
                    End Try
                Else
                    Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Es konnten keine Signaturlinien generiert werden", _
                                                    "TORTERIO.HMap.HMapObjects.HMapSigBoesch.saveCacheData", Nothing, _
                                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                End If
            End If
        End Function

        ''' <summary>
        ''' Prompts first for the slope top edge and then for the bottom edge. It builds the
        ''' signature keyed on the top edge and returns it only after lines and XData have been
        ''' written. Cancelling either pick returns Nothing.
        ''' </summary>
        Public Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As HMapSigBoesch
            createSig = Nothing
            Try
                Dim vBorderA As Curve = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Böschungsoberkante wählen: ", OpenMode.ForRead, False)
                If Not vBorderA Is Nothing Then
                    Dim vBorderE As Curve = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Böschungsunterkante wählen: ", OpenMode.ForRead, False)
                    If Not vBorderE Is Nothing Then
                        ' The two edges are compared by handle, so picking the same curve twice is
                        ' rejected with a message.
                        If vBorderE.Handle.Value = vBorderA.Handle.Value Then
                            Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Böschungsunter- und -oberkante dürfen nicht das gleiche Element sein", _
                                            "TORTERIO.HMap.HMapObjects.HMapSigBoesch.CreateSig", Nothing, _
                                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                        Else
                            Dim vSig As HMapSigBoesch = Nothing
                            ' The key is built from the fixed type name "HMapBoesch" and the
                            ' hexadecimal handle of the top edge, so it is tied to that entity.
                            vSig = New HMapSigBoesch(CType(vBorderA.ObjectId, ObjectId), _
                                            HMapSigBase.CreateSigKey("HMapBoesch", Hex(vBorderA.Handle.Value)))
                            If Not vSig Is Nothing Then
                                ' Settings supply the initial values. The object is returned only
                                ' if saveCacheData succeeds, and any exception is logged and
                                ' returns Nothing.
                                If vSig.getDefaults Then
                                    vSig.pBorderObjID1 = vBorderA.ObjectId
                                    vSig.pBorderObjID2 = vBorderE.ObjectId
                                    If vSig.saveCacheData(TrAct, AcadDoc) Then
                                        createSig = vSig
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Erstellen der Signatur wurde abgebrochen", _
                                                "TORTERIO.HMap.HMapObjects.HMapSigBoesch.CreateSig", ex, _
                                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                createSig = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Generates the signature geometry for each annotation scale: points spaced along the top
        ''' edge, a tick line from each chosen point aimed at the bottom edge, and the lines
        ''' collected into a new block definition with one reference in model space. It returns True
        ''' once any block reference has been added to pSigLines.
        ''' </summary>
        Private Function createSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            createSigLines = False
            ' deleteSigLines must succeed before anything is built, so old references are never
            ' left beside new ones.
            If pBorderObjID1.IsValid AndAlso pBorderObjID2.IsValid AndAlso deleteSigLines(TrAct, AcadDoc) Then
                If My.Settings.HMapDebugOutput Then
                    Call TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Key, False, False, True)
                End If
                ' The previous id collection is disposed and replaced. From here on, pSigLines
                ' holds only references created in this run.
                If Not pSigLines Is Nothing Then
                    pSigLines.Dispose()
                    pSigLines = Nothing
                End If
                pSigLines = New ObjectIdCollection
                Dim pBlock As BlockTableRecord = Nothing
                Dim pBlockInsPnt As Point3d
                Dim pBlockRefTranslate As Vector3d
                ' Without annotation scaling there is a single scale of HMapDWGMassstab / 1000; a
                ' value of 500 gives 0.5. All lengths and the spacing below are multiplied by the
                ' current scale.
                Dim pAnnoScales() As Double = {AppGlobal.HMapDWGMassstab / 1000}
                If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                    pAnnoScales = F_HMapScaleListEdit.getAnnoScales_asValueArray(AcadDoc.Database).ToArray
                End If
                For Each AnnoScale As Double In pAnnoScales
                    ' Point spacing along the top edge is pSigDist * AnnoScale. For example,
                    ' pSigDist 4 at scale 0.5 places points 2 units apart.
                    Dim pSigBorder1Pts As Point3dCollection = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.CurveToPoints(TrAct, pBorderObjID1, pSigDist * AnnoScale, True, False)
                    Dim pSigBorder2Pts As Point3dCollection = Nothing
                    ' At least two points are needed, because the direction test and the 3-point
                    ' angle interpolation both use the first and last points.
                    If Not pSigBorder1Pts Is Nothing AndAlso pSigBorder1Pts.Count >= 2 Then
                        Dim pModelSpace As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                        Dim Border1Crv As Curve = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForRead)
                        Dim Border2Crv As Curve = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForRead)
                        ' The references go on the configured signature layer. Lines inside the
                        ' block go on layer 0, which is created or fetched with colour 7.
                        Dim pSubEntLayerID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_BoeschSigLineLayer, My.Settings.HMapSig_BoeschSigLineLayerColor, -1, 0, "", True, True, 0)
                        Dim pBlockInnerLayer As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0, "", True, True, 0)
                        '===Local Variables===
                        Dim pAngle As Double = 0
                        '3Point calc values
                        Dim pStartAngle As Double = 0
                        Dim pEndAngle As Double = 0
                        Dim pStepSize As Double = 0

                        'Determine the direction in which to construct the signature (pAngle)
                        Dim MidPnt1 As Point3d = pSigBorder1Pts(Int(pSigBorder1Pts.Count / 2))
                        Dim Intersect1 As Point3d = Border2Crv.GetClosestPointTo(MidPnt1, True)
                        Dim InterPnt90 As Point3d = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(MidPnt1, pSigDist / 10, Math.PI / 2)
                        Dim InterPnt270 As Point3d = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(MidPnt1, pSigDist / 10, Math.PI * 3 / 2)
                        ' Two probe points lie pSigDist / 10 from the midpoint at 90° and 270°.
                        ' Whichever probe is nearer to the closest point on the bottom edge sets
                        ' pAngle, the offset used for variant 0 lines.
                        If Intersect1.DistanceTo(InterPnt90) < Intersect1.DistanceTo(InterPnt270) Then
                            'Mid signature point is closer to 90°
                            pAngle = Math.PI / 2
                        Else
                            'Mid signature point is closer to 270°
                            pAngle = Math.PI * 3 / 2
                        End If
                        'get Sub Entity End Points
                        If pCalcType = 1 OrElse pCalcType = 4 Then
                            'Ecklinie-Gerade und Pktefang-Gerade
                            pSigBorder2Pts = TORTERIO.TORTERIOAcadConn.TORTERIOCurveSegmented.CurveToPoints(TrAct, pBorderObjID2, pSigBorder1Pts.Count - 1, False)
                        End If
                        'Condition: Frame segment length has to be sign dist, unless it is the last segment
                        If pCalcType = 1 Then
                            'Ecklinie-3Point: Get Start- and EndAngle
                            If pSigBorder1Pts(0).DistanceTo(pSigBorder2Pts(0)) < pSigBorder1Pts(pSigBorder1Pts.Count - 1).DistanceTo(pSigBorder2Pts(0)) Then
                                ' For variant 1, the endpoint pairing is chosen by which end of
                                ' the top edge is nearer the first bottom-edge point. That way the
                                ' start and end angles point across the slope and do not cross it
                                ' diagonally.
                                pStartAngle = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getAngle(pSigBorder1Pts(0), pSigBorder2Pts(0))
                                pEndAngle = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getAngle(pSigBorder1Pts(pSigBorder1Pts.Count - 1), pSigBorder2Pts(pSigBorder2Pts.Count - 1))
                            Else
                                pStartAngle = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getAngle(pSigBorder1Pts(0), pSigBorder2Pts(pSigBorder2Pts.Count - 1))
                                pEndAngle = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getAngle(pSigBorder1Pts(pSigBorder1Pts.Count - 1), pSigBorder2Pts(0))
                            End If
                            ' Both angles are brought into 0..2π, and the end is then raised until
                            ' it is not below the start. For example, start 350° and end 10°
                            ' become 350° and 370°.
                            While pStartAngle > Math.PI * 2
                                pStartAngle -= Math.PI * 2
                            End While
                            While pStartAngle < 0
                                pStartAngle += Math.PI * 2
                            End While
                            While pEndAngle > Math.PI * 2
                                pEndAngle -= Math.PI * 2
                            End While
                            While pEndAngle < pStartAngle
                                pEndAngle += Math.PI * 2
                            End While
                            ' A sweep wider than 180° is turned into the negative short way round.
                            ' For example, start 10° and end 350° give 340°, which becomes -20°.
                            Dim TmpEndAngle As Double = pEndAngle - pStartAngle
                            If TmpEndAngle > Math.PI Then
                                TmpEndAngle -= Math.PI * 2
                            End If
                            ' Dividing by Count - 1 puts the last line on pEndAngle. Five points
                            ' over 20° give 5° steps and a last line at start + 20°.
                            pStepSize = TmpEndAngle / (pSigBorder1Pts.Count - 1)
                        ElseIf pCalcType = 4 Then
                            'Pkte fangen, remove superfluous points from pSigBorder2Pts
                            If pSigBorder1Pts(0).DistanceTo(pSigBorder2Pts(0)) > pSigBorder1Pts(0).DistanceTo(pSigBorder2Pts(pSigBorder2Pts.Count - 1)) Then
                                ' For variant 4 the bottom-edge points are reversed when the far
                                ' end lies nearer the first top-edge point. After that, the same
                                ' index i pairs facing points on both edges.
                                Dim pRevPnts As Point3dCollection = New Point3dCollection
                                For j As Integer = pSigBorder2Pts.Count - 1 To 0 Step -1
                                    pRevPnts.Add(pSigBorder2Pts(j))
                                Next
                                pSigBorder2Pts = pRevPnts
                            End If
                        End If
                        'retain first line length
                        Dim pFirstLine As Boolean = True 'Is at initial position
                        ' pFirstLine alternates long and short lines. pCreatedLinesCount counts
                        ' points in threes, and pStepCount counts these groups of three to skip
                        ' whole groups.
                        Dim pCreatedLinesCount As Integer = 0 'Groups of 3 per segment
                        Dim pStepCount As Integer = 0  'Groups of x created lines
                        'construct lines and signatures
                        '=============================
                        For i As Integer = 0 To pSigBorder1Pts.Count - 1
                            Dim pSigLineTemp As Line = Nothing
                            ' Lines are built only while pStepCount is 0. With pStep 0, every
                            ' point gets a line.
                            If pStepCount = 0 OrElse pStep = 0 Then
                                'Initial Position and every pStep'th point
                                Select Case pCalcType
                                    ' Variant 0 starts each line at the top-edge point, with a
                                    ' direction equal to the curve angle there plus pAngle and a
                                    ' length of the long length.
                                    Case 0
                                        'Beide Abschnitte haben pSigDist Beginn auf Element
                                        pSigLineTemp = New Line(pSigBorder1Pts(i), TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(pSigBorder1Pts(i), pSigLenLong * AnnoScale, TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.CurvePointAngle(Border1Crv, pSigBorder1Pts(i)) + pAngle))
                                    ' Variant 1 rotates linearly from pStartAngle by pStepSize for
                                    ' each point index. Skipped points still advance i, so the
                                    ' angle stays tied to the position along the edge.
                                    Case 1
                                        'Ecklinie
                                        pSigLineTemp = New Line(pSigBorder1Pts(i), TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(pSigBorder1Pts(i), pSigLenLong * AnnoScale, pStartAngle + pStepSize * i))
                                    ' Variant 4 aims each line at the paired bottom-edge point and
                                    ' then sets its length to the long length.
                                    Case 4
                                        'restricted Disance to later side
                                        pSigLineTemp = New Line(pSigBorder1Pts(i), pSigBorder2Pts(i))
                                        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.LineSetLength(pSigLineTemp, pSigLenLong * AnnoScale)
                                End Select
                            End If
                            If Not pSigLineTemp Is Nothing Then
                                'Ensure Signature line is long enough and trim it to a size of eigther
                                ' pSigLenLong or pSigLenShort according to type
                                Dim pIntPntsColl As Point3dCollection = Nothing
                                ' If either edge has a non-zero Z extent, the intersection is
                                ' computed in a default plane. Only the line is extended when
                                ' looking for the bottom edge.
                                If Border1Crv.GeometricExtents.MaxPoint.Z <> 0 OrElse Border2Crv.GeometricExtents.MaxPoint.Z <> 0 Then
                                    'Intersection only works in XY Plane 
                                    pIntPntsColl = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getIntersectPoints(pSigLineTemp, Border2Crv, Intersect.ExtendThis, New Plane())
                                Else
                                    pIntPntsColl = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getIntersectPoints(pSigLineTemp, Border2Crv, Intersect.ExtendThis)
                                End If
                                If Not pIntPntsColl Is Nothing AndAlso pIntPntsColl.Count > 0 Then
                                    ' Of all the intersections, the one nearest the line start is
                                    ' used as the bottom-edge point.
                                    Dim pSigLastPoint As Point3d = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getNearestPointInCollection(pSigLineTemp.StartPoint, pIntPntsColl)
                                    ' With length type 1, or when the bottom edge is nearer than
                                    ' the long length, the line ends exactly on the bottom edge.
                                    ' Otherwise it keeps its long length and is flipped 180° if it
                                    ' points away from the intersection by more than 0.0001 rad.
                                    If pLenType = 1 OrElse pSigLineTemp.StartPoint.DistanceTo(pSigLastPoint) < pSigLenLong * AnnoScale Then
                                        'Set (shorten) new end-point
                                        pSigLineTemp.EndPoint = pSigLastPoint
                                        'Else keep end-point as is, extend until object encountered (Note: some objects are not detected)
                                    ElseIf pLenType = 0 AndAlso Math.Abs(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getAngle(pSigLineTemp.StartPoint, pSigLineTemp.EndPoint) - TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getAngle(pSigLineTemp.StartPoint, pSigLastPoint)) > 0.0001 Then
                                        'Wrong angle, rotate by 180° around pSigLineTmp.StartPoint
                                        pSigLineTemp.TransformBy(Matrix3d.Rotation(Math.PI, New Vector3d(0, 0, 1), pSigLineTemp.StartPoint))
                                    End If
                                    'Trim "every second line" to length pSigLenShort
                                    'defining the first is "pFirstLine - handling" belonging to step
                                    If pFirstLine Then
                                        ' Only accepted lines toggle pFirstLine, so the long/short
                                        ' pattern skips over rejected points.
                                        pFirstLine = False
                                    Else
                                        ' A short line is scaled about its start by pSigLenShort /
                                        ' pSigLenLong. For example, long 4 and short 2 turn a line
                                        ' clipped to 3 units into 1.5 units.
                                        pSigLineTemp.EndPoint = pSigLineTemp.EndPoint.ScaleBy(pSigLenShort / pSigLenLong, pSigLineTemp.StartPoint)
                                        pFirstLine = True
                                    End If
                                Else
                                    'pSigLineTemp could not generate intersect --> reject
                                    pSigLineTemp.Dispose()
                                    pSigLineTemp = Nothing
                                End If
                            End If
                            If Not pSigLineTemp Is Nothing Then
                                ' The first accepted line at each scale creates the block
                                ' definition and its reference. Its start point becomes the
                                ' insertion point of the reference.
                                If pBlock Is Nothing Then
                                    ' The block name depends on the top-edge handle and the scale,
                                    ' so each scale gets its own definition.
                                    Dim pBlockName As String = CreateBlockName("HMapBoesch", Hex(Border1Crv.Handle.Value), AnnoScale)
                                    pBlock = createBlockDef(TrAct, AcadDoc.Database, pBlockName, AcadDoc.Database.Insunits, Nothing, True)
                                    pBlockInsPnt = New Point3d(pSigLineTemp.StartPoint.X, pSigLineTemp.StartPoint.Y, pSigLineTemp.StartPoint.Z)
                                    pBlockRefTranslate = pSigLineTemp.StartPoint.GetAsVector
                                    Dim pBlockSubEntRef As New BlockReference(pBlockInsPnt, pBlock.ObjectId)
                                    If pSubEntLayerID.IsValid Then
                                        pBlockSubEntRef.LayerId = pSubEntLayerID
                                    End If
                                    pSigLines.Add(pModelSpace.AppendEntity(pBlockSubEntRef))
                                    TrAct.AddNewlyCreatedDBObject(pBlockSubEntRef, True)
                                    If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                                        F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, pBlockSubEntRef, AnnoScale)
                                    End If
                                End If
                                ' Moving each line by the negative insertion vector stores it
                                ' relative to the block origin, so the reference at pBlockInsPnt
                                ' draws it in its original place.
                                pSigLineTemp.TransformBy(Matrix3d.Displacement(pBlockRefTranslate.Negate))
                                If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                                    ' With annotation scaling active, block contents are stored at
                                    ' 1 / AnnoScale. For example, a 2-unit line at scale 0.5 is
                                    ' stored as 4 units.
                                    pSigLineTemp.TransformBy(Matrix3d.Scaling(1 / AnnoScale, Point3d.Origin))
                                End If
                                pSigLineTemp.LayerId = pBlockInnerLayer
                                ' The block record may be open only for read when this line is
                                ' reached, so it is upgraded before the entity is appended.
                                If Not pBlock.IsWriteEnabled Then
                                    pBlock.UpgradeOpen()
                                End If
                                pBlock.AppendEntity(pSigLineTemp)
                                TrAct.AddNewlyCreatedDBObject(pSigLineTemp, True)
                            End If
                            'Increment line-count per step
                            pCreatedLinesCount += 1
                            ' Increment pStepCount wenn 3 Linien des Steps erzeugt wurden
                            If pCreatedLinesCount = 3 Then
                                ' Trace for pStep 2: points 0–2 get lines, and pStepCount reaches
                                ' 1 and then 2 while points 3–8 are skipped. At 3, 3 mod 3 = 0
                                ' resets it, so points 9–11 get lines again, starting with a long
                                ' one.
                                If pStep > 0 Then
                                    pStepCount += 1
                                    If pStepCount Mod (pStep + 1) = 0 Then
                                        pFirstLine = True   'nächste Linie mit maximaler Länge
                                        pStepCount = 0
                                    End If
                                End If
                                pCreatedLinesCount = 0  'Zurücksetzen für den nächsten Step
                            End If
                        Next
                        ' pSigLines collects references across every scale, so a later scale with
                        ' too few points does not clear a success from an earlier one.
                        createSigLines = pSigLines IsNot Nothing AndAlso pSigLines.Count > 0
                    End If
                    ' Cleared so that the next scale creates its own block definition and
                    ' reference.
                    pBlock = Nothing
                Next
                If My.Settings.HMapDebugOutput Then
                    Call TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
                End If
            End If
        End Function

        ''' <summary>
        ''' Copies the current property values into the application settings and saves them. It
        ''' returns False if assigning or saving throws.
        ''' </summary>
        Public Function savePropertiesAsDefaults() As Boolean
            savePropertiesAsDefaults = True
            Try
                My.Settings.HMapSig_BoeschCalcType = CalcType
                My.Settings.HMapSig_BoeschDist = SigDist
                My.Settings.HMapSig_BoeschDistLong = SigLenLong
                My.Settings.HMapSig_BoeschDistShort = SigLenShort
                My.Settings.HMapSig_BoeschStep = SigStep
                My.Settings.HMapSig_BoeschLenType = SigLenType
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try
        End Function

        ''' <summary>
        ''' Same as the instance version, but it reads the object's fields directly instead of its
        ''' properties.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults(ByRef BoeschObj As HMapSigBoesch) As Boolean
            savePropertiesAsDefaults = True
            Try
                My.Settings.HMapSig_BoeschCalcType = BoeschObj.pCalcType
                My.Settings.HMapSig_BoeschDist = BoeschObj.pSigDist
                My.Settings.HMapSig_BoeschDistLong = BoeschObj.pSigLenLong
                My.Settings.HMapSig_BoeschDistShort = BoeschObj.pSigLenShort
                My.Settings.HMapSig_BoeschStep = BoeschObj.pStep
                My.Settings.HMapSig_BoeschLenType = BoeschObj.pLenType
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try
        End Function

        ''' <summary>
        ''' Loads all six signature fields from the settings. It always returns True, so createSig
        ''' continues even when the settings only hold their initial values.
        ''' </summary>
        Public Function getDefaults() As Boolean
            pSigDist = My.Settings.HMapSig_BoeschDist
            pSigLenLong = My.Settings.HMapSig_BoeschDistLong
            pSigLenShort = My.Settings.HMapSig_BoeschDistShort
            pCalcType = My.Settings.HMapSig_BoeschCalcType
            pStep = My.Settings.HMapSig_BoeschStep
            pLenType = My.Settings.HMapSig_BoeschLenType
            Return True
        End Function
#End Region
    End Class
End Class
