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
        ''' These values end up in pTypeID2 to pTypeID5, which saveCacheData writes as 1070 shorts,
        ''' so every value must fit in 16 bits.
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
        ''' Connector types default to HMapVerkPlatz. Like every field below, they keep their
        ''' initial value when a stored record is too short to hold them; see the length checks in
        ''' getCacheData.
        ''' </summary>
        Protected Friend pTypeID2 As Integer = VerkVerbindungsType.HMapVerkPlatz 'unterer Knotenpunktanschluss
        Protected Friend pTypeID3 As Integer = VerkVerbindungsType.HMapVerkPlatz 'rechter Knotenpunktanschluss
        Protected Friend pTypeID4 As Integer = VerkVerbindungsType.HMapVerkPlatz 'oberer Knotenpunktanschluss
        Protected Friend pTypeID5 As Integer = VerkVerbindungsType.HMapVerkPlatz 'linker Knotenpunktanschluss
        Protected Friend pTypeShow1 As Boolean = False
        Protected Friend pTypeShow2 As Boolean = True
        Protected Friend pTypeShow3 As Boolean = True
        Protected Friend pTypeShow4 As Boolean = True
        Protected Friend pTypeShow5 As Boolean = True
        Protected Friend pTypeGeomDist1 As Double = 5
        Protected Friend pTypeGeomDist2 As Double = 2.5
        Protected Friend pTypeGeomCount As Integer = 0
        Protected Friend pTypeGeomSymbol As String = ""
        Protected Friend pTypeGeomSymbol2 As String = ""

        ''' <summary>
        ''' Parking numbering and attribute fields are stored only for HMapVerkParkplatzFlaeche, at
        ''' HMapSig offsets 21 to 38, with pTypePlatzAnzahlBlockScale following at 39.
        ''' </summary>
        Protected Friend pTypePlatzNummerBlock As String = ""
        Protected Friend pTypePlatzNummerStart As Integer = 0
        Protected Friend pTypePlatzNummerIntervall As Integer = 1
        Protected Friend pTypePlatzNummerInsAngleRelative As Double = 0
        Protected Friend pTypePlatzNummerBlockScale As Double = 1
        Protected Friend pTypePlatzNummerBlockMoveX As Double = 0
        Protected Friend pTypePlatzNummerBlockMoveY As Double = 0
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

        Protected Friend pTypePlatzAnzahlBlockScale As Double = 1


        Public Sub New(ByRef ParentClassType As Type, ByRef ObjID As ObjectId, ByVal Key As String)
            MyBase.New(ParentClassType, ObjID, Key)
        End Sub
        Public Sub myFinalize()
            MyBase.myFinalize()
        End Sub

