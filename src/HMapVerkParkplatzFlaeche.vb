' Builds parking-area objects from up to four model-space curves: a sidewalk edge, a carriageway
' edge, and two curves that bound the start and end angle of the division. One creation path asks
' the user to pick each curve, and the other takes curves the caller has already chosen. Both key
' the new object to the sidewalk curve, load type defaults through getDefaults, attach the curve
' IDs and store the result with saveCacheData. getDefaults has to run before any field is set,
' because it overwrites the type fields that the second path then adjusts. A creation call returns
' the object only when saving succeeds, and otherwise returns Nothing.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Public Class HMapObjects

    Partial Public Class HMapVerkParkplatzFlaeche
        Inherits HMapVerkBase

        ''' <summary>
        ''' Interactive creation inside the caller's open transaction. It returns Nothing when the
        ''' first pick fails, no type matches, saving fails or an exception occurs.
        ''' </summary>
        Public Shared Function createObj(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As HMapVerkParkplatzFlaeche
            Dim ParkplatzFlaeche As HMapVerkParkplatzFlaeche = Nothing
            Dim GehsteigCurve As Curve = Nothing
            Dim FahrbahnCurve As Curve = Nothing
            Dim Winkel1Cuve As Curve = Nothing
            Dim Winkel2Curve As Curve = Nothing
            ' Any exception inside ends the function with Nothing and adds a message.
            Try
                '   User soll Gehsteigkante, Fahrbahnkante und Winkel auswählen und einen Fahrzeugtyp wählen
                Dim cSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)
                ' The sidewalk curve is required, because it is the anchor curve and supplies the
                ' handle used in the signature key.
                GehsteigCurve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Grenze1 wählen (Grenze bei Gehsteig): ", OpenMode.ForRead, False)
                ' A curve owned by any block other than model space is rejected here just like an
                ' empty pick, which leads to the message in the outer Else.
                If GehsteigCurve IsNot Nothing AndAlso GehsteigCurve.OwnerId = cSpace.ObjectId Then
                    FahrbahnCurve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Grenze2 wählen (Grenze zu fließendem Verkehr/Fahrbahn): ", OpenMode.ForRead, False)
                    ' Each later pick is asked only if the one before it is valid. The object is
                    ' still built from the sidewalk curve with whatever later curves were found in
                    ' model space.
                    If FahrbahnCurve IsNot Nothing AndAlso FahrbahnCurve.OwnerId = cSpace.ObjectId Then
                        Winkel1Cuve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Grenze3 wählen (für Startwinkel der Teilung): ", OpenMode.ForRead, False)
                        If Winkel1Cuve IsNot Nothing AndAlso Winkel1Cuve.OwnerId = cSpace.ObjectId Then
                            Winkel2Curve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Grenze4 wählen (für Endwinkel der Teilung): ", OpenMode.ForRead, False)
                        End If
                    End If
                    ' The signature key combines the class tag with the sidewalk curve's handle in
                    ' hexadecimal, so a handle value of 255 gives the text FF, and the same
                    ' sidewalk curve always gives the same key.
                    ParkplatzFlaeche = New HMapVerkParkplatzFlaeche(GehsteigCurve.ObjectId, HMapSigBase.CreateSigKey("HMapParkplatzFlaeche", Hex(GehsteigCurve.Handle.Value)))
                    ' getDefaults returns False when the parking-line type shown in the main UI
                    ' matches no known name, so nothing is stored.
                    If ParkplatzFlaeche IsNot Nothing AndAlso ParkplatzFlaeche.getDefaults() Then
                        ParkplatzFlaeche.pLineObjID = GehsteigCurve.ObjectId
                        If Not FahrbahnCurve Is Nothing AndAlso FahrbahnCurve.OwnerId = cSpace.ObjectId Then ParkplatzFlaeche.pCurveID2 = FahrbahnCurve.ObjectId
                        If Not Winkel1Cuve Is Nothing AndAlso Winkel1Cuve.OwnerId = cSpace.ObjectId Then ParkplatzFlaeche.pCurveID3 = Winkel1Cuve.ObjectId
                        If Not Winkel2Curve Is Nothing AndAlso Winkel2Curve.OwnerId = cSpace.ObjectId Then ParkplatzFlaeche.pCurveID4 = Winkel2Curve.ObjectId
                        ' If saving fails, the function result stays at its default of Nothing and
                        ' no message is added here.
                        If ParkplatzFlaeche.saveCacheData(TrAct, AcadDoc) Then
                            createObj = ParkplatzFlaeche
                        End If ' SaveCacheDaten
                    Else
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein HMapParkplatzflächentyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapParkplatzFlaeche.createObj")
                    End If
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapParkplatzFlaeche.createObj")
                End If
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd(ex.Message, "TORTERIO.HMap.HMapObjects.HMapParkplatzFlaeche.createObj")
            End Try
        End Function


        '   Parkplatzfläche mit vorgegebener Gehsteigkante, Fahrbahnkante und Winkel anlegen
        Friend Shared Function createObj(ByRef TrAct As Transaction,
                                         ByRef AcadDoc As Document,
                                         ByRef GehsteigCurve As Curve,
                                         ByRef FahrbahnCurve As Curve,
                                         ByRef Winkel1Cuve As Curve,
                                         ByRef Winkel2Curve As Curve,
                                         DefaultFzgName As String,
                                         BlockName_ANZAHL As String) As HMapVerkParkplatzFlaeche
            ' This variant takes caller-supplied curves, shows no prompts and does no model-space
            ' check. The sidewalk curve must not be Nothing, because its ObjectId and handle are
            ' read directly.
            Dim ParkplatzFlaeche As HMapVerkParkplatzFlaeche = Nothing
            Dim gehsteigtmp As Curve = GehsteigCurve
            Dim fahrbahntmp As Curve = FahrbahnCurve
            Dim w1tmp As Curve = Winkel1Cuve
            Dim w2tmp As Curve = Winkel2Curve

            ParkplatzFlaeche = New HMapVerkParkplatzFlaeche(gehsteigtmp.ObjectId, HMapSigBase.CreateSigKey("HMapParkplatzFlaeche", Hex(gehsteigtmp.Handle.Value)))
            If ParkplatzFlaeche IsNot Nothing AndAlso ParkplatzFlaeche.getDefaults() Then
                ParkplatzFlaeche.pLineObjID = gehsteigtmp.ObjectId
                ' Each of the other three IDs is set only for a curve that was passed in.
                If fahrbahntmp IsNot Nothing Then ParkplatzFlaeche.pCurveID2 = fahrbahntmp.ObjectId
                If w1tmp IsNot Nothing Then ParkplatzFlaeche.pCurveID3 = w1tmp.ObjectId
                If w2tmp IsNot Nothing Then ParkplatzFlaeche.pCurveID4 = w2tmp.ObjectId
                Dim min As Double = 4.2
                ' All four endpoint pairings between the two edges must be farther apart than min.
                ' For example, if the sidewalk start lies 3 units from the carriageway start, the
                ' test fails and the defaults of 5.0 and 2.5 stay in place.
                If gehsteigtmp.StartPoint.DistanceTo(fahrbahntmp.StartPoint) > min AndAlso
                   gehsteigtmp.EndPoint.DistanceTo(fahrbahntmp.StartPoint) > min AndAlso
                   gehsteigtmp.StartPoint.DistanceTo(fahrbahntmp.EndPoint) > min AndAlso
                   gehsteigtmp.EndPoint.DistanceTo(fahrbahntmp.EndPoint) > min Then
                    ''muß eine parkflächentype 3 sein
                    ParkplatzFlaeche.TypeGeomDist1 = 2.5
                    ' When the test passes, the two distances are swapped compared with
                    ' getDefaults, giving 2.5 for Dist1 and 5.0 for Dist2.
                    ParkplatzFlaeche.TypeGeomDist2 = 5.0
                End If
                '   sichern und Geometrie vervollständigen
                'Wunsch fzg an erster Stelle
                If DefaultFzgName.Trim.Length > 0 Then
                    ' A non-blank vehicle name replaces the empty symbol from getDefaults and
                    ' raises the count from 0 to 1, which puts that vehicle first.
                    ParkplatzFlaeche.TypeGeomSymbol = DefaultFzgName
                    ParkplatzFlaeche.TypeGeomCount = 1
                End If
                ' Saving completes the geometry. As in the interactive path, a failed save returns
                ' Nothing without a message.
                If ParkplatzFlaeche.saveCacheData(TrAct, AcadDoc) Then
                    createObj = ParkplatzFlaeche
                End If ' SaveCacheDaten
            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein HMapParkplatzflächentyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapParkplatzFlaeche.createObj")
            End If
        End Function

        ''' <summary>
        ''' Looks up the type name shown in the main UI's parking-line combo box. On a match, it
        ''' fills every type field with fixed values and with block parameters taken from settings.
        ''' </summary>
        Public Overrides Function getDefaults() As Boolean
            getDefaults = False
            Dim TypeName As String = AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Text
            ' The name and ID arrays are parallel, so the index of the matching name selects the
            ' ID. The first exact match wins, and an empty array or no match leaves all fields
            ' untouched and returns False.
            For i As Integer = 0 To HMapVerkTypes.pVerkTypeDefNamesPPL.GetUpperBound(0)
                If HMapVerkTypes.pVerkTypeDefNamesPPL(i) = TypeName Then
                    pVerkTypeID = HMapVerkTypes.pVerkTypeDefIDsPPL(i)
                    ' The same type ID goes to slots 2 to 5, and slot 1 is hidden while the others
                    ' are shown.
                    pTypeID2 = pVerkTypeID
                    pTypeID3 = pVerkTypeID
                    pTypeID4 = pVerkTypeID
                    pTypeID5 = pVerkTypeID
                    pTypeShow1 = False
                    pTypeShow2 = True
                    pTypeShow3 = True
                    pTypeShow4 = True
                    pTypeShow5 = True
                    ' A count of 0 and an empty symbol mean no vehicle symbol until a caller sets
                    ' one, as the caller-supplied createObj does.
                    pTypeGeomCount = 0
                    pTypeGeomDist1 = 5.0
                    pTypeGeomDist2 = 2.5
                    pTypeGeomSymbol = ""
                    ' The block names, insertion angle, scale and offsets are read from
                    ' application settings rather than fixed here.
                    pTypeGeomSymbol2 = My.Settings.HMapVerkVerkehrFzgAnzahl_BlockName
                    pTypePlatzNummerBlock = My.Settings.HMapVerkVerkehrParkPlatzNummer_BlockName
                    pTypePlatzNummerStart = 0
                    pTypePlatzNummerIntervall = 1
                    pTypePlatzNummerInsAngleRelative = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsAngleRelative
                    pTypePlatzNummerBlockScale = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsScale
                    pTypePlatzNummerBlockMoveX = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsMoveX
                    pTypePlatzNummerBlockMoveY = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsMoveY
                    getDefaults = True
                    Exit For
                End If
            Next
        End Function

    End Class

End Class
