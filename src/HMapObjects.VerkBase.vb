' Base class for traffic objects whose settings live as extended entity data (XData) on the
' drawing entities they own: a main line, up to three extra curves, an optional block reference
' and generated display elements held in pDispLines. saveCacheData drives a rebuild:
' deleteDispLines reloads pDispLines via getAllGeom and erases them, createDispElements
' regenerates them, then each entity is tagged with the object key and a role code, and display
' elements also get an HMapSig record of the object's parameters. explodeSig strips those tags,
' and isBaseEntIncluded tests whether a selection touches the base geometry. All drawing access
' uses the caller's transaction.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports BricscadDb
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports TORTERIO.Geom
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Partial Public Class HMapObjects

    Partial Public MustInherit Class HMapVerkBase
        Inherits HMapObjectBase

        ''' <summary>
        ''' Connection types for the four junction sides in pTypeID2 to pTypeID5; saveCacheData
        ''' writes them with CShort as 1070 integers, and 2001 and 2002 fit that range.
        ''' </summary>
        Public Enum VerkVerbindungsType
            HMapVerkPlatz = 2001
            HMapVerkZebra = 2002
        End Enum

        '/// VerkehrsObjekt-Entity-Typ
        Public Enum VerkEntityType
            '/// Linien-Hauptentty
            LineObj = 8448
            '/// Primäre SubEntity
            SubEnt = 8449
            '/// Objekt der HMapSig
            LineObj2 = 8450
            '/// Objekt der HMapSig
            LineObj3 = 8451
            '/// Objekt der HMapSig
            LineObj4 = 8452
            '/// Linien-Hauptentty
            BlRefObj = 8704
            '/// Krümmungslinien
            VerkKurvenlinie = 8193
            '/// VerkehrsFlächen-Schrägstrich
            VerkFlSchraeg = 8450
        End Enum

        ''' <summary>
        ''' Each side defaults to HMapVerkPlatz; any value stored here must lie within -32768 to
        ''' 32767, or the CShort conversion in saveCacheData throws and tagging is aborted.
        ''' </summary>
        Protected Friend pTypeID2 As Integer = VerkVerbindungsType.HMapVerkPlatz 'unterer Knotenpunktanschluss
        Protected Friend pTypeID3 As Integer = VerkVerbindungsType.HMapVerkPlatz 'rechter Knotenpunktanschluss
        Protected Friend pTypeID4 As Integer = VerkVerbindungsType.HMapVerkPlatz 'oberer Knotenpunktanschluss
        Protected Friend pTypeID5 As Integer = VerkVerbindungsType.HMapVerkPlatz 'linker Knotenpunktanschluss
        ''' <summary>
        ''' Visibility flags for the parking-area XData slots 11 to 15; CShort turns True into -1
        ''' and False into 0, so these defaults are stored as 0, -1, -1, -1, -1.
        ''' </summary>
        Protected Friend pTypeShow1 As Boolean = False
        Protected Friend pTypeShow2 As Boolean = True
        Protected Friend pTypeShow3 As Boolean = True
        Protected Friend pTypeShow4 As Boolean = True
        Protected Friend pTypeShow5 As Boolean = True
        ''' <summary>
        ''' Distances go into slots 16 and 17 as 1040 reals; the count goes to slot 18 as a short,
        ''' and the two symbol names to slots 19 and 20 as strings.
        ''' </summary>
        Protected Friend pTypeGeomDist1 As Double = 5
        Protected Friend pTypeGeomDist2 As Double = 2.5
        Protected Friend pTypeGeomCount As Integer = 0
        Protected Friend pTypeGeomSymbol As String = ""
        Protected Friend pTypeGeomSymbol2 As String = ""

        ''' <summary>
        ''' Numbering parameters for slots 21 to 27: the block name as a string, start and interval
        ''' as shorts, and angle, scale and X/Y offsets as reals.
        ''' </summary>
        Protected Friend pTypePlatzNummerBlock As String = ""
        Protected Friend pTypePlatzNummerStart As Integer = 0
        Protected Friend pTypePlatzNummerIntervall As Integer = 1
        Protected Friend pTypePlatzNummerInsAngleRelative As Double = 0
        Protected Friend pTypePlatzNummerBlockScale As Double = 1
        Protected Friend pTypePlatzNummerBlockMoveX As Double = 0
        Protected Friend pTypePlatzNummerBlockMoveY As Double = 0
        ''' <summary>
        ''' Free-text attributes written unchanged as 1000 strings into slots 28 to 38, in
        ''' declaration order.
        ''' </summary>
        Protected Friend pTypePlatzKAT As String = ""
        Protected Friend pTypePlatzBESCHRAENKUNG As String = ""
        Protected Friend pTypePlatzBESCHRAENKUNG_ZEITEN1 As String = ""
        Protected Friend pTypePlatzBESCHRAENKUNG_ZEITEN2 As String = ""
        Protected Friend pTypePlatzGEBUEHRENPFLICHT As String = ""
        Protected Friend pTypePlatzHANDYZONEN As String = ""
        Protected Friend pTypePlatzZUSATZINFO As String = ""
        Protected Friend pTypePlatzZUWEISUNG_PLZ As String = ""
        Protected Friend pTypePlatzZUWEISUNG_ORT As String = ""
        Protected Friend pTypePlatzZUWEISUNG_STR As String = ""
        Protected Friend pTypePlatzZUWEISUNG_HNR As String = ""

        ''' <summary>
        ''' Last parking-area entry, slot 39, which sets the upper bound of the ReDim in
        ''' saveCacheData.
        ''' </summary>
        Protected Friend pTypePlatzAnzahlBlockScale As Double = 1



