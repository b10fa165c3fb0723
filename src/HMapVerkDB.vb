Imports System.Globalization
Imports System.IO
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices

' Traffic-sign database module, program version 1 ("SKAT" interface). It logs in to the same
' traffic database as version 2 (HMapVerkDB2.DBConn) and keeps its settings in its DB interface
' configuration file (HMapVerkConfig.ConfigFileName).
Namespace HMapVerkDB

    ''' <summary>
    ''' Settings of version 1, kept as "key=value" lines in the DB interface configuration file
    ''' (My.Settings.HMapConfigFile_Verkehr). The module counts as installed when that file exists.
    ''' </summary>
    Public NotInheritable Class HMapVerkConfig

        Private Shared pVerkBlockColl As Collection = Nothing
        Private Shared pQueryByDate As Boolean = False
        Private Shared pQueryDateStr As String = ""

        Public Shared Property ConfigFileName As String
            Get
                Return Replace(If(My.Settings.HMapConfigFile_Verkehr, ""), "<TORTERIOAcadAppsPath>", If(My.Settings.TORTERIOAcadAppsPath, ""), 1, -1, CompareMethod.Text)
            End Get
            Set(value As String)
                My.Settings.HMapConfigFile_Verkehr = value
            End Set
        End Property

        Public Shared Function IsInstalled() As Boolean
            Dim fn As String = ConfigFileName
            Return fn.Trim <> "" AndAlso File.Exists(fn)
        End Function

        Friend Shared Function getValue(key As String, defaultValue As String) As String
            If Not IsInstalled() Then Return defaultValue
            For Each line As String In File.ReadAllLines(ConfigFileName)
                Dim i As Integer = line.IndexOf("="c)
                If i > 0 AndAlso String.Equals(line.Substring(0, i).Trim, key, StringComparison.OrdinalIgnoreCase) Then Return line.Substring(i + 1).Trim
            Next
            Return defaultValue
        End Function

        ''' <summary>Replaces the key's line of the configuration file (or appends one); other lines stay.</summary>
        Friend Shared Sub setValue(key As String, value As String)
            If Not IsInstalled() Then Throw New FileNotFoundException("DB-Schnittstellen-Konfigurationsdatei nicht gefunden", ConfigFileName)
            Dim lines As New List(Of String)(File.ReadAllLines(ConfigFileName))
            Dim newLine As String = key & "=" & If(value, "")
            Dim idx As Integer = lines.FindIndex(Function(l) l.IndexOf("="c) > 0 AndAlso String.Equals(l.Substring(0, l.IndexOf("="c)).Trim, key, StringComparison.OrdinalIgnoreCase))
            If idx >= 0 Then lines(idx) = newLine Else lines.Add(newLine)
            File.WriteAllLines(ConfigFileName, lines.ToArray)
        End Sub

        Private Shared Function getDouble(key As String, defaultValue As Double) As Double
            Dim d As Double
            If Double.TryParse(getValue(key, ""), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            Return defaultValue
        End Function

        Private Shared Sub setDouble(key As String, value As Double)
            setValue(key, value.ToString("R", CultureInfo.InvariantCulture))
        End Sub

        ''' <summary>Scale of mounting-point symbols (per 1000 of the drawing scale).</summary>
        Public Shared Property ScaleBef As Double
            Get
                Return getDouble("ScaleBef", 1.0)
            End Get
            Set(value As Double)
                setDouble("ScaleBef", value)
            End Set
        End Property

        ''' <summary>Scale of view symbols.</summary>
        Public Shared Property ScaleBetr As Double
            Get
                Return getDouble("ScaleBetr", 1.0)
            End Get
            Set(value As Double)
                setDouble("ScaleBetr", value)
            End Set
        End Property

        ''' <summary>Scale of traffic-sign symbols.</summary>
        Public Shared Property ScaleVZ As Double
            Get
                Return getDouble("ScaleVZ", 1.0)
            End Get
            Set(value As Double)
                setDouble("ScaleVZ", value)
            End Set
        End Property

        ''' <summary>Distance factors of signs placed on a view, across and along.</summary>
        Public Shared Property VZDistScaleOnBetrX As Double
            Get
                Return getDouble("VZDistScaleOnBetrX", 1.0)
            End Get
            Set(value As Double)
                setDouble("VZDistScaleOnBetrX", value)
            End Set
        End Property

        Public Shared Property VZDistScaleOnBetrY As Double
            Get
                Return getDouble("VZDistScaleOnBetrY", 1.0)
            End Get
            Set(value As Double)
                setDouble("VZDistScaleOnBetrY", value)
            End Set
        End Property

        ''' <summary>Folder of the user's own traffic-sign symbols.</summary>
        Public Shared Property UserSpecVZ As String
            Get
                Return getValue("UserSpecVZ", "")
            End Get
            Set(value As String)
                setValue("UserSpecVZ", value)
            End Set
        End Property

        Public Shared Property OutputMessages As Boolean
            Get
                Dim b As Boolean
                Return Boolean.TryParse(getValue("OutputMessages", ""), b) AndAlso b
            End Get
            Set(value As Boolean)
                setValue("OutputMessages", value.ToString)
            End Set
        End Property

        ''' <summary>Query option of the palette (only rows valid on QueryDateStr); held for the session.</summary>
        Public Shared Property QueryByDate As Boolean
            Get
                Return pQueryByDate
            End Get
            Set(value As Boolean)
                pQueryByDate = value
            End Set
        End Property

        Public Shared Property QueryDateStr As String
            Get
                Return pQueryDateStr
            End Get
            Set(value As String)
                pQueryDateStr = If(value, "")
            End Set
        End Property

        ''' <summary>Traffic symbol blocks (full file name keyed by block name), filled while the symbols are read.</summary>
        Public Shared Function VerkBlockColl() As Collection
            If pVerkBlockColl Is Nothing Then pVerkBlockColl = New Collection
            Return pVerkBlockColl
        End Function

        Public Shared Sub VerkBlockCollFinalize()
            If pVerkBlockColl IsNot Nothing Then pVerkBlockColl.Clear()
            pVerkBlockColl = Nothing
        End Sub

    End Class

    ''' <summary>Start, login state and symbol paths of version 1.</summary>
    Public NotInheritable Class HMapVerkDBMain

        Private Shared pAppsPath As String = ""
        Private Shared pSymbolDir As String = ""
        Private Shared pSymbPaths As String() = {}

        ''' <summary>
        ''' Takes over the application path and symbol folder and builds the traffic symbol paths
        ''' (symbol folder, CARLO\CO and CARLO\SW). False when the symbol folder is missing or
        ''' the boundary segment distance is not positive.
        ''' </summary>
        Public Shared Function InititalizeValues(AppsPath As String, SymbolDir As String, BoundarySegDist As Double) As Boolean
            pAppsPath = If(AppsPath, "")
            pSymbolDir = Replace(If(SymbolDir, ""), "<TORTERIOAcadAppsPath>", pAppsPath, 1, -1, CompareMethod.Text)
            Dim paths As New List(Of String)
            If pSymbolDir.Trim <> "" Then paths.Add(pSymbolDir)
            If pAppsPath.Trim <> "" Then
                paths.Add(Path.Combine(pAppsPath, "Symbols\HMap\CARLO\CO"))
                paths.Add(Path.Combine(pAppsPath, "Symbols\HMap\CARLO\SW"))
            End If
            If HMapVerkConfig.IsInstalled() AndAlso HMapVerkConfig.UserSpecVZ.Trim <> "" Then paths.Insert(0, HMapVerkConfig.UserSpecVZ.Trim)
            pSymbPaths = paths.ToArray
            Return pSymbolDir.Trim <> "" AndAlso BoundarySegDist > 0
        End Function

        Public Shared ReadOnly Property getHMapVerkehrSymbPaths As String()
            Get
                Return pSymbPaths
            End Get
        End Property

        ''' <summary>Switch "Enabled" of the configuration file (default on).</summary>
        Public Shared ReadOnly Property DllIsEnabled As Boolean
            Get
                Dim b As Boolean
                If Boolean.TryParse(HMapVerkConfig.getValue("Enabled", ""), b) Then Return b
                Return True
            End Get
        End Property

        Public Shared Function DllIsRunning() As Boolean
            Return HMapVerkDB2.DBConn.LoginActive
        End Function

        Public Shared Function getLoginData() As Boolean
            Return HMapVerkDB2.DBConn.getLoginData()
        End Function

        Public Shared Function Login() As Boolean
            Return HMapVerkDB2.DBConn.doLogin(HMapVerkDB2.VerkehrConfig.DBConn_ConnectionString, HMapVerkDB2.VerkehrConfig.DBConn_UserName, HMapVerkDB2.VerkehrConfig.DBConn_UserPWD, pSymbolDir, pAppsPath)
        End Function

        Public Shared Sub Logout()
            HMapVerkDB2.DBConn.doLogout()
        End Sub

        ''' <summary>Logs out; at the end of the program also drops the symbol block list.</summary>
        Public Shared Sub myFinalize(AppExit As Boolean)
            Logout()
            If AppExit Then HMapVerkConfig.VerkBlockCollFinalize()
        End Sub

    End Class

    Namespace HMapSkatInt

        Public Class BlNames

            ''' <summary>Helper blocks placed around traffic-sign blocks (background, group frame).</summary>
            Public Class BlInsDefItem

                ''' <summary>
                ''' Inserts the block BlockName stretched over the extents of the sign block, on the
                ''' given layer; placeBelow puts it at the bottom of the draw order.
                ''' </summary>
                Public Shared Sub drawExtentsBlRef(AcadDoc As Document, TrAct As Transaction, Btr As BlockTableRecord, BlRefVZ As BlockReference, BlockName As String, LayerId As ObjectId, placeBelow As Boolean)
                    Dim br As BlockReference = insertFitted(AcadDoc, TrAct, Btr, BlockName, BlRefVZ.GeometricExtents, LayerId, False)
                    If br Is Nothing Then
                        Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Block '" & BlockName & "' nicht gefunden", "TORTERIO.HMap.HMapVerkDB.HMapSkatInt.BlNames.BlInsDefItem.drawExtentsBlRef", Nothing, Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
                        Return
                    End If
                    If placeBelow Then
                        Dim dot As DrawOrderTable = CType(TrAct.GetObject(Btr.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
                        Dim ids As New ObjectIdCollection
                        ids.Add(br.ObjectId)
                        dot.MoveToBottom(ids)
                    End If
                End Sub

                ''' <summary>
                ''' Group frame around signs: an existing group block (name starting with
                ''' GroupBlockName) is widened to take in the sign block; without one a new group
                ''' block is inserted over the sign (layer LayerName, or the sign's layer when Nothing;
                ''' colour index ColorIndex, ByLayer when negative). keepAspect scales evenly.
                ''' Returns the group block, Nothing when it cannot be found.
                ''' </summary>
                Public Shared Function drawGroupBlRef(AcadDoc As Document, TrAct As Transaction, Btr As BlockTableRecord, GroupBlockName As String, BlRefVZ As BlockReference, BlRefGroup As BlockReference,
                                                      LayerName As String, ColorIndex As Integer, keepAspect As Boolean) As BlockReference
                    Dim ext As Extents3d = BlRefVZ.GeometricExtents
                    If BlRefGroup IsNot Nothing AndAlso Not BlRefGroup.IsErased Then
                        Dim name As String = CType(TrAct.GetObject(BlRefGroup.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name
                        If name.ToUpper.StartsWith(GroupBlockName.ToUpper) Then
                            ext.AddExtents(BlRefGroup.GeometricExtents)
                            If Not BlRefGroup.IsWriteEnabled Then BlRefGroup.UpgradeOpen()
                            fitToExtents(BlRefGroup, ext, keepAspect)
                            Return BlRefGroup
                        End If
                    End If
                    Dim layerId As ObjectId = BlRefVZ.LayerId
                    If LayerName IsNot Nothing AndAlso LayerName.Trim <> "" Then layerId = Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, LayerName.Trim, 7)
                    Dim br As BlockReference = insertFitted(AcadDoc, TrAct, Btr, GroupBlockName, ext, layerId, keepAspect)
                    If br IsNot Nothing AndAlso ColorIndex >= 0 Then br.ColorIndex = CShort(ColorIndex)
                    Return br
                End Function

                Private Shared Function insertFitted(doc As Document, tr As Transaction, btr As BlockTableRecord, blockName As String, ext As Extents3d, layerId As ObjectId, keepAspect As Boolean) As BlockReference
                    Dim fullName As String = Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(tr, doc, blockName, HMapVerkDBMain.getHMapVerkehrSymbPaths, True)
                    If String.IsNullOrEmpty(fullName) Then Return Nothing
                    Dim id As ObjectId = Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, btr, fullName, Point3d.Origin, layerId, New Scale3d(1, 1, 1), 0, True)
                    If id.IsNull OrElse Not id.IsValid Then Return Nothing
                    Dim br As BlockReference = CType(tr.GetObject(id, OpenMode.ForWrite), BlockReference)
                    fitToExtents(br, ext, keepAspect)
                    Return br
                End Function

                ''' <summary>Scales and moves an unrotated block reference so that its extents cover ext.</summary>
                Private Shared Sub fitToExtents(br As BlockReference, ext As Extents3d, keepAspect As Boolean)
                    Dim cur As Extents3d = br.GeometricExtents
                    Dim cw As Double = cur.MaxPoint.X - cur.MinPoint.X
                    Dim ch As Double = cur.MaxPoint.Y - cur.MinPoint.Y
                    If cw <= 0 OrElse ch <= 0 Then Return
                    Dim fx As Double = (ext.MaxPoint.X - ext.MinPoint.X) / cw
                    Dim fy As Double = (ext.MaxPoint.Y - ext.MinPoint.Y) / ch
                    If fx <= 0 Then fx = fy
                    If fy <= 0 Then fy = fx
                    If fx <= 0 Then Return
                    If keepAspect Then
                        fx = Math.Max(fx, fy) : fy = fx
                    End If
                    Dim p As Point3d = br.Position
                    Dim sf As Scale3d = br.ScaleFactors
                    br.ScaleFactors = New Scale3d(sf.X * fx, sf.Y * fy, sf.Z)
                    ' scaling about the insertion point moves the lower left corner to p + (min - p) * f
                    Dim newMinX As Double = p.X + (cur.MinPoint.X - p.X) * fx
                    Dim newMinY As Double = p.Y + (cur.MinPoint.Y - p.Y) * fy
                    br.Position = New Point3d(p.X + ext.MinPoint.X - newMinX, p.Y + ext.MinPoint.Y - newMinY, p.Z)
                End Sub

            End Class

        End Class

    End Namespace

End Namespace
