' Provides point- and block-related drawing commands, each a class deriving from HMapClassBaseAG
' whose properties are edited in a PropertyGrid and whose startCommand runs the action.
' AGPunktKlein takes two picked points and a corrected distance to build a scaled, rotated
' baseline, then inserts one block for every abscissa/ordinate pair entered until a prompt is
' declined. AGPunktImport and AGPunktExport have no settings and only switch to the ASCII in/out
' palette tab. AGPunktFilter loads its last filter values from My.Settings, selects the HMap point
' blocks in the active drawing that pass layer, block name, point-number and height tests, and
' writes the values back only after a run that added no messages. AGBlockRotate holds the rotation
' angle, relative flag and rotation type, also seeded from My.Settings.
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadTextLSB
Imports TORTERIO.TORTERIOGisConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTypeDescriptor

Imports TORTERIO.HMap.HMapObjects
Imports TORTERIO.HMap.HMapSymbols

Imports Teigha.DatabaseServices
Imports Geometry = Teigha.Geometry
Imports Oracle.DataAccess.Client
Imports Teigha.Colors
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO

Imports Bricscad.ApplicationServices

Partial Public Class HMapClassesAG


#Region "Punkt-Klasse klein"
    Partial Public Class AGPunktKlein
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' The setter trims the input and rejects empty names or names holding any of
        ''' \/|:;"'=*?&lt;&gt; with a message box, keeping the old value. An accepted value that
        ''' differs from the current one is written at once to the settings default and saved, e.g.
        ''' " VERM " is stored as "VERM".
        ''' </summary>
        <Browsable(True), DisplayName("Blockname"),
         Description("Blockname für Punkt-/Block-Objekt"),
         Category("Punkt/Block")>
        Public Property BlockName() As String
            Get
                Return pObjBlockName
            End Get
            Set(ByVal value As String)
                ' Trimming first makes a whitespace-only entry count as empty.
                Dim Tmpnewval As String = value.Trim()
                If String.IsNullOrEmpty(Tmpnewval) Then
                    MsgBox("Ungültiger Blockname, darf nicht leer sein")
                ElseIf Tmpnewval.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                    MsgBox("Ungültige Zeichen in Blockname (ungültig: \/|:;""'=*?<>)")
                Else
                    ' Writing only on a real change avoids a settings save for every unchanged
                    ' grid edit.
                    If pObjBlockName <> Tmpnewval Then
                        pObjBlockName = Tmpnewval
                        My.Settings.HMapAG_BlockInsert_BlocknameDefault = Tmpnewval
                        My.Settings.Save()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Asks for two points and the true distance between them, giving a scale factor and
        ''' baseline angle, then loops inserting blocks at entered local coordinates. Returns False
        ''' only when that setup fails or throws; ending the coordinate loop does not change the
        ''' result.
        ''' </summary>
        Public Function startCommand() As Boolean

            Dim OK As Boolean = True

            ' Defaults are saved before any prompt, so the grid values persist even if the command
            ' is aborted.
            Call saveAsDefaults()

            Dim blockname As String = pObjBlockName

            ' Searches every subfolder of the symbol folder two levels above the application
            ' directory for "<blockname>.dwg"; the first path returned replaces the bare name.
            Dim blocksDir As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "..\..\Symbols\HMap\")
            Dim p = My.Computer.FileSystem.GetFiles(blocksDir, FileIO.SearchOption.SearchAllSubDirectories, blockname & ".dwg")
            Dim firstfound As String = ""
            If Not p Is Nothing AndAlso p.Count > 0 Then
                blockname = p(0)
            End If

            ' Adds the extension when no file was found, e.g. "VERM" becomes "VERM.DWG"; found
            ' paths already end in .dwg, and the upper-case test keeps them from getting a second
            ' one.
            If blockname.ToUpper.EndsWith(".DWG") = False Then
                blockname &= ".DWG"
            End If

            ' factor and angle keep these neutral values unless the whole setup succeeds; the
            ' insert loop runs only in that case.
            Dim AcDocument As Document = Nothing
            Dim factor As Double = 1.0
            Dim angle As Double = 0.0
            Dim Punkt1 As Geometry.Point3d, Punkt As Geometry.Point3d
            Dim basePoint As Geometry.Point3d

            Try
                AcDocument = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                Call TORTERIOAcConn.AcSetFocus()

                If TORTERIOAcTools.getPoint(AcDocument.Editor, vbCr & "Punkt 1 zeigen: ", Punkt1) Then
                    If TORTERIOAcTools.getPoint(AcDocument.Editor, vbCr & "Punkt 2 zeigen: ", Punkt) Then

                        ' Both points are flattened to Z=0, so distance and angle are measured in
                        ' plan; two points differing only in height give distance 0 and are
                        ' rejected below.
                        Dim Punkt1_2D As New Geometry.Point3d(Punkt1.X, Punkt1.Y, 0.0)
                        Dim Punkt_2D As New Geometry.Point3d(Punkt.X, Punkt.Y, 0.0)
                        Dim dist As Double = Punkt1_2D.DistanceTo(Punkt_2D)
                        ' A positive distance is also what keeps the factor division below from
                        ' dividing by zero.
                        If dist > 0 Then
                            Dim distNeu As Double
                            If TORTERIOAcTools.getDistance(AcDocument.Editor, "Korrekturabstand angeben: ", dist, False, False, distNeu) Then
                                ' Entered distance over measured distance, e.g. points 50 units
                                ' apart with 100 entered gives factor 2.
                                factor = distNeu / dist
                                ' Baseline direction from Punkt 1 to Punkt 2 in the XY plane, e.g.
                                ' Punkt 2 straight above Punkt 1 gives π/2.
                                angle = Punkt1_2D.GetVectorTo(Punkt_2D).AngleOnPlane(New Geometry.Plane)
                                basePoint = Punkt1_2D
                            Else
                                TORTERIOAcConn.AcSendMessage("Korrekturabstandsangaben ungültig, Funktion abgebrochen.", True, False, True)
                                OK = False
                            End If
                        Else
                            TORTERIOAcConn.AcSendMessage("Abstand (2D) zwischen Punkt 1 und Punkt 2 = 0 .. ungültig, Funktion abgebrochen.", True, False, True)
                            OK = False
                        End If
                    Else
                        TORTERIOAcConn.AcSendMessage("Punkt 2 nicht gewählt, Funktion abgebrochen.", True, False, True)
                        OK = False
                    End If
                Else
                    TORTERIOAcConn.AcSendMessage("Punkt 1 nicht gewählt, Funktion abgebrochen.", True, False, True)
                    OK = False
                End If
            Catch ex As Exception
                ' Any exception during the prompts is logged and skips the insert loop.
                TORTERIOMessaging.MessageAdd2("Fehler bei Punktdefinition", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                OK = False
            End Try

            If OK = True Then
                Dim continueLoop As Boolean = True
                ' Runs until either the abscissa or the ordinate prompt returns False.
                Do While continueLoop = True
                    Dim x, y As Double
                    If TORTERIOAcTools.getDistance(AcDocument.Editor, "Abszisse: ", -1.0, True, True, x) Then
                        If TORTERIOAcTools.getDistance(AcDocument.Editor, "Ordinate: ", -1.0, True, True, y) Then
                            ' Converts entered values back to drawing units; with factor 2, an
                            ' abscissa of 100 becomes 50, which is exactly Punkt 2 in the example
                            ' above.
                            x = x / factor
                            y = y / factor

                            ' The abscissa is applied along the baseline angle and the ordinate at
                            ' that angle plus a quarter turn, so the ordinate runs perpendicular
                            ' to the baseline (baseline angle 0 gives ordinate direction π/2).
                            Dim PtTmp As Geometry.Point3d = TORTERIOAcTools.getPolarPoint(basePoint, x, angle)
                            Dim PtNeu As Geometry.Point3d = TORTERIOAcTools.getPolarPoint(PtTmp, y, angle + 0.5 * Math.PI)

                            ' Each coordinate pair inserts one block on the current layer name
                            ' property.
                            Call AcadInsertSimulate(blockname, False, PtNeu, True, pObjLayerName)
                        Else
                            continueLoop = False
                        End If
                    Else
                        continueLoop = False
                    End If

                Loop
            End If

            Return OK

        End Function

        ''' <summary>
        ''' Persists the next point number, layer name and block name as defaults; a failure is only
        ''' logged.
        ''' </summary>
        Public Overloads Function saveAsDefaults() As Boolean
            Dim ret As Boolean
            Dim OK As Boolean = False
            Try
                My.Settings.AppForm_Point_VorgabePNR = pPnrNext
                My.Settings.HMapAG_BlockInsert_LayerNameDefault = pObjLayerName
                My.Settings.HMapAG_BlockInsert_BlocknameDefault = pObjBlockName
                My.Settings.Save()
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Unless only the command name is to be updated, binds this object to the grid so its
        ''' attributed properties appear; the command name is refreshed in both cases.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            If Not updateCommandNameOnly Then pPG.SelectedObject = Me
            Call setCommandName()
            Dim OK As Boolean
            Return OK
        End Function
    End Class
#End Region

    ''' <summary>
    ''' Has no editable values; the grid shows only the Info text and starting the command jumps to
    ''' the import/export palette.
    ''' </summary>
    Public Class AGPunktImport
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Passed to both base constructors as the command name.
        ''' </summary>
        Const thisCommandName As String = "AG_POINTSIMPORT"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        ''' <summary>
        ''' Read-only, so the grid shows it as a hint and offers nothing to edit.
        ''' </summary>
        <DisplayName("Info"),
         Description("Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"),
         Category("Info")>
        Public ReadOnly Property Info As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"
            End Get
        End Property

        Public Function startCommand() As Boolean
            ' Import and export both open the same palette tab.
            HMapLoad.HMapCommands.activatePaletteTab(HMapLoad.pHMapAsciiInOutUI_Index)
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            If Not updateCommandNameOnly Then pPG.SelectedObject = Me
            Call setCommandName()
            Dim OK As Boolean
            Return OK
        End Function

    End Class

    ''' <summary>
    ''' Same behaviour as AGPunktImport under its own command name.
    ''' </summary>
    Public Class AGPunktExport
        Inherits HMapClassBaseAG

        Const thisCommandName As String = "AG_POINTSEXPORT"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        <DisplayName("Info"),
         Description("Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"),
         Category("Info")>
        Public ReadOnly Property Info As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"
            End Get
        End Property

        Public Function startCommand() As Boolean
            HMapLoad.HMapCommands.activatePaletteTab(HMapLoad.pHMapAsciiInOutUI_Index)
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            If Not updateCommandNameOnly Then pPG.SelectedObject = Me
            Call setCommandName()
            Dim OK As Boolean
            Return OK
        End Function
    End Class

#Region "Punkt-Klasse Filter"
    ''' <summary>
    ''' Selects HMap point blocks in the active drawing by layer name, block name, point-number
    ''' range and height range; tests run in that order and each only if all earlier ones passed.
    ''' </summary>
    Public Class AGPunktFilter
        Inherits HMapClassBaseAG

        Const thisCommandName As String = "AG_POINTSFILTER"


        ''' <summary>
        ''' Point numbers are kept as entered text and converted to sort strings only when the
        ''' filter runs.
        ''' </summary>
        Private pPNRfrom As String
        Private pPNRto As String
        Private pELEVfrom As Double
        Private pELEVto As Double

        Private pLayerNameFilter As String
        Private pBlockNameFilter As String

        ''' <summary>
        ''' Both constructors load the same last-used filter values, so a new setting must be added
        ''' to both.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pPNRfrom = My.Settings.HMapAG_PointFilter_PNRfrom
            pPNRto = My.Settings.HMapAG_PointFilter_PNRto
            pELEVfrom = My.Settings.HMapAG_PointFilter_ELEVfrom
            pELEVto = My.Settings.HMapAG_PointFilter_ELEVto

            pLayerNameFilter = My.Settings.HMapAG_PointFilter_LayerNameFilter
            pBlockNameFilter = My.Settings.HMapAG_PointFilter_BlockNameFilter

        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pPNRfrom = My.Settings.HMapAG_PointFilter_PNRfrom
            pPNRto = My.Settings.HMapAG_PointFilter_PNRto
            pELEVfrom = My.Settings.HMapAG_PointFilter_ELEVfrom
            pELEVto = My.Settings.HMapAG_PointFilter_ELEVto

            pLayerNameFilter = My.Settings.HMapAG_PointFilter_LayerNameFilter
            pBlockNameFilter = My.Settings.HMapAG_PointFilter_BlockNameFilter
        End Sub

        ''' <summary>
        ''' No validation here; the value is interpreted only by PnrToSortStr when the filter runs.
        ''' </summary>
        <DisplayName("PNR von"),
         Description("Filter nach Punktnummer - Startwert"),
         Category("Punktfilter")>
        Public Property PNRfrom As String
            Get
                Return pPNRfrom
            End Get
            Set(ByVal value As String)
                pPNRfrom = value
            End Set
        End Property
        <DisplayName("PNR bis"),
         Description("Filter nach Punktnummer - Endwert"),
         Category("Punktfilter")>
        Public Property PNRto As String
            Get
                Return pPNRto
            End Get
            Set(ByVal value As String)
                pPNRto = value
            End Set
        End Property

        ''' <summary>
        ''' When "von" equals "bis" the height test is switched off entirely.
        ''' </summary>
        <DisplayName("HÖHE von"),
     Description("Filter nach Höhe - Startwert"),
     Category("Punktfilter")>
        Public Property ELEVfrom As Double
            Get
                Return pELEVfrom
            End Get
            Set(ByVal value As Double)
                pELEVfrom = value
            End Set
        End Property
        <DisplayName("HÖHE bis"),
         Description("Filter nach Höhe - Endwert"),
         Category("Punktfilter")>
        Public Property ELEVto As Double
            Get
                Return pELEVto
            End Get
            Set(ByVal value As Double)
                pELEVto = value
            End Set
        End Property


        ''' <summary>
        ''' A blank value is treated as "*" when the filter runs, which matches every layer.
        ''' </summary>
        <DisplayName("Layername-Filter"),
         Description("Filter für Layername, WildChar * und ? zulässig (z.B. 'VERM_*' bedeutet alle Layer, welche mit 'VERM_' beginnen und dann beliebige Zeichen enthalten können)"),
         Category("Punktfilter")>
        Public Property Layerfilter() As String
            Get
                Return pLayerNameFilter
            End Get
            Set(ByVal value As String)
                pLayerNameFilter = value
            End Set
        End Property

        ''' <summary>
        ''' Matched against the block name, with the same wildcard and blank-value rules as the
        ''' layer filter.
        ''' </summary>
        <DisplayName("Blockname-Filter"),
         Description("Filter für Layername, WildChar * und ? zulässig (z.B. 'VERM_*' bedeutet alle Layer, welche mit 'VERM_' beginnen und dann beliebige Zeichen enthalten können)"),
         Category("Punktfilter")>
        Public Property Blockfilter() As String
            Get
                Return pBlockNameFilter
            End Get
            Set(ByVal value As String)
                pBlockNameFilter = value
            End Set
        End Property

        ''' <summary>
        ''' Snapshots the message log, locks the document and reads the blocks inside a transaction,
        ''' collects matching ObjectIds and makes them the implied selection. The transaction is
        ''' only disposed and never committed, since nothing is changed.
        ''' </summary>
        Public Function startCommand() As Boolean


            Dim OK As Boolean

            ' Later compared against the newest message ID to tell whether this run produced any
            ' messages.
            Dim lastMesID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)

            Dim AcDocument As Document = Nothing
            Dim AcDocumentLock As DocumentLock = Nothing
            Dim Trans As Transaction = Nothing
            Try
                AcDocument = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                ' Without a database nothing is filtered and the method returns False.
                If AcDocument.Database IsNot Nothing Then
                    AcDocumentLock = AcDocument.LockDocument
                    Trans = AcDocument.Database.TransactionManager.StartTransaction

                    ' Filterwerte übernehmen
                    Dim sortStringStart As String = HMapBlock.PnrToSortStr(pPNRfrom)
                    ' Range bounds are compared in the sort-string form produced by PnrToSortStr,
                    ' the same form the blocks expose as PNrSortStr.
                    Dim sortStringEnd As String = HMapBlock.PnrToSortStr(pPNRto)
                    Dim ELEVstart As Double = pELEVfrom
                    Dim ELEVend As Double = pELEVto

                    ' Equal bounds, including both empty, disable the point-number test, e.g.
                    ' "100" to "100" lets every point pass rather than only 100.
                    Dim pnrRange As Boolean = pPNRfrom <> pPNRto
                    ' Same rule for heights, e.g. 0 to 0 applies no height filter.
                    Dim elevRange As Boolean = pELEVfrom <> pELEVto

                    Dim layerFilter As String = pLayerNameFilter
                    ' Mapping blank to "*" lets the checks below skip matching entirely.
                    If String.IsNullOrWhiteSpace(layerFilter) Then layerFilter = "*"
                    Dim blockFilter = pBlockNameFilter
                    If String.IsNullOrWhiteSpace(blockFilter) Then blockFilter = "*"

                    Dim newCollIDs As New ObjectIdCollection

                    ' alle HMap Punkte erfassen
                    Dim coll As Collection = getPointsCollection(Trans)

                    ' The empty-case message also advances the message log, so defaults are not
                    ' saved for that run.
                    If Not coll Is Nothing AndAlso coll.Count > 0 Then
                        For Each lBlock As HMapObjects.HMapBlock In coll
                            ' Feldwerte aus Block-Attributen holen
                            lBlock.getCacheData(Trans)

                            ' OKok carries the result through the chain; the first failing test
                            ' stops the later ones.
                            Dim OKok As Boolean = True
                            If OKok Then
                                ' Layer-Filter anwenden ?
                                If layerFilter <> "*" Then
                                    OKok = stringMatches(lBlock.LayerName, layerFilter)
                                End If
                            End If

                            If OKok Then
                                ' Block-Filter anwenden ?
                                If blockFilter <> "*" Then
                                    OKok = stringMatches(lBlock.BlockName, blockFilter)
                                End If
                            End If

                            ' Testen ob in PNR-Bereich liegt, falls zu testen (z.B. Bereich 01-1000 gewählt)
                            If OKok Then
                                If pnrRange Then
                                    ' PNR-Range verwendet !
                                    Dim curStr As String = lBlock.PNrSortStr
                                    ' Both bounds are inclusive and the comparison is a string
                                    ' comparison of the sort strings.
                                    OKok = (curStr >= sortStringStart AndAlso curStr <= sortStringEnd)
                                End If
                            End If

                            If OKok Then
                                ' Testen ob in HÖHEN-Bereich liegt, falls zu testen
                                If elevRange Then
                                    ' Blocks without a height value keep their earlier result, so
                                    ' they pass the height test.
                                    If lBlock.includes_HOEHE Then
                                        ' HÖHEN-Range verwendet und vorhanden !
                                        OKok = (lBlock.PntZ >= ELEVstart AndAlso lBlock.PntZ <= ELEVend)
                                    End If
                                End If
                            End If

                            If OKok Then newCollIDs.Add(lBlock.ObjID)

                        Next
                    Else
                        TORTERIOMessaging.MessageAdd2("Keine HMap-Symbole für Filter in der aktuellen DWG gefunden", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    End If

                    ' The array is sized from the count, so with no matches the selection call is
                    ' skipped.
                    If newCollIDs.Count > 0 Then
                        ' Alle selektieren
                        Dim ary(newCollIDs.Count - 1) As ObjectId
                        newCollIDs.CopyTo(ary, 0)
                        AcDocument.Editor.SetImpliedSelection(ary)
                    End If
                    AcDocument.Editor.UpdateScreen()
                    OK = True

                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Finally
                ' Disposed in reverse order of acquisition: transaction first, then the document
                ' lock, also when an exception occurred.
                If Trans IsNot Nothing Then Trans.Dispose() : Trans = Nothing
                If AcDocumentLock IsNot Nothing Then AcDocumentLock.Dispose() : AcDocumentLock = Nothing
            End Try
            ' Shows only messages created during this run; filter values are saved as defaults
            ' only when there were none.
            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > lastMesID Then
                TORTERIOMessaging.MessagesShow(lastMesID, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            Else
                Call saveAsDefaults()
            End If

            Return OK
        End Function
        ''' <summary>
        ''' Writes all six filter values to the settings so the constructors restore them next time.
        ''' </summary>
        Public Overloads Function saveAsDefaults() As Boolean
            Dim ret As Boolean
            Dim OK As Boolean = False
            Try
                My.Settings.HMapAG_PointFilter_PNRfrom = pPNRfrom
                My.Settings.HMapAG_PointFilter_PNRto = pPNRto
                My.Settings.HMapAG_PointFilter_ELEVfrom = pELEVfrom
                My.Settings.HMapAG_PointFilter_ELEVto = pELEVto
                My.Settings.HMapAG_PointFilter_LayerNameFilter = pLayerNameFilter
                My.Settings.HMapAG_PointFilter_BlockNameFilter = pBlockNameFilter

                My.Settings.Save()
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
            Return ret
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            If Not updateCommandNameOnly Then pPG.SelectedObject = Me
            Call setCommandName()
            Dim OK As Boolean
            Return OK
        End Function

#Region "stringMatches"
        ''' <summary>
        ''' Case-insensitive comparison: if the pattern holds * or ?, VB Like is used, e.g.
        ''' "verm_punkte" matches "VERM_*"; otherwise the strings must be equal, so a pattern such
        ''' as "A#" without * or ? is compared literally.
        ''' </summary>
        Private Function stringMatches(ByRef Str1 As String, ByVal Str2 As String) As Boolean
            Dim ret As Boolean = False
            If Str2.Contains("*") OrElse Str2.Contains("?") Then
                ret = Str1.ToUpper Like Str2.ToUpper
            Else
                ret = (Str1.ToUpper = Str2.ToUpper)
            End If
            Return ret
        End Function

#End Region
    End Class

#End Region

    Partial Public Class AGBlockRotate

        Inherits HMapClassBaseAG

        Const thisCommandName As String = "AG_BLOCKROTATE"

        ''' <summary>
        ''' Seeded from the settings by both constructors.
        ''' </summary>
        Private pRotAngleDeg As Double
        Private pRotAngleIsRelative As Boolean
        Private pRotType As String

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pRotAngleDeg = My.Settings.HMapAG_BlockRotate_AngleDeg
            pRotAngleIsRelative = My.Settings.HMapAG_BlockRotate_AngleIsRelative
            pRotType = My.Settings.HMapAG_BlockRotate_RotType
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pRotAngleDeg = My.Settings.HMapAG_BlockRotate_AngleDeg
            pRotAngleIsRelative = My.Settings.HMapAG_BlockRotate_AngleIsRelative
            pRotType = My.Settings.HMapAG_BlockRotate_RotType
        End Sub

        ''' <summary>
        ''' Value in degrees; the grid edits it through AcGetAngleConverter as its UITypeEditor.
        ''' </summary>
        <DisplayName("Winkel"),
         Description("Drehwinkel (Angabe in Grad/360 basiert)"),
         Category("Punkt-/Block-Drehen"),
         Editor(GetType(AcGetAngleConverter), GetType(UITypeEditor))>
        Public Property RotAngleDeg() As Double
            Get
                Return pRotAngleDeg
            End Get
            Set(ByVal Value As Double)
                pRotAngleDeg = Value
            End Set
        End Property

        ''' <summary>
        ''' True adds the angle to the block's current rotation, False assigns it as the block's
        ''' rotation.
        ''' </summary>
        <DisplayName("Winkel ist Relativangabe"),
         Description("Drehwinkel ist 'relativ' zu aktueller Drehung (weitergedreht um obige Angabe) oder 'absolut' ... Block bekommt diesen Winkel zugewiesen."),
         Category("Punkt-/Block-Drehen")>
        Public Property RotAngleIsRelativ() As Boolean
            Get
                Return pRotAngleIsRelative
            End Get
            Set(ByVal Value As Boolean)
                pRotAngleIsRelative = Value
            End Set
        End Property


        ''' <summary>
        ''' Kept as plain text; RotateTypeConverter supplies the values the grid offers.
        ''' </summary>
        <DisplayName("Drehung-Typ"),
         Description("Drehung-Typ Auswahl (ganze Block, nur Attribute, nur Symbol)"),
         Category("Punkt-/Block-Drehen"),
         TypeConverter(GetType(RotateTypeConverter))>
        Public Property RotType() As String
            Get
                Return pRotType
            End Get
            Set(ByVal Value As String)
                pRotType = Value
            End Set
        End Property

    End Class

End Class
