' Collects polylines from three wildcard-filtered selections in the active drawing and groups them
' into parking-area candidates, each built around one base curve from the first selection. An
' angle curve is attached to a candidate when one of its endpoints lies within the tolerance of
' the base curve's start or end. A roadway curve is then attached when it touches one of those
' angle curves, so the angle pass must run first. Candidates holding all four curves are handed to
' HMapVerkParkplatzFlaeche.createObj, and incomplete ones are only counted. All curves are read
' inside the caller's open transaction.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

''' <summary>
''' Holds only the shared entry point and the nested candidate type, and keeps no state of its own.
''' </summary>
Public Class HMapObjects_ParkFlaechen
    ''' <summary>
    ''' Returns True whenever at least one candidate was found, even if every candidate was
    ''' incomplete. Returns False when getFlaechen yields Nothing or an empty list, or when any
    ''' exception is raised; the exception is then posted through TORTERIOMessaging instead of
    ''' propagating. The caller must already have the transaction open, because this method neither
    ''' starts nor commits it.
    ''' </summary>
    Public Shared Function HMapVerkehr_findParkFlaechen(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, DefaultFzgName As String, DefaultFzgAnzahlName As String) As Boolean
        Dim ret As Boolean = False
        Try
            Dim ed As Editor = AcadDoc.Editor
            ' alle Flächen selektieren
            Dim alleFlaechen As List(Of ParkFlaecheItem) = ParkFlaecheItem.getFlaechen(AcadDoc, TrAct)
            Dim anzFehlerhaft As Integer = 0
            ' Nothing here means no base curves were selected, and getFlaechen has already posted
            ' a message for that case.
            If (Not alleFlaechen Is Nothing) AndAlso (alleFlaechen.Count > 0) Then
                For Each einFla As ParkFlaecheItem In alleFlaechen
                    ' Only complete candidates (base, both angle curves and roadway) are passed
                    ' on, so a candidate whose roadway never matched just adds one to
                    ' anzFehlerhaft.
                    If einFla.isValid Then
                        '** wenn Fläche gültig, Updaten
                        If Not einFla.assignHMapInfos(AcadDoc, TrAct, DefaultFzgName, DefaultFzgAnzahlName) Then

                        End If
                    Else
                        anzFehlerhaft += 1
                    End If
                Next
                ' Output goes only to the debug listener, for example "3 fehlerhafte Flächen aus
                ' gesamt 10", and the user sees nothing.
                Debug.Print(anzFehlerhaft.ToString & " fehlerhafte Flächen aus gesamt " & alleFlaechen.Count.ToString)
                ret = True
            Else
                ' nichts zu tun
            End If


        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapVerkDB2.HMapParkFlaechen.HMapVerkehr_findParkFlaechen", ex, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
        End Try
        Return ret
    End Function
    Friend Class ParkFlaecheItem
        ''' <summary>
        ''' Wildcard patterns passed to the selection helper in getFlaechen, one per role: base
        ''' curves, roadway curves and angle curves.
        ''' </summary>
        Private Const LayGehsteig As String = "_1_Gehsteig*"
        Private Const LayFahrbahn As String = "_2_Strasse*"
        Private Const LayWinkel As String = "_3_Richtung*"
        ''' <summary>
        ''' Maximum endpoint distance in drawing units for two curves to count as joined; all
        ''' comparisons are strict, so a gap of 0.004 joins and 0.005 does not.
        ''' </summary>
        Private Const Tolerance As Double = 0.005
        Private Const deleteCurvesAfterAssign As Boolean = True

        ''' <summary>
        ''' Base curve from the first selection, whose start and end points the angle curves are
        ''' matched against.
        ''' </summary>
        Private pCurve As Teigha.DatabaseServices.Curve = Nothing
        ''' <summary>
        ''' pWinkelCurve1 touches the base start point and pWinkelCurve2 the base end point, while
        ''' pFahrbahnCurve touches either angle curve; each slot is filled at most once.
        ''' </summary>
        Private pWinkelCurve1 As Teigha.DatabaseServices.Curve = Nothing
        Private pWinkelCurve2 As Teigha.DatabaseServices.Curve = Nothing
        Private pFahrbahnCurve As Teigha.DatabaseServices.Curve = Nothing

        Friend Sub New(ByRef CurveObj As Teigha.DatabaseServices.Curve)
            pCurve = CurveObj
        End Sub

        ''' <summary>
        ''' Tries to place an angle curve into a free slot and returns True only if it was taken.
        ''' When one slot is filled, only the opposite base endpoint is tested. When neither is, the
        ''' pairings are tested in the order start-start, end-start, start-end, end-end, and the
        ''' first hit wins. A curve touching both base ends therefore fills just one slot.
        ''' </summary>
        Private Function checkWinkelCurve(ByRef Curve As Teigha.DatabaseServices.Curve) As Boolean
            Dim ret As Boolean = False
            ' With both slots taken the curve is refused, so getFlaechen offers it to the next
            ' candidate.
            If (Not pWinkelCurve1 Is Nothing) AndAlso (Not pWinkelCurve2 Is Nothing) Then
                '' nix zu tun
            ElseIf Not pWinkelCurve1 Is Nothing Then
                '** pWinkelCurve2 checken
                If pCurve.EndPoint.DistanceTo(Curve.StartPoint) < Tolerance Then
                    '/* Winkelcurve2 gefunden
                    pWinkelCurve2 = Curve
                    ret = True
                ElseIf pCurve.EndPoint.DistanceTo(Curve.EndPoint) < Tolerance Then
                    '/* Winkelcurve2 gefunden
                    pWinkelCurve2 = Curve
                    ret = True
                End If

            ElseIf Not pWinkelCurve2 Is Nothing Then
                '** pWinkelCurve1 checken
                If pCurve.StartPoint.DistanceTo(Curve.StartPoint) < Tolerance Then
                    '/* Winkelcurve1 gefunden
                    pWinkelCurve1 = Curve
                    ret = True
                ElseIf pCurve.StartPoint.DistanceTo(Curve.EndPoint) < Tolerance Then
                    '/* Winkelcurve1 gefunden
                    pWinkelCurve1 = Curve
                    ret = True
                End If

            Else
                '** keiner belegt, checken
                If pCurve.StartPoint.DistanceTo(Curve.StartPoint) < Tolerance Then
                    pWinkelCurve1 = Curve
                    ret = True
                ElseIf pCurve.EndPoint.DistanceTo(Curve.StartPoint) < Tolerance Then
                    pWinkelCurve2 = Curve
                    ret = True
                ElseIf pCurve.StartPoint.DistanceTo(Curve.EndPoint) < Tolerance Then
                    pWinkelCurve1 = Curve
                    ret = True
                ElseIf pCurve.EndPoint.DistanceTo(Curve.EndPoint) < Tolerance Then
                    pWinkelCurve2 = Curve
                    ret = True
                End If
            End If

            Return ret
        End Function
        ''' <summary>
        ''' Accepts the curve only while no roadway is set, and only if an endpoint lies within the
        ''' tolerance of an endpoint of an assigned angle curve. With no angle curve assigned,
        ''' doesCurvesConnect returns False, which is why getFlaechen processes the angle selection
        ''' before this one.
        ''' </summary>
        Private Function checkFahrbahnCurve(ByRef Curve As Teigha.DatabaseServices.Curve) As Boolean
            Dim ret As Boolean = False
            If pFahrbahnCurve Is Nothing Then
                '** die müssen sich an verbunden Curves verbinden
                If doesCurvesConnect(Curve, pWinkelCurve1) Then
                    pFahrbahnCurve = Curve
                    ret = True
                ElseIf doesCurvesConnect(Curve, pWinkelCurve2) Then
                    pFahrbahnCurve = Curve
                    ret = True
                End If
            End If
            Return ret
        End Function
        ''' <summary>
        ''' Returns True if any of the four endpoint pairings is closer than the tolerance, and
        ''' False if either curve is Nothing. For example, endpoints at (0,0) and (0.003,0) count as
        ''' joined.
        ''' </summary>
        Private Function doesCurvesConnect(ByRef Curve1 As Teigha.DatabaseServices.Curve, ByRef Curve2 As Teigha.DatabaseServices.Curve) As Boolean
            Dim ret As Boolean = False
            If (Not Curve1 Is Nothing) AndAlso (Not Curve2 Is Nothing) Then
                If Curve1.StartPoint.DistanceTo(Curve2.StartPoint) < Tolerance Then
                    ret = True
                ElseIf Curve1.StartPoint.DistanceTo(Curve2.EndPoint) < Tolerance Then
                    ret = True
                ElseIf Curve1.EndPoint.DistanceTo(Curve2.StartPoint) < Tolerance Then
                    ret = True
                ElseIf Curve1.EndPoint.DistanceTo(Curve2.EndPoint) < Tolerance Then
                    ret = True
                End If
            End If
            Return ret
        End Function

        Friend Function isValid() As Boolean
            Dim ret As Boolean = True
            ' Uses the non-short-circuit And, so all four checks are evaluated; the result is True
            ' only with every slot filled.
            ret = ret And (Not pCurve Is Nothing)
            ret = ret And (Not pWinkelCurve1 Is Nothing)
            ret = ret And (Not pWinkelCurve2 Is Nothing)
            ret = ret And (Not pFahrbahnCurve Is Nothing)
            Return ret
        End Function
        ''' <summary>
        ''' Passes the curves in the order base, roadway, angle 1, angle 2. A Nothing result from
        ''' createObj is the only failure signalled, while exceptions propagate to the handler in
        ''' HMapVerkehr_findParkFlaechen.
        ''' </summary>
        Friend Function assignHMapInfos(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, DefaultFzgName As String, BlockName_ANZAHL As String) As Boolean
            Dim ret As Boolean = True
            '** Errechne Parking
            Dim pParking As HMapObjects.HMapVerkParkplatzFlaeche = HMapObjects.HMapVerkParkplatzFlaeche.createObj(TrAct, AcadDoc, pCurve, pFahrbahnCurve, pWinkelCurve1, pWinkelCurve2, DefaultFzgName, BlockName_ANZAHL)
            If pParking Is Nothing Then ret = False
            Return ret
        End Function
        ''' <summary>
        ''' erzeugt eine Liste von gültigen ParkFlächen
        ''' </summary>
        ''' <param name="AcadDoc">The acad document.</param>
        ''' <returns></returns>
        Friend Shared Function getFlaechen(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction) As List(Of ParkFlaecheItem)

            Dim ret As New List(Of ParkFlaecheItem)
            ' All three selections use the same object type pattern and identical remaining
            ' arguments, differing only in the role pattern.
            Dim allGehsteige As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(AcadDoc.Editor, "*POLY*", LayGehsteig, True, False, "")
            Dim allFahrbahn As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(AcadDoc.Editor, "*POLY*", LayFahrbahn, True, False, "")
            Dim allWinkel As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(AcadDoc.Editor, "*POLY*", LayWinkel, True, False, "")

            ' Without base curves nothing can be matched, so the other two selections are ignored
            ' and Nothing is returned instead of an empty list.
            If (Not allGehsteige Is Nothing) AndAlso (allGehsteige.Count > 0) Then
                '** alle Gehsteig-Polylinien
                For Each actID As Teigha.DatabaseServices.ObjectId In allGehsteige.GetObjectIds
                    ' Invalid or erased ids are skipped, and each remaining base curve gets its
                    ' own candidate in selection order.
                    If actID.IsValid AndAlso (Not actID.IsErased) Then
                        Dim obj As Teigha.DatabaseServices.Curve = TORTERIOAcTools.getObjectByObjectID(TrAct, actID, Teigha.DatabaseServices.OpenMode.ForRead)
                        Dim newParkObj As New ParkFlaecheItem(obj)
                        ret.Add(newParkObj)
                    End If
                Next
                '** alle Winkel-Polylinien checken
                If Not allWinkel Is Nothing Then
                ' Matching is greedy: each angle curve goes to the first candidate in list order
                ' that accepts it. When two base curves share an endpoint, the earlier one claims
                ' the angle curve.
                For Each actID As Teigha.DatabaseServices.ObjectId In allWinkel.GetObjectIds
                    If actID.IsValid AndAlso (Not actID.IsErased) Then
                        Dim obj As Teigha.DatabaseServices.Curve = TORTERIOAcTools.getObjectByObjectID(TrAct, actID, Teigha.DatabaseServices.OpenMode.ForRead)
                        Dim isZugeordnet As Boolean = False
                        For Each pParkCurve As ParkFlaecheItem In ret
                            If pParkCurve.checkWinkelCurve(obj) Then
                                isZugeordnet = True
                                Exit For
                            End If
                        Next
                        If Not isZugeordnet Then
                            ' Unmatched curves are reported by their handle in hex so they can be
                            ' found in the drawing, and are otherwise dropped.
                            Debug.Print("da konnte ein Winkel-Element nicht zugeordnet werden &h" & Hex(obj.Handle.Value))
                        End If
                    End If
                Next
                End If
                '** alle Fahrbahn-Polylinien checken
                If Not allFahrbahn Is Nothing Then
                ' Runs after the angle pass because checkFahrbahnCurve needs assigned angle
                ' curves, and the same first-accepting-candidate rule applies.
                For Each actID As Teigha.DatabaseServices.ObjectId In allFahrbahn.GetObjectIds
                    If actID.IsValid AndAlso (Not actID.IsErased) Then
                        Dim obj As Teigha.DatabaseServices.Curve = TORTERIOAcTools.getObjectByObjectID(TrAct, actID, Teigha.DatabaseServices.OpenMode.ForRead)
                        Dim isZugeordnet As Boolean = False
                        For Each pParkCurve As ParkFlaecheItem In ret
                            If pParkCurve.checkFahrbahnCurve(obj) Then
                                isZugeordnet = True
                                Exit For
                            End If
                        Next
                        If Not isZugeordnet Then
                            Debug.Print("da konnte ein Fahrbahn-Element nicht zugeordnet werden &h" & Hex(obj.Handle.Value))
                        End If
                    End If
                Next
                End If
            Else
                '** Fehlermeldung
                ret.Clear()
                ' Callers must test for Nothing; HMapVerkehr_findParkFlaechen treats it like an
                ' empty result.
                ret = Nothing
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Selektion von gehsteigseitigen Polylinien, keine Elemente gefunden", "TORTERIO.HMap.HMapVerkDB2.HMapParkFlaechen.ParkFlaecheItem.getFlaechen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
            End If

            Return ret
        End Function
    End Class

End Class
