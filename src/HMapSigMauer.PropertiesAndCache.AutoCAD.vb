' Models a wall signature in an AutoCAD drawing: two curves mark the wall edges, and hatch lines
' between them carry the signature parameters as XData. createSig picks or builds the two edges
' interactively, builds a new object and persists it through saveCacheData. saveCacheData redraws
' the signature lines and writes XData to edges and lines. getCacheData reads the parameters back
' from the first signature line, so the XData value layout written in saveCacheData and the
' offsets read in getCacheData must stay in step. SigDist and SigDist2 validate against each
' other, so the order of assignment matters when both change.
#Region " Imports"

Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn

#End Region


Partial Public Class HMapObjects

    ''' <summary>
    ''' Mauer-Signatur-Klasse
    ''' </summary>
    Partial Public Class HMapSigMauer
        Inherits HMapSigBase

#Region " Eigenschaften"

        ''' <summary>
        ''' Group spacing of the signature lines in plot millimetres. It must stay at least four
        ''' times SigDist2. With SigDist2 = 0.5, a value of 1.9 is rejected because 1.9 &lt; 2.0,
        ''' while exactly 2.0 is accepted. To widen SigDist2, raise SigDist first.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
          <System.ComponentModel.DefaultValue(6.0)> _
          <System.ComponentModel.DisplayName("Abstand 1 SignaturLinien")> _
          <System.ComponentModel.Description("Abstand der Signaturliniengruppe (mm am Plot)")> _
          <System.ComponentModel.Category("HMapSig-Mauer")>
        Public Overloads Property SigDist As Double
            Get
                Return pSigDist
            End Get
            Set(ByVal value As Double)
                ' Rejected values show a message box and leave the stored value unchanged; the
                ' setter never throws.
                If value <= 0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    Exit Property
                End If
                If value < 4 * pSigDist2 Then
                    MsgBox("Wert unzulässig, muss > 4-fach Abstand-2 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    Exit Property
                End If
                pSigDist = value
            End Set
        End Property
        ''' <summary>
        ''' Short spacing between the four lines inside one group. It must be positive and at most a
        ''' quarter of SigDist. With SigDist = 6.0, the upper limit is 1.5, and 1.5 itself is still
        ''' accepted.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
          <System.ComponentModel.DefaultValue(0.5)> _
          <System.ComponentModel.DisplayName("Abstand 2 SignaturLinien")> _
          <System.ComponentModel.Description("kurzer Abstand der Signaturlinien innerhalb der 4-er Gruppe (mm am Plot)")> _
          <System.ComponentModel.Category("HMapSig-Mauer")>
        Public Overloads Property SigDist2 As Double
            Get
                Return pSigDist2
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    Exit Property
                End If
                If value > pSigDist / 4 Then
                    MsgBox("Wert unzulässig, muss < 1/4 Abstand-1 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    Exit Property
                End If
                pSigDist2 = value
            End Set
        End Property
        ''' <summary>
        ''' Stored and written out without any range check; getCacheData restores it from the
        ''' signature XData.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
          <System.ComponentModel.DefaultValue(0)> _
          <System.ComponentModel.DisplayName("Darstellungstyp")> _
          <System.ComponentModel.Description("Darstellungstyp (Winkel) der Mauersignaturlinien")> _
          <System.ComponentModel.Category("HMapSig-Mauer")>
        Public Shadows Property CalcType As Integer
            Get
                Return pCalcType
            End Get
            Set(ByVal value As Integer)
                pCalcType = value
            End Set
        End Property

#End Region