#Region "Database-Operations"

        ''' <summary>
        ''' Detaches the drawing entities from this object. The main line and block reference are
        ''' re-tagged with the key name alone, leaving no entity-type entry after it. Display lines
        ''' are either erased or re-tagged the same way in both the key record and the HMapSig
        ''' record. pDispLines must already be loaded by getAllGeom. Errors are swallowed.
        ''' </summary>
        Public Function explodeSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal EraseSigLines As Boolean) As Boolean
            Try
                Dim xDatType() As Short = {1001}
                Dim xDatVal() As Object = {Me.Key}
                Dim xDatType2() As Short = {1001}
                Dim xDatVal2() As Object = {"HMapSig"}
                If pLineObjID.IsValid Then CType(getObjectByObjectID(TrAct, pLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType, xDatVal)
                If pBlRefObjID.IsValid Then CType(getObjectByObjectID(TrAct, pBlRefObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType, xDatVal)
                If Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 Then
                    If EraseSigLines Then
                        ' Erased IDs stay in pDispLines; call getAllGeom with ReInit before using
                        ' the collection again.
                        For i As Integer = 0 To pDispLines.Count - 1
                            getObjectByObjectID(TrAct, pDispLines(i), OpenMode.ForWrite).Erase(True)
                        Next
                    Else
                        For i As Integer = 0 To pDispLines.Count - 1
                            ' Two calls are needed because each one writes the record of one
                            ' registered application: the key record here, the HMapSig record
                            ' next.
                            CType(getObjectByObjectID(TrAct, pDispLines(i), OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType, xDatVal)
                            CType(getObjectByObjectID(TrAct, pDispLines(i), OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType2, xDatVal2)
                        Next
                    End If
                End If
            Catch ex As Exception
            End Try
        End Function
        ''' <summary>
        ''' Exact type comparison: subclasses of the listed types fall to the last branch and are
        ''' matched on the main line only. Traffic areas also count the block reference; parking
        ''' areas count curves 2 to 4 but not the block reference.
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
        ''' Collects this object's entity IDs by selecting entities whose XData carries the key. An
        ''' empty key returns False. Without ReInit, a set main line plus either the line type or a
        ''' valid block reference counts as cached: it returns True without searching and leaves
        ''' pDispLines as it was, possibly Nothing. After a search it returns True only when a main
        ''' line and at least one display element were found. Errors end the search silently.
        ''' </summary>
        Public Function getAllGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean

            getAllGeom = False
            If Not Me.Key Is Nothing AndAlso Me.Key.Length > 0 Then
                'cache aktuallisieren
                Try
                    '   falls die Objekte bereits gefüllt sind und noch existieren (eigentlich keine Veränderung) dann abbrechen
                    '   zusätzlich für FG/BR und Parkplatz: falls zumind. die Flächenorientierung vorhanden ist (die, bei der VerkehrsArt verändert werden kann, im Kommando HMapAttributLayer)
                    If Not ReInit AndAlso Not Me.pLineObjID.IsNull AndAlso (Me.GetType.Equals(GetType(HMapVerkLinie)) OrElse Me.pBlRefObjID.IsValid) Then
                        getAllGeom = True
                    Else
                        ' ObjectIdCollection is disposable, so the old collection is disposed
                        ' before it is replaced.
                        If Not pDispLines Is Nothing AndAlso Not pDispLines.IsDisposed Then pDispLines.Dispose()
                        pDispLines = New ObjectIdCollection
                        'nach Objekten des Objekt-Keys suchen
                        Dim Ed1 As Editor = AcadDoc.Editor
                        Dim SelSet As SelectionSet = getSelectionSet_ByEEDAppName(Ed1, Me.Key, False, "")
                        If Not SelSet Is Nothing AndAlso SelSet.GetObjectIds.Length > 0 Then
                            For Each TempSelObj As SelectedObject In SelSet
                                ' An entity can carry records of several registered applications,
                                ' so the scan looks for the one named with this key.
                                Dim dxData() As TypedValue = getObjectByObjectID(TrAct, TempSelObj.ObjectId, OpenMode.ForRead).XData.AsArray
                                For d As Integer = 0 To dxData.GetUpperBound(0)
                                    If dxData(d).TypeCode = 1001 AndAlso dxData(d).Value.ToString = Me.Key Then
                                        'Infos aus XData lesen
                                        Select Case CInt(dxData(d + 1).Value)
                                            ' The cases use the literal VerkEntityType values.
                                            ' saveCacheData writes them as the 1071 entry directly
                                            ' after the key name, which is why the type is read at
                                            ' d + 1.
                                            Case 8448 : pLineObjID = TempSelObj.ObjectId
                                            Case 8450 : pCurveID2 = TempSelObj.ObjectId
                                            Case 8451 : pCurveID3 = TempSelObj.ObjectId
                                            Case 8452 : pCurveID4 = TempSelObj.ObjectId
                                            Case 8704 : pBlRefObjID = TempSelObj.ObjectId
                                            ' Display elements are the only role collected as a
                                            ' list; every other role keeps the last entity found
                                            ' with its code.
                                            Case 8193 : pDispLines.Add(TempSelObj.ObjectId)
                                            Case 8449 'meist müssten die EED-informationen der HMapSig-Linie fehlen beim Verkehrsobjekt-Linien und Fahrgastinformation sowie Barriefrei-Info
                                        End Select
                                    End If
                                Next
                            Next
                        End If
                    End If
                Catch ex As Exception
                End Try

                If Me.pLineObjID.IsValid AndAlso Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 Then
                    Return True
                End If
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Loads display and parking attributes from the HMapSig record on the first display
        ''' element. Returns True once a record has been read, and False when none is found or it is
        ''' inconsistent; the latter is reported through messaging. Entities with no display
        ''' elements but a live main line take getDefaults instead.
        ''' </summary>
        Public Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean

            getCacheData = False
            If getAllGeom(TrAct, AcadDoc, ReInit) Then
                'Infos aus XData lesen
                Dim TempObj As DBObject = getObjectByObjectID(TrAct, pDispLines.Item(0), OpenMode.ForRead)
                If Not TempObj Is Nothing AndAlso Not TempObj.XData Is Nothing Then
                    Dim dxData() As TypedValue = TempObj.XData.AsArray
                    For d As Integer = 0 To dxData.GetUpperBound(0)
                        ' The offsets are relative to the HMapSig name entry and must match
                        ' saveCacheData: d+1 key, d+2 object kind, d+3 traffic type, d+4 to d+6
                        ' fixed values, parking fields from d+7.
                        If dxData(d).TypeCode = 1001 AndAlso dxData(d).Value.ToString = "HMapSig" Then
                            Try
                                ' The traffic type is stored as 1000 text and converted here;
                                ' non-numeric text throws and ends up in the catch.
                                pVerkTypeID = CType(dxData(d + 3).Value, Short)
                                ' Each length check admits a field group only when the record
                                ' reaches it. For example, a total length of d + 20 means indices
                                ' up to d + 19 exist, so symbol 2 at d + 20 keeps its default.
                                ' Records of non-parking objects end at d + 6.
                                If dxData.GetLength(0) >= d + 20 Then
                                    pTypeID2 = CType(dxData(d + 7).Value, Short)
                                    pTypeID3 = CType(dxData(d + 8).Value, Short)
                                    pTypeID4 = CType(dxData(d + 9).Value, Short)
                                    pTypeID5 = CType(dxData(d + 10).Value, Short)
                                    ' Flags are written as shorts, where VB turns True into -1;
                                    ' any nonzero value reads back as True.
                                    pTypeShow1 = CType(dxData(d + 11).Value, Boolean)
                                    pTypeShow2 = CType(dxData(d + 12).Value, Boolean)
                                    pTypeShow3 = CType(dxData(d + 13).Value, Boolean)
                                    pTypeShow4 = CType(dxData(d + 14).Value, Boolean)
                                    pTypeShow5 = CType(dxData(d + 15).Value, Boolean)
                                    pTypeGeomDist1 = CType(dxData(d + 16).Value, Double)
                                    pTypeGeomDist2 = CType(dxData(d + 17).Value, Double)
                                    pTypeGeomCount = CType(dxData(d + 18).Value, Short)
                                    pTypeGeomSymbol = CType(dxData(d + 19).Value, String)
                                End If
                                If dxData.GetLength(0) >= d + 21 Then
                                    pTypeGeomSymbol2 = CType(dxData(d + 20).Value, String)
                                End If
                                If dxData.GetLength(0) >= d + 28 Then
                                    pTypePlatzNummerBlock = CType(dxData(d + 21).Value, String)
                                    pTypePlatzNummerStart = CType(dxData(d + 22).Value, Integer)
                                    pTypePlatzNummerIntervall = CType(dxData(d + 23).Value, Integer)
                                    pTypePlatzNummerInsAngleRelative = CType(dxData(d + 24).Value, Double)
                                    pTypePlatzNummerBlockScale = CType(dxData(d + 25).Value, Double)
                                    pTypePlatzNummerBlockMoveX = CType(dxData(d + 26).Value, Double)
                                    pTypePlatzNummerBlockMoveY = CType(dxData(d + 27).Value, Double)
                                End If
                                If dxData.GetLength(0) >= d + 39 Then
                                    pTypePlatzKAT = CType(dxData(d + 28).Value, String)
                                    pTypePlatzBESCHRAENKUNG = CType(dxData(d + 29).Value, String)
                                    pTypePlatzBESCHRAENKUNG_ZEITEN1 = CType(dxData(d + 30).Value, String)
                                    pTypePlatzBESCHRAENKUNG_ZEITEN2 = CType(dxData(d + 31).Value, String)
                                    pTypePlatzGEBUEHRENPFLICHT = CType(dxData(d + 32).Value, String)
                                    pTypePlatzHANDYZONEN = CType(dxData(d + 33).Value, String)
                                    pTypePlatzZUSATZINFO = CType(dxData(d + 34).Value, String)
                                    pTypePlatzZUWEISUNG_PLZ = CType(dxData(d + 35).Value, String)
                                    pTypePlatzZUWEISUNG_ORT = CType(dxData(d + 36).Value, String)
                                    pTypePlatzZUWEISUNG_STR = CType(dxData(d + 37).Value, String)
                                    pTypePlatzZUWEISUNG_HNR = CType(dxData(d + 38).Value, String)
                                    pTypePlatzAnzahlBlockScale = CType(dxData(d + 39).Value, Double)
                                End If
                                Return True
                            Catch ex As Exception
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Daten des VerkehrsObjekts nicht konsistent, Detailinformation Abrufen wurde abgebrochen (VerkehrObjID: '" & Me.Key & "', Element-Handle: '" & Hex(pDispLines.Item(0).Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.HMapVerkBase.getCacheData", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            End Try
                        End If
                    Next
                End If
            Else
                'bei losen Linien die Default-Einstellungen verwenden
                If pLineObjID.IsValid AndAlso Not pLineObjID.IsErased Then Return getDefaults()
            End If

        End Function
        ''' <summary>
        ''' Rebuilds the display: erases old display elements, regenerates them, then tags every
        ''' entity. The order matters, because deleteDispLines reloads the IDs from the drawing and
        ''' caches the vehicle-count block position before createDispElements runs. Returns True
        ''' without action when the main line is invalid, and False when tagging throws.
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
                    ' Seven entries form the common header; parking areas extend it to 40 below.
                    ' Positions must stay in step with the offsets read in getCacheData.
                    Dim xDatType2(6) As Short : Dim xDatVal2(6) As Object
                    Try
                        'Hauptlinie
                        CType(getObjectByObjectID(TrAct, pLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType1, xDatVal1)
                        ' xDatType1 and xDatVal1 are reused: only the entity-type entry changes
                        ' per entity, and the trailing 1 marks main entities.
                        If pCurveID2.IsValid AndAlso Not pCurveID2.IsErased Then 'ZUSAETZLICHE FAHRLINIEN (RECHTE + LINKE SEITE)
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
                            ' All three entries are reset for display elements: SubEnt with marker
                            ' 2 separates them from main entities marked 1.
                            xDatType1(0) = 1001 : xDatVal1(0) = Key
                            xDatType1(1) = 1071 : xDatVal1(1) = VerkEntityType.SubEnt
                            xDatType1(2) = 1070 : xDatVal1(2) = 2
                            xDatType2(0) = 1001 : xDatVal2(0) = "HMapSig"
                            xDatType2(1) = 1000 : xDatVal2(1) = Key
                            If Me.GetType.Equals(GetType(HMapVerkFlaeche)) Then
                                xDatType2(2) = 1000 : xDatVal2(2) = "HMapVerkehrFlaeche"
                            ElseIf Me.GetType.Equals(GetType(HMapVerkLinie)) Then
                                xDatType2(2) = 1000 : xDatVal2(2) = "HMapVerkehrLinie"
                            ElseIf Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                                xDatType2(2) = 1000 : xDatVal2(2) = "HMapParkplatzFlaeche"
                            End If
                            xDatType2(3) = 1000 : xDatVal2(3) = pVerkTypeID.ToString
                            ' Fixed values at d+4 to d+6; getCacheData skips them but depends on
                            ' their positions.
                            xDatType2(4) = 1040 : xDatVal2(4) = 0R
                            xDatType2(5) = 1070 : xDatVal2(5) = 0S
                            xDatType2(6) = 1070 : xDatVal2(6) = 4S

                            If Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                                ReDim Preserve xDatType2(39)
                                ReDim Preserve xDatVal2(39)
                                ' Integers are narrowed to 16-bit shorts; values outside -32768 to
                                ' 32767 throw, and the catch below ends the save with False.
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

                            ' Every display element gets both records, although getCacheData reads
                            ' only those of the first element.
                            For Each ObjID As ObjectId In pDispLines
                                CType(getObjectByObjectID(TrAct, ObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType1, xDatVal1)
                                CType(getObjectByObjectID(TrAct, ObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(xDatType2, xDatVal2)
                            Next
                        End If
                    Catch ex As Exception
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Schreiben der VerkehrObjekt-Detailinformation wurde abgebrochen (SignaturID: '" & Me.Key & "')", "TORTERIO.HMap.HMapObjects.HMapVerkBase.saveCacheData", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        Return False
                    End Try
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Es konnten kein Darstellung generiert werden", "TORTERIO.HMap.HMapObjects.HMapVerkBase.saveCacheData", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
            End If

        End Function
        ''' <summary>
        ''' Forces a fresh search (ReInit) so only entities currently tagged with the key are
        ''' erased. It walks from the end and catches errors per element, so one failed erase does
        ''' not stop the rest. pDispLines is left as Nothing. Returns False only when the outer part
        ''' throws.
        ''' </summary>
        Public Function deleteDispLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            'löscht die Darstellungslinien
            deleteDispLines = True
            Try
                getAllGeom(TrAct, AcadDoc, True)
                If Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 Then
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
                If Not pDispLines Is Nothing Then
                    If Not pDispLines.IsDisposed Then pDispLines.Dispose()
                    pDispLines = Nothing
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

    End Class

End Class