#Region "Database-Operations"

        ''' <summary>
        ''' Detaches the drawing entities from this object. The main line, curves 2 to 4 and the block
        ''' reference are re-tagged with the key name alone, leaving no entity-type entry. Display lines
        ''' are either erased or re-tagged the same way in both the key record and the HMapSig
        ''' record. pDispLines must already be loaded by getAllGeom. Errors are logged and return False.
        ''' </summary>
        Public Function explodeSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal EraseSigLines As Boolean) As Boolean
            Try
                Dim xDatType() As Short = {1001}
                Dim xDatVal() As Object = {Me.Key}
                Dim xDatType2() As Short = {1001}
                Dim xDatVal2() As Object = {"HMapSig"}
                ' IDs that are not valid are skipped. An object that is not an AcadEntity makes
                ' the cast throw, which ends the whole method in the Catch while entities already
                ' processed stay re-tagged within the transaction.
                If pLineObjID.IsValid Then CType(getObjectByObjectID(TrAct, pLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType, xDatVal)
                If pBlRefObjID.IsValid Then CType(getObjectByObjectID(TrAct, pBlRefObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType, xDatVal)
                If pCurveID2.IsValid Then CType(getObjectByObjectID(TrAct, pCurveID2, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType, xDatVal)
                If pCurveID3.IsValid Then CType(getObjectByObjectID(TrAct, pCurveID3, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType, xDatVal)
                If pCurveID4.IsValid Then CType(getObjectByObjectID(TrAct, pCurveID4, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType, xDatVal)
                ' A Nothing or empty pDispLines is skipped silently. The list is not reloaded
                ' here, so a call after deleteDispLines, which sets it to Nothing, affects only
                ' the base entities.
                If Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 Then
                    If EraseSigLines Then
                        For i As Integer = 0 To pDispLines.Count - 1
                            ' An exception on any element stops the loop, leaving the remaining
                            ' elements untouched, and the method returns False through the Catch.
                            getObjectByObjectID(TrAct, pDispLines(i), OpenMode.ForWrite).Erase(True)
                        Next
                    Else
                        For i As Integer = 0 To pDispLines.Count - 1
                            CType(getObjectByObjectID(TrAct, pDispLines(i), OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType, xDatVal)
                            ' Two separate calls: the first writes the key record and the second
                            ' the HMapSig record, each under its own application name.
                            CType(getObjectByObjectID(TrAct, pDispLines(i), OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType2, xDatVal2)
                        Next
                    End If
                End If
                Return True
            Catch ex As Exception
                ' After logging, the function ends without a Return, so the Boolean result is
                ' False.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Auflösen des VerkehrObjekts wurde abgebrochen (SignaturID: '" & Me.Key & "')", "TORTERIO.HMap.HMapObjects.HMapVerkBase.explodeSig", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
            End Try
        End Function
        ''' <summary>
        ''' Uses exact type equality, so a subclass of HMapVerkFlaeche or HMapVerkParkplatzFlaeche
        ''' takes the last branch. Example: a parking area whose only selected entity is curve 3
        ''' returns True; a traffic area also matches on its block reference; every other type
        ''' matches only on the main line.
        ''' </summary>
        Public Function isBaseEntIncluded(ByRef ObjIDs As ObjectIdCollection) As Boolean
            If Me.GetType.Equals(GetType(HMapVerkFlaeche)) Then
                Return (ObjIDs.Contains(Me.pLineObjID) OrElse ObjIDs.Contains(pBlRefObjID))
            ElseIf Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                Return ((ObjIDs.Contains(Me.pLineObjID) OrElse ObjIDs.Contains(Me.pCurveID2) OrElse ObjIDs.Contains(Me.pCurveID3)) OrElse ObjIDs.Contains(Me.pCurveID4))
            Else
                Return ObjIDs.Contains(Me.pLineObjID)
            End If
        End Function

#End Region

#Region "Caching"

        ''' <summary>
        ''' Rebuilds the display: erases old display elements, regenerates them, then tags every
        ''' entity. The order matters, because deleteDispLines reloads the IDs from the drawing and
        ''' caches the vehicle-count block position before createDispElements runs. Returns True
        ''' without action when the main line is invalid, and False when no display is created or
        ''' tagging throws.
        ''' </summary>
        Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean

            saveCacheData = True
            If pLineObjID.IsValid Then
                'bestehende Cache-Lines löschen
                deleteDispLines(TrAct, AcadDoc)
                'neue Lines aus eigener Geometrie generieren 
                If createDispElements(TrAct, AcadDoc) Then
                    'XData-Infos eintragen 
                    Dim xDatType1() As Short = {1001, 1071, 1070} : Dim xDatVal1() As Object = {Me.Key, VerkEntityType.LineObj, 1}
                    ' Seven slots (0 to 6) for the HMapSig record; parking areas extend it to 40
                    ' further down.
                    Dim xDatType2(6) As Short : Dim xDatVal2(6) As Object
                    Try
                        'Hauptlinie
                        CType(getObjectByObjectID(TrAct, pLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType1, xDatVal1)
                        ' Curves are tagged only when valid and not erased; the block reference
                        ' below is checked for validity only.
                        If pCurveID2.IsValid AndAlso Not pCurveID2.IsErased Then 'ZUSAETZLICHE FAHRLINIEN (RECHTE + LINKE SEITE)
                            ' Only slot 1 changes between entities, so slot 0 (key) and slot 2
                            ' (marker 1) carry over; curve 3, for example, receives {Key, 8451,
                            ' 1}.
                            xDatType1(1) = 1071 : xDatVal1(1) = VerkEntityType.LineObj2
                            CType(getObjectByObjectID(TrAct, pCurveID2, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType1, xDatVal1)
                        End If
                        If pCurveID3.IsValid AndAlso Not pCurveID3.IsErased Then 'ZUSAETZLICHE FAHRLINIEN (RECHTE + LINKE SEITE)
                            xDatType1(1) = 1071 : xDatVal1(1) = VerkEntityType.LineObj3
                            CType(getObjectByObjectID(TrAct, pCurveID3, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType1, xDatVal1)
                        End If
                        If pCurveID4.IsValid AndAlso Not pCurveID4.IsErased Then 'ZUSAETZLICHE FAHRLINIEN (RECHTE + LINKE SEITE)
                            xDatType1(1) = 1071 : xDatVal1(1) = VerkEntityType.LineObj4
                            CType(getObjectByObjectID(TrAct, pCurveID4, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType1, xDatVal1)
                        End If
                        If pBlRefObjID.IsValid Then 'Hauptlinie
                            xDatType1(1) = 1071 : xDatVal1(1) = VerkEntityType.BlRefObj
                            CType(getObjectByObjectID(TrAct, pBlRefObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType1, xDatVal1)
                        End If
                        'XData-Infos bei Darstellungs-Elements eintragen
                        If Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 Then
                            ' All three entries are reset for display elements: VerkKurvenlinie
                            ' (8193, the role getAllGeom collects into pDispLines) with marker 2
                            ' separates them from main entities marked 1.
                            xDatType1(0) = 1001 : xDatVal1(0) = Key
                            xDatType1(1) = 1071 : xDatVal1(1) = VerkEntityType.VerkKurvenlinie
                            xDatType1(2) = 1070 : xDatVal1(2) = 2
                            xDatType2(0) = 1001 : xDatVal2(0) = "HMapSig"
                            xDatType2(1) = 1000 : xDatVal2(1) = Key
                            ' Sets the type tag by exact type; any other subclass leaves slot 2 as
                            ' Nothing.
                            If Me.GetType.Equals(GetType(HMapVerkFlaeche)) Then
                                xDatType2(2) = 1000 : xDatVal2(2) = "HMapVerkehrFlaeche"
                            ElseIf Me.GetType.Equals(GetType(HMapVerkLinie)) Then
                                xDatType2(2) = 1000 : xDatVal2(2) = "HMapVerkehrLinie"
                            ElseIf Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                                xDatType2(2) = 1000 : xDatVal2(2) = "HMapParkplatzFlaeche"
                            End If
                            ' Slots 4 to 6 hold the literals 0.0, 0 and 4; the R and S suffixes
                            ' give Double and Short values that match codes 1040 and 1070.
                            xDatType2(3) = 1000 : xDatVal2(3) = pVerkTypeID.ToString
                            xDatType2(4) = 1040 : xDatVal2(4) = 0R
                            xDatType2(5) = 1070 : xDatVal2(5) = 0S
                            xDatType2(6) = 1070 : xDatVal2(6) = 4S

                            If Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                                ' Preserve keeps slots 0 to 6 and grows both arrays to 40 entries,
                                ' one per parking-area field, in the order the fields are
                                ' declared.
                                ReDim Preserve xDatType2(39)
                                ReDim Preserve xDatVal2(39)
                                ' A value outside the Short range throws OverflowException here;
                                ' the Catch turns it into a logged error and False before any
                                ' display element is tagged.
                                xDatType2(7) = 1070 : xDatVal2(7) = CShort(pTypeID2)
                                xDatType2(8) = 1070 : xDatVal2(8) = CShort(pTypeID3)
                                xDatType2(9) = 1070 : xDatVal2(9) = CShort(pTypeID4)
                                xDatType2(10) = 1070 : xDatVal2(10) = CShort(pTypeID5)
                                xDatType2(11) = 1070 : xDatVal2(11) = CShort(pTypeShow1)
                                xDatType2(12) = 1070 : xDatVal2(12) = CShort(pTypeShow2)
                                xDatType2(13) = 1070 : xDatVal2(13) = CShort(pTypeShow3)
                                xDatType2(14) = 1070 : xDatVal2(14) = CShort(pTypeShow4)
                                xDatType2(15) = 1070 : xDatVal2(15) = CShort(pTypeShow5)
                                xDatType2(16) = 1040 : xDatVal2(16) = pTypeGeomDist1
                                xDatType2(17) = 1040 : xDatVal2(17) = pTypeGeomDist2
                                xDatType2(18) = 1070 : xDatVal2(18) = CShort(pTypeGeomCount)
                                xDatType2(19) = 1000 : xDatVal2(19) = pTypeGeomSymbol
                                xDatType2(20) = 1000 : xDatVal2(20) = pTypeGeomSymbol2
                                xDatType2(21) = 1000 : xDatVal2(21) = pTypePlatzNummerBlock
                                xDatType2(22) = 1070 : xDatVal2(22) = CShort(pTypePlatzNummerStart)
                                xDatType2(23) = 1070 : xDatVal2(23) = CShort(pTypePlatzNummerIntervall)
                                xDatType2(24) = 1040 : xDatVal2(24) = pTypePlatzNummerInsAngleRelative
                                xDatType2(25) = 1040 : xDatVal2(25) = pTypePlatzNummerBlockScale
                                xDatType2(26) = 1040 : xDatVal2(26) = pTypePlatzNummerBlockMoveX
                                xDatType2(27) = 1040 : xDatVal2(27) = pTypePlatzNummerBlockMoveY
                                xDatType2(28) = 1000 : xDatVal2(28) = pTypePlatzKAT
                                xDatType2(29) = 1000 : xDatVal2(29) = pTypePlatzBESCHRAENKUNG
                                xDatType2(30) = 1000 : xDatVal2(30) = pTypePlatzBESCHRAENKUNG_ZEITEN1
                                xDatType2(31) = 1000 : xDatVal2(31) = pTypePlatzBESCHRAENKUNG_ZEITEN2
                                xDatType2(32) = 1000 : xDatVal2(32) = pTypePlatzGEBUEHRENPFLICHT
                                xDatType2(33) = 1000 : xDatVal2(33) = pTypePlatzHANDYZONEN
                                xDatType2(34) = 1000 : xDatVal2(34) = pTypePlatzZUSATZINFO
                                xDatType2(35) = 1000 : xDatVal2(35) = pTypePlatzZUWEISUNG_PLZ
                                xDatType2(36) = 1000 : xDatVal2(36) = pTypePlatzZUWEISUNG_ORT
                                xDatType2(37) = 1000 : xDatVal2(37) = pTypePlatzZUWEISUNG_STR
                                xDatType2(38) = 1000 : xDatVal2(38) = pTypePlatzZUWEISUNG_HNR
                                xDatType2(39) = 1040 : xDatVal2(39) = pTypePlatzAnzahlBlockScale
                            End If

                            ' Every display element receives the same two records, and
                            ' getObjectByObjectID is called once per record.
                            For Each ObjID As ObjectId In pDispLines
                                CType(getObjectByObjectID(TrAct, ObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType1, xDatVal1)
                                CType(getObjectByObjectID(TrAct, ObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType2, xDatVal2)
                            Next
                        End If
                    Catch ex As Exception
                        ' Base entities tagged before the failure keep their new data within the
                        ' caller's transaction.
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Schreiben der VerkehrObjekt-Detailinformation wurde abgebrochen (SignaturID: '" & Me.Key & "')", "TORTERIO.HMap.HMapObjects.HMapVerkBase.saveCacheData", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        Return False
                    End Try
                Else
                    ' deleteDispLines has already erased the old display elements, so a False from
                    ' createDispElements leaves the object without its previous display.
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Es konnten kein Darstellung generiert werden", "TORTERIO.HMap.HMapObjects.HMapVerkBase.saveCacheData", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    saveCacheData = False
                End If
            End If

        End Function
        ''' <summary>
        ''' Reloads pDispLines from the drawing through getAllGeom rather than using the cached
        ''' list, erases each valid, non-erased element, then disposes the collection and sets it to
        ''' Nothing. Returns True unless getAllGeom or the disposal throws.
        ''' </summary>
        Public Function deleteDispLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            'löscht die Darstellungslinien
            deleteDispLines = True
            Try
                getAllGeom(TrAct, AcadDoc, True)
                If Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 Then
                    ' Iterates backward; errors on a single element are swallowed so the remaining
                    ' elements are still erased.
                    For i As Integer = pDispLines.Count - 1 To 0 Step -1
                        Try
                            Dim TmpObjID As ObjectId = pDispLines(i)
                            If TmpObjID.IsValid AndAlso Not TmpObjID.IsErased Then
                                Dim TmpObj As DBObject = getObjectByObjectID(TrAct, TmpObjID, OpenMode.ForWrite)
                                'Fahrgastinformationen luden und Anzahl-FG löschen (damit dieser in der nächsten UpDateSig wieder erstellt wird)
                                If TmpObj.GetType.Equals(GetType(BlockReference)) AndAlso Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) AndAlso (getBlockName(TrAct, CType(TmpObj, BlockReference), False).ToUpper = CType(Me, HMapVerkParkplatzFlaeche).pTypeGeomSymbol2.ToUpper.Replace(".DWG", "")) Then
                                    CType(Me, HMapVerkParkplatzFlaeche).pPreviousPos_FzgAnzahl = CType(TmpObj, Teigha.DatabaseServices.BlockReference).Position
                                    CType(Me, HMapVerkParkplatzFlaeche).pPreviousPos_FzgAnzahl_IsCached = True
                                End If
                                If Not TmpObj Is Nothing Then TmpObj.Erase(True)
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If
                ' This runs even when no elements were found. Afterwards pDispLines is Nothing,
                ' which explodeSig and saveCacheData treat as having no display elements.
                If Not pDispLines Is Nothing Then
                    If Not pDispLines.IsDisposed Then pDispLines.Dispose()
                    pDispLines = Nothing
                End If
            Catch ex As Exception
                ' Only failures outside the per-element loop reach here.
                Return False
            End Try
        End Function

#End Region

    End Class

End Class
