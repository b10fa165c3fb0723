' Places configured line symbols as block references along a CAD curve, and reads two
' tab-separated environment tables into keyed dictionaries: layer colours from .LFA files and
' layers from .LAY files. createCadEnt looks up the symbol definition by pSymbCode and makes sure
' a block definition exists. It then picks a placement scheme from pValisVersion, pMode and the
' PLineGen argument, and inserts references into the curve's owner block inside the caller's
' transaction. Both table readers check isValid, read the file once (or again on refresh), require
' a first line starting with VALIS, keep that line as the version, and turn later lines into Items
' stored by key. Problems are reported through MessageAdd2 instead of being thrown to the caller.
Imports TORTERIO.HMap.ValisEnvironmentContent.EnvSettingsFileItem_FLAECHENTAB.Item
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports System.ComponentModel
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap.ValisEnvironmentContent.EnvSettingsFileItem_TEXTSTILTAB.Item
Imports TORTERIO.HMap.ValisEnvironmentContent.EnvSettingsFileItem_SYMBELEMENTTAB.Item
Imports TORTERIO.HMap.ValisEnvironmentContent.EnvSettingsFileItem_PUNKTSYMBOLTAB.Item
Imports TORTERIO.HMap.ValisEnvironmentContent.EnvSettingsFileItem_SYMBLINIENTAB.Item
Imports TORTERIO.HMap.ValisEnvironmentContent.EnvSettingsFileItem_LINIENSYMBOLTAB.Item
Imports TORTERIO.HMap.ValisEnvironmentContent.EnvSettingsFileItem_FLAECHENFARBENTAB.Item

