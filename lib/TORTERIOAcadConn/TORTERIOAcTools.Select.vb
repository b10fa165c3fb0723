' The maker's drawing helpers (TORTERIO.TORTERIOAcadConn.TORTERIOAcTools), part 2: selections
' through the editor with selection filters, single picks and point, distance and angle prompts.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace TORTERIO.TORTERIOAcadConn

    Partial Public Module TORTERIOAcTools

#Region "Selection sets"
        Private Const CurveTypes As String = "LINE,ARC,CIRCLE,ELLIPSE,LWPOLYLINE,POLYLINE,SPLINE"

        ''' <summary>Layer filter value: Nothing, "" and "*" mean every layer.</summary>
        Private Function hasLayerFilter(LayerFilter As String) As Boolean
            Return Not (String.IsNullOrWhiteSpace(LayerFilter) OrElse LayerFilter.Trim = "*")
        End Function

        ''' <summary>
        ''' Runs a selection with the filter: by the user (Manual, with the prompt) or of the whole
        ''' drawing. ModelSpaceOnly restricts to model space. Nothing when nothing was selected.
        ''' </summary>
        Private Function runSelection(Ed As Editor, Values As List(Of TypedValue), LayerFilter As String, ModelSpaceOnly As Boolean,
                                      Manual As Boolean, Prompt As String, Optional SingleOnly As Boolean = False) As SelectionSet
            If Ed Is Nothing Then Return Nothing
            Dim vals As New List(Of TypedValue)(Values)
            If hasLayerFilter(LayerFilter) Then vals.Add(New TypedValue(CInt(DxfCode.LayerName), LayerFilter.Replace(";", ",").Trim))
            If ModelSpaceOnly Then vals.Add(New TypedValue(CInt(DxfCode.LayoutName), "Model"))
            Dim filter As SelectionFilter = If(vals.Count > 0, New SelectionFilter(vals.ToArray), Nothing)
            Dim res As PromptSelectionResult
            If Manual Then
                Dim opts As New PromptSelectionOptions
                If Not String.IsNullOrEmpty(Prompt) Then opts.MessageForAdding = Prompt
                opts.SingleOnly = SingleOnly
                res = If(filter Is Nothing, Ed.GetSelection(opts), Ed.GetSelection(opts, filter))
            Else
                res = If(filter Is Nothing, Ed.SelectAll(), Ed.SelectAll(filter))
            End If
            If res.Status <> PromptStatus.OK Then Return Nothing
            Return res.Value
        End Function

        Private Function toIdCollection(SelSet As SelectionSet) As ObjectIdCollection
            Dim res As New ObjectIdCollection
            If SelSet IsNot Nothing Then
                For Each id As ObjectId In SelSet.GetObjectIds
                    res.Add(id)
                Next
            End If
            Return res
        End Function

        ''' <summary>Entities on the layers (all when "*"), picked by the user or all of the drawing.</summary>
        Public Function getSelectionSet(Ed As Editor, LayerFilter As String, ModelSpaceOnly As Boolean, SelectManually As Boolean, Prompt As String) As SelectionSet
            Return runSelection(Ed, New List(Of TypedValue), LayerFilter, ModelSpaceOnly, SelectManually, Prompt)
        End Function

        ''' <summary>Block references whose block names match BlockNames (comma list, wildcards).</summary>
        Public Function getSelectionSet_ByBlockNames(Ed As Editor, BlockNames As String, Optional LayerFilter As String = Nothing, Optional ModelSpaceOnly As Boolean = True,
                                                     Optional SelectManually As Boolean = False, Optional Prompt As String = Nothing) As SelectionSet
            Dim vals As New List(Of TypedValue) From {New TypedValue(CInt(DxfCode.Start), "INSERT")}
            If Not String.IsNullOrWhiteSpace(BlockNames) AndAlso BlockNames.Trim <> "*" Then vals.Add(New TypedValue(CInt(DxfCode.BlockName), BlockNames.Trim))
            Return runSelection(Ed, vals, LayerFilter, ModelSpaceOnly, SelectManually, Prompt)
        End Function

        ''' <summary>Entities of the DXF types in ObjectTypes (comma list, wildcards).</summary>
        Public Function getSelectionSet_ByObjectType(Ed As Editor, ObjectTypes As String, Optional LayerFilter As String = Nothing, Optional ModelSpaceOnly As Boolean = True,
                                                     Optional SelectManually As Boolean = False, Optional Prompt As String = Nothing) As SelectionSet
            Dim vals As New List(Of TypedValue)
            If Not String.IsNullOrWhiteSpace(ObjectTypes) AndAlso ObjectTypes.Trim <> "*" Then vals.Add(New TypedValue(CInt(DxfCode.Start), ObjectTypes.Trim))
            Return runSelection(Ed, vals, LayerFilter, ModelSpaceOnly, SelectManually, Prompt)
        End Function

        ''' <summary>Entities carrying extended data of the registered application AppName.</summary>
        Public Function getSelectionSet_ByEEDAppName(Ed As Editor, AppName As String, Optional SelectManually As Boolean = False, Optional Prompt As String = Nothing) As SelectionSet
            Dim vals As New List(Of TypedValue) From {New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), AppName)}
            Return runSelection(Ed, vals, Nothing, False, SelectManually, Prompt)
        End Function

        Public Function getSelectionObjIDs_ByEEDAppName(Ed As Editor, AppName As String) As ObjectIdCollection
            Return toIdCollection(getSelectionSet_ByEEDAppName(Ed, AppName, False, ""))
        End Function

        Public Function getSelectionSet_byUser_asIDs(Ed As Editor, Prompt As String, Optional ModelSpaceOnly As Boolean = False, Optional LayerFilter As String = "") As ObjectIdCollection
            Return toIdCollection(runSelection(Ed, New List(Of TypedValue), LayerFilter, ModelSpaceOnly, True, Prompt))
        End Function

        ''' <summary>Entities that cross the square of +-Tolerance around Pnt (world coordinates).</summary>
        Public Function getSelectionSet_atPoint(Ed As Editor, Pnt As Point3d, Tolerance As Double) As ObjectIdCollection
            Dim ucs As Matrix3d = Ed.CurrentUserCoordinateSystem.Inverse
            Dim p1 As Point3d = New Point3d(Pnt.X - Tolerance, Pnt.Y - Tolerance, Pnt.Z).TransformBy(ucs)
            Dim p2 As Point3d = New Point3d(Pnt.X + Tolerance, Pnt.Y + Tolerance, Pnt.Z).TransformBy(ucs)
            Dim res As PromptSelectionResult = Ed.SelectCrossingWindow(p1, p2)
            If res.Status <> PromptStatus.OK Then Return New ObjectIdCollection
            Return toIdCollection(res.Value)
        End Function

        ''' <summary>
        ''' Curves on the layers, picked by the user (SelectManually) or all of the drawing.
        ''' ClosedOnly drops open curves, IncludeLines=False drops LINEs; UseImplied takes the
        ''' preselection if there is one, SingleOnly ends the selection after one pick.
        ''' </summary>
        Public Function selectMultipleCurves(Doc As Document, Prompt As String, LayerFilter As String, ModelSpaceOnly As Boolean, ClosedOnly As Boolean,
                                             IncludeLines As Boolean, SelectManually As Boolean, UseImplied As Boolean, SingleOnly As Boolean) As ObjectIdCollection
            Dim types As String = If(IncludeLines, CurveTypes, String.Join(",", CurveTypes.Split(","c).Where(Function(t) t <> "LINE")))
            Dim vals As New List(Of TypedValue) From {New TypedValue(CInt(DxfCode.Start), types)}
            Dim sel As SelectionSet = Nothing
            If UseImplied AndAlso SelectManually Then
                Dim impl As PromptSelectionResult = Doc.Editor.SelectImplied()
                If impl.Status = PromptStatus.OK Then sel = impl.Value
            End If
            If sel Is Nothing Then sel = runSelection(Doc.Editor, vals, LayerFilter, ModelSpaceOnly, SelectManually, Prompt, SingleOnly)
            Dim res As New ObjectIdCollection
            If sel Is Nothing Then Return res
            Using tr As Transaction = Doc.Database.TransactionManager.StartTransaction()
                For Each id As ObjectId In sel.GetObjectIds
                    Dim crv As Curve = TryCast(tr.GetObject(id, OpenMode.ForRead), Curve)
                    If crv Is Nothing Then Continue For
                    If Not IncludeLines AndAlso TypeOf crv Is Line Then Continue For
                    If ClosedOnly AndAlso Not crv.Closed Then Continue For
                    res.Add(id)
                Next
                tr.Commit()
            End Using
            Return res
        End Function

        Public Function selectMultipleCurves(TrAct As Transaction, Doc As Document, Prompt As String, LayerFilter As String, ModelSpaceOnly As Boolean, Mode As OpenMode,
                                             ClosedOnly As Boolean, IncludeLines As Boolean, SelectManually As Boolean, UseImplied As Boolean) As ObjectIdCollection
            Return selectMultipleCurves(Doc, Prompt, LayerFilter, ModelSpaceOnly, ClosedOnly, IncludeLines, SelectManually, UseImplied, False)
        End Function
#End Region

#Region "Single picks"
        ''' <summary>True when the object's class is one of the names (.NET name, full name or AcDb name; "*" = any).</summary>
        Private Function typeMatches(Obj As DBObject, GeomNames As Object) As Boolean
            Dim names As IEnumerable(Of String)
            If GeomNames Is Nothing Then Return True
            If TypeOf GeomNames Is String Then
                names = CStr(GeomNames).Split(","c)
            Else
                names = CType(GeomNames, IEnumerable).Cast(Of Object).Select(Function(o) CStr(o))
            End If
            Dim t As Type = Obj.GetType
            For Each n As String In names
                Dim nm As String = n.Trim
                If nm = "*" OrElse nm.Length = 0 Then Return True
                If String.Equals(nm, t.Name, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(nm, t.FullName, StringComparison.OrdinalIgnoreCase) _
                   OrElse String.Equals(nm, "AcDb" & t.Name, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Lets the user pick one entity of the given class(es). A pick of another class is
        ''' refused and, with Repeat, asked again. PickedPoint receives the picked point (WCS).
        ''' Nothing when the user ends the prompt.
        ''' </summary>
        Public Function selectSingle_byGeomName(TrAct As Transaction, Doc As Document, Prompt As String, GeomNames As Object, Optional Mode As OpenMode = OpenMode.ForRead,
                                                Optional Repeat As Boolean = False, Optional ByRef PickedPoint As Point3d = Nothing) As DBObject
            Dim ed As Editor = Doc.Editor
            Do
                Dim res As PromptEntityResult = ed.GetEntity(New PromptEntityOptions(Prompt))
                If res.Status <> PromptStatus.OK Then Return Nothing
                Dim obj As DBObject = TrAct.GetObject(res.ObjectId, Mode)
                If typeMatches(obj, GeomNames) Then
                    PickedPoint = res.PickedPoint.TransformBy(ed.CurrentUserCoordinateSystem)
                    Return obj
                End If
                ed.WriteMessage(vbLf & "Gewähltes Objekt (" & obj.GetType.Name & ") ist nicht zulässig.")
            Loop While Repeat
            Return Nothing
        End Function

        ''' <summary>
        ''' Lets the user pick one object, also inside blocks (attributes, nested entities), of the
        ''' class(es) and on the layers (LayerFilter, "" = any). ContainerIds receives the blocks
        ''' that hold it.
        ''' </summary>
        Public Function selectSingleNested_byGeomName(TrAct As Transaction, Doc As Document, Prompt As String, GeomNames As Object, Mode As OpenMode,
                                                      Optional LayerFilter As String = "", Optional ByRef ContainerIds As ObjectId() = Nothing) As DBObject
            Dim ed As Editor = Doc.Editor
            Do
                Dim res As PromptNestedEntityResult = ed.GetNestedEntity(New PromptNestedEntityOptions(Prompt))
                If res.Status <> PromptStatus.OK Then Return Nothing
                Dim obj As DBObject = TrAct.GetObject(res.ObjectId, Mode)
                Dim ent As Entity = TryCast(obj, Entity)
                If typeMatches(obj, GeomNames) AndAlso (Not hasLayerFilter(LayerFilter) OrElse (ent IsNot Nothing AndAlso WildMatch(ent.Layer, LayerFilter))) Then
                    ContainerIds = res.GetContainers()
                    Return obj
                End If
                ed.WriteMessage(vbLf & "Gewähltes Objekt ist nicht zulässig.")
            Loop
        End Function

        ''' <summary>Lets the user pick one block reference whose (effective) name matches BlockNames.</summary>
        Public Function selectSingle_byBlockNames(TrAct As Transaction, Doc As Document, BlockNames As String, Prompt As String, Optional Mode As OpenMode = OpenMode.ForRead) As BlockReference
            Dim ed As Editor = Doc.Editor
            Do
                Dim res As PromptEntityResult = ed.GetEntity(New PromptEntityOptions(Prompt))
                If res.Status <> PromptStatus.OK Then Return Nothing
                Dim br As BlockReference = TryCast(TrAct.GetObject(res.ObjectId, Mode), BlockReference)
                If br IsNot Nothing AndAlso (String.IsNullOrWhiteSpace(BlockNames) OrElse WildMatch(getBlockName(TrAct, br, True), BlockNames)) Then Return br
                ed.WriteMessage(vbLf & "Kein zulässiger Block gewählt.")
            Loop
        End Function

        ''' <summary>Lets the user pick one curve (ClosedOnly: a closed one); Nothing when the prompt is ended.</summary>
        Public Function selectSingleCurve(TrAct As Transaction, Doc As Document, Prompt As String, Optional Mode As OpenMode = OpenMode.ForRead, Optional ClosedOnly As Boolean = False) As Curve
            Dim id As ObjectId = pickCurve(TrAct, Doc, Prompt, ClosedOnly)
            If id.IsNull Then Return Nothing
            Return CType(TrAct.GetObject(id, Mode), Curve)
        End Function

        Public Function selectSingleCurve_asID(TrAct As Transaction, Doc As Document, Prompt As String) As ObjectId
            Return pickCurve(TrAct, Doc, Prompt, False)
        End Function

        Private Function pickCurve(TrAct As Transaction, Doc As Document, Prompt As String, ClosedOnly As Boolean) As ObjectId
            Dim ed As Editor = Doc.Editor
            Do
                Dim res As PromptEntityResult = ed.GetEntity(New PromptEntityOptions(Prompt))
                If res.Status <> PromptStatus.OK Then Return ObjectId.Null
                Dim crv As Curve = TryCast(TrAct.GetObject(res.ObjectId, OpenMode.ForRead), Curve)
                If crv Is Nothing Then
                    ed.WriteMessage(vbLf & "Gewähltes Objekt ist keine Kurve.")
                ElseIf ClosedOnly AndAlso Not crv.Closed Then
                    ed.WriteMessage(vbLf & "Gewählte Kurve ist nicht geschlossen.")
                Else
                    Return res.ObjectId
                End If
            Loop
        End Function
#End Region

#Region "Prompts"
        ''' <summary>Runs Action with the object snap mode OSMODE set to OsMode (unchanged when negative).</summary>
        Private Function withOsMode(Of T)(OsMode As Integer, Action As Func(Of T)) As T
            If OsMode < 0 Then Return Action()
            Dim old As Object = Application.GetSystemVariable("OSMODE")
            Application.SetSystemVariable("OSMODE", CShort(OsMode))
            Try
                Return Action()
            Finally
                Application.SetSystemVariable("OSMODE", old)
            End Try
        End Function

        ''' <summary>
        ''' Asks for a point (UCS). With UseBasePoint the incoming Pnt is the base point of the
        ''' rubber band. OsMode sets the object snaps for this prompt. OK and the result tell
        ''' whether a point was given.
        ''' </summary>
        Public Function getPoint(Ed As Editor, Prompt As String, ByRef Pnt As Point3d, Optional ByRef OK As Boolean = False,
                                 Optional OsMode As Integer = -1, Optional UseBasePoint As Boolean = False) As Boolean
            Dim opts As New PromptPointOptions(Prompt)
            If UseBasePoint Then
                opts.UseBasePoint = True
                opts.BasePoint = Pnt
            End If
            Dim res As PromptPointResult = withOsMode(OsMode, Function() Ed.GetPoint(opts))
            OK = res.Status = PromptStatus.OK
            If OK Then Pnt = res.Value
            Return OK
        End Function

        ''' <summary>
        ''' Asks for a distance; DefaultValue is offered when not negative. AllowZero and
        ''' AllowNegative widen what is accepted. False when no value was given.
        ''' </summary>
        Public Function getDistance(Ed As Editor, Prompt As String, DefaultValue As Double, AllowZero As Boolean, AllowNegative As Boolean, ByRef Result As Double) As Boolean
            Dim opts As New PromptDistanceOptions(Prompt)
            opts.AllowZero = AllowZero
            opts.AllowNegative = AllowNegative
            If DefaultValue >= 0 Then
                opts.DefaultValue = DefaultValue
                opts.UseDefaultValue = True
            End If
            Dim res As PromptDoubleResult = Ed.GetDistance(opts)
            If res.Status <> PromptStatus.OK Then Return False
            Result = res.Value
            Return True
        End Function

        ''' <summary>
        ''' Asks for a rotation angle (radians), shown from BasePoint when UseBasePoint. 0 when
        ''' no angle was given.
        ''' </summary>
        Public Function getRotAngle(Ed As Editor, Prompt As String, BasePoint As Point3d, Optional UseBasePoint As Boolean = False, Optional OsMode As Integer = -1) As Double
            Dim opts As New PromptAngleOptions(Prompt)
            If UseBasePoint Then
                opts.UseBasePoint = True
                opts.BasePoint = BasePoint
            End If
            Dim res As PromptDoubleResult = withOsMode(OsMode, Function() Ed.GetAngle(opts))
            If res.Status <> PromptStatus.OK Then Return 0.0
            Return res.Value
        End Function
#End Region

    End Module

End Namespace