#Region " Methoden "

        ''' <summary>
        ''' Only forwards the type to the base constructor; createSig uses a different overload that
        ''' takes the first edge and the key.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
        End Sub

        ''' <summary>
        ''' Shadows the base method and adds nothing of its own, so calls through either type end in
        ''' the base cleanup.
        ''' </summary>
        Public Shadows Sub myFinalize()
            MyBase.myFinalize()
        End Sub

        ''' <summary>
        ''' Returns True only when getAllGeom succeeds and an "HMapSig" XData group on the first
        ''' signature line is parsed without error. In every other case the result stays False and
        ''' the fields may keep their previous values.
        ''' </summary>
        Public Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            getCacheData = False

            If getAllGeom(TrAct, AcadDoc, ReInit) = False Then Exit Function
            ' Only the first signature line is read; saveCacheData writes identical parameter
            ' XData to every line, so any one of them is representative.
            Dim cKopf As DBObject = TORTERIOAcTools.getObjectByObjectID(TrAct, pSigLines.Item(0), OpenMode.ForRead)

            If cKopf Is Nothing = False AndAlso cKopf.XData Is Nothing = False Then
                Dim ar() As TypedValue = cKopf.XData.AsArray
                ' The XData array may hold groups of several registered applications, including
                ' the one named by Key; offsets below are counted from the "HMapSig" app-name
                ' entry.
                For i As Integer = 0 To ar.GetUpperBound(0)
                    If ar(i).TypeCode = DxfCode.ExtendedDataRegAppName AndAlso ar(i).Value.ToString = "HMapSig" Then
                        Try
                            ' Offsets follow the layout written in saveCacheData: +3 is the
                            ' display type (written as text, converted on assignment) and +4 is
                            ' SigDist. +5 and +6 hold the constants 0 and 4 and are not read back.
                            pCalcType = ar(i + 3).Value
                            pSigDist = ar(i + 4).Value
                            ' Signatures written without the +7 entry fall back to the configured
                            ' default for the short spacing.
                            If ar.GetUpperBound(0) < i + 7 Then
                                pSigDist2 = My.Settings.HMapSig_MauerDist2
                            Else
                                pSigDist2 = ar(i + 7).Value
                            End If

                            getCacheData = True

                        Catch ex As Exception

                            TORTERIOMessaging.MessageAdd("Daten der Signatur nicht konsistent, Detailinformation Abrufen wurde abgebrochen " & _
                               "(SignaturID: '" & Key & "', Element-Handle: '" & Hex(pSigLines.Item(0).Handle.Value) & "')", _
                               "TORTERIO.HMap.HMapObjects.HMapSigMauer.getCacheData", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            ' A malformed group (for example one too short for +4) is logged, and
                            ' the search continues in case a later "HMapSig" group parses.
                            Continue For

                        End Try
                        ' Stops after the first group that parsed completely.
                        Exit For

                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Starts as True, so when either edge id is invalid nothing is written and the call still
        ''' reports success.
        ''' </summary>
        Public Overloads Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            saveCacheData = True

            If pBorderObjID1.IsValid = True AndAlso pBorderObjID2.IsValid = True Then

                ' Existing signature lines are removed before new ones are generated, so repeated
                ' saves replace the lines rather than adding to them.
                deleteSigLines(TrAct, AcadDoc)

                If createSigLines(TrAct, AcadDoc) = True Then

                    ' The arrays are DXF group codes and values for the COM SetXData call. 1001 is
                    ' the application name, 1000 a string, 1040 a real, 1070 a 16-bit integer and
                    ' 1071 a 32-bit integer.
                    Dim ac1(2) As Short
                    Dim av1(2) As Object
                    Dim ac2(7) As Short
                    Dim av2(7) As Object

                    Try

                        ' Both edges get a group under the Key application that marks their role
                        ' (Border1 or Border2); the trailing 1070 value is 1 for edges and 2 for
                        ' signature lines.
                        ac1(0) = 1001 : av1(0) = Key                                'Appname
                        ac1(1) = 1071 : av1(1) = SigEntityType.Border1              'Abgrenzung 1
                        ac1(2) = 1070 : av1(2) = 1

                        DirectCast(TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForWrite).AcadObject, _
                                   Interop.Common.AcadEntity).SetXData(ac1, av1)

                        If pBorderObjID2.IsValid = True Then
                            ac1(1) = 1071 : av1(1) = SigEntityType.Border2          'Abgrenzung 2
                            DirectCast(TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForWrite).AcadObject, _
                                       Interop.Common.AcadEntity).SetXData(ac1, av1)
                        End If

                        If pSigLines Is Nothing = False AndAlso pSigLines.Count > 0 Then

                            ' ac1 is reused for the lines' own marker group; only the role and the
                            ' trailing number differ from the edge data.
                            ac1(0) = 1001 : av1(0) = Key                           'Appname
                            ac1(1) = 1071 : av1(1) = SigEntityType.SubEnt          'Ind Subentity
                            ac1(2) = 1070 : av1(2) = 2

                            ' Parameter group read by getCacheData; moving any entry shifts the
                            ' offsets +3, +4 and +7 used there.
                            ac2(0) = 1001 : av2(0) = "HMapSig"
                            ac2(1) = 1000 : av2(1) = Key
                            ac2(2) = 1000 : av2(2) = "HMapMauer"
                            ac2(3) = 1000 : av2(3) = pCalcType.ToString
                            ac2(4) = 1040 : av2(4) = pSigDist
                            ac2(5) = 1070 : av2(5) = 0
                            ac2(6) = 1070 : av2(6) = 4
                            ac2(7) = 1040 : av2(7) = pSigDist2

                            ' Each line gets two separate calls, one per application name, so the
                            ' Key group and the "HMapSig" group sit side by side in its XData.
                            For Each tID As ObjectId In pSigLines

                                DirectCast(TORTERIOAcTools.getObjectByObjectID(TrAct, tID, OpenMode.ForWrite).AcadObject, _
                                   Interop.Common.AcadEntity).SetXData(ac1, av1)
                                DirectCast(TORTERIOAcTools.getObjectByObjectID(TrAct, tID, OpenMode.ForWrite).AcadObject, _
                                   Interop.Common.AcadEntity).SetXData(ac2, av2)

                            Next

                        End If

                    Catch ex As Exception

                        ' Any COM or conversion error while writing aborts the remaining lines and
                        ' makes the result False; lines written before the error keep their XData.
                        TORTERIOMessaging.MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen " & _
                                  "(SignaturID: '" & Key & "')", _
                                  "TORTERIO.HMap.HMapObjects.HMapSigMauer.saveCacheData", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        saveCacheData = False

                    End Try

                Else
                    TORTERIOMessaging.MessageAdd("Es konnten keine Signaturlinien generiert werden", _
                           "TORTERIO.HMap.HMapObjects.HMapSigMauer.saveCacheData", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    saveCacheData = False
                End If
            End If

        End Function

        ''' <summary>
        ''' Interactive factory. It returns a saved signature, or Nothing when selection, offsetting
        ''' or saving fails. When twoK is True the user selects both edges; otherwise the second
        ''' edge is built by offsetting the first by a wall width.
        ''' </summary>
        Public Overloads Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, _
                                                   ByVal twoK As Boolean) As HMapSigMauer

            createSig = Nothing

            Dim acCurve1 As Curve = Nothing, acCurve2 As Curve = Nothing
            Dim acModelSpace As BlockTableRecord
            ' The last used wall width, offered as the prompt default and updated when the user
            ' enters a new one.
            Dim dOff As Double = My.Settings.HMapSig_MauerOffsetDist

            Try

                acModelSpace = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)

                acCurve1 = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Mauerkante 1 wählen: ", OpenMode.ForRead, False)

                ' The first edge must belong to model space; edges in blocks or paper space end in
                ' the info message below.
                If acCurve1 Is Nothing = False AndAlso acCurve1.OwnerId = acModelSpace.ObjectId Then

                    If twoK = True Then
                        'select 2K
                        acCurve2 = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Mauerkante 2 wählen: ", OpenMode.ForRead, False)

                    Else
                        'offset 2K
                        '---------------------------------------------------------------------------------------------------
                        Dim eng As PromptDistanceOptions = New PromptDistanceOptions("Mauerbreite <" & _
                            Replace(dOff.ToString, ",", ".") & ">: ")
                        Dim resDist As PromptDoubleResult
                        Dim resPoint As PromptPointResult
                        Dim WCSpt As Point3d

                        ' Zero is refused by the prompt. Arbitrary text returns a Keyword status,
                        ' which falls back to the stored default width.
                        eng.AllowZero = False
                        eng.AllowArbitraryInput = True
                        resDist = AcadDoc.Editor.GetDistance(eng)

                        If resDist.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.Keyword Then
                            dOff = My.Settings.HMapSig_MauerOffsetDist

                        ElseIf resDist.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then

                            dOff = resDist.Value
                            ' A newly entered width is saved to the settings at once, so the next
                            ' prompt offers it as its default.
                            If My.Settings.HMapSig_MauerOffsetDist <> dOff Then
                                My.Settings.HMapSig_MauerOffsetDist = dOff
                                My.Settings.Save()
                            End If
                        Else
                            ' Cancel or any other status sets a negative width, which skips the
                            ' offset step; acCurve2 stays Nothing and no signature is made.
                            dOff = -1
                        End If
                        '---------------------------------------------------------------------------------------------------
                        If dOff > 0.0 Then
                            ' This point only decides which of the two offset results becomes the
                            ' second edge.
                            resPoint = AcadDoc.Editor.GetPoint("Seite für Mauerbreite: ")

                            If resPoint.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                                WCSpt = TORTERIOAcTools.getWcsPoint(AcadDoc, resPoint.Value)

                                Dim newOe As DBObjectCollection = New DBObjectCollection
                                ' nrOff works as a bit set: 1 when the positive offset produced
                                ' entities, 2 when the negative one did. Only 3, meaning both
                                ' sides succeeded, allows a selection below.
                                Dim nrOff As Integer = 0
                                Dim newCur As DBObject = Nothing
                                Try
                                    ' Offset failures are swallowed here; a failed side simply
                                    ' leaves its bit out of nrOff.
                                    Dim newE As Array = TORTERIOAcTools.OffsetCOM(acCurve1.AcadObject, dOff)
                                    If newE Is Nothing = False AndAlso newE.GetUpperBound(0) >= 0 Then
                                        For Each t As Interop.Common.AcadEntity In newE
                                            newOe.Add(TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, t.Handle, OpenMode.ForWrite))
                                        Next
                                        nrOff = 1
                                    End If
                                Catch ex As Exception
                                End Try
                                Try
                                    Dim newE As Array = TORTERIOAcTools.OffsetCOM(acCurve1.AcadObject, -1.0 * dOff)
                                    If newE Is Nothing = False AndAlso newE.GetUpperBound(0) >= 0 Then
                                        For Each t As Interop.Common.AcadEntity In newE
                                            newOe.Add(TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, t.Handle, OpenMode.ForWrite))
                                        Next
                                        nrOff = nrOff + 2
                                    End If
                                Catch ex As Exception
                                End Try

                                'select right one
                                If newOe Is Nothing = False AndAlso newOe.Count > 0 AndAlso nrOff = 3 Then

                                    ' The kept curve is the one whose closest point lies nearest
                                    ' the picked point. For example, with curves 0.3 and 2.7 away,
                                    ' the 0.3 curve wins; minDist = -1 marks that no curve has
                                    ' been measured yet.
                                    Dim minDist As Double = -1.0, cdist As Double
                                    Dim ldist As Point3d
                                    For Each t As Curve In newOe
                                        ldist = t.GetClosestPointTo(WCSpt, False)
                                        cdist = ldist.DistanceTo(WCSpt)
                                        If minDist = -1.0 OrElse cdist < minDist Then
                                            minDist = cdist
                                            newCur = t
                                        End If
                                    Next
                                    If newCur Is Nothing = False Then
                                        acCurve2 = newCur
                                    End If
                                End If
                                ' Every offset entity except the chosen one is erased. When no
                                ' curve was chosen, for example nrOff = 1, all are erased and the
                                ' function ends without a signature or a message.
                                If newOe Is Nothing = False AndAlso newOe.Count > 0 Then
                                    For Each del As DBObject In newOe
                                        If newCur Is Nothing = False Then
                                            If del.Equals(acCurve2) = False Then
                                                del.Erase(True)
                                                del.Dispose()
                                            End If
                                        Else
                                            del.Erase(True)
                                            del.Dispose()
                                        End If
                                    Next
                                End If
                                If newOe Is Nothing = False Then newOe.Dispose()
                            End If
                        End If
                    End If

                    ' In the offset case the kept curve stays in model space as a new entity and
                    ' becomes the second edge.
                    If acCurve2 Is Nothing = False Then

                        ' Comparing handles catches the user picking the same curve twice in the
                        ' twoK path.
                        If acCurve2.Handle.Value = acCurve1.Handle.Value Then
                            TORTERIOMessaging.MessageAdd("2 Mauerkanten dürfen nicht das gleiche Element sein", _
                                       "TORTERIO.HMap.HMapObjects.HMapSigMauer.CreateSig", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            Exit Function
                        End If

                        ' The key is derived from the first edge's handle, so the same edge always
                        ' yields the same key.
                        Dim newObj As New HMapSigMauer(acCurve1.ObjectId, _
                                                       CreateSigKey("HMapMauer", Hex(acCurve1.Handle.Value)))

                        If newObj Is Nothing = False Then

                            ' Defaults are loaded before the edges are assigned, and saveCacheData
                            ' needs both edge ids valid to write anything.
                            If newObj.getDefaults = True Then

                                newObj.pBorderObjID1 = acCurve1.ObjectId
                                newObj.pBorderObjID2 = acCurve2.ObjectId

                                ' The object is returned only when lines and XData were written
                                ' successfully; otherwise the result stays Nothing.
                                If newObj.saveCacheData(TrAct, AcadDoc) = True Then

                                    createSig = newObj

                                End If
                            End If
                        End If
                    End If

                Else

                    TORTERIOMessaging.MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", _
                               "TORTERIO.HMap.HMapObjects.HMapSigMauer.createSig", Nothing, TORTERIOMessaging.MsgTypes.Info, False, Nothing)

                End If

            Catch ex As Exception

                ' Any unexpected error, including a failed model-space open or selection, is
                ' logged, and the result stays Nothing.
                TORTERIOMessaging.MessageAdd("Erstellen der Signatur wurde abgebrochen", _
                           "TORTERIO.HMap.HMapObjects.HMapSigMauer.createSig", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)

            End Try

        End Function

#End Region

    End Class

End Class
