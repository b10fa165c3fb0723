' Provides two interactive dimensioning commands for the current drawing, with small helpers.
' createBemLaufmass builds running dimensions: it takes a base point and a direction, turns the
' active UCS so its Y axis runs along that direction, then sends one ordinate dimension command
' per picked point. On the first dimension it also inserts two symbol blocks, and it restores the
' previous UCS when it ends. createBemRechtWinkelMass chains aligned dimensions between successive
' picks inside one transaction, creating each one through createBemRechtWinkelMassSingle, and it
' restores OSMODE at the end.
Imports Teigha
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput


Partial Public Class AppGlobal

#Region "Jetzt schon bewährte Bemassungsfunktionen mit F_HMapScaleListEdit"
    ''' <summary>
    ''' Runs through three phases: pick the base point, pick the direction point, then loop over
    ''' dimension points until a prompt is cancelled or a dimension cannot be read back. Settings
    ''' supply the dimension style, the layer choice and the scale (HMapDWGMassstab / 1000).
    ''' </summary>
    Public Shared Sub createBemLaufmass()
        Dim AcDoc As Document = Nothing
        Dim ISHITOACADDOC As BricscadApp.IAcadDocument = Nothing
        ' Holds the UCS that was current on entry. The Finally block writes it back, but only once
        ' UCS_set shows it was really read.
        Dim UCSOld As Matrix3d = New Matrix3d
        Dim UCS_set As Boolean = False
        Dim TempBemMass As BricscadDb.AcadDimOrdinate


        Try
            AcDoc = AcadDocHandler.AcadDoc
            ISHITOACADDOC = TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcDoc, False)
            UCSOld = AcDoc.Editor.CurrentUserCoordinateSystem
            UCS_set = True
            Dim Basis_Pnt As Point3d
            Dim Basis() As Double

            Dim Basis_X_AchseOSNAP() As Double
            Dim Punkt_X_Achse() As Double
            Dim Winkel_1 As Double

            Dim PunktOK As Boolean
            Dim LaufmassUCS As BricscadDb.AcadUCS

            ' ReDim leaves all three elements at zero, so Basis stays the WCS origin. The UCS is
            ' created there, and tempPolarpoint measured from it gives pure unit direction
            ' vectors.
            ReDim Basis(2)
            Basis_X_AchseOSNAP = Nothing
            PunktOK = False
            TORTERIOAcadConn.TORTERIOAcTools.getPoint(AcDoc.Editor, vbCrLf & "Basis des Laufmaß: ", Basis_Pnt, PunktOK, 1029, False)
            If PunktOK Then
                ' Converts the picked point to WCS and flattens it to Z = 0. It serves as the UCS
                ' origin, as the first end of the direction angle and as the insertion point of
                ' the first symbol block.
                Basis_Pnt = TORTERIOAcadConn.TORTERIOAcTools.getWcsPoint(AcDoc, Basis_Pnt)
                Basis_X_AchseOSNAP = New Double() {Basis_Pnt.X, Basis_Pnt.Y, 0}

                Dim Basis_X_AchseUCS() As Double = ISHITOACADDOC.Utility.TranslateCoordinates(Basis_X_AchseOSNAP, BricscadDb.AcCoordinateSystem.acWorld, BricscadDb.AcCoordinateSystem.acUCS, False)
            End If

            Punkt_X_Achse = Nothing
            If PunktOK Then
                PunktOK = False
                Dim Basis_Y_Pnt As Point3d

                ' Passes the base point in UCS, presumably as the reference point for the
                ' direction prompt. The picked direction point is then flattened to Z = 0 and
                ' reused later as the first dimension point.
                Basis_Y_Pnt = TORTERIOAcadConn.TORTERIOAcTools.getUcsPoint(AcDoc, Basis_Pnt)
                TORTERIOAcadConn.TORTERIOAcTools.getPoint(AcDoc.Editor, vbCrLf & "Richtung des Laufmaß: ", Basis_Y_Pnt, PunktOK, 1029, True)
                If PunktOK Then
                    Basis_Y_Pnt = TORTERIOAcadConn.TORTERIOAcTools.getWcsPoint(AcDoc, Basis_Y_Pnt)
                    Punkt_X_Achse = New Double() {Basis_Y_Pnt.X, Basis_Y_Pnt.Y, 0}
                End If
            End If


            If PunktOK Then
                Dim XAxis() As Double
                Dim YAxis() As Double

                ReDim XAxis(2)
                ReDim YAxis(2)

                XAxis(0) = 1
                YAxis(1) = 1

                ' Adds the UCS with identity axes first. Its vectors and origin are then
                ' overwritten, so only the name and table entry come from this call.
                LaufmassUCS = ISHITOACADDOC.UserCoordinateSystems.Add(Basis, XAxis, YAxis, "HMAP_TEMP_BEMLAUF")

                ' The X axis is the direction turned 90 degrees clockwise and the Y axis is the
                ' direction itself. For an angle of π/2, XVector becomes (cos 0, sin 0, 0) =
                ' (1,0,0) and YVector becomes (0,1,0). Along this line, the ordinate _Y option
                ' therefore measures distance from the base point.
                LaufmassUCS.XVector = tempPolarpoint(Basis, TORTERIOAcadConn.TORTERIOAcTools.getAngle(Basis_X_AchseOSNAP, Punkt_X_Achse) - Math.PI / 2, 1)
                LaufmassUCS.YVector = tempPolarpoint(Basis, TORTERIOAcadConn.TORTERIOAcTools.getAngle(Basis_X_AchseOSNAP, Punkt_X_Achse), 1)
                LaufmassUCS.Origin = Basis_X_AchseOSNAP

                ' Activates the rotated UCS so the ordinate command and the UCS translation in the
                ' loop both work in it. Winkel_1 holds the same angle and is used to rotate the
                ' symbol blocks.
                ISHITOACADDOC.ActiveUCS = LaufmassUCS
                Winkel_1 = TORTERIOAcadConn.TORTERIOAcTools.getAngle(Basis_X_AchseOSNAP, Punkt_X_Achse)
                Try
                    ' Looking up the style by name is the only existence check. A missing style
                    ' throws here and falls through to the ex4 handler, which reports the style as
                    ' not found.
                    Dim blnDimStyleSet As BricscadDb.AcadDimStyle = ISHITOACADDOC.DimStyles.Item(My.Settings.HMapDim_StyleNameLaufmass)
                    Dim blnFirst As Boolean = True

                    Do
                        Try
                            Dim TempMassPunkt() As Double
                            ' The first pass dimensions the direction point already picked. Later
                            ' passes prompt again, and a cancelled prompt leaves the loop.
                            If blnFirst Then
                                TempMassPunkt = Punkt_X_Achse
                            Else
                                PunktOK = False
                                Dim GesPunkt As Point3d = TORTERIOAcadConn.TORTERIOAcTools.getUcsPoint(AcDoc, Basis_Pnt)
                                TORTERIOAcadConn.TORTERIOAcTools.getPoint(AcDoc.Editor, vbCrLf & "Bemassungspunkt: ", GesPunkt, PunktOK, 1061, True)
                                If PunktOK Then
                                    GesPunkt = TORTERIOAcadConn.TORTERIOAcTools.getWcsPoint(AcDoc, GesPunkt)
                                    TempMassPunkt = New Double() {GesPunkt.X, GesPunkt.Y, 0}
                                Else
                                    Exit Do
                                End If
                            End If
                            Dim TempMassPunkt_ACS() As Double = ISHITOACADDOC.Utility.TranslateCoordinates(TempMassPunkt, BricscadDb.AcCoordinateSystem.acWorld, BricscadDb.AcCoordinateSystem.acUCS, False)

                            ' In the running UCS the X coordinate is the perpendicular distance
                            ' from the dimension line. A deviation of 0.01 or more only triggers a
                            ' warning, and the dimension is still created.
                            If Math.Abs(TempMassPunkt_ACS(0)) >= 0.01 Then MsgBox("Punkt um " & Format(TempMassPunkt_ACS(0), "0.000") & " aus der Geraden")
                            Dim BemCMD As String
                            ' Builds a LISP (command ...) call that picks the same UCS point as
                            ' feature and leader end and forces the Y datum. tempRealToStr keeps
                            ' decimal points in the coordinates whatever the culture.
                            BemCMD = "(command " & Chr(34) & "_dimordinate" & Chr(34) & " " & Chr(34) & tempRealToStr(TempMassPunkt_ACS(0)) & "," & tempRealToStr(TempMassPunkt_ACS(1)) & Chr(34) & " " & Chr(34) & "_Y" & Chr(34) & " " & Chr(34) & tempRealToStr(TempMassPunkt_ACS(0)) & "," & tempRealToStr(TempMassPunkt_ACS(1)) & Chr(34) & ")"
                            ISHITOACADDOC.SendCommand(BemCMD & vbCrLf)

                            TempBemMass = Nothing
                            Try
                                ' The command is sent asynchronously through COM, so the new
                                ' dimension is taken to be the last entity in model space. It is
                                ' then cast to an ordinate dimension and gets the configured style
                                ' and scale factor, for example 0.5 for HMapDWGMassstab = 500.
                                If (ISHITOACADDOC.ModelSpace.Count > 0) Then
                                    Dim TempEnty As BricscadDb.AcadEntity
                                    TempEnty = ISHITOACADDOC.ModelSpace.Item(ISHITOACADDOC.ModelSpace.Count - 1)
                                    If Not TempEnty Is Nothing Then
                                        TempBemMass = TryCast(ISHITOACADDOC.ModelSpace.Item(ISHITOACADDOC.ModelSpace.Count - 1), BricscadDb.AcadDimOrdinate)
                                        TempBemMass.StyleName = My.Settings.HMapDim_StyleNameLaufmass
                                        TempBemMass.ScaleFactor = HMapDWGMassstab / 1000
                                    End If
                                End If
                            Catch ex2 As Exception
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Laufmaßerzeugung (CommandSync)", "TORTERIO.HMap.AppGlobal.createBemLaufmass", ex2, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                            End Try

                            ' If no dimension could be read back, the loop ends. This also stops
                            ' it when the read-back failed and was logged.
                            If Not TempBemMass Is Nothing Then
                                ' Symbols are inserted only once, together with the first
                                ' dimension, because blnFirst is cleared after this block whether
                                ' or not the insertion succeeded.
                                If blnFirst Then
                                    Dim LockDoc1618 As Bricscad.ApplicationServices.DocumentLock = Nothing
                                    Dim TrAct1618 As Transaction = Nothing
                                    Try
                                        LockDoc1618 = AcDoc.LockDocument
                                        TrAct1618 = AcDoc.Database.TransactionManager.StartTransaction
                                        Dim ModSp As BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct1618, AcDoc.Database, OpenMode.ForWrite)
                                        Dim LaufmassVoreinLay As ObjectId
                                        ' The symbol layer is either the current layer or the
                                        ' configured dimension layer, created on demand with the
                                        ' configured colour.
                                        If My.Settings.HMapDim_OnActiveLayer Then
                                            LaufmassVoreinLay = AcDoc.Database.Clayer
                                        Else
                                            LaufmassVoreinLay = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct1618, AcDoc.Database, My.Settings.HMapDim_Layer, My.Settings.HMapDim_LayerColor, -1, 0, "", True, True, 0S)
                                        End If
                                        ' Searches two directories for the block: the preferred
                                        ' symbol directory (upper-cased before the placeholder is
                                        ' replaced) and the normal one, both with the apps path
                                        ' substituted for the placeholder. An empty result means
                                        ' not found and is only reported.
                                        Dim Blockname_1 As String = TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(TrAct1618, AcDoc, "GD_PF1neu", New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                                        If Blockname_1.Length > 0 Then
                                            ' The first symbol sits on the base point, rotated by
                                            ' the direction angle and scaled like the dimensions.
                                            Dim NewBlkRef As ObjectId = TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct1618, AcDoc, ModSp, Blockname_1, New Point3d(Basis_X_AchseOSNAP), LaufmassVoreinLay, HMapDWGMassstab / 1000, Winkel_1, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard)
                                        Else
                                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Block 'GD_PF1neu' kann nicht gefunden werden", "TORTERIO.HMap.AppGlobal.createBemLaufmass", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                                        End If
                                        Dim Blockname_2 As String = TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(TrAct1618, AcDoc, "GD_L2Eneu", New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                                        If Blockname_2.Length > 0 Then
                                            ' The second symbol is placed 0.95 scale units back
                                            ' from the text position, against the running
                                            ' direction. With HMapDWGMassstab = 1000 this is 0.95
                                            ' drawing units, and the block is rotated a quarter
                                            ' turn clockwise from the direction.
                                            Dim BemMassPosition As Point3d = New Point3d(CType(TempBemMass.TextPosition, Double()))
                                            Dim BasisBlkPos As Point3d = TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(BemMassPosition, 0.95 * HMapDWGMassstab / 1000, Winkel_1 + Math.PI)

                                            Dim NewBlkRef As ObjectId = TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct1618, AcDoc, ModSp, Blockname_2, BasisBlkPos, LaufmassVoreinLay, HMapDWGMassstab / 1000, Winkel_1 - (Math.PI / 2), True, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard)
                                        Else
                                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Block 'GD_L2Eneu' kann nicht gefunden werden", "TORTERIO.HMap.AppGlobal.createBemLaufmass", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                                        End If

                                        ' Without this commit, disposing the transaction in
                                        ' Finally discards both block insertions and any layer
                                        ' just created.
                                        TrAct1618.Commit()
                                    Catch ex6 As Exception
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Einfügen der Laufmaßsymbole", "TORTERIO.HMap.AppGlobal.createBemLaufmass", ex6, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                                    Finally
                                        If Not TrAct1618 Is Nothing Then
                                            TrAct1618.Dispose()
                                            TrAct1618 = Nothing
                                        End If
                                        If Not LockDoc1618 Is Nothing Then
                                            LockDoc1618.Dispose()
                                            LockDoc1618 = Nothing
                                        End If
                                    End Try
                                    blnFirst = False
                                End If
                                ' The layer is set through COM after the command has created the
                                ' dimension, and only when dimensions are not meant for the
                                ' current layer.
                                If My.Settings.HMapDim_OnActiveLayer Then
                                Else
                                    TempBemMass.Layer = My.Settings.HMapDim_Layer
                                End If
                            Else
                                Exit Do
                            End If
                        Catch ex3 As Exception
                            ' Any error inside one iteration is reported and ends the loop.
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Laufmaßerzeugung", "TORTERIO.HMap.AppGlobal.createBemLaufmass", ex3, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                            Exit Do
                        End Try
                    Loop
                Catch ex4 As System.Exception
                    ' Reports every exception not caught inside the loop as a missing dimension
                    ' style, because the style lookup is the main statement that can throw here.
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Bemassungsstil '" & My.Settings.HMapDim_StyleNameLaufmass & "' nicht gefunden ", "TORTERIO.HMap.AppGlobal.createBemLaufmass", ex4, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                End Try
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungsvoreinstellungen", "TORTERIO.HMap.AppGlobal.createBemLaufmass", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
        Finally
            ' Restores the entry UCS through the editor, after both normal and failed runs.
            If UCS_set = True Then
                AcDoc.Editor.CurrentUserCoordinateSystem = UCSOld
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Returns the point at distance d and angle w (radians) from P in the XY plane, keeping P's Z
    ''' when P has one. For example, P = (0,0,0), w = π, d = 1 gives (-1, 0, 0).
    ''' </summary>
    Private Shared Function tempPolarpoint(ByVal P() As Double, ByVal w As Double, ByVal d As Double) As Double()
        Dim H(2) As Double
        H(0) = P(0) + Math.Cos(w) * d
        H(1) = P(1) + Math.Sin(w) * d
        If UBound(P) > 1 Then
            H(2) = P(2)
        Else
            H(2) = 0
        End If
        Return H
    End Function

    ''' <summary>
    ''' Double.ToString follows the current culture, so a German system gives "12,5". Replacing the
    ''' comma yields "12.5", which the LISP command string can take as a number.
    ''' </summary>
    Private Shared Function tempRealToStr(ByVal N As Double) As String
        Return N.ToString.Replace(",", ".")
    End Function

    ''' <summary>
    ''' Everything runs in one document lock and one transaction, which is committed only after the
    ''' point loop ends. A missing style or an outer exception leaves the transaction uncommitted,
    ''' so its changes are discarded on Dispose.
    ''' </summary>
    Public Shared Sub createBemRechtWinkelMass()
        Dim AcDoc As Document = Nothing
        Dim ISHITOACADDOC As BricscadApp.IAcadDocument = Nothing
        Dim LockDoc1716 As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim TrAct1716 As Transaction = Nothing
        Dim PunktA As Point3d
        PunktA = New Point3d
        ' The value -1 marks OSMODE as not yet read. Finally restores the original snap setting
        ' only after it has been saved here.
        Dim AltOSNAP As Integer = -1
        Dim RechtWnkCtrlSymbDA As BricscadDb.AcadDimStyle
        Dim LaufmassVoreinLay As ObjectId
        Try
            AcDoc = AcadDocHandler.AcadDoc
            ISHITOACADDOC = TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcDoc, False)
            LockDoc1716 = AcDoc.LockDocument
            TrAct1716 = AcDoc.Database.TransactionManager.StartTransaction
            AltOSNAP = CInt(ISHITOACADDOC.GetVariable("OSMODE"))

            RechtWnkCtrlSymbDA = Nothing

            Dim ModSp As BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct1716, AcDoc.Database, OpenMode.ForWrite)
            ' When dimensions go on the current layer, LaufmassVoreinLay stays an unset ObjectId.
            ' createBemRechtWinkelMassSingle skips assigning a layer in that case.
            If My.Settings.HMapDim_OnActiveLayer Then

            Else
                LaufmassVoreinLay = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct1716, AcDoc.Database, My.Settings.HMapDim_Layer, My.Settings.HMapDim_LayerColor, -1, 0, "", True, True, 0S)
            End If
            Try
                Dim DimStyleTable1719 As DimStyleTable = CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct1716, AcDoc.Database.DimStyleTableId, OpenMode.ForRead), DimStyleTable)
                If DimStyleTable1719.Has(My.Settings.HMapDim_StyleNameRechtWinkelMass) Then
                    Dim LaufmassDimStyleID As ObjectId = DimStyleTable1719.Item(My.Settings.HMapDim_StyleNameRechtWinkelMass)
                    Dim tPntRes As PromptPointResult = AcDoc.Editor.GetPoint(vbCr & "Erster Punkt des RechtWinkelmaßes: ")
                    If tPntRes.Status = PromptStatus.OK Then
                        PunktA = TORTERIOAcadConn.TORTERIOAcTools.getWcsPoint(AcDoc, tPntRes.Value)
                        Dim Pnt2D As Point3d = New Point3d(PunktA.X, PunktA.Y, 0)
                        ' Each segment runs from the previous point to the new one, so the
                        ' dimensions form a chain. Pressing Enter (allowed through AllowNone) or
                        ' cancelling ends the chain.
                        Do
                            Dim tPntOpts As New PromptPointOptions(vbCrLf & "Nächster Punkt: ")

                            tPntOpts.UseBasePoint = True
                            tPntOpts.UseDashedLine = True
                            tPntOpts.BasePoint = TORTERIOAcadConn.TORTERIOAcTools.getUcsPoint(AcDoc, Pnt2D)
                            tPntOpts.AllowNone = True
                            ' Forces a fixed object-snap mode before every prompt. The entry value
                            ' saved in AltOSNAP is put back in Finally.
                            ISHITOACADDOC.SetVariable("OSMODE", 128 + 4096)
                            tPntRes = AcDoc.Editor.GetPoint(tPntOpts)
                            If tPntRes.Status = PromptStatus.OK Then
                                PunktA = TORTERIOAcadConn.TORTERIOAcTools.getWcsPoint(AcDoc, tPntRes.Value)
                                Dim Pnt2D_2 As Point3d = New Point3d(PunktA.X, PunktA.Y, 0)
                                ' A failed dimension ends the chain. Otherwise the new point
                                ' becomes the start of the next segment.
                                If createBemRechtWinkelMassSingle(TrAct1716, ModSp, Pnt2D, Pnt2D_2, LaufmassDimStyleID, LaufmassVoreinLay) = False Then Exit Do
                                Pnt2D = Pnt2D_2
                            Else
                                Exit Do
                            End If
                        Loop
                    End If
                    ' The commit is reached even when the first or a later prompt is cancelled, so
                    ' every dimension made so far is kept.
                    TrAct1716.Commit()
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Bemassungsstil '" & My.Settings.HMapDim_StyleNameRechtWinkelMass & "' nicht definiert", "TORTERIO.HMap.AppGlobal.createBemRechtWinkelMass", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                End If
            Catch ex5 As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungserstellung", "TORTERIO.HMap.AppGlobal.createBemRechtWinkelMass", ex5, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
            End Try
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungsvoreinstellungen", "TORTERIO.HMap.AppGlobal.createBemRechtWinkelMass", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
        Finally
            If Not TrAct1716 Is Nothing Then
                TrAct1716.Dispose()
                TrAct1716 = Nothing
            End If
            If Not LockDoc1716 Is Nothing Then
                LockDoc1716.Dispose()
                LockDoc1716 = Nothing
            End If
            If Not AcDoc Is Nothing Then
                AcDoc = Nothing
            End If
            ' Puts OSMODE back only when it was read successfully. This also covers a run that
            ' stopped at the missing-style message.
            If Not AltOSNAP < 0 Then ISHITOACADDOC.SetVariable("OSMODE", AltOSNAP)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the aligned dimension was added to model space inside the caller's
    ''' transaction. False, including after a logged exception, ends the caller's loop.
    ''' </summary>
    Private Shared Function createBemRechtWinkelMassSingle(ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal DimStyleID As ObjectId, ByVal LayID As ObjectId) As Boolean
        createBemRechtWinkelMassSingle = False
        Try
            ' The dimension line position is the midpoint of the two points, so the dimension lies
            ' on the measured segment itself. For example, (0,0,0) and (4,2,0) give (2,1,0). The
            ' empty text string lets the measured length be displayed.
            Dim PuntH3D As Point3d = (Pnt1 + Pnt2.GetAsVector) / 2
            Dim AliDimH As AlignedDimension = New AlignedDimension(Pnt1, Pnt2, PuntH3D, "", DimStyleID)

            If Not AliDimH Is Nothing Then
                If My.Settings.HMapDim_OnActiveLayer Then
                Else
                    If LayID.IsValid Then AliDimH.LayerId = LayID
                End If
                ' Scales the dimension by HMapDWGMassstab / 1000, for example 0.25 for 250, the
                ' same factor the running dimensions use.
                AliDimH.Dimscale = HMapDWGMassstab / 1000
                ModSp.AppendEntity(AliDimH)
                ' Registers the entity with the transaction before it is drawn and before the
                ' annotation-scale update runs on it, so both act on an object already in the
                ' database.
                TrAct.AddNewlyCreatedDBObject(AliDimH, True)
                AliDimH.Draw()
                F_HMapScaleListEdit.updateDimensionsAnnoScalable_Single(TrAct, AliDimH, Nothing)
                createBemRechtWinkelMassSingle = True
            End If
        Catch ex7 As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungserstellung", "TORTERIO.HMap.AppGlobal.createBemRechtWinkelMassSingle", ex7, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
        End Try
    End Function

#End Region '"Jetzt schon bewährte Bemassungsfunktionen mit F_HMapScaleListEdit"

End Class
