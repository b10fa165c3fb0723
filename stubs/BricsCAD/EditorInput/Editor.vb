' Stand-in for the BricsCAD .NET API (Bricscad.EditorInput.Editor): the command-line editor of a
' document, over the in-memory drawing.
'
' HOW PROMPTS ARE ANSWERED (the stand-in's own API, for tests and the host program):
'   Editor.Answers      - a shared Queue(Of Object); each prompt takes the next item:
'                         a String as typed ("" = Enter, "x,y[,z]" or "@dx,dy" = point, a number,
'                         a keyword, "L"/"ALL"/"P" at selection prompts, "(handent ""2A"")" and other
'                         LISP), or a value: Point3d (UCS), ObjectId, ObjectId(), SelectionSet, Double,
'                         Integer. Nothing or an empty queue answers Cancel.
'   Editor.InputSource  - when the queue is empty, a function giving the next typed line (the host
'                         reads standard input); Nothing at the end of input (= Cancel).
'   Editor.Output       - where prompts, echoed answers and WriteMessage text go (Console.Out).
' Text that a command sends to the command line answers before the queue (see CommandLine.vb).
' Graphics-only calls (Regen, UpdateScreen) have nothing to draw: there is no graphics window.
' The view (for ZOOM, GetCurrentView and the screen/world conversion of drag and drop) is a
' rectangle of 1000 x 800 pixels over the drawing.
Imports System.Globalization
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace Bricscad.EditorInput

    Public NotInheritable Class Editor

        Public Shared ReadOnly Property Answers As New Queue(Of Object)
        Public Shared Property InputSource As Func(Of String)
        Public Shared Property Output As IO.TextWriter = Console.Out

        Private ReadOnly pDoc As Document
        Private pImplied As ObjectId() = New ObjectId() {}
        Private pPrevious As ObjectId() = New ObjectId() {}
        Private pLastPoint As Point3d = Point3d.Origin
        Private pViewCenter As New Point2d(0, 0)
        Private pViewHeight As Double = 1000.0
        Public Const ScreenWidth As Integer = 1000
        Public Const ScreenHeight As Integer = 800
        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Friend Sub New(doc As Document)
            pDoc = doc
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return pDoc
            End Get
        End Property

        ''' <summary>True while no command runs in the document.</summary>
        Public ReadOnly Property IsQuiescent As Boolean
            Get
                Return pDoc.CommandStack.Count = 0
            End Get
        End Property

        ''' <summary>UCS to world; kept in the drawing (its UCSORG/UCSXDIR/UCSYDIR).</summary>
        Public Property CurrentUserCoordinateSystem As Matrix3d
            Get
                Dim db As Database = pDoc.Database
                Dim x As Vector3d = db.Ucsxdir, y As Vector3d = db.Ucsydir
                If x.Length = 0 OrElse y.Length = 0 Then Return Matrix3d.Identity
                Return Matrix3d.AlignCoordinateSystem(Point3d.Origin, Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis, db.Ucsorg, x, y, x.CrossProduct(y))
            End Get
            Set(value As Matrix3d)
                Dim o As Point3d = Point3d.Origin.TransformBy(value)
                Dim x As Vector3d = Vector3d.XAxis.TransformBy(value).GetNormal(), y As Vector3d = Vector3d.YAxis.TransformBy(value).GetNormal()
                pDoc.Database.SetUcs(V3.Of(o), V3.Of(x), V3.Of(y))
            End Set
        End Property

        Private ReadOnly Property pUcs As Matrix3d
            Get
                Return CurrentUserCoordinateSystem
            End Get
        End Property

        ' ------------------------------------------------------------ output

        Public Sub WriteMessage(message As String, ParamArray parameter As Object())
            Dim text As String = If(parameter IsNot Nothing AndAlso parameter.Length > 0, String.Format(message, parameter), message)
            Output.Write(text.Replace(vbCr & vbLf, vbLf).Replace(vbCr, vbLf))
            Output.Flush()
        End Sub

        ''' <summary>No graphics window: nothing to redraw.</summary>
        Public Sub Regen()
        End Sub

        ''' <summary>No graphics window: nothing to redraw.</summary>
        Public Sub UpdateScreen()
        End Sub

        Public Sub PostCommandPrompt()
            WriteMessage(vbLf & "Command: ")
        End Sub

        ''' <summary>Runs a command with its answers now, as LISP (command ...) does.</summary>
        Public Sub Command(ParamArray parameter As Object())
            Dim toks As New List(Of Object)
            For Each p As Object In parameter
                If p Is Nothing Then
                    toks.Add("")
                ElseIf TypeOf p Is Double OrElse TypeOf p Is Integer Then
                    toks.Add(Convert.ToString(p, Inv))
                Else
                    toks.Add(p)
                End If
            Next
            CommandLine.Execute(pDoc, toks)
        End Sub

        ' ------------------------------------------------------------ input

        ''' <summary>Shows the prompt and takes the next answer (echoed); Nothing = Cancel.</summary>
        Private Function Ask(message As String) As Object
            WriteMessage(If(message, ""))
            Dim a As Object = CommandLine.NextInput(pDoc, Sub(s) WriteMessage(s & vbLf))
            If a Is Nothing Then WriteMessage("*Cancel*" & vbLf)
            Return a
        End Function

        Private Shared Function TryNumber(s As String, ByRef d As Double) As Boolean
            Return Double.TryParse(s.Trim(), NumberStyles.Float, Inv, d)
        End Function

        ''' <summary>Parses "x,y[,z]", "@dx,dy[,dz]" or "@dist&lt;angle" (UCS); osnap words are not points.</summary>
        Private Function TryPoint(s As String, ByRef p As Point3d) As Boolean
            Dim t As String = s.Trim()
            Dim rel As Boolean = t.StartsWith("@")
            If rel Then t = t.Substring(1)
            If rel AndAlso t.Contains("<") Then
                Dim parts As String() = t.Split("<"c)
                Dim d, a As Double
                If parts.Length = 2 AndAlso TryNumber(parts(0), d) AndAlso TryNumber(parts(1), a) Then
                    a = a * Math.PI / 180.0
                    p = New Point3d(pLastPoint.X + d * Math.Cos(a), pLastPoint.Y + d * Math.Sin(a), pLastPoint.Z)
                    Return True
                End If
                Return False
            End If
            If rel AndAlso t.Length = 0 Then
                p = pLastPoint
                Return True
            End If
            Dim c As String() = t.Split(","c)
            If c.Length < 2 OrElse c.Length > 3 Then Return False
            Dim x, y, z As Double
            If Not TryNumber(c(0), x) OrElse Not TryNumber(c(1), y) Then Return False
            If c.Length = 3 AndAlso Not TryNumber(c(2), z) Then Return False
            If rel Then
                p = New Point3d(pLastPoint.X + x, pLastPoint.Y + y, pLastPoint.Z + z)
            Else
                p = New Point3d(x, y, z)
            End If
            Return True
        End Function

        Private Shared ReadOnly sOsnaps As String() = {"NON", "NONE", "END", "ENDP", "ENDPOINT", "MID", "MIDPOINT", "CEN", "CENTER", "INT", "INTERSECTION", "NEA", "NEAREST", "PER", "PERPENDICULAR", "QUA", "QUADRANT", "INS", "INSERT", "NOD", "NODE", "TAN", "TANGENT"}

        Private Shared Function IsOsnapWord(s As String) As Boolean
            Return sOsnaps.Contains(s.Trim().TrimStart("_"c).ToUpperInvariant())
        End Function

        ' ------------------------------------------------------------ points

        Public Function GetPoint(message As String) As PromptPointResult
            Return GetPoint(New PromptPointOptions(message))
        End Function

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Do
                Dim a As Object = Ask(options.FullMessage())
                If a Is Nothing Then Return New PromptPointResult(PromptStatus.Cancel, "", Point3d.Origin)
                If TypeOf a Is Point3d Then
                    pLastPoint = CType(a, Point3d)
                    Return New PromptPointResult(PromptStatus.OK, "", pLastPoint)
                End If
                Dim s As String = Convert.ToString(a, Inv)
                If s.Trim().Length = 0 Then Return New PromptPointResult(PromptStatus.None, "", Point3d.Origin)
                Dim kw As Keyword = options.Keywords.Match(s)
                If kw IsNot Nothing Then Return New PromptPointResult(PromptStatus.Keyword, kw.GlobalName, Point3d.Origin)
                If IsOsnapWord(s) Then Continue Do
                Dim p As Point3d
                If TryPoint(s, p) Then
                    pLastPoint = p
                    Return New PromptPointResult(PromptStatus.OK, "", p)
                End If
                Dim d As Double
                If options.UseBasePoint AndAlso TryNumber(s, d) Then
                    ' direct distance entry: along the X axis from the base point
                    p = New Point3d(options.BasePoint.X + d, options.BasePoint.Y, options.BasePoint.Z)
                    pLastPoint = p
                    Return New PromptPointResult(PromptStatus.OK, "", p)
                End If
                If options.AllowArbitraryInput Then Return New PromptPointResult(PromptStatus.Keyword, s, Point3d.Origin)
                WriteMessage("Invalid point." & vbLf)
            Loop
        End Function

        Public Function GetCorner(options As PromptCornerOptions) As PromptPointResult
            Return GetPoint(options)
        End Function

        Public Function GetCorner(message As String, basePoint As Point3d) As PromptPointResult
            Return GetPoint(New PromptCornerOptions(message, basePoint))
        End Function

        ' ------------------------------------------------------------ strings and keywords

        Public Function GetString(message As String) As PromptResult
            Return GetString(New PromptStringOptions(message))
        End Function

        Public Function GetString(options As PromptStringOptions) As PromptResult
            Dim a As Object = Ask(options.FullMessage())
            If a Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
            Dim s As String = If(TypeOf a Is String, CStr(a), Lisp.ToText(a))
            If s.Length = 0 AndAlso options.UseDefaultValue Then s = options.DefaultValue
            Dim kw As Keyword = If(s.Length > 0, options.Keywords.Match(s), Nothing)
            If kw IsNot Nothing Then Return New PromptResult(PromptStatus.Keyword, kw.GlobalName)
            If Not options.AllowSpaces AndAlso s.Contains(" ") Then s = s.Substring(0, s.IndexOf(" "c))
            Return New PromptResult(PromptStatus.OK, s)
        End Function

        Public Function GetKeywords(message As String, ParamArray globalKeywords As String()) As PromptResult
            Dim o As New PromptKeywordOptions(message)
            For Each k As String In globalKeywords
                o.Keywords.Add(k)
            Next
            Return GetKeywords(o)
        End Function

        Public Function GetKeywords(options As PromptKeywordOptions) As PromptResult
            Do
                Dim a As Object = Ask(options.FullMessage())
                If a Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
                Dim s As String = Convert.ToString(a, Inv)
                If s.Trim().Length = 0 Then
                    If Not String.IsNullOrEmpty(options.Keywords.Default) Then Return New PromptResult(PromptStatus.OK, options.Keywords.Default)
                    Return New PromptResult(PromptStatus.None, "")
                End If
                Dim kw As Keyword = options.Keywords.Match(s)
                If kw IsNot Nothing Then Return New PromptResult(PromptStatus.OK, kw.GlobalName)
                If options.AllowArbitraryInput Then Return New PromptResult(PromptStatus.OK, s)
                WriteMessage("Invalid option keyword." & vbLf)
            Loop
        End Function

        ' ------------------------------------------------------------ numbers

        Private Function NumberCheck(o As PromptNumericalOptions, v As Double) As Boolean
            If Not o.AllowZero AndAlso v = 0 Then
                WriteMessage("Value must be nonzero." & vbLf)
                Return False
            End If
            If Not o.AllowNegative AndAlso v < 0 Then
                WriteMessage("Value must be positive." & vbLf)
                Return False
            End If
            Return True
        End Function

        Public Function GetInteger(message As String) As PromptIntegerResult
            Return GetInteger(New PromptIntegerOptions(message))
        End Function

        Public Function GetInteger(options As PromptIntegerOptions) As PromptIntegerResult
            Do
                Dim a As Object = Ask(options.FullMessage())
                If a Is Nothing Then Return New PromptIntegerResult(PromptStatus.Cancel, "", 0)
                Dim s As String = Convert.ToString(a, Inv).Trim()
                If s.Length = 0 Then
                    If options.UseDefaultValue Then Return New PromptIntegerResult(PromptStatus.OK, "", options.DefaultValue)
                    Return New PromptIntegerResult(PromptStatus.None, "", 0)
                End If
                Dim kw As Keyword = options.Keywords.Match(s)
                If kw IsNot Nothing Then Return New PromptIntegerResult(PromptStatus.Keyword, kw.GlobalName, 0)
                Dim i As Integer
                If Integer.TryParse(s, NumberStyles.AllowLeadingSign, Inv, i) Then
                    If i < options.LowerLimit OrElse i > options.UpperLimit Then
                        WriteMessage("Value out of range." & vbLf)
                    ElseIf NumberCheck(options, i) Then
                        Return New PromptIntegerResult(PromptStatus.OK, "", i)
                    End If
                ElseIf options.AllowArbitraryInput Then
                    Return New PromptIntegerResult(PromptStatus.Keyword, s, 0)
                Else
                    WriteMessage("Requires an integer value." & vbLf)
                End If
            Loop
        End Function

        Public Function GetDouble(message As String) As PromptDoubleResult
            Return GetDouble(New PromptDoubleOptions(message))
        End Function

        Public Function GetDouble(options As PromptDoubleOptions) As PromptDoubleResult
            Return GetNumber(options, Nothing, False)
        End Function

        Public Function GetDistance(message As String) As PromptDoubleResult
            Return GetDistance(New PromptDistanceOptions(message))
        End Function

        Public Function GetDistance(options As PromptDistanceOptions) As PromptDoubleResult
            Return GetNumber(options, If(options.UseBasePoint, CType(options.BasePoint, Point3d?), Nothing), False)
        End Function

        Public Function GetAngle(message As String) As PromptDoubleResult
            Return GetAngle(New PromptAngleOptions(message))
        End Function

        ''' <summary>Angles are typed in degrees (AUNITS 3: radians); the result is in radians.</summary>
        Public Function GetAngle(options As PromptAngleOptions) As PromptDoubleResult
            Return GetNumber(options, If(options.UseBasePoint, CType(options.BasePoint, Point3d?), Nothing), True)
        End Function

        ''' <summary>Number prompts; a distance or angle may also be shown by points (from the base point, or two points).</summary>
        Private Function GetNumber(options As PromptDoubleOptions, basePoint As Point3d?, isAngle As Boolean) As PromptDoubleResult
            Dim isDistance As Boolean = TypeOf options Is PromptDistanceOptions OrElse isAngle
            Do
                Dim a As Object = Ask(options.FullMessage())
                If a Is Nothing Then Return New PromptDoubleResult(PromptStatus.Cancel, "", 0)
                Dim p As Point3d
                Dim isPoint As Boolean = TypeOf a Is Point3d
                If isPoint Then p = CType(a, Point3d)
                Dim s As String = If(isPoint, "", Convert.ToString(a, Inv).Trim())
                If Not isPoint AndAlso s.Length = 0 Then
                    If options.UseDefaultValue Then Return New PromptDoubleResult(PromptStatus.OK, "", options.DefaultValue)
                    Return New PromptDoubleResult(PromptStatus.None, "", 0)
                End If
                If Not isPoint Then
                    Dim kw As Keyword = options.Keywords.Match(s)
                    If kw IsNot Nothing Then Return New PromptDoubleResult(PromptStatus.Keyword, kw.GlobalName, 0)
                End If
                Dim v As Double
                If Not isPoint AndAlso TryNumber(s, v) Then
                    ' Any AUNITS value other than 3 is read here as plain decimal degrees, so
                    ' degrees-minutes-seconds, grads or surveyor's input are not understood. The
                    ' real angle prompt reads input in the drawing's current angular units.
                    If isAngle AndAlso CInt(Application.GetSystemVariable("AUNITS")) <> 3 Then v = v * Math.PI / 180.0
                    If NumberCheck(options, v) Then Return New PromptDoubleResult(PromptStatus.OK, "", v)
                    Continue Do
                End If
                If isDistance AndAlso (isPoint OrElse (Not IsOsnapWord(s) AndAlso TryPoint(s, p))) Then
                    Dim first As Point3d
                    If basePoint.HasValue Then
                        first = basePoint.Value
                    Else
                        first = p
                        Dim r2 As PromptPointResult = GetPoint(New PromptPointOptions("Second point: ") With {.UseBasePoint = True, .BasePoint = first})
                        If r2.Status <> PromptStatus.OK Then Return New PromptDoubleResult(r2.Status, "", 0)
                        p = r2.Value
                    End If
                    If isAngle Then
                        v = Math.Atan2(p.Y - first.Y, p.X - first.X)
                        If v < 0 Then v += 2 * Math.PI
                    ElseIf TypeOf options Is PromptDistanceOptions AndAlso CType(options, PromptDistanceOptions).Only2d Then
                        v = Math.Sqrt((p.X - first.X) ^ 2 + (p.Y - first.Y) ^ 2)
                    Else
                        v = first.DistanceTo(p)
                    End If
                    pLastPoint = p
                    If NumberCheck(options, v) Then Return New PromptDoubleResult(PromptStatus.OK, "", v)
                    Continue Do
                End If
                If options.AllowArbitraryInput Then Return New PromptDoubleResult(PromptStatus.Keyword, s, 0)
                WriteMessage("Requires numeric value." & vbLf)
            Loop
        End Function

        ' ------------------------------------------------------------ files

        Public Function GetFileNameForOpen(message As String) As PromptFileNameResult
            Return GetFileNameForOpen(New PromptOpenFileOptions(message))
        End Function

        Public Function GetFileNameForOpen(options As PromptOpenFileOptions) As PromptFileNameResult
            Return GetFileName(options, True)
        End Function

        Public Function GetFileNameForSave(message As String) As PromptFileNameResult
            Return GetFileNameForSave(New PromptSaveFileOptions(message))
        End Function

        Public Function GetFileNameForSave(options As PromptSaveFileOptions) As PromptFileNameResult
            Return GetFileName(options, False)
        End Function

        ''' <summary>The file name is typed (FILEDIA 0 behaviour); relative names are taken in InitialDirectory.</summary>
        Private Function GetFileName(options As PromptFileOptions, mustExist As Boolean) As PromptFileNameResult
            Do
                Dim a As Object = Ask(options.FullMessage())
                If a Is Nothing Then Return New PromptFileNameResult(PromptStatus.Cancel, "")
                Dim s As String = Convert.ToString(a, Inv).Trim().Trim(""""c)
                If s.Length = 0 Then s = If(options.InitialFileName, "")
                If s.Length = 0 Then Return New PromptFileNameResult(PromptStatus.None, "")
                If Not IO.Path.IsPathRooted(s) AndAlso Not String.IsNullOrEmpty(options.InitialDirectory) Then s = IO.Path.Combine(options.InitialDirectory, s)
                If Not mustExist OrElse IO.File.Exists(s) Then Return New PromptFileNameResult(PromptStatus.OK, s)
                WriteMessage("File not found: " & s & vbLf)
            Loop
        End Function

        ' ------------------------------------------------------------ entities

        Public Function GetEntity(message As String) As PromptEntityResult
            Return GetEntity(New PromptEntityOptions(message))
        End Function

        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Do
                Dim a As Object = Ask(options.FullMessage())
                If a Is Nothing Then Return New PromptEntityResult(PromptStatus.Cancel, "", ObjectId.Null, Point3d.Origin)
                Dim id As ObjectId = ObjectId.Null
                Dim picked As Point3d? = Nothing
                If TypeOf a Is ObjectId Then
                    id = CType(a, ObjectId)
                ElseIf TypeOf a Is SelectionSet AndAlso CType(a, SelectionSet).Count > 0 Then
                    id = CType(a, SelectionSet)(0).ObjectId
                ElseIf TypeOf a Is Point3d Then
                    picked = CType(a, Point3d).TransformBy(pUcs)
                    id = PickAt(picked.Value)
                Else
                    Dim s As String = Convert.ToString(a, Inv).Trim()
                    If s.Length = 0 Then Return New PromptEntityResult(If(options.AllowNone, PromptStatus.None, PromptStatus.Error), "", ObjectId.Null, Point3d.Origin)
                    Dim kw As Keyword = options.Keywords.Match(s)
                    If kw IsNot Nothing Then Return New PromptEntityResult(PromptStatus.Keyword, kw.GlobalName, ObjectId.Null, Point3d.Origin)
                    Dim u As String = s.TrimStart("_"c).ToUpperInvariant()
                    Dim p As Point3d
                    If u = "L" OrElse u = "LAST" Then
                        id = LastEntity()
                    ElseIf TryPoint(s, p) Then
                        picked = p.TransformBy(pUcs)
                        id = PickAt(picked.Value)
                    End If
                End If
                If id.IsNull OrElse id.IsErased Then
                    WriteMessage("Nothing selected." & vbLf)
                    Continue Do
                End If
                Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                    Dim ent As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                    If ent Is Nothing OrElse Not options.Accepts(ent.GetType()) Then
                        WriteMessage(options.RejectMessage & vbLf)
                        Continue Do
                    End If
                    If Not picked.HasValue Then picked = PointOnEntity(ent)
                End Using
                Return New PromptEntityResult(PromptStatus.OK, "", id, picked.Value.TransformBy(pUcs.Inverse()))
            Loop
        End Function

        Public Function GetNestedEntity(message As String) As PromptNestedEntityResult
            Return GetNestedEntity(New PromptNestedEntityOptions(message))
        End Function

        ''' <summary>Picks an entity; a picked block reference is opened down to the entity of its definition under the point.</summary>
        Public Function GetNestedEntity(options As PromptNestedEntityOptions) As PromptNestedEntityResult
            Dim r As PromptEntityResult = GetEntity(options)
            If r.Status <> PromptStatus.OK Then Return New PromptNestedEntityResult(r.Status, r.StringResult, ObjectId.Null, Point3d.Origin, Matrix3d.Identity, New ObjectId() {})
            Dim id As ObjectId = r.ObjectId
            Dim xf As Matrix3d = Matrix3d.Identity
            Dim containers As New List(Of ObjectId)
            Dim wcsPick As Point3d = r.PickedPoint.TransformBy(pUcs)
            Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                Dim br As BlockReference = TryCast(tr.GetObject(id, OpenMode.ForRead), BlockReference)
                While br IsNot Nothing
                    Dim inner As Matrix3d = xf * br.BlockTransform
                    Dim local As Point3d = wcsPick.TransformBy(inner.Inverse())
                    Dim def As BlockTableRecord = CType(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    Dim best As ObjectId = NearestIn(tr, def, local, Double.MaxValue)
                    If best.IsNull Then Exit While
                    containers.Insert(0, br.ObjectId)
                    xf = inner
                    id = best
                    br = TryCast(tr.GetObject(id, OpenMode.ForRead), BlockReference)
                End While
            End Using
            Return New PromptNestedEntityResult(PromptStatus.OK, "", id, r.PickedPoint, xf, containers.ToArray())
        End Function

        ''' <summary>A point on the entity, used as the pick point when an entity is given by id.</summary>
        Private Shared Function PointOnEntity(ent As Entity) As Point3d
            Dim cv As Curve = TryCast(ent, Curve)
            If cv IsNot Nothing Then Return cv.StartPoint
            Dim br As BlockReference = TryCast(ent, BlockReference)
            If br IsNot Nothing Then Return br.Position
            Dim tx As DBText = TryCast(ent, DBText)
            If tx IsNot Nothing Then Return tx.Position
            Dim pt As DBPoint = TryCast(ent, DBPoint)
            If pt IsNot Nothing Then Return pt.Position
            Try
                Dim ext As Extents3d = ent.GeometricExtents
                Return ext.MinPoint + (ext.MaxPoint - ext.MinPoint) * 0.5
            Catch
                Return Point3d.Origin
            End Try
        End Function

        ' ------------------------------------------------------------ view

        ''' <summary>World size of one screen pixel in the current view.</summary>
        Private ReadOnly Property PixelSize As Double
            Get
                Return pViewHeight / ScreenHeight
            End Get
        End Property

        Public Function PointToScreen(pt As Point3d, viewportNumber As Integer) As System.Drawing.Point
            Dim s As Double = PixelSize
            ' The viewportNumber argument is ignored: the conversion always uses the single 1000 x
            ' 800 view of this stub. The real editor converts within the viewport it is given.
            Return New System.Drawing.Point(CInt(Math.Round(ScreenWidth / 2.0 + (pt.X - pViewCenter.X) / s)), CInt(Math.Round(ScreenHeight / 2.0 - (pt.Y - pViewCenter.Y) / s)))
        End Function

        Public Function PointToWorld(pt As System.Drawing.Point) As Point3d
            Return PointToWorld(pt, 0)
        End Function

        Public Function PointToWorld(pt As System.Drawing.Point, viewportNumber As Integer) As Point3d
            Dim s As Double = PixelSize
            Return New Point3d(pViewCenter.X + (pt.X - ScreenWidth / 2.0) * s, pViewCenter.Y - (pt.Y - ScreenHeight / 2.0) * s, 0)
        End Function

        ''' <summary>
        ''' The viewport in use: on a paper layout its overall viewport (the first viewport entity of the
        ''' layout; there is no viewport activation in the stand-in); Null in model space.
        ''' </summary>
        Public ReadOnly Property CurrentViewportObjectId As ObjectId
            Get
                If LayoutManager.Current.CurrentLayout.Equals("Model", StringComparison.OrdinalIgnoreCase) Then Return ObjectId.Null
                Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                    For Each id As ObjectId In CurrentSpaceIds(tr)
                        If TypeOf tr.GetObject(id, OpenMode.ForRead) Is Viewport Then Return id
                    Next
                End Using
                Return ObjectId.Null
            End Get
        End Property

        Public ReadOnly Property ActiveViewportId As ObjectId
            Get
                Return CurrentViewportObjectId
            End Get
        End Property

        Public Function GetCurrentView() As ViewTableRecord
            Dim v As New ViewTableRecord()
            v.CenterPoint = pViewCenter
            v.Height = pViewHeight
            v.Width = pViewHeight * ScreenWidth / ScreenHeight
            ' The view direction is always the Z axis. Target, twist and the other view settings
            ' are left at their defaults. The real editor reports the settings of the current
            ' view.
            v.ViewDirection = Vector3d.ZAxis
            Return v
        End Function

        Public Sub SetCurrentView(value As ViewTableRecord)
            ' Only the centre and the size are taken from the given record; its view direction,
            ' twist and target are ignored here.
            pViewCenter = value.CenterPoint
            pViewHeight = Math.Max(value.Height, value.Width * ScreenHeight / ScreenWidth)
            If pViewHeight <= 0 Then pViewHeight = 1
        End Sub

        ''' <summary>Makes the view show the given world rectangle (ZOOM).</summary>
        Friend Sub ZoomTo(minPt As Point3d, maxPt As Point3d)
            pViewCenter = New Point2d((minPt.X + maxPt.X) / 2, (minPt.Y + maxPt.Y) / 2)
            pViewHeight = Math.Max(maxPt.Y - minPt.Y, (maxPt.X - minPt.X) * ScreenHeight / ScreenWidth) * 1.05
            If pViewHeight <= 0 Then pViewHeight = 1
        End Sub

        ' ------------------------------------------------------------ selection

        Private Function CurrentSpaceIds(tr As Transaction) As List(Of ObjectId)
            Dim btr As BlockTableRecord = CType(tr.GetObject(pDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
            Dim ids As New List(Of ObjectId)
            For Each id As ObjectId In btr
                If Not id.IsErased Then ids.Add(id)
            Next
            Return ids
        End Function

        ''' <summary>Entities of every layout (model space and paper spaces).</summary>
        Private Function AllLayoutIds(tr As Transaction) As List(Of ObjectId)
            Dim ids As New List(Of ObjectId)
            Dim bt As BlockTable = CType(tr.GetObject(pDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            For Each btrId As ObjectId In bt
                Dim btr As BlockTableRecord = CType(tr.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)
                If btr.IsLayout Then
                    For Each id As ObjectId In btr
                        If Not id.IsErased Then ids.Add(id)
                    Next
                End If
            Next
            Return ids
        End Function

        Private Function Filtered(tr As Transaction, ids As IEnumerable(Of ObjectId), filter As SelectionFilter) As List(Of ObjectId)
            Dim result As New List(Of ObjectId)
            For Each id As ObjectId In ids
                Dim ent As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                If ent Is Nothing Then Continue For
                If filter Is Nothing OrElse filter.Matches(tr, ent) Then result.Add(id)
            Next
            Return result
        End Function

        Private Function Result(ids As List(Of ObjectId), method As SelectionMethod) As PromptSelectionResult
            If ids.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            pPrevious = ids.ToArray()
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids, method))
        End Function

        Public Function SelectAll() As PromptSelectionResult
            Return SelectAll(Nothing)
        End Function

        Public Function SelectAll(filter As SelectionFilter) As PromptSelectionResult
            Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                Return Result(Filtered(tr, AllLayoutIds(tr), filter), SelectionMethod.NonGraphical)
            End Using
        End Function

        Public Function SelectImplied() As PromptSelectionResult
            Dim ids As List(Of ObjectId) = pImplied.Where(Function(i) Not i.IsNull AndAlso Not i.IsErased).ToList()
            If ids.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(ids, SelectionMethod.NonGraphical))
        End Function

        Public Sub SetImpliedSelection(selectedObjects As ObjectId())
            pImplied = If(selectedObjects, New ObjectId() {}).ToArray()
            pDoc.OnImpliedSelectionChanged()
        End Sub

        Public Sub SetImpliedSelection(selectionSet As SelectionSet)
            SetImpliedSelection(If(selectionSet Is Nothing, New ObjectId() {}, selectionSet.GetObjectIds()))
        End Sub

        Public Function SelectLast() As PromptSelectionResult
            Dim id As ObjectId = LastEntity()
            Return Result(If(id.IsNull, New List(Of ObjectId), New List(Of ObjectId) From {id}), SelectionMethod.NonGraphical)
        End Function

        Public Function SelectPrevious() As PromptSelectionResult
            Return Result(pPrevious.Where(Function(i) Not i.IsErased).ToList(), SelectionMethod.NonGraphical)
        End Function

        Public Function SelectWindow(pt1 As Point3d, pt2 As Point3d) As PromptSelectionResult
            Return SelectWindow(pt1, pt2, Nothing)
        End Function

        Public Function SelectWindow(pt1 As Point3d, pt2 As Point3d, filter As SelectionFilter) As PromptSelectionResult
            Return SelectByWindow(pt1, pt2, filter, False)
        End Function

        Public Function SelectCrossingWindow(pt1 As Point3d, pt2 As Point3d) As PromptSelectionResult
            Return SelectCrossingWindow(pt1, pt2, Nothing)
        End Function

        Public Function SelectCrossingWindow(pt1 As Point3d, pt2 As Point3d, filter As SelectionFilter) As PromptSelectionResult
            Return SelectByWindow(pt1, pt2, filter, True)
        End Function

        ''' <summary>Window: extents inside the rectangle; crossing: a curve's pieces (other entities' extents) meeting it (points are UCS, compared in plan).</summary>
        Private Function SelectByWindow(pt1 As Point3d, pt2 As Point3d, filter As SelectionFilter, crossing As Boolean) As PromptSelectionResult
            Dim a As Point3d = pt1.TransformBy(pUcs), b As Point3d = pt2.TransformBy(pUcs)
            Dim x0 As Double = Math.Min(a.X, b.X), x1 As Double = Math.Max(a.X, b.X)
            Dim y0 As Double = Math.Min(a.Y, b.Y), y1 As Double = Math.Max(a.Y, b.Y)
            Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                Dim hits As New List(Of ObjectId)
                For Each id As ObjectId In CurrentSpaceIds(tr)
                    Dim ent As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                    Dim ext As Extents3d
                    If ent Is Nothing OrElse Not TryExtents(ent, ext) Then Continue For
                    Dim inside As Boolean = ext.MinPoint.X >= x0 AndAlso ext.MaxPoint.X <= x1 AndAlso ext.MinPoint.Y >= y0 AndAlso ext.MaxPoint.Y <= y1
                    Dim meets As Boolean = ext.MinPoint.X <= x1 AndAlso ext.MaxPoint.X >= x0 AndAlso ext.MinPoint.Y <= y1 AndAlso ext.MaxPoint.Y >= y0
                    If meets AndAlso TypeOf ent Is Curve AndAlso ent.CurveSegs().Count > 0 Then meets = ent.CurveSegs().Any(Function(sg) SegMeets(sg, x0, y0, x1, y1))
                    If inside OrElse (crossing AndAlso meets) Then hits.Add(id)
                Next
                Return Result(Filtered(tr, hits, filter), If(crossing, SelectionMethod.Crossing, SelectionMethod.Window))
            End Using
        End Function

        ''' <summary>Whether a straight or circular piece has a point in the rectangle (in plan).</summary>
        Private Shared Function SegMeets(sg As Seg, x0 As Double, y0 As Double, x1 As Double, y1 As Double) As Boolean
            If sg.A.X >= x0 AndAlso sg.A.X <= x1 AndAlso sg.A.Y >= y0 AndAlso sg.A.Y <= y1 Then Return True
            Dim c As Point3d() = {New Point3d(x0, y0, 0), New Point3d(x1, y0, 0), New Point3d(x1, y1, 0), New Point3d(x0, y1, 0)}
            For i As Integer = 0 To 3
                Dim p As Point3d = c(i), q As Point3d = c((i + 1) Mod 4)
                If Not sg.IsArc Then
                    If SegmentsCross(sg.A.P(), sg.B.P(), p, q) Then Return True
                    Continue For
                End If
                ' where the edge meets the arc's circle: |p + t (q - p) - centre| = radius, 0 <= t <= 1, on the arc
                Dim gx As Double = q.X - p.X, gy As Double = q.Y - p.Y, fx As Double = p.X - sg.C.X, fy As Double = p.Y - sg.C.Y
                Dim a As Double = gx * gx + gy * gy, b As Double = 2 * (fx * gx + fy * gy), d As Double = b * b - 4 * a * (fx * fx + fy * fy - sg.R * sg.R)
                If d < 0 Then Continue For
                For Each t As Double In {(-b - Math.Sqrt(d)) / (2 * a), (-b + Math.Sqrt(d)) / (2 * a)}
                    If t < 0 OrElse t > 1 Then Continue For
                    Dim o As V3 = ToOcs(sg.N, New V3(fx + t * gx, fy + t * gy, 0))
                    If sg.FracOfAngle(Math.Atan2(o.Y, o.X), True) <= 1 + 0.000000001 Then Return True
                Next
            Next
            Return False
        End Function

        Public Function SelectFence(fence As Point3dCollection) As PromptSelectionResult
            Return SelectFence(fence, Nothing)
        End Function

        ''' <summary>Entities that the fence line crosses (curves are followed along their parameter; others by their extents).</summary>
        Public Function SelectFence(fence As Point3dCollection, filter As SelectionFilter) As PromptSelectionResult
            Dim pts As New List(Of Point3d)
            For Each p As Point3d In fence
                pts.Add(p.TransformBy(pUcs))
            Next
            Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                Dim hits As New List(Of ObjectId)
                For Each id As ObjectId In CurrentSpaceIds(tr)
                    Dim ent As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                    If ent IsNot Nothing AndAlso FenceCrosses(ent, pts) Then hits.Add(id)
                Next
                Return Result(Filtered(tr, hits, filter), SelectionMethod.Fence)
            End Using
        End Function

        Private Shared Function FenceCrosses(ent As Entity, fence As List(Of Point3d)) As Boolean
            Dim poly As New List(Of Point3d)
            Dim cv As Curve = TryCast(ent, Curve)
            If cv IsNot Nothing Then
                Try
                    Const n As Integer = 64
                    Dim p0 As Double = cv.StartParam, p1 As Double = cv.EndParam
                    For k As Integer = 0 To n
                        poly.Add(cv.GetPointAtParameter(p0 + (p1 - p0) * k / n))
                    Next
                Catch
                    poly.Clear()
                End Try
            End If
            If poly.Count = 0 Then
                Dim ext As Extents3d
                If Not TryExtents(ent, ext) Then Return False
                Dim a As Point3d = ext.MinPoint, c As Point3d = ext.MaxPoint
                poly.AddRange({a, New Point3d(c.X, a.Y, 0), c, New Point3d(a.X, c.Y, 0), a})
            End If
            For i As Integer = 0 To fence.Count - 2
                For j As Integer = 0 To poly.Count - 2
                    If SegmentsCross(fence(i), fence(i + 1), poly(j), poly(j + 1)) Then Return True
                Next
            Next
            Return False
        End Function

        Private Shared Function SegmentsCross(a As Point3d, b As Point3d, c As Point3d, d As Point3d) As Boolean
            Dim d1 As Double = Cross(c, d, a), d2 As Double = Cross(c, d, b)
            Dim d3 As Double = Cross(a, b, c), d4 As Double = Cross(a, b, d)
            Return ((d1 > 0 AndAlso d2 < 0) OrElse (d1 < 0 AndAlso d2 > 0) OrElse d1 = 0 OrElse d2 = 0) AndAlso
                   ((d3 > 0 AndAlso d4 < 0) OrElse (d3 < 0 AndAlso d4 > 0) OrElse d3 = 0 OrElse d4 = 0) AndAlso
                   Not (d1 = 0 AndAlso d2 = 0 AndAlso d3 = 0 AndAlso d4 = 0 AndAlso Not Overlap(a, b, c, d))
        End Function

        Private Shared Function Overlap(a As Point3d, b As Point3d, c As Point3d, d As Point3d) As Boolean
            Return Math.Max(a.X, b.X) >= Math.Min(c.X, d.X) AndAlso Math.Max(c.X, d.X) >= Math.Min(a.X, b.X) AndAlso
                   Math.Max(a.Y, b.Y) >= Math.Min(c.Y, d.Y) AndAlso Math.Max(c.Y, d.Y) >= Math.Min(a.Y, b.Y)
        End Function

        Private Shared Function Cross(o As Point3d, a As Point3d, b As Point3d) As Double
            Return (a.X - o.X) * (b.Y - o.Y) - (a.Y - o.Y) * (b.X - o.X)
        End Function

        Private Shared Function TryExtents(ent As Entity, ByRef ext As Extents3d) As Boolean
            Try
                ext = ent.GeometricExtents
                Return True
            Catch
                Return False
            End Try
        End Function

        Public Function GetSelection() As PromptSelectionResult
            Return GetSelection(New PromptSelectionOptions(), Nothing)
        End Function

        Public Function GetSelection(filter As SelectionFilter) As PromptSelectionResult
            Return GetSelection(New PromptSelectionOptions(), filter)
        End Function

        Public Function GetSelection(options As PromptSelectionOptions) As PromptSelectionResult
            Return GetSelection(options, Nothing)
        End Function

        ''' <summary>
        ''' Takes the pickfirst selection when there is one; else collects answers until Enter:
        ''' ids, selection sets, picked points, "L" (last), "P" (previous), "ALL", "W"/"C" with two
        ''' corners, "R"/"A" (remove/add mode). The filter is applied to what was collected.
        ''' </summary>
        Public Function GetSelection(options As PromptSelectionOptions, filter As SelectionFilter) As PromptSelectionResult
            Dim implied As List(Of ObjectId) = pImplied.Where(Function(i) Not i.IsNull AndAlso Not i.IsErased).ToList()
            If implied.Count > 0 Then
                pImplied = New ObjectId() {}
                Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                    Dim f As List(Of ObjectId) = Filtered(tr, implied, filter)
                    If f.Count > 0 Then Return Result(f, SelectionMethod.NonGraphical)
                End Using
            End If
            Dim chosen As New List(Of ObjectId)
            Dim removing As Boolean = False
            Do
                Dim a As Object = Ask(If(removing, If(options.MessageForRemoval, "Remove objects: "), options.FullMessage()))
                If a Is Nothing Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
                Dim found As New List(Of ObjectId)
                If TypeOf a Is ObjectId Then
                    found.Add(CType(a, ObjectId))
                ElseIf TypeOf a Is ObjectId() Then
                    found.AddRange(CType(a, ObjectId()))
                ElseIf TypeOf a Is SelectionSet Then
                    found.AddRange(CType(a, SelectionSet).GetObjectIds())
                ElseIf TypeOf a Is Point3d Then
                    Dim id As ObjectId = PickAt(CType(a, Point3d).TransformBy(pUcs))
                    If Not id.IsNull Then found.Add(id)
                Else
                    Dim s As String = Convert.ToString(a, Inv).Trim()
                    If s.Length = 0 Then Exit Do
                    Dim kw As Keyword = options.Keywords.Match(s)
                    If kw IsNot Nothing Then Return New PromptSelectionResult(PromptStatus.Keyword, Nothing) With {.pString = kw.GlobalName}
                    Dim u As String = s.TrimStart("_"c).ToUpperInvariant()
                    Dim p As Point3d
                    Select Case u
                        Case "L", "LAST"
                            Dim id As ObjectId = LastEntity()
                            If Not id.IsNull Then found.Add(id)
                        Case "P", "PREVIOUS"
                            found.AddRange(pPrevious.Where(Function(i) Not i.IsErased))
                        Case "ALL"
                            Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                                found.AddRange(CurrentSpaceIds(tr))
                            End Using
                        Case "R", "REMOVE"
                            removing = True
                            Continue Do
                        Case "A", "ADD"
                            removing = False
                            Continue Do
                        Case "W", "WINDOW", "C", "CROSSING"
                            Dim c1 As PromptPointResult = GetPoint("First corner: ")
                            If c1.Status <> PromptStatus.OK Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
                            Dim c2 As PromptPointResult = GetCorner("Opposite corner: ", c1.Value)
                            If c2.Status <> PromptStatus.OK Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
                            Dim r As PromptSelectionResult = SelectByWindow(c1.Value, c2.Value, Nothing, u.StartsWith("C"))
                            If r.Status = PromptStatus.OK Then found.AddRange(r.Value.GetObjectIds())
                        Case Else
                            If TryPoint(s, p) Then
                                Dim id As ObjectId = PickAt(p.TransformBy(pUcs))
                                If Not id.IsNull Then found.Add(id)
                            Else
                                WriteMessage("*Invalid selection*" & vbLf)
                                Continue Do
                            End If
                    End Select
                End If
                found = found.Where(Function(i) Not i.IsNull AndAlso Not i.IsErased).ToList()
                If removing Then
                    chosen.RemoveAll(Function(i) found.Contains(i))
                    WriteMessage(found.Count.ToString & " removed, " & chosen.Count.ToString & " total" & vbLf)
                Else
                    Dim added As Integer = 0
                    For Each id As ObjectId In found
                        If options.AllowDuplicates OrElse Not chosen.Contains(id) Then
                            chosen.Add(id)
                            added += 1
                        End If
                    Next
                    WriteMessage(found.Count.ToString & " found, " & chosen.Count.ToString & " total" & vbLf)
                End If
                If options.SingleOnly AndAlso chosen.Count > 0 Then Exit Do
            Loop
            Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                Dim f As List(Of ObjectId) = Filtered(tr, chosen, filter)
                If options.RejectObjectsOnLockedLayers Then
                    f = f.Where(Function(i)
                                    Dim ent As Entity = CType(tr.GetObject(i, OpenMode.ForRead), Entity)
                                    Return Not CType(tr.GetObject(ent.LayerId, OpenMode.ForRead), LayerTableRecord).IsLocked
                                End Function).ToList()
                End If
                Return Result(f, SelectionMethod.PickPoint)
            End Using
        End Function

        ''' <summary>The last entity added to the current space that is not erased.</summary>
        Friend Function LastEntity() As ObjectId
            Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                Dim ids As List(Of ObjectId) = CurrentSpaceIds(tr)
                Return If(ids.Count = 0, ObjectId.Null, ids(ids.Count - 1))
            End Using
        End Function

        ''' <summary>
        ''' The entity under a picked point (WCS): the one nearest to it within the pick box
        ''' (5 pixels of the current view), curves measured to the curve, others to their extents;
        ''' among equals the one drawn last.
        ''' </summary>
        Friend Function PickAt(p As Point3d) As ObjectId
            Using tr As Transaction = pDoc.Database.TransactionManager.StartTransaction()
                Dim btr As BlockTableRecord = CType(tr.GetObject(pDoc.Database.CurrentSpaceId, OpenMode.ForRead), BlockTableRecord)
                ' The pick box is a fixed 5 pixels of this stub's view, not the size set by the
                ' PICKBOX system variable.
                Return NearestIn(tr, btr, p, 5 * PixelSize)
            End Using
        End Function

        Private Shared Function NearestIn(tr As Transaction, btr As BlockTableRecord, p As Point3d, tolerance As Double) As ObjectId
            Dim best As ObjectId = ObjectId.Null
            Dim bestDist As Double = Double.MaxValue
            For Each id As ObjectId In btr
                If id.IsErased Then Continue For
                Dim ent As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                If ent Is Nothing Then Continue For
                Dim d As Double = Double.MaxValue
                Dim cv As Curve = TryCast(ent, Curve)
                If cv IsNot Nothing Then
                    Try
                        Dim q As Point3d = cv.GetClosestPointTo(p, False)
                        d = Math.Sqrt((q.X - p.X) ^ 2 + (q.Y - p.Y) ^ 2)
                    Catch
                        d = Double.MaxValue
                    End Try
                End If
                If d = Double.MaxValue Then
                    Dim ext As Extents3d
                    If TryExtents(ent, ext) Then
                        Dim dx As Double = Math.Max(0, Math.Max(ext.MinPoint.X - p.X, p.X - ext.MaxPoint.X))
                        Dim dy As Double = Math.Max(0, Math.Max(ext.MinPoint.Y - p.Y, p.Y - ext.MaxPoint.Y))
                        d = Math.Sqrt(dx * dx + dy * dy)
                    End If
                End If
                If d <= tolerance AndAlso d <= bestDist Then
                    bestDist = d
                    best = id
                End If
            Next
            Return best
        End Function

        ' ------------------------------------------------------------ jigs

        ''' <summary>Runs a jig: its Sampler takes the next answer (point, distance, angle or string), then the entity is updated.</summary>
        Public Function Drag(jig As Jig) As PromptResult
            Dim prompts As New JigPrompts(Me)
            ' The sampler runs once per Drag, on the next queued or typed answer, and Update
            ' follows only when that answer is OK. In the real editor, Sampler and Update are
            ' called over and over as the cursor moves, until the input is accepted or cancelled.
            Dim st As SamplerStatus = jig.RunSampler(prompts)
            If st = SamplerStatus.Cancel OrElse prompts.LastResult Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
            If prompts.LastResult.Status = PromptStatus.OK Then jig.RunUpdate()
            Return New PromptResult(prompts.LastResult.Status, prompts.LastResult.StringResult)
        End Function

    End Class

End Namespace