Partial Public Class ValisEnvironmentContent

    Partial Public Class EnvSettingsFileItem_SYMBLINIENTAB
        Inherits EnvSettingFileItem
        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem
            ''' <summary>
            ''' Pairs a location on the curve with the curve's first-derivative vector at that spot;
            ''' createCadEnt collects these in SegPntList.
            ''' </summary>
            Friend Class SegPoint
                Private pPnt As Point3d
                Private pDirVec As Vector3d
                Friend Sub New(ByVal Pnt As Point3d, ByVal DirVec As Vector3d)
                    pPnt = Pnt
                    pDirVec = DirVec
                End Sub
            End Class

            ''' <summary>
            ''' Inserts block references of this item's line symbol along BaseGeom, all inside
            ''' TrAct, and returns their ids. The result is Nothing, not an empty collection, when
            ''' nothing was inserted or the symbol could not be resolved. Errors and hints go to
            ''' MessageAdd2 and are not thrown.
            ''' </summary>
            Public Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef BaseGeom As Curve, ByVal PLineGen As String, ByVal LayID As ObjectId) As ObjectIdCollection
                Dim ObjIDs As New ObjectIdCollection
                Dim SegPntList As New List(Of SegPoint)
                ' A missing symbol for pSymbCode skips all placement and only adds the error
                ' message at the end of the outer If.
                Dim pSymb As EnvSettingsFileItem_LINIENSYMBOLTAB.Item = ValisEnvironmentContent.getLINIENSYMBOL(pSymbCode)
                If Not pSymb Is Nothing Then
                    ' Creates or looks up the block definition built from the symbol's lines;
                    ' every insertion below refers to it by the name from getBlockName.
                    Dim symb As ObjectId = getSymbAsBlockDef(AcadDocDB, TrAct, pSymbCode, pSymb.ScaleCode, pSymb.KeyAsStr, pSymb.pLines)

                    ' An invalid or erased definition id means no block can be referenced, so the
                    ' whole placement is skipped and an error is reported.
                    If symb.IsValid AndAlso Not symb.IsErased Then
                        Dim Scale1 As New Scale3d(1, 1, 1)
                        Dim SysSymName As String = getBlockName(pSymb.KeyAsStr)
                        ' References go on the drawing's current layer unless the caller passes a
                        ' valid LayID, which takes precedence.
                        Dim LayerId As ObjectId = AcadDocDB.Clayer
                        If LayID.IsValid Then
                            LayerId = LayID
                        End If

                        ' References go into the same block table record that owns BaseGeom, for
                        ' example model space when the curve lies there. It is opened for write
                        ' because BlockRefInsert appends to it.
                        Dim AcadObjSpace As BlockTableRecord = TrAct.GetObject(BaseGeom.BlockId, OpenMode.ForWrite)
                        Dim actCurve As Curve = BaseGeom
                        ' A default-constructed Plane is used for both Convert2d and AngleOnPlane,
                        ' so angles and 2D points are taken in that plane and not in a user
                        ' coordinate system.
                        Dim UCSPlane As New Plane
                        ' The version string is compared exactly as stored from the file's first
                        ' line, so any difference in case or spacing falls to the empty Case Else.
                        Select Case pValisVersion
                            Case "VALIS4.1.1"
                                Select Case pMode
                                    ' Mode 0 spaces symbols evenly by distance, either per
                                    ' straight segment (SEP) or along the whole curve (CONT). Any
                                    ' other PLineGen value places nothing and sends no message.
                                    Case 0
                                        Dim StretchGripPoints As New Point3dCollection
                                        ' Stretch points serve as the segment vertices for SEP;
                                        ' for a polyline these are its vertices.
                                        actCurve.GetStretchPoints(StretchGripPoints)
                                        Dim symbCnt As Integer
                                        Select Case PLineGen.ToUpper
                                            Case "SEP"
                                                ' The loop uses jdx and jdx+1, so it stops one
                                                ' before the last point. For example, 4 stretch
                                                ' points give jdx 0..2, which is 3 segments. With
                                                ' fewer than 2 points the upper bound is negative
                                                ' and the loop does not run.
                                                symbCnt = StretchGripPoints.Count - 2
                                                For jdx As Integer = 0 To symbCnt
                                                    Dim p2d As Point2d = StretchGripPoints.Item(jdx).Convert2d(UCSPlane)
                                                    Dim ep2d As Point2d = StretchGripPoints.Item(jdx + 1).Convert2d(UCSPlane)
                                                    ' Straight-line direction of this segment in
                                                    ' radians; it moves the start and end points and
                                                    ' also sets each symbol's rotation.
                                                    Dim Angl As Double = p2d.GetVectorTo(ep2d).Angle
                                                    Dim actDist As Double = p2d.GetDistanceTo(ep2d)
                                                    ' The usable length is the segment length minus both
                                                    ' end offsets. Below pDistMin this branch is empty,
                                                    ' so a short segment gets no symbol.
                                                    If actDist - pDistStart - pDistEnd < pDistMin Then
                                                    ElseIf actDist - pDistStart - pDistEnd < pDistMid Then
                                                        ' Between pDistMin and pDistMid, the segment's
                                                        ' midpoint and the tangent at the closest curve
                                                        ' point are only recorded in SegPntList; this branch
                                                        ' inserts no block reference.
                                                        Dim actP3dMid As New Point3d((p2d.X + ep2d.X) / 2, (p2d.Y + ep2d.Y) / 2, 0)
                                                        Dim actVec As Vector3d = actCurve.GetFirstDerivative(actCurve.GetClosestPointTo(actP3dMid, False))
                                                        SegPntList.Add(New SegPoint(actP3dMid, actVec))
                                                    Else
                                                        Dim StartP2d As Point2d = p2d
                                                        If pDistStart > 0 Then StartP2d = getPolarPoint(StartP2d, pDistStart, Angl)
                                                        Dim EndP2d As Point2d = ep2d
                                                        ' The end is measured from the original segment
                                                        ' start p2d, not from StartP2d, so it lies pDistEnd
                                                        ' before ep2d. Example: a segment of length 20 with
                                                        ' pDistStart 2 and pDistEnd 3 gives a start at 2, an
                                                        ' end at 17 and ActLength 15.
                                                        If pDistEnd > 0 Then EndP2d = getPolarPoint(p2d, actDist - pDistEnd, Angl)
                                                        Dim ActLength As Double = StartP2d.GetDistanceTo(EndP2d)
                                                        ' The count is the length divided by the nominal
                                                        ' spacing, rounded with Math.Round's default to-even
                                                        ' rule, and the spacing is then stretched to fit.
                                                        ' Example: ActLength 10 and pDist 3 give 3.33, so 3
                                                        ' symbols with spacing 3.333 at 3.333, 6.667 and 10.
                                                        ' If the quotient rounds to 0, the loop below does
                                                        ' not run.
                                                        Dim ElemCnt As Integer = Math.Round(ActLength / pDist, 0)
                                                        Dim ElementDist As Double = ActLength / ElemCnt
                                                        ' Indexing starts at 1, so no symbol sits on
                                                        ' StartP2d itself and the last one falls exactly on
                                                        ' EndP2d.
                                                        For elemIdx As Integer = 1 To ElemCnt
                                                            Dim PntLocation2d As Point2d = getPolarPoint(StartP2d, ElementDist * elemIdx, Angl)
                                                            ' Z is forced to 0, so the symbols lie flat
                                                            ' regardless of the curve's elevation.
                                                            Dim PntLocation3d As New Point3d(PntLocation2d.X, PntLocation2d.Y, 0)
                                                            ' All symbols on one straight segment share the same
                                                            ' rotation Angl.
                                                            Dim tmpObjID As ObjectId = BlockRefInsert(TrAct, AcadObjSpace, SysSymName, PntLocation3d, LayerId, Scale1, Angl, True, MsgTypes.Fehler)
                                                            If tmpObjID.IsValid AndAlso Not tmpObjID.IsErased Then
                                                                ObjIDs.Add(tmpObjID)
                                                            Else
                                                                ' A failed insert is reported and skipped; placement
                                                                ' continues with the next position.
                                                                MessageAdd2("Error inserting block '" & SysSymName & "' for Linesymbol Code '" & pSymbCode & "', yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                            Case "CONT"
                                                Dim StartP As Point3d = actCurve.StartPoint
                                                Dim EndP As Point3d = actCurve.EndPoint
                                                ' Total curve length, the distance at the end
                                                ' parameter. It is measured along curved parts too,
                                                ' unlike the chord lengths used by SEP.
                                                Dim actDist As Double = actCurve.GetDistanceAtParameter(actCurve.EndParam)
                                                If actDist - pDistStart - pDistEnd < pDistMin Then
                                                    'Keine Darstellung
                                                ElseIf actDist - pDistStart - pDistEnd < pDistMid Then
                                                    ' The single symbol for a medium-length curve is
                                                    ' recorded at half the curve length in SegPntList,
                                                    ' as in SEP, without inserting a reference.
                                                    Dim actP3dMid As Point3d = actCurve.GetPointAtDist(actDist / 2)
                                                    Dim actVec As Vector3d = actCurve.GetFirstDerivative(actCurve.GetClosestPointTo(actP3dMid, False))
                                                    SegPntList.Add(New SegPoint(actP3dMid, actVec))
                                                Else
                                                    Dim StartP3d As Point3d = StartP
                                                    If pDistStart > 0 Then StartP3d = actCurve.GetPointAtDist(pDistStart)
                                                    Dim EndP3d As Point3d = EndP
                                                    If pDistEnd > 0 Then EndP3d = actCurve.GetPointAtDist(pDistEnd)
                                                    ' The usable length is taken from distances along
                                                    ' the curve. Positions are offset by pDistStart
                                                    ' below, so StartP3d and EndP3d are not used to
                                                    ' place symbols.
                                                    Dim ActLength As Double = actDist - pDistStart - pDistEnd
                                                    ' Same rounding and stretched spacing as in SEP.
                                                    ' Example: length 25, offsets 2 and 3 and pDist 4
                                                    ' give ActLength 20, 5 symbols 4 apart, at curve
                                                    ' distances 6, 10, 14, 18 and 22.
                                                    Dim ElemCnt As Integer = Math.Round(ActLength / pDist, 0)
                                                    Dim ElementDist As Double = ActLength / ElemCnt
                                                    For elemIdx As Integer = 1 To ElemCnt
                                                        Dim PntLocation3d As Point3d = actCurve.GetPointAtDist(pDistStart + ElementDist * elemIdx)
                                                        ' Unlike SEP, each symbol is rotated to the curve's
                                                        ' tangent at its own position, so symbols follow
                                                        ' arcs.
                                                        Dim Angl As Double = actCurve.GetFirstDerivative(PntLocation3d).AngleOnPlane(UCSPlane)
                                                        Dim tmpObjID As ObjectId = BlockRefInsert(TrAct, AcadObjSpace, SysSymName, PntLocation3d, LayerId, Scale1, Angl, True, MsgTypes.Fehler)
                                                        If tmpObjID.IsValid AndAlso Not tmpObjID.IsErased Then
                                                            ObjIDs.Add(tmpObjID)
                                                        Else
                                                            MessageAdd2("Error inserting block '" & SysSymName & "' for Linesymbol Code '" & pSymbCode & "', yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                                        End If
                                                    Next
                                                End If
                                        End Select
                                    ' Mode 1 puts one symbol on each interior stretch point and
                                    ' leaves out the first and last. For example, 5 points give
                                    ' symbols at indices 1, 2 and 3; a curve with 2 or fewer
                                    ' points gets none.
                                    Case 1
                                        Dim StretchGripPoints As New Point3dCollection
                                        actCurve.GetStretchPoints(StretchGripPoints)
                                        Dim Cnt As Integer = 0
                                        For Each actPnt As Point3d In StretchGripPoints
                                            If Cnt = 0 Then
                                                'First Symbol on Start-Vertice is not drawn
                                            ElseIf Cnt = StretchGripPoints.Count - 1 Then
                                                'Last Symbol on End-Vertice is not drawn
                                            Else
                                                ' Rotation follows the curve's tangent at the
                                                ' vertex, projected into UCSPlane.
                                                Dim tmpAngl As Double = actCurve.GetFirstDerivative(actPnt).AngleOnPlane(UCSPlane)
                                                Dim tmpObjID As ObjectId = BlockRefInsert(TrAct, AcadObjSpace, SysSymName, actPnt, LayerId,
                                                                                                 Scale1, tmpAngl, True, MsgTypes.Fehler)
                                                If tmpObjID.IsValid AndAlso Not tmpObjID.IsErased Then
                                                    ObjIDs.Add(tmpObjID)
                                                Else
                                                    MessageAdd2("Error inserting block '" & SysSymName & "' for Linesymbol Code '" & pSymbCode & "', yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                                End If
                                            End If
                                            ' The counter has to advance for skipped points as
                                            ' well, or the end-point test would be off by one.
                                            Cnt += 1
                                        Next
                                        ' Always issued after mode 1, even when every insert
                                        ' worked, because the start and end vertices were left
                                        ' without symbols.
                                        MessageAdd2("Linesymbolline mode " & pMode.ToString & " verify start- and endpoint.", Nothing, MsgTypes.Hinweis_Warnung, False, Nothing)
                                    ' Modes other than 0 and 1 are not handled for this version
                                    ' and only produce an error message.
                                    Case Else
                                        MessageAdd2("Linesymbolline unknown mode " & pMode.ToString & ".", Nothing, MsgTypes.Fehler, False, Nothing)
                                End Select
                            ' For this version only mode 1 places symbols, using the same
                            ' interior-vertex rule as above; modes 0 and 2 to 7 report "not
                            ' supported" and anything else "unknown".
                            Case "VALIS4.3.1"
                                Select Case pMode
                                    Case 0
                                        MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                    Case 1
                                        Dim StretchGripPoints As New Point3dCollection
                                        actCurve.GetStretchPoints(StretchGripPoints)
                                        Dim Cnt As Integer = 0
                                        For Each actPnt As Point3d In StretchGripPoints
                                            If Cnt = 0 Then
                                                'First Symbol on Start-Vertice is not drawn
                                            ElseIf Cnt = StretchGripPoints.Count - 1 Then
                                                'Last Symbol on End-Vertice is not drawn
                                            Else
                                                Dim tmpAngl As Double = actCurve.GetFirstDerivative(actPnt).AngleOnPlane(UCSPlane)
                                                Dim tmpObjID As ObjectId = BlockRefInsert(TrAct, AcadObjSpace, SysSymName, actPnt, LayerId,
                                                                                                 Scale1, tmpAngl, True, MsgTypes.Fehler)
                                                If tmpObjID.IsValid AndAlso Not tmpObjID.IsErased Then
                                                    ObjIDs.Add(tmpObjID)
                                                Else
                                                    MessageAdd2("Error inserting block '" & SysSymName & "' for Linesymbol Code '" & pSymbCode & "', yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                                End If
                                            End If
                                            Cnt += 1
                                        Next
                                        MessageAdd2("Linesymbolline mode " & pMode.ToString & " verify start- and endpoint.", Nothing, MsgTypes.Hinweis_Warnung, False, Nothing)
                                    Case 2
                                        MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                    Case 3
                                        MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                    Case 4
                                        MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                    Case 5
                                        MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                    Case 6
                                        MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                    Case 7
                                        MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                    Case Else
                                        MessageAdd2("Linesymbolline unknown mode " & pMode.ToString & ".", Nothing, MsgTypes.Fehler, False, Nothing)
                                End Select
                            Case Else
                        End Select

                        ' This dispatch on pMode runs after the version block above, for the
                        ' versions that block does not handle.
                        If pValisVersion <> "VALIS4.1.1" AndAlso pValisVersion <> "VALIS4.3.1" Then
                        ' Modes 0 and 2 to 7 report "not supported" and any other value "unknown";
                        ' these messages are the only output of this block for those modes.
                        Select Case pMode
                            Case 0
                                MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                            Case 1
                                If pValisVersion = "VALIS4.1.1" Then
                                    Dim StretchGripPoints As New Point3dCollection
                                    actCurve.GetStretchPoints(StretchGripPoints)
                                    ' This branch inserts a symbol at every stretch point, the
                                    ' first and last included, with no index test.
                                    For Each actPnt As Point3d In StretchGripPoints
                                        Dim tmpAngl As Double = actCurve.GetFirstDerivative(actPnt).AngleOnPlane(UCSPlane)
                                        Dim tmpObjID As ObjectId = BlockRefInsert(TrAct, AcadObjSpace, SysSymName, actPnt, LayerId,
                                                                                         Scale1, tmpAngl, True, MsgTypes.Fehler)
                                        If tmpObjID.IsValid AndAlso Not tmpObjID.IsErased Then
                                            ObjIDs.Add(tmpObjID)
                                        Else
                                            MessageAdd2("Error inserting block '" & SysSymName & "' for Linesymbol Code '" & pSymbCode & "', yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                        End If
                                    Next
                                    MessageAdd2("Linesymbolline mode " & pMode.ToString & " verify start- and endpoint.", Nothing, MsgTypes.Hinweis_Warnung, False, Nothing)
                                ElseIf pValisVersion = "VALIS4.3.1" Then
                                    Dim StretchGripPoints As New Point3dCollection
                                    actCurve.GetStretchPoints(StretchGripPoints)
                                    ' Skips the first and last stretch points, as mode 1 does in
                                    ' the version block above.
                                    Dim Cnt As Integer = 0
                                    For Each actPnt As Point3d In StretchGripPoints
                                        If Cnt = 0 Then
                                            'First Symbol on Start-Vertice is not drawn
                                        ElseIf Cnt = StretchGripPoints.Count - 1 Then
                                            'Last Symbol on End-Vertice is not drawn
                                        Else
                                            Dim tmpAngl As Double = actCurve.GetFirstDerivative(actPnt).AngleOnPlane(UCSPlane)
                                            Dim tmpObjID As ObjectId = BlockRefInsert(TrAct, AcadObjSpace, SysSymName, actPnt, LayerId,
                                                                                             Scale1, tmpAngl, True, MsgTypes.Fehler)
                                            If tmpObjID.IsValid AndAlso Not tmpObjID.IsErased Then
                                                ObjIDs.Add(tmpObjID)
                                            Else
                                                MessageAdd2("Error inserting block '" & SysSymName & "' for Linesymbol Code '" & pSymbCode & "', yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                                            End If
                                        End If
                                    Next
                                    MessageAdd2("Linesymbolline mode " & pMode.ToString & " verify start- and endpoint.", Nothing, MsgTypes.Hinweis_Warnung, False, Nothing)
                                End If
                            Case 2
                                MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                            Case 3
                                MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                            Case 4
                                MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                            Case 5
                                MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                            Case 6
                                MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                            Case 7
                                MessageAdd2("Linesymbolline mode " & pMode.ToString & " not supported, yet.", Nothing, MsgTypes.Fehler, False, Nothing)
                            Case Else
                                MessageAdd2("Linesymbolline unknown mode " & pMode.ToString & ".", Nothing, MsgTypes.Fehler, False, Nothing)
                        End Select
                        End If

                    Else
                        ' Reached when the symbol exists but its block definition id is invalid or
                        ' erased.
                        MessageAdd2("BlockDef for code '" & pSymbCode & "' can't be created", Nothing, MsgTypes.Fehler, False, Nothing)
                    End If
                Else
                    MessageAdd2("No Symbol defined/found with code '" & pSymbCode & "'.", Nothing, MsgTypes.Fehler, False, Nothing)

                End If


                ' An empty result is disposed and replaced by Nothing, so callers must check for
                ' Nothing rather than for Count = 0.
                If Not ObjIDs Is Nothing AndAlso ObjIDs.Count = 0 Then
                    ObjIDs.Dispose()
                    ObjIDs = Nothing

                End If
                Return ObjIDs
            End Function

        End Class

    End Class

    ''' <summary>
    ''' Holds the layer-colour table from an .LFA file; each Item maps a numeric layer key to a
    ''' colour number.
    ''' </summary>
    Public Class EnvSettingsFileItem_LAYERFARBENTAB
        Inherits EnvSettingFileItem

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
            ' The file type string is used in error messages and is passed to every Item as the
            ' calling type.
            pFileType = "LAYERFARBENTABELLE"
        End Sub
        Private pFileType As String
        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property


        Friend Class Item
            Inherits EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' Stays -1 when a line is not parsed, which keeps the item invalid because validity
            ''' needs a colour above 0.
            ''' </summary>
            Private pColor As Integer = -1

            ''' <summary>
            ''' Parses the single line TextLines(StartIndex); the array and index are passed in so
            ''' the constructor can read the line in place. Only version 4.3.1 is accepted,
            ''' case-insensitively; other versions produce an error message and an item that is
            ''' never set valid here.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Const ItemSEPARAToRS As String = vbTab
                Select Case ValisVersion.ToUpper
                    Case "VALIS4.3.1"
                        Dim tmpStr As String = TextLines(StartIndex)
                        ' Lines starting with # are comments: they get no key or colour and stay
                        ' invalid.
                        If tmpStr.StartsWith("#") Then

                        Else
                            ' Splits on tabs and drops empty entries, so several tabs in a row
                            ' count as one separator.
                            Dim tmpArr() As String = tmpStr.Split(ItemSEPARAToRS.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            ' Exactly two fields are required and the first must read as a
                            ' positive number. A line with three fields, or a key of 0 or text, is
                            ' ignored.
                            If tmpArr.GetUpperBound(0) = 1 AndAlso Val(tmpArr(0)) > 0 Then
                                Key = CInt(Val(tmpArr(0)))
                                ' Quotes are stripped and a decimal comma becomes a point before
                                ' Val, which reads the longest numeric prefix. The Double is then
                                ' converted to Integer with rounding, so "7,6" becomes 7.6 and
                                ' then 8, and text gives 0.
                                pColor = Val(tmpArr(1).Trim.Replace("""", "").Replace(",", "."))

                                DataStringLines.Add(tmpStr)
                                ' The item is valid only with a positive colour; a key line with
                                ' colour 0 or a negative colour is discarded by the reader.
                                pIsValid = (pColor > 0)
                            End If
                        End If
                    Case Else
                        MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, MsgTypes.Fehler, False, Nothing)
                End Select
            End Sub
            ''' <summary>
            ''' The layer number is the item's key read as an integer.
            ''' </summary>
            <Category("EnvSettingItem")> Public ReadOnly Property [LayerID] As Integer
                Get
                    Return KeyAsInt
                End Get
            End Property
            ''' <summary>
            ''' Returns the parsed colour, or -1 if the line was never parsed.
            ''' </summary>
            <Category("EnvSettingItem")> Public ReadOnly Property [FarbNummer] As Integer
                Get
                    Return pColor
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Returns True only when at least one item is loaded. Items are read from the file only
        ''' when refresh is set or nothing has been loaded, so repeated calls reuse the dictionary.
        ''' An item that is already invalid returns False and the file is not read.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            '---------------------------
            'wird ausgeführt bei allen ItemTYPEN
            '---------------------------
            Const ValisFileStartsWith As String = "VALIS"
            Dim RetVal As Boolean = False
            If Me.isValid Then
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    ' Carriage returns are removed before splitting on LF, so CRLF and LF files
                    ' read the same. Blank lines are dropped, so LineIdx counts non-empty lines
                    ' only. An empty file yields an empty array and is reported as not valid
                    ' below.
                    Dim TextLines() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(Chr(13), "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' The first non-blank line must start with VALIS (case-sensitive). It is kept
                    ' as the version string that each Item uses to choose its parser.
                    If TextLines.Length > 0 AndAlso TextLines(0).StartsWith(ValisFileStartsWith) Then
                        pValisVersion = TextLines(0).Trim
                        Dim LineIdx As Integer = 1
                        Dim ActBereich As String = ""
                        ' Each line gets its own Try, so one bad line, or a duplicate key rejected
                        ' by Dictionary.Add, is reported and skipped. The first item with that key
                        ' stays and reading continues.
                        While LineIdx <= TextLines.GetUpperBound(0)
                            Try

                                ' LAYERFARBENBEREICH has to be tested before LAYERFARBEN because
                                ' it starts with the same word; in the other order it would also
                                ' open the LAYERFARBEN section. Both tests ignore case.
                                If TextLines(LineIdx).ToUpper.StartsWith("LAYERFARBENBEREICH") Then
                                    ActBereich = "LAYERFARBENBEREICH" 'Bereich Beginn
                                ElseIf TextLines(LineIdx).ToUpper.StartsWith("LAYERFARBEN") Then
                                    ActBereich = "LAYERFARBEN" 'Bereich Beginn
                                ElseIf ActBereich = "LAYERFARBEN" Then


                                    ' Items are keyed by KeyAsStr, the string form of the layer
                                    ' number parsed from the line.
                                    Dim tmpItem As New EnvSettingsFileItem_LAYERFARBENTAB.Item(TextLines, LineIdx, pValisVersion, pFileType)
                                    If Not tmpItem Is Nothing AndAlso tmpItem.IsValid Then
                                        pContentItems.Add(tmpItem.KeyAsStr, tmpItem)
                                    End If
                                End If
                            Catch ex As Exception
                                MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "'.", ex, MsgTypes.Fehler, False, Nothing)
                            End Try
                            LineIdx += 1
                        End While

                    Else
                        MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " _
                                    & Me.FileNameRelative & vbNewLine & Me.FileNameAbsolute, Nothing, MsgTypes.Fehler, False, Nothing)
                        ' A file that is empty or has the wrong header marks the whole setting
                        ' invalid, so later calls return False without reading it again.
                        Me.isValid = False
                    End If
                End If
                ' With refresh set, a file that parses to no items replaces any earlier content
                ' with an empty dictionary and returns False.
                RetVal = Not pContentItems Is Nothing AndAlso pContentItems.Count > 0
            End If

            Return RetVal
        End Function
        ''' <summary>
        ''' Tests the extension with ToUpper, so ".lfa" and ".LFA" both match, and returns True only
        ''' if the file also exists on disk.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Const ValisEndWith As String = ".LFA"
            Dim RetVal As Boolean = False
            If FullFileName.ToUpper.EndsWith(ValisEndWith) Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    RetVal = True
                End If
            End If
            Return RetVal
        End Function

    End Class

    ''' <summary>
    ''' Conten of the Valis LAY-File
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class EnvSettingsFileItem_LAYERTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Holds a layer table read from an .LAY file; its items are LAYERTAB.Item objects keyed by
        ''' their KeyAsStr.
        ''' </summary>
        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
            pFileType = "LAYERTABELLE"
        End Sub
        Private pFileType As String
        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Same loading rules as the colour table: load once unless refresh is set, True only if at
        ''' least one item is loaded, and no read when the setting is already invalid.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            '---------------------------
            'wird ausgeführt bei allen ItemTYPEN
            '---------------------------
            Const ValisFileStartsWith As String = "VALIS"
            Dim RetVal As Boolean = False
            If Me.isValid Then
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    ' Same line splitting as the colour table: CR removed, blank lines dropped,
                    ' and an empty file is reported as not valid.
                    Dim TextLines() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(Chr(13), "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    If TextLines.Length > 0 AndAlso TextLines(0).StartsWith(ValisFileStartsWith) Then
                        pValisVersion = TextLines(0).Trim
                        Dim LineIdx As Integer = 1

                        ' With no section headers, every line after the version line goes to the
                        ' Item constructor; whether a line becomes an item depends only on that
                        ' constructor's IsValid.
                        While LineIdx <= TextLines.GetUpperBound(0)
                            Try

                                Dim tmpItem As New EnvSettingsFileItem_LAYERTAB.Item(TextLines, LineIdx, pValisVersion, pFileType)
                                If Not tmpItem Is Nothing AndAlso tmpItem.IsValid Then
                                    ' A duplicate key makes Add throw; the Catch below reports it
                                    ' and keeps the first entry.
                                    pContentItems.Add(tmpItem.KeyAsStr, tmpItem)
                                End If

                            Catch ex As Exception
                                MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "'.", ex, MsgTypes.Fehler, False, Nothing)
                            End Try
                            LineIdx += 1
                        End While

                    Else
                        MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " _
                                    & Me.FileNameRelative & vbNewLine & Me.FileNameAbsolute, Nothing, MsgTypes.Fehler, False, Nothing)
                        ' Marks the setting invalid so that later calls skip the file.
                        Me.isValid = False
                    End If
                End If
                RetVal = Not pContentItems Is Nothing AndAlso pContentItems.Count > 0
            End If

            Return RetVal
        End Function
        ''' <summary>
        ''' Case-insensitive .LAY extension check, followed by a check that the file exists.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Const ValisEndWith As String = ".LAY"
            Dim RetVal As Boolean = False
            If FullFileName.ToUpper.EndsWith(ValisEndWith) Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    RetVal = True
                End If
            End If
            Return RetVal
        End Function

    End Class

End Class
