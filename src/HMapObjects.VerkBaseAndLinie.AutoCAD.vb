' Adds the AutoCAD side of the traffic objects. Each object owns base geometry (a line, up to
' three more curves and a block reference) plus generated display entities, and all work runs
' inside a Transaction the caller supplies. saveCacheData erases the old display entities through
' deleteDispLines, rebuilds them through the overridable createDispElements, and then tags base
' and display entities with extended data keyed by the object's Key. explodeSig strips those tags
' again and can also erase the display entities. getTypeDef caches the type definition from the
' shared HMapVerkTypes table, and the Name, Description and Type properties read it.
Option Strict Off
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.HMap.HMapObjects.HMapVerkBase
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.Geometry

Partial Public Class HMapObjects

#Region "VerkehrBaseObjekte"
    Partial MustInherit Class HMapVerkBase
        Inherits HMapObjectBase

        ''' <summary>
        ''' Rebuilds the display entities and writes the link data. Returns True without touching
        ''' anything when pLineObjID is not valid. Returns False when no display could be created or
        ''' when any write throws. Erasures, new entities and extended data persist only if the
        ''' caller commits TrAct.
        ''' </summary>
        Public Function saveCacheData(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                      ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean

            Dim bOK As Boolean = True
            Dim CreateID As Autodesk.AutoCAD.DatabaseServices.ObjectId

            ' With no base line there is nothing to tag, so this counts as success.
            If Not Me.pLineObjID.IsValid Then Return bOK

            ' Erases the entities held in pDispLines before createDispElements replaces the
            ' collection. createDispElements in HMapVerkLinie also calls deleteDispLines itself
            ' before it creates new entities.
            deleteDispLines(TrAct, AcadDoc)
            If Not createDispElements(TrAct, AcadDoc) Then
                TORTERIOMessaging.MessageAdd("Es konnten kein Darstellung generiert werden", "TORTERIO.HMap.HMapObjects.HMapVerkBase.saveCacheData", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                Return False
            End If

            ' This first group is written to every tagged entity. Its application name (code 1001)
            ' is the object's own Key, followed by a role code from VerkEntityType (1071) and a
            ' 1070 integer that is 1 for base geometry and 2 for display entities. Slot 1 is
            ' reassigned before each later write.
            Dim fixdat1() As Short = {1001, 1071, 1070}
            Dim valu1() As Object = {Me.Key, VerkEntityType.LineObj, 1}
            ' A second group goes on display entities only. It holds seven items for line and area
            ' types and grows to forty for HMapVerkParkplatzFlaeche.
            Dim fixdat3(6) As Short
            Dim valu3() As Object

            '10000 		    APPID 	        Registered application name.
            '1000 to 1003    	String(s) (limited to 255 bytes/code unit)
            '1010 to 1013 	    Three reals
            '1040 to 1042 	    Real value
            '1070, 1071 	    16-bit integer (signed or unsigned)
            '1000 OSTRING    Text string (up to 255 bytes per string)

            Try
                'Flaechenlinie setzen
                'Get the AutoCAD COM Object from the AutoCAD Database
                CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pLineObjID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                ' The extra curves are tagged only when their ids are valid and not erased. Each
                ' one gets its own role code, LineObj2 to LineObj4, in slot 1 of the same group.
                If Me.pCurveID2.IsValid AndAlso Not Me.pCurveID2.IsErased Then
                    valu1(1) = VerkEntityType.LineObj2
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pCurveID2, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                End If
                If Me.pCurveID3.IsValid AndAlso Not Me.pCurveID3.IsErased Then
                    valu1(1) = VerkEntityType.LineObj3
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pCurveID3, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                End If
                If Me.pCurveID4.IsValid AndAlso Not Me.pCurveID4.IsErased Then
                    valu1(1) = VerkEntityType.LineObj4
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pCurveID4, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                End If

                If Me.pBlRefObjID.IsValid Then
                    valu1(1) = VerkEntityType.BlRefObj
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pBlRefObjID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                End If

                ' Display entities get both groups. When there are none, this block is skipped and
                ' only base geometry is tagged.
                If Not IsNothing(pDispLines) AndAlso pDispLines.Count > 0 Then
                    'Displayelemente
                    valu1(0) = Me.Key
                    valu1(1) = VerkEntityType.SubEnt
                    valu1(2) = 2

                    ' This group sits under the fixed application name "HMapSig". It holds the
                    ' Key, a class label chosen by runtime type, the type ID as text, a real 0.0
                    ' and the 16-bit values 0 and 4.
                    ReDim valu3(6)
                    fixdat3(0) = 1001
                    valu3(0) = "HMapSig"
                    fixdat3(1) = 1000
                    valu3(1) = Me.Key
                    ' GetType.Equals matches only the exact class, not a subclass.
                    If Me.GetType.Equals(GetType(HMapVerkFlaeche)) Then
                        fixdat3(2) = 1000
                        valu3(2) = "HMapVerkehrFlaeche"
                    ElseIf Me.GetType.Equals(GetType(HMapVerkLinie)) Then
                        fixdat3(2) = 1000
                        valu3(2) = "HMapVerkehrLinie"
                    ElseIf Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                        fixdat3(2) = 1000
                        valu3(2) = "HMapParkplatzFlaeche"
                    End If
                    fixdat3(3) = 1000
                    valu3(3) = pVerkTypeID.ToString  'Eigen ID für Typ
                    fixdat3(4) = 1040
                    valu3(4) = 0.0
                    fixdat3(5) = 1070
                    valu3(5) = CShort(0)
                    fixdat3(6) = 1070
                    valu3(6) = CShort(4)

                    ' HMapVerkParkplatzFlaeche appends items 7 to 39, and their meaning is fixed
                    ' by position. They are: type IDs 2–5 and show flags 1–5 as 16-bit integers,
                    ' two geometry distances as reals, a count, two symbol names, number-block
                    ' settings, and the text attributes. A value outside the 16-bit range makes
                    ' CShort throw, and the Catch turns that into a False result.
                    If Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                        ReDim Preserve fixdat3(39), valu3(39)

                        fixdat3(7) = 1070
                        valu3(7) = CShort(Me.pTypeID2)
                        fixdat3(8) = 1070
                        valu3(8) = CShort(Me.pTypeID3)
                        fixdat3(9) = 1070
                        valu3(9) = CShort(Me.pTypeID4)
                        fixdat3(10) = 1070
                        valu3(10) = CShort(Me.pTypeID5)
                        fixdat3(11) = 1070
                        valu3(11) = CShort(Me.pTypeShow1)
                        fixdat3(12) = 1070
                        valu3(12) = CShort(Me.pTypeShow2)
                        fixdat3(13) = 1070
                        valu3(13) = CShort(Me.pTypeShow3)
                        fixdat3(14) = 1070
                        valu3(14) = CShort(Me.pTypeShow4)
                        fixdat3(15) = 1070
                        valu3(15) = CShort(Me.pTypeShow5)

                        fixdat3(16) = 1040
                        valu3(16) = Me.pTypeGeomDist1
                        fixdat3(17) = 1040
                        valu3(17) = Me.pTypeGeomDist2


                        fixdat3(18) = 1070
                        valu3(18) = CShort(Me.pTypeGeomCount)
                        fixdat3(19) = 1000
                        valu3(19) = Me.pTypeGeomSymbol
                        fixdat3(20) = 1000
                        valu3(20) = Me.pTypeGeomSymbol2

                        fixdat3(21) = 1000
                        valu3(21) = Me.pTypePlatzNummerBlock
                        fixdat3(22) = 1070
                        valu3(22) = CShort(Me.pTypePlatzNummerStart)
                        fixdat3(23) = 1070
                        valu3(23) = CShort(Me.pTypePlatzNummerIntervall)
                        fixdat3(24) = 1040
                        valu3(24) = Me.pTypePlatzNummerInsAngleRelative
                        fixdat3(25) = 1040
                        valu3(25) = Me.pTypePlatzNummerBlockScale
                        fixdat3(26) = 1040
                        valu3(26) = Me.pTypePlatzNummerBlockMoveX
                        fixdat3(27) = 1040
                        valu3(27) = Me.pTypePlatzNummerBlockMoveY

                        fixdat3(28) = 1000
                        valu3(28) = Me.pTypePlatzKAT
                        fixdat3(29) = 1000
                        valu3(29) = Me.pTypePlatzBESCHRAENKUNG
                        fixdat3(30) = 1000
                        valu3(30) = Me.pTypePlatzBESCHRAENKUNG_ZEITEN1
                        fixdat3(31) = 1000
                        valu3(31) = Me.pTypePlatzBESCHRAENKUNG_ZEITEN2
                        fixdat3(32) = 1000
                        valu3(32) = Me.pTypePlatzGEBUEHRENPFLICHT
                        fixdat3(33) = 1000
                        valu3(33) = Me.pTypePlatzHANDYZONEN
                        fixdat3(34) = 1000
                        valu3(34) = Me.pTypePlatzZUSATZINFO
                        fixdat3(35) = 1000
                        valu3(35) = Me.pTypePlatzZUWEISUNG_PLZ
                        fixdat3(36) = 1000
                        valu3(36) = Me.pTypePlatzZUWEISUNG_ORT
                        fixdat3(37) = 1000
                        valu3(37) = Me.pTypePlatzZUWEISUNG_STR

                        fixdat3(38) = 1000
                        valu3(38) = Me.pTypePlatzZUWEISUNG_HNR
                        fixdat3(39) = 1040
                        valu3(39) = Me.pTypePlatzAnzahlBlockScale
                    End If

                    ' Each display entity is opened for write twice, once per group. The two calls
                    ' use different application names, so the second does not replace the data of
                    ' the first.
                    For Each CreateID In Me.pDispLines
                        CType(TORTERIOAcTools.getObjectByObjectID(TrAct, CreateID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                        CType(TORTERIOAcTools.getObjectByObjectID(TrAct, CreateID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat3, valu3)
                    Next
                End If

            Catch eInval As System.Exception
                ' Any failure ends here, including an overflowing CShort or an entity that cannot
                ' be opened. Writes already made in this transaction are not rolled back by this
                ' method.
                TORTERIOMessaging.MessageAdd("Schreiben der VerkehrObjekt-Detailinformation wurde abgebrochen (SignaturID: '" & Me.Key & "')", "TORTERIO.HMap.HMapObjects.HMapVerkBase.saveCacheData", eInval, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                bOK = False

            End Try
            Return bOK
        End Function

        ''' <summary>
        ''' Erases every live entity listed in pDispLines, then disposes the collection and sets it
        ''' to Nothing, so it must be rebuilt before it is read again. Returns False only when
        ''' something outside the per-entity loop throws.
        ''' </summary>
        Public Function deleteDispLines(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                        ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean

            Dim bOk As Boolean = True

            'löschen der Darstellungselemente
            Try

                getAllGeom(TrAct, AcadDoc, True)

                If Not IsNothing(pDispLines) AndAlso pDispLines.Count > 0 Then
                    ' Walks backwards. Each entity has its own Try, so a failing id is skipped and
                    ' the rest are still erased.
                    For i = pDispLines.Count - 1 To 0 Step -1
                        Try
                            Dim objID As ObjectId = pDispLines.Item(i)
                            If objID.IsValid AndAlso Not objID.IsErased Then
                                Dim dbObj As DBObject = TORTERIOAcTools.getObjectByObjectID(TrAct, objID, OpenMode.ForWrite)
                                ' For HMapVerkParkplatzFlaeche, the position of the block whose
                                ' name matches pTypeGeomSymbol2 is saved before erasing, and
                                ' pPreviousPos_FzgAnzahl_IsCached is set to True. The comparison
                                ' ignores case and drops ".DWG": the symbol "P1.dwg" becomes "P1"
                                ' and matches the block "p1".
                                If dbObj.GetType.Equals(GetType(BlockReference)) AndAlso Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                                    'aktuelle Position merken
                                    If TORTERIOAcTools.getBlockName(TrAct, CType(dbObj, Autodesk.AutoCAD.DatabaseServices.BlockReference), False).ToUpper = CType(Me, HMapObjects.HMapVerkParkplatzFlaeche).pTypeGeomSymbol2.ToUpper.Replace(".DWG", "") Then
                                        CType(Me, HMapObjects.HMapVerkParkplatzFlaeche).pPreviousPos_FzgAnzahl = CType(dbObj, Autodesk.AutoCAD.DatabaseServices.BlockReference).Position
                                        CType(Me, HMapObjects.HMapVerkParkplatzFlaeche).pPreviousPos_FzgAnzahl_IsCached = True
                                    End If
                                End If
                                ' Erase(True) marks the entity erased inside TrAct.
                                If Not dbObj Is Nothing Then
                                    dbObj.Erase(True)
                                End If
                            End If
                        Catch ex As System.Exception
                            'Do Nothing
                        End Try
                    Next


                End If

                ' After disposal the field is set to Nothing, so the IsNothing checks elsewhere
                ' treat it as empty.
                If Not pDispLines Is Nothing Then
                    If Not pDispLines.IsDisposed Then pDispLines.Dispose()
                    pDispLines = Nothing
                End If
            Catch eInval As System.Exception
                bOk = False
            End Try

            Return bOk

        End Function

        ''' <summary>
        ''' Removes the link data from base and display entities, both under each entity's Key
        ''' application and, for display entities, under "HMapSig". When EraseSigLines is set, the
        ''' display entities are erased instead, and pDispLines itself is left as is. Logs and
        ''' returns False on any exception.
        ''' </summary>
        Public Function explodeSig(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                   ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                   ByVal EraseSigLines As Boolean) As Boolean
            Try
                ' Both groups contain only the application name, so writing them clears whatever
                ' data that application held on the entity.
                Dim fixdat1() As Short = {1001}
                Dim valu1() As Object = {Me.Key}

                Dim fixdat3() As Short = {1001}
                Dim valu3() As Object = {"HMapSig"}

                If pLineObjID.IsValid Then
                    'Flaechenlinie setzen
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pLineObjID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                End If
                If Me.pCurveID2.IsValid AndAlso Not Me.pCurveID2.IsErased Then
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pCurveID2, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                End If
                If Me.pCurveID3.IsValid AndAlso Not Me.pCurveID3.IsErased Then
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pCurveID3, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                End If
                If Me.pCurveID4.IsValid AndAlso Not Me.pCurveID4.IsErased Then
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pCurveID4, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                End If

                If pBlRefObjID.IsValid Then
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pBlRefObjID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                End If

                If Not IsNothing(pDispLines) AndAlso pDispLines.Count > 0 Then

                    If EraseSigLines Then
                        ' A forward loop is fine here because erasing an entity does not remove
                        ' its id from pDispLines.
                        For i = 0 To pDispLines.Count - 1
                            getObjectByObjectID(TrAct, pDispLines(i), OpenMode.ForWrite).Erase(True)
                        Next
                    Else
                        'Displayelemente
                        For i = 0 To pDispLines.Count - 1
                            CType(getObjectByObjectID(TrAct, pDispLines(i), OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat1, valu1)
                            CType(getObjectByObjectID(TrAct, pDispLines(i), OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(fixdat3, valu3)
                        Next
                    End If
                End If
                Return True
            Catch eInval As System.Exception
                TORTERIOMessaging.MessageAdd("Auflösen des VerkehrObjekts wurde abgebrochen (SignaturID: '" & Me.Key & "')", "TORTERIO.HMap.HMapObjects.HMapVerkBase.explodeSig", eInval, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Tells whether ObjIDs holds one of this object's base entities, and which ids count
        ''' depends on the exact class. HMapVerkFlaeche checks the line and the block reference.
        ''' HMapVerkParkplatzFlaeche checks the line and curves 2–4. Every other class checks only
        ''' the line.
        ''' </summary>
        Public Function isBaseEntIncluded(ByRef ObjIDs As ObjectIdCollection) As Boolean
            If Me.GetType.Equals(GetType(HMapVerkFlaeche)) Then
                Return ObjIDs.Contains(Me.pLineObjID) OrElse ObjIDs.Contains(Me.pBlRefObjID)
            ElseIf Me.GetType.Equals(GetType(HMapVerkParkplatzFlaeche)) Then
                Return ObjIDs.Contains(Me.pLineObjID) OrElse ObjIDs.Contains(Me.pCurveID2) OrElse ObjIDs.Contains(Me.pCurveID3) OrElse ObjIDs.Contains(Me.pCurveID4)
            Else
                Return ObjIDs.Contains(Me.pLineObjID)
            End If
        End Function

        ''' <summary>
        ''' Returns the cached definition when it is set and either no ID is given (-1) or it
        ''' already has that ID. Otherwise it looks up the given ID, or pVerkTypeID when ID is -1.
        ''' Example: with ID 5 cached, getTypeDef(7) looks up 7. If 7 is found it is cached and
        ''' returned; if not, Nothing is returned and the ID 5 definition stays cached.
        ''' </summary>
        Public Function getTypeDef(Optional ByVal ID As Integer = -1) As HMapVerkTypeDef

            Dim l_ID As Integer

            If Me.pVerkTypeDef Is Nothing OrElse (ID <> -1 AndAlso Me.pVerkTypeDef.ID <> ID) Then
                l_ID = ID
                If l_ID = -1 Then l_ID = Me.pVerkTypeID

                ' A found definition replaces the cache; a miss leaves pVerkTypeDef unchanged.
                If HMapVerkTypes.HMapVerkTypeDefs.Contains(HMapVerkTypeDef.IDtoKey(l_ID)) Then
                    Me.pVerkTypeDef = HMapVerkTypes.HMapVerkTypeDefs.Item(HMapVerkTypeDef.IDtoKey(l_ID))
                    getTypeDef = Me.pVerkTypeDef
                Else
                    getTypeDef = Nothing
                End If
            Else
                getTypeDef = Me.pVerkTypeDef
            End If

        End Function

        ''' <summary>
        ''' Browsable(False) hides Name from property grids, while Description below stays visible.
        ''' </summary>
        <System.ComponentModel.Browsable(False),
         System.ComponentModel.DefaultValue(0),
         System.ComponentModel.DisplayName("Markierungstyp"),
         System.ComponentModel.Description("Typ der Bodenmarkierung"),
         System.ComponentModel.Category("HMapSig-Verkehr")>
        Public ReadOnly Property Name As String
            Get
                ' getTypeDef can return Nothing. The resulting exception is caught and gives an
                ' empty name.
                Try
                    Name = getTypeDef().Name
                Catch ex As System.Exception
                    Name = ""
                End Try
            End Get
        End Property
        <System.ComponentModel.Browsable(True),
         System.ComponentModel.DefaultValue(0),
         System.ComponentModel.DisplayName("Markierungstyp Beschreibung"),
         System.ComponentModel.Description("Langbezeichnung Typ der Bodenmarkierung"),
         System.ComponentModel.Category("HMapSig-Verkehr")>
        Public ReadOnly Property Description As String
            Get
                Try
                    ' Same fallback as Name: a missing definition gives an empty description.
                    Description = getTypeDef().Desc
                Catch ex As System.Exception
                    Description = ""
                End Try
            End Get
        End Property

    End Class
#End Region

#Region "HMapLeitung"

    Partial Public Class HMapVerkLinie
        Inherits HMapVerkBase

        ''' <summary>
        ''' Overloads hides the base myFinalize by signature and only forwards to it.
        ''' </summary>
        Public Overloads Sub myFinalize()

            MyBase.myFinalize()

        End Sub
        ''' <summary>
        ''' Prompts for one curve and turns it into a new line object. Returns Nothing when no curve
        ''' is picked, the curve is outside model space, the UI selection has no matching type,
        ''' saveCacheData fails, or an exception occurs. Each of these cases logs a message, either
        ''' here or inside saveCacheData.
        ''' </summary>
        Public Shared Function createObj(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                         ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As HMapVerkLinie

            createObj = Nothing

            Dim oRet As HMapVerkLinie = Nothing
            Dim bloRef As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
            Dim Curve As Autodesk.AutoCAD.DatabaseServices.Curve = Nothing

            'TabellenZeiger
            Try
                bloRef = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)

                Curve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Polylinie wählen: ", OpenMode.ForRead, False)

                ' OwnerId must equal the model-space record's id, so curves inside block
                ' definitions or in paper space are rejected.
                If Not Curve Is Nothing AndAlso Curve.OwnerId = bloRef.ObjectId Then
                    ' The key combines the class label with the curve handle in hex; for example,
                    ' handle 675 gives "2A3".
                    oRet = New HMapVerkLinie(Curve.ObjectId, HMapSigBase.CreateSigKey("HMapVerkehrLinie", Hex(Curve.Handle.Value)))

                    If Not oRet Is Nothing AndAlso oRet.getDefaults Then

                        ' pLineObjID is set before saveCacheData, which does nothing without a
                        ' valid one.
                        oRet.pLineObjID = Curve.ObjectId

                        If oRet.saveCacheData(TrAct, AcadDoc) Then createObj = oRet
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein Verkehrslinientyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Info, False, Nothing)
                    End If

                Else

                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Info, False, Nothing)

                End If

            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Erzeugen der Verkehrslinie", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Error, False, Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Converts every selected curve. Returns False when nothing is selected, on the first
        ''' failed saveCacheData (which stops the loop), or on an exception. A missing type only
        ''' logs a message and moves on, so the result can be True with nothing converted. Objects
        ''' converted before a failure are not undone here.
        ''' </summary>
        Public Shared Function createObjMultiple(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                 ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean

            Dim bOK As Boolean = True
            Dim bloRef As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
            Dim oCurves As ObjectIdCollection
            Try
                bloRef = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)
                oCurves = selectMultipleCurves(TrAct, AcadDoc, "", "*", True, OpenMode.ForRead, False, True, True, False)

                If Not oCurves Is Nothing AndAlso oCurves.Count > 0 Then
                    For Each ObjID As ObjectId In oCurves
                        ' Under Option Strict Off this conversion is checked at run time, so a
                        ' selected object that is not a Curve throws and ends in the Catch.
                        Dim oACurve As Autodesk.AutoCAD.DatabaseServices.Curve = getObjectByObjectID(TrAct, ObjID, OpenMode.ForRead)
                        Dim oACurveID As ObjectId = oACurve.ObjectId
                        Dim oRet As New HMapVerkLinie(oACurveID, HMapSigBase.CreateSigKey("HMapVerkehrLinie", Hex(oACurve.Handle.Value)))
                        If Not oRet Is Nothing AndAlso oRet.getDefaults Then

                            oRet.pLineObjID = oACurve.ObjectId

                            If Not oRet.saveCacheData(TrAct, AcadDoc) Then
                                TORTERIOMessaging.MessageAdd("Fehler bei Umwandlung zu Verkehrsobjekt, Handle &h" & Hex(oACurve.Handle.Value) & "." & vbNewLine & "Gesamter Vorgang abgebrochen.", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, TORTERIOMessaging.MsgTypes.Info, False, Nothing)
                                bOK = False
                            End If
                        Else
                            TORTERIOMessaging.MessageAdd("Kein Verkehrslinientyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, TORTERIOMessaging.MsgTypes.Info, False, Nothing)
                        End If
                        ' The loop ends only after a failed save; a missing type leaves bOK True.
                        If Not bOK Then Exit For
                    Next
                Else
                    bOK = False
                End If

            Catch eInval As System.Exception
                TORTERIOMessaging.MessageAdd("Feher ", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", eInval, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                bOK = False
            End Try
            Return bOK
        End Function

        ''' <summary>
        ''' Maps the name shown in the line-type combo box to an ID through the parallel arrays
        ''' pVerkTypeDefNamesL and pVerkTypeDefIDsL. The first exact, case-sensitive match sets
        ''' Type. Returns True once a name matches, even if the Type setter then rejects the ID.
        ''' Returns False when nothing matches, and Type is left unchanged.
        ''' </summary>
        Public Overrides Function getDefaults() As Boolean

            getDefaults = False

            Dim VerkTypeName As String

            VerkTypeName = AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Text
            For i = 0 To HMapVerkTypes.pVerkTypeDefNamesL.GetUpperBound(0)
                If HMapVerkTypes.pVerkTypeDefNamesL(i) = VerkTypeName Then
                    Me.Type = HMapVerkTypes.pVerkTypeDefIDsL(i)
                    getDefaults = True
                    Exit For
                End If
            Next

        End Function

        ''' <summary>
        ''' Needs a valid base line and a successful deleteDispLines, then builds new display
        ''' entities with createLineObjs from the type definition. Returns True only when at least
        ''' one entity was created; an unknown type gives False.
        ''' </summary>
        Public Overrides Function createDispElements(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            Dim bOK As Boolean = False
            If Not (Me.pLineObjID.IsValid AndAlso Me.deleteDispLines(TrAct, AcadDoc)) Then Return bOK

            Dim VerkTypeDef As HMapVerkBase.HMapVerkTypeDef = getTypeDef()
            If Not VerkTypeDef Is Nothing Then


                ' Debug tracing prints the key before the build and " finished" after it, both
                ' only when the HMapDebugOutput setting is on.
                If My.Settings.HMapDebugOutput Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Me.Key, False, False, True)

                If Not IsNothing(pDispLines) Then
                    pDispLines.Dispose()
                    pDispLines = Nothing
                End If
                ' A fresh collection is created for createLineObjs to fill with the ids of the
                ' entities it makes.
                pDispLines = New ObjectIdCollection()
                Me.createLineObjs(AcadDoc, TrAct, Me.pLineObjID, VerkTypeDef, pDispLines)

                If Not IsNothing(pDispLines) AndAlso pDispLines.Count > 0 Then bOK = True

            End If

            If My.Settings.HMapDebugOutput Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
            Return bOK

        End Function

        ''' <summary>
        ''' The setter clears the cached definition and looks up the new ID. An ID without a
        ''' definition is ignored: pVerkTypeID stays as before, while pVerkTypeDef stays Nothing
        ''' until getTypeDef reloads it. Example: setting Type to 9 when no definition 9 exists
        ''' keeps the old ID.
        ''' </summary>
        <System.ComponentModel.Browsable(True),
         System.ComponentModel.DefaultValue(0),
         System.ComponentModel.DisplayName("Markierungstyp"),
         System.ComponentModel.Description("Typ der Bodenmarkierung"),
         System.ComponentModel.Category("HMapSig-Verkehr")>
        Public Property Type As Integer
            Get
                Return pVerkTypeID
            End Get
            Set(value As Integer)
                'damit der neue Typ neu aus der Liste gelesenw erden kann
                pVerkTypeDef = Nothing
                'neuen abfragen
                Me.getTypeDef(value)
                'wenn nicht gefunden wird ignorieren
                If Not pVerkTypeDef Is Nothing Then pVerkTypeID = value
            End Set
        End Property

    End Class
#End Region

#Region "HMapVerkehrFlaeche"

    ''' <summary>
    ''' The area variant adds only myFinalize here, which forwards to the base.
    ''' </summary>
    Public Class HMapVerkFlaeche
        Inherits HMapVerkBase

        Public Overloads Sub myFinalize()

            MyBase.myFinalize()

        End Sub

    End Class
#End Region

End Class
