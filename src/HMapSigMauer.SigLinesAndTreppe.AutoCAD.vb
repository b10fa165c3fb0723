' Generates and stores line signatures drawn between two border curves, for wall objects and stair
' objects nested in HMapObjects. For walls, createSigLines samples points along the first edge and
' builds short parallel strokes from each point toward the second edge. It trims the strokes to
' both edges and gathers the accepted ones into one block per symbol size, whose single
' model-space reference is recorded in pSigLines. The calculation type and spacing values move
' between the instance fields and My.Settings. For stairs, saveCacheData regenerates the lines and
' tags the edges and the generated entities with XData, which getCacheData later reads back from
' the first entity in pSigLines. createSig prompts for two edges and returns a new object only
' when that save succeeds.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports System.ComponentModel


Partial Public Class HMapObjects

  ''' <summary>
  ''' Datenklasse für Signaturen (HMapSig-Signaturen)
  ''' </summary>
  Partial Public Class HMapSigMauer
    Inherits HMapSigBase

    ''' <summary>
    ''' Returns True once at least one block reference is in pSigLines. It returns False without
    ''' drawing when either edge ID is invalid or deleteSigLines fails. Each symbol size gets its
    ''' own block definition and reference.
    ''' </summary>
    Private Function createSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
      Dim anyCreated As Boolean = False

      If pBorderObjID1.IsValid = True AndAlso
        pBorderObjID2.IsValid = True AndAlso
        deleteSigLines(TrAct, AcadDoc) Then
        If My.Settings.HMapDebugOutput Then TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Key, False, False, True)
        If Me.pSigLines IsNot Nothing Then
          Me.pSigLines.Dispose()
          Me.pSigLines = Nothing
        End If
        ' The fresh collection gathers the block reference IDs of every symbol size in this run.
        Me.pSigLines = New ObjectIdCollection

        Dim SymbBlkRef As BlockReference
        Dim SymbBlkDef As BlockTableRecord = Nothing
        Dim VektorBasispunkt_zu_Ursprung As Vector3d

        Dim CurveRefLine1 As Curve = Nothing
        Dim CurveRefLine2 As Curve = Nothing

        'Signatur in beiden Maßstäben
        Dim SigDistLine As Double
        Dim SigDistLine2 As Double

        Dim Signatur_NeigungsVektor As Double

        SymbBlkDef = Nothing

        ' Without annotative scaling only one size is used: the drawing scale divided by 1000, so
        ' a scale of 500 gives 0.5. With annotative scaling active, one pass runs per annotation
        ' scale value.
        Dim symbSizes As Double() = {AppGlobal.HMapDWGMassstab / 1000}

        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
          symbSizes = F_HMapScaleListEdit.getAnnoScales_asValueArray(AcadDoc.Database).ToArray()
        End If

        For Each symbSize As Double In symbSizes

          ' The sample spacing along edge 1 is the signature distance times the size, so pSigDist
          ' 6 at size 0.5 asks for points 3 units apart. Fewer than two points skips this size
          ' entirely.
          Dim punkteColl As Point3dCollection = TORTERIOAcTools.CurveToPoints(TrAct, pBorderObjID1, pSigDist * symbSize, True, False)

          If punkteColl IsNot Nothing AndAlso punkteColl.Count >= 2 Then

            Dim AcadMS As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
            CurveRefLine1 = TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForRead)
            CurveRefLine2 = TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForRead)

            ' Block references go on the configured signature layer, while the strokes inside the
            ' block go on layer 0 with color 7.
            Dim ObjLayerID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_MauerSigLineLayer,
                                                               My.Settings.HMapSig_MauerSigLineLayerColor, -1, 0, "", True, True, 0)
            Dim ObjLayerID_Elements As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0, "", True, True, 0)

            Dim Winkel As Double = 0
            ' Side selection uses the middle sample, index Int(Count / 2), so both 5 and 4 points
            ' pick index 2. Two probe points at pSigDist / 10 in the π/2 and 3π/2 directions are
            ' compared against the closest point on the extended edge 2. The nearer probe decides
            ' whether the strokes are turned by 90° or 270° from the tangent.
            Dim punktMitte As Point3d = punkteColl(CInt(Int(punkteColl.Count / 2)))
            Dim punktRef2 As Point3d = CurveRefLine2.GetClosestPointTo(punktMitte, True)
            Dim punktVorneH1 As Point3d = TORTERIOAcTools.getPolarPoint(punktMitte, pSigDist / 10, Math.PI / 2)
            Dim punktVorneH2 As Point3d = TORTERIOAcTools.getPolarPoint(punktMitte, pSigDist / 10, Math.PI * 1.5)

            If punktRef2.DistanceTo(punktVorneH1) < punktRef2.DistanceTo(punktVorneH2) Then
              Winkel = Math.PI / 2        'Richtung Punkt 1
            Else
              Winkel = Math.PI * 1.5    'Richtung Punkt 2
            End If

            'Winkelabweichung von Kante
            Select Case pCalcType
              ' Type 0 adds 15° (π/12) and type 1 subtracts it. Type 2 and any other value leave
              ' the angle unchanged, but only type 2 also switches to the single-stroke mode
              ' below.
              Case 0 '+15°

                Winkel = Winkel + Math.PI / 12

              Case 1 '-15°

                Winkel = Winkel - Math.PI / 12

              Case 2 '0°

                Winkel = Winkel

            End Select

            SigDistLine = pSigDist * symbSize
            ' SigDistLine2 is both the stroke length and the sideways spacing between parallel
            ' strokes, scaled by the symbol size.
            SigDistLine2 = pSigDist2 * symbSize

            'Signatur
            For i As Integer = 0 To punkteColl.Count - 1
              Dim punktKante1 As Point3d
              Dim punktKante2 As Point3d

              'Neigungswinkel zum Tangentialvektor
              Signatur_NeigungsVektor = TORTERIOAcTools.CurvePointAngle(CurveRefLine1, punkteColl(i)) + Winkel
              punktKante1 = punkteColl(i)
              ' Each raw stroke runs from the sample point along the edge tangent angle plus the
              ' side angle, SigDistLine2 long, before it is trimmed to the edges.
              punktKante2 = TORTERIOAcTools.getPolarPoint(punkteColl(i), SigDistLine2, Signatur_NeigungsVektor)

              Dim SignLines(3) As Line
              Dim SignLineCount As Integer = 0

              ' Prüfung der Position der Strichlinien in Abhängigkeit mit der Strecke zwischen der zwei Bezugskanten  
              '(Abstand weniger als die Streckenlänge ist immernötig und es dient zur Reduzierung der Fehlerlinien)
              Dim LmbMin As Double = -1.5
              Dim LmbMax As Double = 1.5
              ' Type 2 collapses the offset range to 0, so only one centered stroke is built per
              ' sample point.
              If pCalcType = 2 Then
                LmbMin = 0
                LmbMax = 0
              End If

              ' The Double loop steps by 1 from LmbMin, giving offsets -1.5, -0.5, 0.5 and 1.5
              ' that fill the four slots of SignLines. With SigDistLine2 = 3 the strokes sit -4.5,
              ' -1.5, 1.5 and 4.5 units to the side, perpendicular to their direction.
              For SignLineNr As Double = LmbMin To LmbMax

                ' Erstellung von 4 Strichlinien (parallel)
                SignLines(SignLineCount) = New Line(TORTERIOAcTools.getPolarPoint(punktKante1, SignLineNr * SigDistLine2, Signatur_NeigungsVektor + Math.PI / 2),
                                          TORTERIOAcTools.getPolarPoint(punktKante2, SignLineNr * SigDistLine2, Signatur_NeigungsVektor + Math.PI / 2))

                ' Alle Strichlinienenden werden angepasst, damit Kollision zwischen der Strichline und den Bezugskanten nicht vorkommt
                Dim CrossColl As Point3dCollection = Nothing

                If SignLines(SignLineCount) IsNot Nothing Then
                  ' The stroke is extended to meet edge 1, and its start moves to the hit nearest
                  ' its far end. No hit discards the stroke, and Exit For drops every remaining
                  ' offset for this sample point.
                  CrossColl = TORTERIOAcTools.getIntersectPoints(SignLines(SignLineCount), CurveRefLine1, Intersect.ExtendThis)
                  If CrossColl IsNot Nothing AndAlso CrossColl.Count > 0 Then
                    SignLines(SignLineCount).StartPoint = TORTERIOAcTools.getNearestPointInCollection(SignLines(SignLineCount).EndPoint, CrossColl)
                  Else
                    SignLines(SignLineCount).Dispose()
                    SignLines(SignLineCount) = Nothing
                    Exit For
                  End If
                End If

                If SignLines(SignLineCount) IsNot Nothing Then
                  ' The same is done on edge 2, choosing the hit nearest the already corrected
                  ' start, so the stroke spans from edge 1 to edge 2.
                  CrossColl = TORTERIOAcTools.getIntersectPoints(SignLines(SignLineCount), CurveRefLine2, Intersect.ExtendThis)
                  If CrossColl IsNot Nothing AndAlso CrossColl.Count > 0 Then
                    SignLines(SignLineCount).EndPoint = TORTERIOAcTools.getNearestPointInCollection(SignLines(SignLineCount).StartPoint, CrossColl)
                  Else
                    SignLines(SignLineCount).Dispose()
                    SignLines(SignLineCount) = Nothing
                    Exit For
                  End If
                End If

                'Abstand zwischen Startpunkt der Strichlinien und Bezugskante wird geprüft (nichtlinear darf linear annähern)
                If SignLines(SignLineCount) IsNot Nothing AndAlso pCalcType <> 2 Then
                  ' A start that slid too far along edge 1 is rejected. The limit is twice the
                  ' lateral offset, so offset 1.5 with SigDistLine2 = 3 allows 9 units. Type 2
                  ' skips this check, since its zero offset would give a limit of 0.
                  If punktKante1.DistanceTo(SignLines(SignLineCount).StartPoint) > Math.Abs(2 * SignLineNr * SigDistLine2) Then
                    SignLines(SignLineCount).Dispose()
                    SignLines(SignLineCount) = Nothing
                    Exit For
                  End If
                End If

                ' Entfernung von Strichlinien mit Schnittpunkt mit den Mauerkanten
                If SignLines(SignLineCount) IsNot Nothing Then
                  ' With the trimmed endpoints, more than one intersection with either edge means
                  ' the stroke crosses that edge again between its ends, so it is dropped. A
                  ' Nothing result is dropped as well.
                  CrossColl = TORTERIOAcTools.getIntersectPoints(CType(SignLines(SignLineCount), Entity), CType(CurveRefLine1, Entity), Intersect.OnBothOperands)
                  If CrossColl Is Nothing OrElse CrossColl.Count > 1 Then
                    SignLines(SignLineCount).Dispose()
                    SignLines(SignLineCount) = Nothing
                  Else
                    CrossColl = TORTERIOAcTools.getIntersectPoints(SignLines(SignLineCount), CurveRefLine2, Intersect.OnBothOperands)
                    If CrossColl Is Nothing OrElse CrossColl.Count > 1 Then
                      SignLines(SignLineCount).Dispose()
                      SignLines(SignLineCount) = Nothing
                    End If
                  End If
                End If

                ' Erhaltung von Strichlinien ohne Schnittpunkt mit den Mauerkanten
                If SignLines(SignLineCount) Is Nothing Then Exit For

                ' Every rejection ends the offset loop, so the kept strokes always fill SignLines
                ' from slot 0 without gaps.
                SignLineCount += 1

              Next


              'Hinzufügen zur Signatur
              ' Aufgrund der Schlaufe berücksichtigt die Funktion auch "-0-", mit welcher keine Strichlinien eingesetzt werden sollen. 
              ' Letztendlich werden nur 3 Striche zur gleichen Zeit bearbeitet. Aus diesem Grund ist dieser Zustand als "Ungerade Zahl der Strichlinien", in welchem die Signatur durch eine Bloackreferenz durchgeführt wird, definiert.
              If SignLines(0) IsNot Nothing AndAlso (pCalcType = 2 OrElse (SignLines(1) IsNot Nothing AndAlso SignLines(2) IsNot Nothing AndAlso SignLines(3) IsNot Nothing)) Then

                ' The block definition and its one reference are created on the first accepted
                ' sample point of this size. The block name combines edge 1's handle with the
                ' size, and the first stroke's start becomes the insertion point.
                If SymbBlkDef Is Nothing Then

                  'Block- und evtl. Layername erzeugen
                  Dim SymbBlkName As String = CreateBlockName("HMapMauer", Hex(CurveRefLine1.Handle.Value), symbSize)

                  'Layer- und Blockdefinition einrichten, wenn nicht schon vorhanden
                  SymbBlkDef = createBlockDef(TrAct, AcadDoc.Database, SymbBlkName, AcadDoc.Database.Insunits, Nothing, True)
                  ' This base vector is kept for the whole size, so every later stroke is shifted
                  ' by the same amount and keeps its drawn position relative to the insertion
                  ' point.
                  VektorBasispunkt_zu_Ursprung = SignLines(0).StartPoint.GetAsVector

                  SymbBlkRef = New BlockReference(SignLines(0).StartPoint, SymbBlkDef.ObjectId)
                  If ObjLayerID.IsValid Then SymbBlkRef.LayerId = ObjLayerID
                  pSigLines.Add(AcadMS.AppendEntity(SymbBlkRef))
                  TrAct.AddNewlyCreatedDBObject(SymbBlkRef, True)

                  If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, SymbBlkRef, symbSize)

                End If

                ' Entities can only be appended to a definition that is open for write.
                If SymbBlkDef.IsWriteEnabled = False Then
                  SymbBlkDef.UpgradeOpen()
                End If
                For z As Integer = 0 To 3
                  If SignLines(z) IsNot Nothing Then
                    'Referenzelement dem Signaturblock bzw. den Ursprung zuweisen (negativ, um die Linien im Block zu verschieben)
                    SignLines(z).TransformBy(Matrix3d.Displacement(VektorBasispunkt_zu_Ursprung.Negate))

                    'Scale aus AnnoScaling herausnehmen
                    If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                      ' Under annotative scaling the strokes were built at size-scaled lengths.
                      ' Scaling by 1 / size about the origin stores them unscaled; size 0.5, for
                      ' example, doubles them.
                      SignLines(z).TransformBy(Matrix3d.Scaling(1.0 / symbSize, Point3d.Origin))
                    End If

                    SignLines(z).LayerId = ObjLayerID_Elements
                    ' Once appended and added to the transaction, the line belongs to the
                    ' database; the array slots are later only cleared, not disposed.
                    SymbBlkDef.AppendEntity(SignLines(z))
                    TrAct.AddNewlyCreatedDBObject(SignLines(z), True)
                  End If
                Next
              Else
                ' Reaching this branch means not all four strokes survived (or the single type 2
                ' stroke failed), so the partial set is disposed.
                For z As Integer = 0 To 3
                  If SignLines(z) IsNot Nothing Then SignLines(z).Dispose()
                Next
              End If

              ' Clearing the slots keeps this point's strokes out of the next sample point's
              ' acceptance test.
              SignLines(0) = Nothing
              SignLines(1) = Nothing
              SignLines(2) = Nothing
              SignLines(3) = Nothing
            Next

            ' pSigLines only grows across sizes, so once a reference exists this stays True even
            ' if a later size yields no points.
            anyCreated = pSigLines IsNot Nothing AndAlso pSigLines.Count > 0
          End If 'punkteColl IsNot Nothing Then
          ' The reset forces a new block definition and reference for the next symbol size.
          SymbBlkDef = Nothing
        Next 'symbSize
        If My.Settings.HMapDebugOutput Then TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
      End If
      Return anyCreated
    End Function

    ''' <summary>
    ''' Writes the calculation type and both distances to user settings and saves them; any
    ''' exception returns False. This overload reads SigDist and SigDist2, while the shared overload
    ''' reads the fields directly.
    ''' </summary>
    Public Overloads Function savePropertiesAsDefaults() As Boolean
      Dim success As Boolean = True
      Try
        'Mauersignatur
        My.Settings.HMapSig_MauerCalcType = Me.pCalcType
        My.Settings.HMapSig_MauerDist = Me.SigDist
        My.Settings.HMapSig_MauerDist2 = Me.SigDist2
        My.Settings.Save()
      Catch ex As Exception
        success = False
      End Try
      Return success
    End Function

    ''' <summary>
    ''' Does the same for a passed object and returns False if any assignment or Save throws.
    ''' </summary>
    Public Overloads Shared Function savePropertiesAsDefaults(ByRef MauerObj As HMapSigMauer) As Boolean
      Dim success As Boolean = True
      Try
        'Mauersignatur
        My.Settings.HMapSig_MauerCalcType = MauerObj.pCalcType
        My.Settings.HMapSig_MauerDist = MauerObj.pSigDist
        My.Settings.HMapSig_MauerDist2 = MauerObj.pSigDist2
        My.Settings.Save()
      Catch ex As Exception
        success = False
      End Try
      Return success
    End Function

    ''' <summary>
    ''' Loads the three values from settings into the fields without validation and always returns
    ''' True.
    ''' </summary>
    Public Overloads Function getDefaults() As Boolean
      pCalcType = My.Settings.HMapSig_MauerCalcType
      pSigDist = My.Settings.HMapSig_MauerDist
      pSigDist2 = My.Settings.HMapSig_MauerDist2
      Return True
    End Function

  End Class

  ''' <summary>
  ''' Datenklasse für Signaturen (HMapSig-Signaturen)
  ''' </summary>
  Partial Public Class HMapSigTreppe
    Inherits HMapSigBase

    ''' <summary>
    ''' A value of zero or below is refused with a message box, and the previous distance is kept.
    ''' </summary>
    <Browsable(True), DisplayName("Abstand Stufenlinien"), DefaultValueAttribute(6.0), CategoryAttribute("HMapSig-Treppe"), Description("Abstand zwischen den Stufenlinien")>
    Public Property Dist As Double
      Get
        Return pDist
      End Get
      Set(value As Double)
        If value <= 0 Then
          MsgBox("Wert unzulässig, muss > 0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
        Else
          pDist = value
        End If
      End Set
    End Property

    <Browsable(True), DisplayName("Verlauf/Richtung Stufen"), DefaultValueAttribute(0), CategoryAttribute("HMapSig-Treppe"), Description("Darstellungstyp (Winkel) des Treppenverlaufs" & vbCrLf & "Vektor Start- und Endpunkt der ersten Kante bestimmen Richtung" & vbCrLf & "Vektor Start- und Endpunkt der zweiten Kante bestimmen Richtung" & vbCrLf & "Vektor Mitte zwischen den beiden Startpunkten und Mitte zwischen den beiden Endpunkten")>
    Public Property CalcType As Integer
      Get
        Return pCalcType
      End Get
      Set(value As Integer)
        ' Any integer is stored; no range check is made.
        pCalcType = value
      End Set
    End Property


    ''' <summary>
    ''' Starts with a step distance of 0.6 until defaults or cached data replace it.
    ''' </summary>
    Public Sub New(ByRef ParentClassType As Type)
      MyBase.New(ParentClassType)
      'Treppe
      pDist = 0.6
    End Sub

    Public Overloads Sub myFinalize()
      MyBase.myFinalize()
    End Sub

    ''' <summary>
    ''' Liest alle Sign.spezifischen Objektdaten für die gegebene ObjNr ein
    ''' </summary>
    Public Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean

      ' Returns True only when getAllGeom succeeds and the first entity in pSigLines carries an
      ' XData record headed by the HMapSig application name. Values are read by position: i+3 is
      ' the calc type and i+4 the distance, matching the order saveCacheData writes. Replacing
      ' commas with dots lets Val parse either decimal separator.
      getCacheData = False

      If getAllGeom(TrAct, AcadDoc, ReInit) Then
        ' TreppenDaten ermitteln, TreppenDaten stehen bei SigLine(0.0)
        Dim AcadObject As DBObject = TORTERIOAcTools.getObjectByObjectID(TrAct, pSigLines(0), OpenMode.ForRead)
        If AcadObject IsNot Nothing Then
          If AcadObject.XData IsNot Nothing Then
            Dim Data As TypedValue() = AcadObject.XData.AsArray()
            Dim upperBound As Integer = Data.GetUpperBound(0)
            For i As Integer = 0 To upperBound
              ' Group code 1001 marks a registered application name within XData.
              If Data(i).TypeCode = 1001 AndAlso Data(i).Value.ToString = "HMapSig" Then
                ' A missing or malformed value after the name is reported, and the search
                ' continues with later entries.
                Try
                  pCalcType = CInt(Data(i + 3).Value)
                  pDist = Val(Data(i + 4).Value.ToString.Replace(",", "."))
                  getCacheData = True
                  Exit For
                Catch ex As Exception
                  TORTERIOMessaging.MessageAdd2("Daten der Signatur nicht konsistent, Detailinformation Abrufen wurde abgebrochen " &
                                          "(SignaturID: '" & Key & "', " &
                                          "Element-Handle: '" & Hex(pSigLines(0).Handle.Value) & "')", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End Try
              End If
            Next 'i
          End If
        End If
      End If
    End Function


    ''' <summary>
    ''' Schreibt alle Sign.spezifischen Objektdaten für die gegebene ObjNr
    ''' </summary>
    Public Overloads Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
      ' The result stays True when the edges are invalid. No generated lines or an exception
      ' while writing XData sets False.
      saveCacheData = True
      ' Existing lines are removed and then regenerated, and XData is written only when generation
      ' reports success.
      If pBorderObjID1.IsValid AndAlso pBorderObjID2.IsValid Then
        deleteSigLines(TrAct, AcadDoc)

        If createSigLines(TrAct, AcadDoc) Then
          '=================================
          Dim BasisDaten_Key(2) As Short
          Dim BasisDaten_Val(2) As Object
          Dim BasisDaten_CalcType(6) As Short
          Dim BasisDaten_CalcVal(6) As Object

          Try
            ' Edge records start with the signature's Key as application name (1001), then a
            ' 32-bit entity type (1071) and a 16-bit marker (1070) of 1.
            BasisDaten_Key(0) = 1001
            BasisDaten_Val(0) = Key
            BasisDaten_Key(1) = 1071
            BasisDaten_Val(1) = SigEntityType.Border1 '1001 AppKey, '1000 LineString key, '1070 uses in SigLine
            BasisDaten_Key(2) = 1070
            BasisDaten_Val(2) = 1 'SignEntityType.Border

            ' XData is set through the ActiveX object of each edge, opened for write in the
            ' transaction.
            CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(BasisDaten_Key, BasisDaten_Val)

            If pBorderObjID2.IsValid Then
              ' Only the type slot changes for edge 2; the key and marker are reused.
              BasisDaten_Key(1) = 1071
              BasisDaten_Val(1) = SigEntityType.Border2 '1001 AppKey, '1000 LineString key, '1070 uses in SigLine

              CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(BasisDaten_Key, BasisDaten_Val)
            End If

            'SigLines
            If Me.pSigLines IsNot Nothing AndAlso pSigLines.Count > 0 Then

              ' Generated entities get two records. One is under Key with the SubEnt type and
              ' marker 2. The other is under HMapSig, holding Key, a type string, the calc type
              ' (1070), the distance as a real (1040), and the integers 0 and 4.
              BasisDaten_Key(0) = 1001
              BasisDaten_Val(0) = Key
              BasisDaten_Key(1) = 1071
              BasisDaten_Val(1) = SigEntityType.SubEnt '1001 AppKey, '1000 LineString key, '1070 uses in SigLine
              BasisDaten_Key(2) = 1070
              BasisDaten_Val(2) = 2

              BasisDaten_CalcType(0) = 1001
              BasisDaten_CalcVal(0) = "HMapSig"
              BasisDaten_CalcType(1) = 1000
              BasisDaten_CalcVal(1) = Me.Key
              BasisDaten_CalcType(2) = 1000
              BasisDaten_CalcVal(2) = "HMapMauer"
              BasisDaten_CalcType(3) = 1070
              BasisDaten_CalcVal(3) = Me.pCalcType
              BasisDaten_CalcType(4) = 1040
              BasisDaten_CalcVal(4) = Me.pDist
              BasisDaten_CalcType(5) = 1070
              BasisDaten_CalcVal(5) = 0
              BasisDaten_CalcType(6) = 1070
              BasisDaten_CalcVal(6) = 4

              ' Each entity is opened for write once per record, and the two records use different
              ' application names, so both are kept.
              For Each drawObjID As ObjectId In Me.pSigLines
                CType(TORTERIOAcTools.getObjectByObjectID(TrAct, drawObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(BasisDaten_Key, BasisDaten_Val)
                CType(TORTERIOAcTools.getObjectByObjectID(TrAct, drawObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(BasisDaten_CalcType, BasisDaten_CalcVal)
              Next 'drawObjID
            End If

          Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen (SignaturID: '" &
                                      Key & "')", "TORTERIO.HMap.HMapObjects.HMapSigMauer.saveCacheData", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            saveCacheData = False
          End Try

        Else
          TORTERIOMessaging.MessageAdd("Es konnten keine Signaturlinien generiert werden", "TORTERIO.HMap.HMapObjects.HMapSigMauer.saveCacheData", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
          saveCacheData = False
        End If

      End If
    End Function

    ''' <summary>
    ''' Prompts for edge 1, which must be owned by model space, then for edge 2 only when twoK is
    ''' True; without a second edge the call ends with a message and returns Nothing. The new object
    ''' loads defaults and takes both edge IDs. It must then pass saveCacheData, which draws the
    ''' lines, before it is returned.
    ''' </summary>
    Public Overloads Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal twoK As Boolean) As HMapSigTreppe
      Dim newDrawObj As HMapSigTreppe = Nothing
      Dim myCurve As Curve = Nothing
      Dim myCurve2 As Curve = Nothing
      Try
        Dim MS As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
        myCurve = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Treppenkante 1 wählen: ", Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False)
        If myCurve IsNot Nothing AndAlso myCurve.OwnerId = MS.ObjectId Then
          If twoK Then
            myCurve2 = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Treppenkante 2 wählen: ", Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False)
          End If
          If myCurve2 IsNot Nothing Then
            ' Identical handles mean the same entity was picked twice.
            If myCurve2.Handle.Value = myCurve.Handle.Value Then
              TORTERIOMessaging.MessageAdd("2 Mauerkanten dürfen nicht das gleiche Element sein", "TORTERIO.HMap.HMapObjects.HMapSigMauer.CreateSig", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Else
              Dim newDrawObjTreppe As HMapSigTreppe = New HMapSigTreppe(myCurve.ObjectId, CreateSigKey("HMapTreppe", Hex(myCurve.Handle.Value)))
              If newDrawObjTreppe IsNot Nothing Then
                If newDrawObjTreppe.getDefaults Then
                  newDrawObjTreppe.pBorderObjID1 = myCurve.ObjectId
                  newDrawObjTreppe.pBorderObjID2 = myCurve2.ObjectId
                  ' Only a successful save hands back the object; otherwise newDrawObj stays
                  ' Nothing.
                  If newDrawObjTreppe.saveCacheData(TrAct, AcadDoc) Then
                    newDrawObj = newDrawObjTreppe
                  End If
                End If
              End If
            End If
          Else
            TORTERIOMessaging.MessageAdd2("Keine Kante 2 gezeigt oder Element nicht im Modellbereich", Nothing, TORTERIOMessaging.MsgTypes.UserInfo, False, Nothing)
          End If
        Else
          TORTERIOMessaging.MessageAdd2("Kein Treppenkante 1 gezeigt oder Element nicht im Modellbereich", Nothing, TORTERIOMessaging.MsgTypes.UserInfo, False, Nothing)
        End If
      Catch ex As Exception
        TORTERIOMessaging.MessageAdd("Erstellen der Signatur wurde abgebrochen", "TORTERIO.HMap.HMapObjects.HMapSigTreppe.CreateSig", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
      End Try
      ' Returns Nothing on any failure. Exceptions are reported as messages.
      Return newDrawObj
    End Function

  End Class

End Class
