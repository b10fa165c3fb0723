' Stand-in for the host's own commands that the plug-in sends to the command line (directly, through
' LISP (command ...) or through the automation SendCommand), carried out on the in-memory drawing:
' INSERT, LAYER, ZOOM, MOVE, COPY, ATTSYNC, LINE, PLINE, CIRCLE, ARC, DIMORDINATE, DXFIN, UNDO, REGEN.
' Each asks its prompts through the editor, as the host's command-line versions do.
Imports System.Globalization
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace Bricscad.ApplicationServices

    Public NotInheritable Class Builtins

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Commands As New Dictionary(Of String, Action(Of Document))(StringComparer.OrdinalIgnoreCase) From {
            {"INSERT", AddressOf Insert}, {"LAYER", AddressOf Layer}, {"ZOOM", AddressOf Zoom}, {"MOVE", AddressOf Move}, {"COPY", AddressOf Copy},
            {"ATTSYNC", AddressOf AttSync}, {"LINE", AddressOf Line}, {"PLINE", AddressOf PLine}, {"CIRCLE", AddressOf Circle},
            {"ARC", AddressOf Arc}, {"DIMORDINATE", AddressOf DimOrdinate}, {"DXFIN", AddressOf DxfIn},
            {"UNDO", AddressOf Undo}, {"REGEN", Sub(d) d.Editor.Regen()}}

        ' ------------------------------------------------------------ helpers

        Private Shared Function Wcs(doc As Document, ucsPoint As Point3d) As Point3d
            Return ucsPoint.TransformBy(doc.Editor.CurrentUserCoordinateSystem)
        End Function

        ''' <summary>Appends the entity to the current space on the current layer.</summary>
        Private Shared Function Append(tr As Transaction, db As Database, ent As Entity) As ObjectId
            Dim space As BlockTableRecord = CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            ent.SetDatabaseDefaults(db)
            ent.LayerId = db.Clayer
            Dim id As ObjectId = space.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)
            Return id
        End Function

        Private Shared Sub AddEntity(doc As Document, ent As Entity)
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Append(tr, doc.Database, ent)
                tr.Commit()
            End Using
        End Sub

        ''' <summary>A drawing file by name: as given, with .dwg added, then in the drawing's folder and the support path.</summary>
        Private Shared Function FindDrawingFile(doc As Document, name As String) As String
            Dim cands As New List(Of String) From {name}
            If IO.Path.GetExtension(name).Length = 0 Then cands.Add(name & ".dwg")
            Dim dirs As New List(Of String)
            If doc.IsNamedDrawing Then dirs.Add(IO.Path.GetDirectoryName(doc.Name))
            dirs.AddRange(CType(Application.AcadApplication, BricscadApp.AcadApplication).Preferences.Files.SupportPath.Split(";"c).Where(Function(s) s.Trim().Length > 0))
            For Each c As String In cands.ToList()
                If Not IO.Path.IsPathRooted(c) Then
                    For Each d As String In dirs
                        cands.Add(IO.Path.Combine(d, c))
                    Next
                End If
            Next
            For Each c As String In cands
                For Each v As String In {c, c.Replace("\"c, "/"c), c.Replace("/"c, "\"c), DrawingFile.ResolveCase(c)}
                    If IO.File.Exists(v) Then Return v
                Next
            Next
            Return Nothing
        End Function

        ' ------------------------------------------------------------ INSERT

        ''' <summary>-INSERT: block name (or name=file, or a drawing file), options Scale/Rotate, insertion point, scales, rotation, attribute values (ATTREQ 1).</summary>
        Public Shared Sub Insert(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim db As Database = doc.Database
            ' A "?" answer is taken here as a block name and then searched for as a drawing file,
            ' whereas the host lists the block names of the drawing.
            Dim r As PromptResult = ed.GetString(New PromptStringOptions("Enter block name or [?]: ") With {.AllowSpaces = True})
            If r.Status <> PromptStatus.OK OrElse r.StringResult.Trim().Length = 0 Then Return
            Dim text As String = r.StringResult.Trim()
            Dim blockName As String = text, fileName As String = Nothing
            If text.Contains("=") Then
                blockName = text.Substring(0, text.IndexOf("="c))
                fileName = text.Substring(text.IndexOf("="c) + 1)
            ElseIf text.Contains("/") OrElse text.Contains("\") OrElse text.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase) Then
                fileName = text
                blockName = IO.Path.GetFileNameWithoutExtension(text.Replace("\"c, "/"c).Split("/"c).Last())
            End If
            Dim btrId As ObjectId = ObjectId.Null
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                If fileName Is Nothing AndAlso bt.Has(blockName) Then btrId = bt(blockName)
            End Using
            If btrId.IsNull Then
                Dim path As String = FindDrawingFile(doc, If(fileName, blockName))
                If path Is Nothing Then
                    ed.WriteMessage(vbLf & "Block """ & blockName & """ not found." & vbLf)
                    Return
                End If
                Using src As New Database(False, True)
                    src.ReadDwgFile(path, IO.FileShare.Read, True, "")
                    btrId = db.Insert(blockName, src, True)
                End Using
            End If
            Dim scale As Double? = Nothing, rotation As Double? = Nothing
            Dim pt As Point3d
            Do
                Dim po As New PromptPointOptions("Specify insertion point or [Scale/Rotate]: ")
                po.Keywords.Add("Scale")
                po.Keywords.Add("Rotate")
                Dim pr As PromptPointResult = ed.GetPoint(po)
                If pr.Status = PromptStatus.Keyword Then
                    If pr.StringResult = "Scale" Then
                        Dim sr As PromptDoubleResult = ed.GetDouble(New PromptDoubleOptions("Specify scale factor for XYZ axes <1>: ") With {.AllowZero = False, .UseDefaultValue = True, .DefaultValue = 1})
                        If sr.Status <> PromptStatus.OK Then Return
                        scale = sr.Value
                    Else
                        Dim ar As PromptDoubleResult = ed.GetAngle(New PromptAngleOptions("Specify rotation angle <0>: ") With {.UseDefaultValue = True, .DefaultValue = 0})
                        If ar.Status <> PromptStatus.OK Then Return
                        rotation = ar.Value
                    End If
                    Continue Do
                End If
                If pr.Status <> PromptStatus.OK Then Return
                pt = pr.Value
                Exit Do
            Loop
            Dim sx As Double, sy As Double
            If scale.HasValue Then
                sx = scale.Value : sy = scale.Value
            Else
                Dim xr As PromptDoubleResult = ed.GetDouble(New PromptDoubleOptions("Enter X scale factor <1>: ") With {.AllowZero = False, .UseDefaultValue = True, .DefaultValue = 1})
                If xr.Status <> PromptStatus.OK Then Return
                sx = xr.Value
                Dim yr As PromptDoubleResult = ed.GetDouble(New PromptDoubleOptions("Enter Y scale factor <use X scale factor>: ") With {.AllowZero = False, .UseDefaultValue = True, .DefaultValue = sx})
                If yr.Status <> PromptStatus.OK Then Return
                sy = yr.Value
            End If
            If Not rotation.HasValue Then
                Dim ar As PromptDoubleResult = ed.GetAngle(New PromptAngleOptions("Specify rotation angle <0>: ") With {.UseDefaultValue = True, .DefaultValue = 0})
                If ar.Status <> PromptStatus.OK Then Return
                rotation = ar.Value
            End If
            Dim attReq As Boolean = CInt(Application.GetSystemVariable("ATTREQ")) <> 0
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim br As New BlockReference(Wcs(doc, pt), btrId)
                br.ScaleFactors = New Scale3d(sx, sy, If(scale.HasValue, scale.Value, sx))
                br.Rotation = rotation.Value
                Append(tr, db, br)
                Dim def As BlockTableRecord = CType(tr.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)
                For Each id As ObjectId In def
                    Dim ad As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                    If ad Is Nothing OrElse ad.Constant Then Continue For
                    Dim ar As New AttributeReference()
                    ar.SetAttributeFromBlock(ad, br.BlockTransform)
                    ar.TextString = ad.TextString
                    If attReq Then
                        Dim vr As PromptResult = ed.GetString(New PromptStringOptions(If(ad.Prompt, ad.Tag) & " <" & ad.TextString & ">: ") With {.AllowSpaces = True, .UseDefaultValue = True, .DefaultValue = ad.TextString})
                        If vr.Status = PromptStatus.OK Then ar.TextString = vr.StringResult
                    End If
                    br.AttributeCollection.AppendAttribute(ar)
                    tr.AddNewlyCreatedDBObject(ar, True)
                Next
                tr.Commit()
            End Using
        End Sub

        ' ------------------------------------------------------------ LAYER

        ''' <summary>-LAYER: Make, Set, New, ON, OFF, Freeze, Thaw, LOck, Unlock, Color; Enter ends.</summary>
        Public Shared Sub Layer(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim db As Database = doc.Database
            Do
                Dim ko As New PromptKeywordOptions("Enter an option [Make/Set/New/ON/OFF/Color/Freeze/Thaw/LOck/Unlock]: ")
                For Each k As String In {"Make", "Set", "New", "ON", "OFF", "Color", "Freeze", "Thaw", "LOck", "Unlock"}
                    ko.Keywords.Add(k)
                Next
                ko.AllowNone = True
                Dim kr As PromptResult = ed.GetKeywords(ko)
                If kr.Status <> PromptStatus.OK Then Return
                Dim color As Short = 0
                If kr.StringResult = "Color" Then
                    ' Only a color index from 1 to 255 is accepted here; the host's -LAYER Color
                    ' option also takes color names such as red.
                    Dim cr As PromptIntegerResult = ed.GetInteger(New PromptIntegerOptions("Enter color number: ") With {.LowerLimit = 1, .UpperLimit = 255})
                    If cr.Status <> PromptStatus.OK Then Return
                    color = CShort(cr.Value)
                End If
                Dim nr As PromptResult = ed.GetString(New PromptStringOptions("Enter name(s) of layer(s): ") With {.AllowSpaces = True})
                If nr.Status <> PromptStatus.OK Then Return
                Dim names As String = nr.StringResult.Trim()
                If names.Length = 0 Then Continue Do
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim lt As LayerTable = CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
                    Select Case kr.StringResult
                        Case "Make", "New"
                            For Each n As String In If(kr.StringResult = "New", names.Split(","c), {names})
                                Dim nm As String = n.Trim()
                                If nm.Length = 0 OrElse lt.Has(nm) Then Continue For
                                If Not lt.IsWriteEnabled Then lt.UpgradeOpen()
                                Dim rec As New LayerTableRecord() With {.Name = nm}
                                lt.Add(rec)
                                tr.AddNewlyCreatedDBObject(rec, True)
                            Next
                            If kr.StringResult = "Make" Then db.Clayer = lt(names)
                        Case "Set"
                            If lt.Has(names) Then
                                db.Clayer = lt(names)
                            Else
                                ed.WriteMessage("Cannot find layer """ & names & """." & vbLf)
                            End If
                        Case Else
                            For Each id As ObjectId In lt
                                Dim rec As LayerTableRecord = CType(tr.GetObject(id, OpenMode.ForRead), LayerTableRecord)
                                If Not SelectionFilter.WildcardMatch(rec.Name, names) Then Continue For
                                rec.UpgradeOpen()
                                Select Case kr.StringResult
                                    Case "ON" : rec.IsOff = False
                                    Case "OFF" : rec.IsOff = True
                                    ' Freezing the current layer is skipped without a word in this
                                    ' stub, whereas the host reports that the current layer cannot
                                    ' be frozen.
                                    Case "Freeze" : If id <> db.Clayer Then rec.IsFrozen = True
                                    Case "Thaw" : rec.IsFrozen = False
                                    Case "LOck" : rec.IsLocked = True
                                    Case "Unlock" : rec.IsLocked = False
                                    Case "Color" : rec.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, color)
                                End Select
                            Next
                    End Select
                    tr.Commit()
                End Using
            Loop
        End Sub

        ' ------------------------------------------------------------ ZOOM

        Private Shared Function ExtentsOf(tr As Transaction, ids As IEnumerable(Of ObjectId), ByRef ext As Extents3d) As Boolean
            Dim any As Boolean = False
            For Each id As ObjectId In ids
                Dim ent As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                If ent Is Nothing Then Continue For
                Try
                    Dim e As Extents3d = ent.GeometricExtents
                    If any Then
                        ext.AddExtents(e)
                    Else
                        ext = e
                        any = True
                    End If
                Catch
                End Try
            Next
            Return any
        End Function

        ''' <summary>Zooms to the extents of the current space.</summary>
        Public Shared Sub ZoomExtents(doc As Document)
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim space As BlockTableRecord = CType(tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                Dim ids As New List(Of ObjectId)
                For Each id As ObjectId In space
                    If Not id.IsErased Then ids.Add(id)
                Next
                Dim ext As Extents3d
                If ExtentsOf(tr, ids, ext) Then doc.Editor.ZoomTo(ext.MinPoint, ext.MaxPoint)
            End Using
        End Sub

        ''' <summary>ZOOM: Extents/All, Object, Window (or two corners), Previous, a scale factor ("2", "0.5x").</summary>
        Public Shared Sub Zoom(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim po As New PromptPointOptions("Specify corner of window, enter a scale factor (nX), or [All/Extents/Object/Previous/Window]: ")
            For Each k As String In {"All", "Extents", "Object", "Previous", "Window"}
                po.Keywords.Add(k)
            Next
            po.AllowArbitraryInput = True
            po.AllowNone = True
            Dim before As ViewTableRecord = ed.GetCurrentView()
            Dim pr As PromptPointResult = ed.GetPoint(po)
            Select Case pr.Status
                Case PromptStatus.OK
                    Dim c2 As PromptPointResult = ed.GetCorner("Specify opposite corner: ", pr.Value)
                    If c2.Status = PromptStatus.OK Then ed.ZoomTo(Wcs(doc, pr.Value), Wcs(doc, c2.Value))
                Case PromptStatus.Keyword
                    Select Case pr.StringResult
                        Case "All", "Extents"
                            ' All is handled here exactly as Extents, whereas the host's ZOOM All
                            ' shows the drawing limits or the extents, whichever is larger.
                            ZoomExtents(doc)
                        Case "Object"
                            Dim sr As PromptSelectionResult = ed.GetSelection()
                            If sr.Status <> PromptStatus.OK Then Return
                            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                                Dim ext As Extents3d
                                If ExtentsOf(tr, sr.Value.GetObjectIds(), ext) Then ed.ZoomTo(ext.MinPoint, ext.MaxPoint)
                            End Using
                        Case "Window"
                            Dim c1 As PromptPointResult = ed.GetPoint("Specify first corner: ")
                            If c1.Status <> PromptStatus.OK Then Return
                            Dim c2 As PromptPointResult = ed.GetCorner("Specify opposite corner: ", c1.Value)
                            If c2.Status = PromptStatus.OK Then ed.ZoomTo(Wcs(doc, c1.Value), Wcs(doc, c2.Value))
                        Case "Previous"
                            If sPreviousViews.Count > 0 Then ed.SetCurrentView(sPreviousViews.Pop())
                            Return
                        Case Else
                            Dim t As String = pr.StringResult.Trim().TrimEnd("x"c, "X"c)
                            Dim f As Double
                            If Double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, f) AndAlso f > 0 Then
                                Dim v As ViewTableRecord = ed.GetCurrentView()
                                v.Height /= f
                                v.Width /= f
                                ed.SetCurrentView(v)
                            Else
                                ed.WriteMessage("Invalid option." & vbLf)
                                Return
                            End If
                    End Select
                Case Else
                    Return
            End Select
            sPreviousViews.Push(before)
        End Sub

        ''' <summary>
        ''' This one stack is shared by every document in this stub, so Previous can restore a view
        ''' saved while another drawing was active; the host keeps a separate previous-view history
        ''' for each viewport.
        ''' </summary>
        Private Shared ReadOnly sPreviousViews As New Stack(Of ViewTableRecord)

        ' ------------------------------------------------------------ MOVE

        ''' <summary>MOVE: objects, base point, second point (Enter: the base point is the displacement).</summary>
        Public Shared Sub Move(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim sr As PromptSelectionResult = ed.GetSelection()
            If sr.Status <> PromptStatus.OK Then Return
            Dim b As PromptPointResult = ed.GetPoint("Specify base point: ")
            If b.Status <> PromptStatus.OK Then Return
            Dim s As PromptPointResult = ed.GetPoint(New PromptPointOptions("Specify second point <use first point as displacement>: ") With {.UseBasePoint = True, .BasePoint = b.Value, .AllowNone = True})
            Dim d As Vector3d
            If s.Status = PromptStatus.OK Then
                d = Wcs(doc, s.Value) - Wcs(doc, b.Value)
            ElseIf s.Status = PromptStatus.None Then
                d = Wcs(doc, b.Value) - Wcs(doc, Point3d.Origin)
            Else
                Return
            End If
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                For Each id As ObjectId In sr.Value.GetObjectIds()
                    ' Objects on locked layers are moved as well in this stub, whereas the host
                    ' leaves them out of the selection and reports how many were on a locked
                    ' layer.
                    CType(tr.GetObject(id, OpenMode.ForWrite), Entity).TransformBy(Matrix3d.Displacement(d))
                Next
                tr.Commit()
            End Using
        End Sub

        ''' <summary>COPY: objects, base point, second point; each copy (with its XData) is appended to the owner of its original.</summary>
        Public Shared Sub Copy(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim sr As PromptSelectionResult = ed.GetSelection()
            If sr.Status <> PromptStatus.OK Then Return
            Dim b As PromptPointResult = ed.GetPoint("Specify base point: ")
            If b.Status <> PromptStatus.OK Then Return
            ' Only one copy is made and a second point is required here; the host repeats the
            ' second-point prompt for further copies until Enter, and an Enter at the first prompt
            ' uses the base point as the displacement.
            Dim s As PromptPointResult = ed.GetPoint(New PromptPointOptions("Specify second point: ") With {.UseBasePoint = True, .BasePoint = b.Value})
            If s.Status <> PromptStatus.OK Then Return
            Dim d As Vector3d = Wcs(doc, s.Value) - Wcs(doc, b.Value)
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                For Each id As ObjectId In sr.Value.GetObjectIds()
                    Dim ent As Entity = CType(tr.GetObject(id, OpenMode.ForRead), Entity)
                    Dim c As Entity = CType(ent.Clone(), Entity)
                    c.TransformBy(Matrix3d.Displacement(d))
                    CType(tr.GetObject(ent.OwnerId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(c)
                    tr.AddNewlyCreatedDBObject(c, True)
                Next
                tr.Commit()
            End Using
        End Sub

        ' ------------------------------------------------------------ ATTSYNC

        ''' <summary>ATTSYNC: Name (block name, wildcards) or Select; every reference gets the definition's attributes, values kept by tag.</summary>
        Public Shared Sub AttSync(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim db As Database = doc.Database
            Dim ko As New PromptKeywordOptions("Enter an option [Name/Select]: ")
            ko.Keywords.Add("Name")
            ko.Keywords.Add("Select")
            ko.Keywords.Default = "Select"
            Dim kr As PromptResult = ed.GetKeywords(ko)
            If kr.Status <> PromptStatus.OK Then Return
            Dim pattern As String
            If kr.StringResult = "Name" Then
                Dim nr As PromptResult = ed.GetString(New PromptStringOptions("Enter name of block to synchronize: ") With {.AllowSpaces = True})
                If nr.Status <> PromptStatus.OK OrElse nr.StringResult.Trim().Length = 0 Then Return
                pattern = nr.StringResult.Trim()
            Else
                Dim eo As New PromptEntityOptions("Select a block: ")
                eo.SetRejectMessage("Not a block reference.")
                eo.AddAllowedClass(GetType(BlockReference), True)
                Dim er As PromptEntityResult = ed.GetEntity(eo)
                If er.Status <> PromptStatus.OK Then Return
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    pattern = CType(tr.GetObject(er.ObjectId, OpenMode.ForRead), BlockReference).Name
                End Using
            End If
            Dim count As Integer = 0
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                For Each defId As ObjectId In bt
                    Dim def As BlockTableRecord = CType(tr.GetObject(defId, OpenMode.ForRead), BlockTableRecord)
                    If def.IsLayout OrElse Not SelectionFilter.WildcardMatch(def.Name, pattern) Then Continue For
                    Dim defs As New List(Of AttributeDefinition)
                    For Each id As ObjectId In def
                        Dim ad As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                        If ad IsNot Nothing AndAlso Not ad.Constant Then defs.Add(ad)
                    Next
                    For Each refId As ObjectId In def.GetBlockReferenceIds(True, False)
                        Dim br As BlockReference = CType(tr.GetObject(refId, OpenMode.ForWrite), BlockReference)
                        Dim old As New Dictionary(Of String, AttributeReference)(StringComparer.OrdinalIgnoreCase)
                        For Each aid As ObjectId In br.AttributeCollection
                            Dim ar As AttributeReference = CType(tr.GetObject(aid, OpenMode.ForWrite), AttributeReference)
                            If Not old.ContainsKey(ar.Tag) Then
                                old(ar.Tag) = ar
                            Else
                                ar.Erase()
                            End If
                        Next
                        For Each ad As AttributeDefinition In defs
                            Dim ar As AttributeReference = Nothing
                            If old.TryGetValue(ad.Tag, ar) Then
                                Dim value As String = ar.TextString
                                ar.SetAttributeFromBlock(ad, br.BlockTransform)
                                ar.TextString = value
                                ar.UpdateMTextAttribute()
                                old.Remove(ad.Tag)
                            Else
                                ar = New AttributeReference()
                                ar.SetAttributeFromBlock(ad, br.BlockTransform)
                                ar.TextString = ad.TextString
                                br.AttributeCollection.AppendAttribute(ar)
                                tr.AddNewlyCreatedDBObject(ar, True)
                            End If
                        Next
                        For Each ar As AttributeReference In old.Values
                            ar.Erase()
                        Next
                        count += 1
                    Next
                Next
                tr.Commit()
            End Using
            ed.WriteMessage(count.ToString & " block reference(s) synchronized." & vbLf)
        End Sub

        ' ------------------------------------------------------------ drawing

        ''' <summary>LINE: points until Enter; "Close" closes to the first point, "Undo" drops the last segment.</summary>
        Public Shared Sub Line(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim p1 As PromptPointResult = ed.GetPoint("Specify first point: ")
            If p1.Status <> PromptStatus.OK Then Return
            Dim pts As New List(Of Point3d) From {p1.Value}
            Dim ids As New List(Of ObjectId)
            Do
                Dim po As New PromptPointOptions("Specify next point or [Close/Undo]: ") With {.UseBasePoint = True, .BasePoint = pts.Last(), .AllowNone = True}
                po.Keywords.Add("Close")
                po.Keywords.Add("Undo")
                Dim pr As PromptPointResult = ed.GetPoint(po)
                Dim nextPt As Point3d
                If pr.Status = PromptStatus.Keyword AndAlso pr.StringResult = "Undo" Then
                    If ids.Count > 0 Then
                        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                            tr.GetObject(ids.Last(), OpenMode.ForWrite).Erase()
                            tr.Commit()
                        End Using
                        ids.RemoveAt(ids.Count - 1)
                        pts.RemoveAt(pts.Count - 1)
                    End If
                    Continue Do
                ElseIf pr.Status = PromptStatus.Keyword AndAlso pr.StringResult = "Close" AndAlso pts.Count > 2 Then
                    nextPt = pts(0)
                ElseIf pr.Status = PromptStatus.OK Then
                    nextPt = pr.Value
                Else
                    Exit Do
                End If
                Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                    ids.Add(Append(tr, doc.Database, New Teigha.DatabaseServices.Line(Wcs(doc, pts.Last()), Wcs(doc, nextPt))))
                    tr.Commit()
                End Using
                If pr.Status = PromptStatus.Keyword Then Exit Do
                pts.Add(nextPt)
            Loop
        End Sub

        ''' <summary>PLINE: start point, then points until Enter or Close (straight segments, in the UCS plane).</summary>
        Public Shared Sub PLine(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim p1 As PromptPointResult = ed.GetPoint("Specify start point: ")
            If p1.Status <> PromptStatus.OK Then Return
            Dim pts As New List(Of Point3d) From {p1.Value}
            Dim closed As Boolean = False
            Do
                ' Only Close and Undo are offered; the host's PLINE also has Arc, Halfwidth,
                ' Length and Width options, which this stub rejects as input.
                Dim po As New PromptPointOptions("Specify next point or [Close/Undo]: ") With {.UseBasePoint = True, .BasePoint = pts.Last(), .AllowNone = True}
                po.Keywords.Add("Close")
                po.Keywords.Add("Undo")
                Dim pr As PromptPointResult = ed.GetPoint(po)
                If pr.Status = PromptStatus.OK Then
                    pts.Add(pr.Value)
                ElseIf pr.Status = PromptStatus.Keyword AndAlso pr.StringResult = "Undo" Then
                    If pts.Count > 1 Then pts.RemoveAt(pts.Count - 1)
                ElseIf pr.Status = PromptStatus.Keyword AndAlso pr.StringResult = "Close" Then
                    closed = True
                    Exit Do
                ElseIf pr.Status = PromptStatus.None Then
                    Exit Do
                Else
                    Return
                End If
            Loop
            If pts.Count < 2 Then Return
            Dim ucs As Matrix3d = ed.CurrentUserCoordinateSystem
            Dim pl As New Teigha.DatabaseServices.Polyline()
            For i As Integer = 0 To pts.Count - 1
                pl.AddVertexAt(i, New Point2d(pts(i).X, pts(i).Y), 0, 0, 0)
            Next
            pl.Elevation = pts(0).Z
            pl.Closed = closed
            pl.TransformBy(ucs)
            AddEntity(doc, pl)
        End Sub

        ''' <summary>CIRCLE: center point, then radius (or Diameter).</summary>
        Public Shared Sub Circle(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim c As PromptPointResult = ed.GetPoint("Specify center point for circle: ")
            If c.Status <> PromptStatus.OK Then Return
            Dim ro As New PromptDistanceOptions("Specify radius of circle or [Diameter]: ") With {.UseBasePoint = True, .BasePoint = c.Value, .AllowZero = False, .AllowNegative = False}
            ro.Keywords.Add("Diameter")
            Dim rr As PromptDoubleResult = ed.GetDistance(ro)
            Dim radius As Double
            If rr.Status = PromptStatus.Keyword Then
                Dim dr As PromptDoubleResult = ed.GetDistance(New PromptDistanceOptions("Specify diameter of circle: ") With {.UseBasePoint = True, .BasePoint = c.Value, .AllowZero = False, .AllowNegative = False})
                If dr.Status <> PromptStatus.OK Then Return
                radius = dr.Value / 2
            ElseIf rr.Status = PromptStatus.OK Then
                radius = rr.Value
            Else
                Return
            End If
            Dim ucs As Matrix3d = ed.CurrentUserCoordinateSystem
            AddEntity(doc, New Teigha.DatabaseServices.Circle(Wcs(doc, c.Value), Vector3d.ZAxis.TransformBy(ucs), radius))
        End Sub

        ''' <summary>ARC through three points: start, second, end.</summary>
        Public Shared Sub Arc(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim a As PromptPointResult = ed.GetPoint("Specify start point of arc: ")
            If a.Status <> PromptStatus.OK Then Return
            Dim b As PromptPointResult = ed.GetPoint(New PromptPointOptions("Specify second point of arc: ") With {.UseBasePoint = True, .BasePoint = a.Value})
            If b.Status <> PromptStatus.OK Then Return
            Dim c As PromptPointResult = ed.GetPoint(New PromptPointOptions("Specify end point of arc: ") With {.UseBasePoint = True, .BasePoint = b.Value})
            If c.Status <> PromptStatus.OK Then Return
            ' circle through three points in the UCS plane
            Dim ax As Double = a.Value.X, ay As Double = a.Value.Y, bx As Double = b.Value.X, by As Double = b.Value.Y, cx As Double = c.Value.X, cy As Double = c.Value.Y
            Dim d As Double = 2 * (ax * (by - cy) + bx * (cy - ay) + cx * (ay - by))
            If Math.Abs(d) < 1.0E-12 Then
                ed.WriteMessage("Points are collinear." & vbLf)
                Return
            End If
            Dim ux As Double = ((ax * ax + ay * ay) * (by - cy) + (bx * bx + by * by) * (cy - ay) + (cx * cx + cy * cy) * (ay - by)) / d
            Dim uy As Double = ((ax * ax + ay * ay) * (cx - bx) + (bx * bx + by * by) * (ax - cx) + (cx * cx + cy * cy) * (bx - ax)) / d
            Dim r As Double = Math.Sqrt((ax - ux) ^ 2 + (ay - uy) ^ 2)
            Dim sa As Double = Math.Atan2(ay - uy, ax - ux), ea As Double = Math.Atan2(cy - uy, cx - ux)
            ' counter-clockwise from start to end when the second point lies on that side
            Dim ccw As Boolean = d > 0
            If Not ccw Then
                Dim t As Double = sa : sa = ea : ea = t
            End If
            Dim ucs As Matrix3d = ed.CurrentUserCoordinateSystem
            Dim arcEnt As New Teigha.DatabaseServices.Arc(New Point3d(ux, uy, a.Value.Z), r, NormalizeAngle(sa), NormalizeAngle(ea))
            arcEnt.TransformBy(ucs)
            AddEntity(doc, arcEnt)
        End Sub

        Private Shared Function NormalizeAngle(a As Double) As Double
            While a < 0
                a += 2 * Math.PI
            End While
            Return a
        End Function

        ''' <summary>DIMORDINATE: feature point, then Xdatum/Ydatum and the leader end point; datum is the UCS origin, measured along the UCS axes.</summary>
        Public Shared Sub DimOrdinate(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim fp As PromptPointResult = ed.GetPoint("Specify feature location: ")
            If fp.Status <> PromptStatus.OK Then Return
            Dim useX As Boolean? = Nothing
            Dim leader As Point3d
            Do
                Dim po As New PromptPointOptions("Specify leader endpoint or [Xdatum/Ydatum]: ") With {.UseBasePoint = True, .BasePoint = fp.Value}
                po.Keywords.Add("Xdatum")
                po.Keywords.Add("Ydatum")
                Dim pr As PromptPointResult = ed.GetPoint(po)
                If pr.Status = PromptStatus.Keyword Then
                    useX = (pr.StringResult = "Xdatum")
                    Continue Do
                End If
                If pr.Status <> PromptStatus.OK Then Return
                leader = pr.Value
                Exit Do
            Loop
            If Not useX.HasValue Then
                ' the larger offset decides: a mainly vertical leader measures X
                useX = Math.Abs(leader.Y - fp.Value.Y) >= Math.Abs(leader.X - fp.Value.X)
            End If
            Dim ucs As Matrix3d = ed.CurrentUserCoordinateSystem
            Dim db As Database = doc.Database
            Dim dimEnt As New OrdinateDimension(useX.Value, Wcs(doc, fp.Value), Wcs(doc, leader), "", db.Dimstyle)
            dimEnt.Origin = Point3d.Origin.TransformBy(ucs)
            dimEnt.mXAxis = V3.Of(ucs.CoordinateSystem3d.Xaxis) : dimEnt.mNormal = V3.Of(ucs.CoordinateSystem3d.Zaxis)
            AddEntity(doc, dimEnt)
        End Sub

        ''' <summary>DXFIN: reads a drawing exchange file (the stand-in's text form) into model space.</summary>
        Public Shared Sub DxfIn(doc As Document)
            Dim ed As Editor = doc.Editor
            Dim r As PromptResult = ed.GetString(New PromptStringOptions("Enter name of file to import: ") With {.AllowSpaces = True})
            If r.Status <> PromptStatus.OK OrElse r.StringResult.Trim().Length = 0 Then Return
            Dim path As String = FindDrawingFile(doc, r.StringResult.Trim())
            If path Is Nothing Then
                ed.WriteMessage("File not found: " & r.StringResult & vbLf)
                Return
            End If
            Using src As New Database(False, True)
                src.DxfIn(path, Nothing)
                doc.Database.Insert(Matrix3d.Identity, src, False)
            End Using
        End Sub

        ''' <summary>UNDO with its options on the command line: Begin/End/Mark group the following work; a count or Back is refused (no undo history in the stand-in).</summary>
        Public Shared Sub Undo(doc As Document)
            Dim ko As New PromptKeywordOptions("Enter the number of operations to undo or [Auto/Control/BEgin/End/Mark/Back]: ")
            For Each k As String In {"Auto", "Control", "BEgin", "End", "Mark", "Back"}
                ko.Keywords.Add(k)
            Next
            ko.AllowArbitraryInput = True
            Dim kr As PromptResult = doc.Editor.GetKeywords(ko)
            If kr.Status <> PromptStatus.OK Then Return
            Select Case kr.StringResult
                Case "BEgin", "End", "Mark", "Auto", "Control"
                    ' For Auto and Control one string answer is read and then dropped, so the undo
                    ' settings are never changed in this stub, unlike the host.
                    If kr.StringResult = "Auto" OrElse kr.StringResult = "Control" Then doc.Editor.GetString("Enter an option: ")
                Case Else
                    doc.Editor.WriteMessage("Undo history is not kept by this host." & vbLf)
            End Select
        End Sub

    End Class

End Namespace
