' Defines nested command classes derived from HMapClassBaseAG. Each passes a fixed command name to
' the base constructor and fills the shared property grid through setPropertyGridContent, either
' with itself or with a detail object. The underline routine works inside a caller's open
' transaction. It measures text, multiline text or single-line attributes with their rotation
' removed, draws one or two lines below the bottom edge, then rotates those lines back to match
' the text. The startCommand methods share one pattern: they take a snapshot of the last message
' id, run the work inside Try/Catch, release any transaction and lock in Finally, and then show
' only the messages logged after the snapshot. The 3D-from-2D command reads four defaults from
' My.Settings, lets the grid edit them and writes them back.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Microsoft.VisualBasic.Collection
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOStringLib
Imports HMapDGM
Imports TORTERIO.TORTERIOTools.xData
Imports TORTERIO.TORTERIOTools.TORTERIOTtemp
Imports TORTERIO.TORTERIOTools.TORTERIOConv
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.TORTERIOAcPoint
Imports TORTERIO.TORTERIOTools.TORTERIOAin
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.SketchGrid
Imports TORTERIO.HMap.AppGlobal
Imports TORTERIO.HMap.HMapClassesAG
Imports Bricscad.ApplicationServices
Imports Document = Bricscad.ApplicationServices.Document
Imports DocumentLock = Bricscad.ApplicationServices.DocumentLock

Partial Public Class HMapClassesAG
    Partial Public Class AGTextUnderline
        Inherits HMapClassBaseAG

        ' ----------------------------------------------------------------------
        '
        ' ----------------------------------------------------------------------
        Private Function doUnderline(ByRef TrAct As Transaction, _
                            ByVal ObjID As ObjectId) As Boolean

            ' Starts True and turns False only for an invalid or erased id. Empty text, an
            ' unsupported entity type and a multiline attribute all still return True.
            Dim rc As Boolean = True

            ' These checks come before GetObject, so a stale id never reaches TrAct.GetObject.
            If Not ObjID.IsValid Then
                ' ObjectId nicht gültig
                rc = False
            ElseIf ObjID.IsErased Then
                'objektId wurde gelöscht
                rc = False
            Else
                'Entity, BlockRecord öffnen

                Dim Entity As Entity = CType(TrAct.GetObject(ObjID, OpenMode.ForRead), Entity)
                ' The new lines go into the record given by the entity's BlockId, so they land in
                ' the same space or block definition as the source text. Opening it ForWrite is
                ' required before AppendEntity.
                Dim BlockRecord As BlockTableRecord = CType(TrAct.GetObject(Entity.BlockId, OpenMode.ForWrite), BlockTableRecord)

                ' The DXF class name picks the branch without opening the entity as a specific
                ' type first.
                If ObjID.ObjectClass.DxfName = "TEXT" Then


                    Dim DBText As DBText = CType(Entity, DBText)

                    If String.IsNullOrEmpty(DBText.TextString) Then
                        'kein Text, nix zu tun!
                    Else
                        ' A clone is measured instead of the original, so setting its rotation to
                        ' 0 never changes the drawing's text.
                        Dim DBText2 As DBText = CType(DBText.Clone, DBText)
                        DBText2.Rotation = 0.0

                        ' With rotation 0 the extents box follows the text baseline direction. Its
                        ' bottom edge, from MinPoint.X to MaxPoint.X at MinPoint.Y, becomes the
                        ' underline.
                        Dim Extents As Extents3d = DBText2.GeometricExtents
                        Dim aLine As New Line(New Point3d(Extents.MinPoint.X, Extents.MinPoint.Y, 0), _
                                              New Point3d(Extents.MaxPoint.X, Extents.MinPoint.Y, 0))
                        aLine.LayerId = Entity.LayerId
                        aLine.TransformBy(Matrix3d.Displacement(New Vector3d(0, -(DBText.Height * 0.15), 0)))
                        ' The horizontal line is rotated by the original text rotation about the
                        ' point returned by getTextPositionPoint2. This restores the text's slant,
                        ' and the shift made before it ends up perpendicular to the text.
                        aLine.TransformBy(Matrix3d.Rotation(DBText.Rotation, Vector3d.ZAxis, TORTERIOAcTools.getTextPositionPoint2(DBText)))

                        BlockRecord.AppendEntity(aLine)
                        ' The line is added to the transaction and the record, but it stays in the
                        ' database only if the caller commits TrAct.
                        TrAct.AddNewlyCreatedDBObject(aLine, True)
                        aLine.Draw()
                        ' When pTextUnderlineDouble is set, a second line is built from the same
                        ' extents with twice the offset, giving a double underline.
                        If pTextUnderlineDouble Then
                            Dim aLine2 As New Line(New Point3d(Extents.MinPoint.X, Extents.MinPoint.Y, 0), _
                                                  New Point3d(Extents.MaxPoint.X, Extents.MinPoint.Y, 0))
                            aLine2.LayerId = Entity.LayerId
                            aLine2.TransformBy(Matrix3d.Displacement(New Vector3d(0, -(DBText.Height * 0.3), 0)))
                            aLine2.TransformBy(Matrix3d.Rotation(DBText.Rotation, Vector3d.ZAxis, TORTERIOAcTools.getTextPositionPoint2(DBText)))

                            BlockRecord.AppendEntity(aLine2)
                            TrAct.AddNewlyCreatedDBObject(aLine2, True)
                            aLine2.Draw()
                        End If
                        ' The clone was never added to the database, so it is disposed here.
                        DBText2.Dispose()
                        DBText2 = Nothing
                    End If
                    System.Diagnostics.Debug.Print("")


                ElseIf ObjID.ObjectClass.DxfName = "MTEXT" Then

                    Dim MText As MText = CType(Entity, MText)

                    If String.IsNullOrEmpty(MText.Text) Then
                        'kein Text, nix zu tun!
                    Else
                        Dim MText2 As MText = CType(MText.Clone, MText)
                        ' For MText the clone is turned back by its own rotation about Location
                        ' instead of having its rotation set to zero. The same Location then
                        ' serves as the pivot for rotating the lines back.
                        MText2.TransformBy(Matrix3d.Rotation(-MText.Rotation, Vector3d.ZAxis, MText.Location))

                        ' After the counter-rotation these extents are aligned with the text
                        ' direction. For example, text at 90 degrees yields a box whose bottom
                        ' edge, once rotated back, runs along the text.
                        Dim Extents As Extents3d = MText2.GeometricExtents
                        Dim aLine As New Line(New Point3d(Extents.MinPoint.X, Extents.MinPoint.Y, 0), _
                                              New Point3d(Extents.MaxPoint.X, Extents.MinPoint.Y, 0))
                        aLine.LayerId = Entity.LayerId
                        ' MText uses TextHeight for the offset, 15 percent for the first line and
                        ' 30 percent for the second.
                        aLine.TransformBy(Matrix3d.Displacement(New Vector3d(0, -(MText.TextHeight * 0.15), 0)))
                        aLine.TransformBy(Matrix3d.Rotation(MText.Rotation, Vector3d.ZAxis, MText.Location))

                        BlockRecord.AppendEntity(aLine)
                        TrAct.AddNewlyCreatedDBObject(aLine, True)
                        aLine.Draw()
                        If pTextUnderlineDouble Then
                            Dim aLine2 As New Line(New Point3d(Extents.MinPoint.X, Extents.MinPoint.Y, 0), _
                                                  New Point3d(Extents.MaxPoint.X, Extents.MinPoint.Y, 0))
                            aLine2.LayerId = Entity.LayerId
                            aLine2.TransformBy(Matrix3d.Displacement(New Vector3d(0, -(MText.TextHeight * 0.3), 0)))
                            aLine2.TransformBy(Matrix3d.Rotation(MText.Rotation, Vector3d.ZAxis, MText.Location))

                            BlockRecord.AppendEntity(aLine2)
                            TrAct.AddNewlyCreatedDBObject(aLine2, True)
                            aLine2.Draw()
                        End If

                        MText2.Dispose()
                        MText2 = Nothing
                    End If

                ElseIf ObjID.ObjectClass.DxfName = "ATTRIB" Then
                    Dim ARef As AttributeReference = CType(Entity, AttributeReference)
                    ' Multiline attributes only produce a message, and no line is drawn.
                    If ARef.IsMTextAttribute Then
                        AcSendMessage("Mehrzeilige Attribute (noch) nicht unterstützt.", True, False, True)
                    Else
                        Dim ARef2 As AttributeReference = CType(ARef.Clone, AttributeReference)
                        ' Attributes follow the same approach as single-line text: a zero-rotation
                        ' clone for the extents, then rotation about getTextPositionPoint2 of the
                        ' original attribute.
                        ARef2.Rotation = 0.0
                        Dim Extents As Extents3d = ARef2.GeometricExtents
                        Dim aLine As New Line(New Point3d(Extents.MinPoint.X, Extents.MinPoint.Y, 0),
                                                  New Point3d(Extents.MaxPoint.X, Extents.MinPoint.Y, 0))

                        aLine.LayerId = Entity.LayerId
                        aLine.TransformBy(Matrix3d.Displacement(New Vector3d(0, -(ARef.Height * 0.15), 0)))
                        aLine.TransformBy(Matrix3d.Rotation(ARef.Rotation, Vector3d.ZAxis, TORTERIOAcTools.getTextPositionPoint2(ARef)))

                        BlockRecord.AppendEntity(aLine)
                        TrAct.AddNewlyCreatedDBObject(aLine, True)
                        aLine.Draw()
                        If pTextUnderlineDouble Then
                            Dim aLine2 As New Line(New Point3d(Extents.MinPoint.X, Extents.MinPoint.Y, 0),
                                                      New Point3d(Extents.MaxPoint.X, Extents.MinPoint.Y, 0))
                            aLine2.LayerId = Entity.LayerId
                            aLine2.TransformBy(Matrix3d.Displacement(New Vector3d(0, -(ARef.Height * 0.3), 0)))
                            aLine2.TransformBy(Matrix3d.Rotation(ARef.Rotation, Vector3d.ZAxis, TORTERIOAcTools.getTextPositionPoint2(ARef)))

                            BlockRecord.AppendEntity(aLine2)
                            TrAct.AddNewlyCreatedDBObject(aLine2, True)
                            aLine2.Draw()
                        End If

                        ARef2.Dispose()
                        ARef2 = Nothing
                    End If
                Else
                    'not supported
                End If


            End If

            ' Assigning to the function name sets the return value that the caller receives.
            doUnderline = rc
        End Function ' doUnderline

    
    End Class



    Public Class AGTextLesbar
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' The base constructor receives this name in both overloads, and setCommandName uses it.
        ''' </summary>
        Private Const thisCommandName As String = "AG_TEXTLESBAR"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        ''' <summary>
        ''' A read-only property gives the grid one visible entry, because the command itself has no
        ''' settings.
        ''' </summary>
        <DisplayName("Info"), _
            DescriptionAttribute("Keine Eigenschaften / Klick auf 'Start / OK'"), _
            CategoryAttribute("Info")> _
        Public ReadOnly Property Info() As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK'"
            End Get
        End Property

        Public Function startCommand() As Boolean
            Dim rc As Boolean

            ' Snapshot of the newest message id, so that only messages logged during this run are
            ' shown afterwards.
            Dim MsgIDanf As Long = MessagesLastID(MsgTypes.All)

            Dim Doc As Document = Nothing
            Dim DocLock As DocumentLock = Nothing
            Dim Trans As Transaction = Nothing

            Try

                Doc = Application.DocumentManager.MdiActiveDocument
                ' setTextLesbar does the actual work on the active document, and UpdateScreen then
                ' refreshes the view.
                setTextLesbar()
                Doc.Editor.UpdateScreen()
            Catch ex As Exception
                ' Exceptions become logged messages instead of propagating to the caller.
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex, MsgTypes.All, False, Nothing)
            Finally
                If Trans IsNot Nothing Then Trans.Dispose() : Trans = Nothing
                If DocLock IsNot Nothing Then DocLock.Dispose() : DocLock = Nothing
            End Try

            'Meldungen ausgeben
            If MessagesLastID(MsgTypes.All) > MsgIDanf Then MessagesShow(MsgIDanf, MsgTypes.All, Nothing, False, False)


            Return rc
        End Function

        Public Function saveAsDefaults() As Boolean
            Dim rc As Boolean
            Dim hasChanged As Boolean = False
            Try
            Catch ex As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, MsgTypes.All, False, Nothing)
            End Try
            Return rc
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            ' With updateCommandNameOnly True the grid keeps its current selection, and only the
            ' command name is refreshed.
            If Not updateCommandNameOnly Then pPG.SelectedObject = Me

            setCommandName()

        End Function


    End Class

    Public Class AGDraw3Dfrom2D
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_DRAW3DFROM2D"
        ''' <summary>
        ''' Fields are loaded from My.Settings when an instance is created, so each new command
        ''' object starts with the last saved values.
        ''' </summary>
        Private pLayerToUse As String = My.Settings.HMapAG_3Dfrom2D_Layer
        Private pEraseSource As Boolean = My.Settings.HMapAG_3Dfrom2D_EraseSource
        ''' <summary>
        ''' The comments on these two settings give their unit as metres.
        ''' </summary>
        Private pSegDist As Double = My.Settings.ProjectTo3DSegmentionDist 'm
        Private pTolerance As Double = My.Settings.ProjectTo3DTolerance 'm

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub


        <DisplayName("Layer"), _
            Description("Layer für 3D-Poly"), _
            CategoryAttribute("3D von 2D"), _
            TypeConverterAttribute(GetType(LayerToUseTypeConverter))> _
        Public Property LayerToUse() As String
            Get
                Return pLayerToUse
            End Get
            Set(ByVal value As String)
                pLayerToUse = value
            End Set
        End Property

        <DisplayName("Löschen Original"), _
            Description("Quellelement löschen nach Erzeugung der 3D-Poly"), _
            CategoryAttribute("3D von 2D")> _
        Public Property EraseSource() As Boolean
            Get
                Return pEraseSource
            End Get
            Set(ByVal value As Boolean)
                pEraseSource = value
            End Set
        End Property

        <DisplayName("Segmentierung"), _
            Description("Distanz Segmentierung von Bögen (in Linienzug) für Punktverbindungen"), _
            CategoryAttribute("3D von 2D")> _
        Public Property SegDist() As Double
            Get
                Return pSegDist
            End Get
            Set(ByVal value As Double)
                ' A value of zero or less is rejected with a message box, and the previous
                ' segmentation distance is kept.
                If value <= 0.0 Then
                    MsgBox("Wert für 'Segmentierung' muss > 0.00 sein")
                Else
                    pSegDist = value
                End If
            End Set
        End Property

        <DisplayName("Toleranz"), _
            Description("Toleranz für Abstand zwischen Linienzug und Vermessungpunkten für Höhenauswertung"), _
            CategoryAttribute("3D von 2D")> _
        Public Property Tolerance() As Double
            Get
                Return pTolerance
            End Get
            Set(ByVal value As Double)
                ' Zero is accepted as a tolerance, while negative values are rejected and the old
                ' value is kept.
                If value < 0.0 Then
                    MsgBox("Wert für 'Toleranz' muss >= 0.00 sein")
                Else
                    pTolerance = value
                End If
            End Set
        End Property

        Public Function startCommand() As Boolean
            Dim rc As Boolean

            Dim MsgIDanf As Long = MessagesLastID(MsgTypes.All)

            Dim Doc As Document = Nothing
            Dim DocLock As DocumentLock = Nothing
            Dim Trans As Transaction = Nothing

            Try
                'save settings 
                saveAsDefaults()

                Doc = Application.DocumentManager.MdiActiveDocument
                ' The document is locked before the transaction starts. Finally disposes the
                ' transaction first and the lock second.
                DocLock = Doc.LockDocument
                Trans = Doc.Database.TransactionManager.StartTransaction()

                ' The flag passed on is True exactly when the grid value is "SourceLayer".
                ' "CurrentLayer" or any other string gives False.
                Dim useCurrentLayer As Boolean = pLayerToUse = "SourceLayer"

                ' Commit happens only when projectPolyTo3D reports success. Otherwise the
                ' transaction is disposed in Finally without a commit, so its changes are
                ' discarded.
                If projectPolyTo3D(Doc, Trans, useCurrentLayer, pEraseSource, pTolerance, pSegDist) Then
                    Trans.Commit()
                End If


            Catch ex As Exception
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex, MsgTypes.All, False, Nothing)
            Finally
                If Trans IsNot Nothing Then Trans.Dispose() : Trans = Nothing
                If DocLock IsNot Nothing Then DocLock.Dispose() : DocLock = Nothing
            End Try

            'Meldungen ausgeben
            If MessagesLastID(MsgTypes.All) > MsgIDanf Then
                ' New messages are shown. When there are none, the settings are saved again in the
                ' Else branch.
                MessagesShow(MsgIDanf, MsgTypes.All, Nothing, False, False)
            Else
                ' bei hier nur Meldungen bei Fehlern oder Warnungen
                saveAsDefaults()
            End If

            Return rc
        End Function

        ''' <summary>
        ''' Writes all four fields to the user settings and calls Save. A failure is logged as a
        ''' message and is not thrown.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim rc As Boolean
            Dim hasChanged As Boolean = False
            Try
                'add stuff to be saved as default
                My.Settings.HMapAG_3Dfrom2D_Layer = pLayerToUse
                My.Settings.HMapAG_3Dfrom2D_EraseSource = pEraseSource

                My.Settings.ProjectTo3DSegmentionDist = pSegDist
                My.Settings.ProjectTo3DTolerance = pTolerance

                My.Settings.Save()
            Catch ex As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, MsgTypes.All, False, Nothing)
            End Try
            Return rc
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            If Not updateCommandNameOnly Then pPG.SelectedObject = Me

            setCommandName()

        End Function

        ' ----------------------------------------------------
        ' Converter class für CurrentLayer
        ' ----------------------------------------------------
        Public Class LayerToUseTypeConverter
            Inherits StringConverter

            ' Value To Use
            Private pValuesToUse As String() = {"CurrentLayer", "SourceLayer"}
            ' Value To Show in Property Grid
            Private pValuesToShow As String() = {"Aktueller Layer", "Layer Quellelement"}
            ' Collection for store values
            Private pColl As Microsoft.VisualBasic.Collection

            ' Return the Values
            Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                ' The grid's dropdown is built from the internal values, and ConvertTo turns each
                ' one into its display text. pValuesToUse and pValuesToShow are parallel arrays,
                ' so both must keep the same length and order.
                Return New StandardValuesCollection(pValuesToUse)
            End Function 'GetStandardValues

            Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function 'GetStandardValuesSupported

            ' Prevent Freeform Values
            Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                ' Returning True makes the grid offer only the dropdown entries, without free text
                ' input.
                Return True
            End Function 'GetStandardValuesExclusive

            ' convert into Value
            Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                'standard return
                Dim rtn As String = "CurrentLayer"
                Dim gefunden As Boolean = False

                ' Maps display text back to the stored value by index. For example, "Layer
                ' Quellelement" matches index 1 and returns "SourceLayer". Text that matches
                ' nothing falls back to "CurrentLayer".
                For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(i) = CType(value, String) Then
                        rtn = pValuesToUse(i).ToString()
                        gefunden = True
                        Exit For
                    End If
                Next
                Return rtn
            End Function


            ' convert into DisplayString
            Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                'standard return
                Dim rtn As String = ""
                Dim gefunden As Boolean = False

                For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    ' With Option Strict Off the comparison with the Object value is late-bound.
                    ' "CurrentLayer" yields "Aktueller Layer", an unknown value yields an empty
                    ' string, and a string is returned whatever destinationType asks for.
                    If pValuesToUse(i) = value Then
                        rtn = pValuesToShow(i)
                        gefunden = True
                        Exit For
                    End If
                Next

                Return rtn
            End Function

        End Class
    End Class

    Partial Public Class AGDgmCreate01
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_DGM"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            ' Both settings objects in the base are cleared, so this command starts without stored
            ' settings from an earlier call.
            pObjSettings_calledFromMenu = Nothing
            pObjSettings_calledFromSelectedObject = Nothing
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pObjSettings_calledFromMenu = Nothing
            pObjSettings_calledFromSelectedObject = Nothing
        End Sub

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            ' From the menu, the grid shows a new AGDgmDetail instead of this object. A call from
            ' a selected object leaves the grid unchanged. Any other source throws before
            ' setCommandName is reached.
            If pCalledFromMenu Then
                If Not updateCommandNameOnly Then pPG.SelectedObject = New AGDgmDetail(pPG)
            ElseIf pCalledFromSelectedObject Then
            Else
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If

            setCommandName()
        End Function

    End Class


    Public Class AGDgmBreaklineUpdate
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_DGMBREAKLINEUPDATE"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        <DisplayName("Info"), _
            DescriptionAttribute("Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"), _
            CategoryAttribute("Info")> _
        Public ReadOnly Property Info() As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"
            End Get
        End Property

        Public Function startCommand() As Boolean
            Dim rc As Boolean
            Dim MsgIDanf As Long = MessagesLastID(MsgTypes.All)

            Try
                ' No document lock or transaction is opened here. setDGMBreakLines is called
                ' directly, and its exceptions are logged.
                setDGMBreakLines()

            Catch ex As Exception
                MessageAdd2("unbekannter Fehler", ex, MsgTypes.All, False, Nothing)
            End Try

            ' The command prompt is sent whether or not setDGMBreakLines threw, before any
            ' messages are shown.
            AcSendCommandPrompt()

            'Meldungen ausgeben
            If MsgIDanf < MessagesLastID(MsgTypes.All) Then MessagesShow(MsgIDanf, MsgTypes.All, Nothing, False, False)

            Return rc
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            If Not updateCommandNameOnly Then pPG.SelectedObject = Me

            setCommandName()

        End Function

    End Class


    Partial Public Class AGProfileCreate
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_PROFILECREATE"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pObjSettings_calledFromMenu = Nothing
            pObjSettings_calledFromSelectedObject = Nothing
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pObjSettings_calledFromMenu = Nothing
            pObjSettings_calledFromSelectedObject = Nothing
        End Sub

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            If pCalledFromMenu Then
                ' Same dispatch as the DGM command: the menu path puts a new AGProfileDetail into
                ' the grid, the selected-object path does nothing, and any other source throws.
                If Not updateCommandNameOnly Then pPG.SelectedObject = New AGProfileDetail(pPG)
            ElseIf pCalledFromSelectedObject Then
            Else
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If

            setCommandName()
        End Function

    End Class

    Partial Public Class AGProfileMove
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_PROFILEMOVE"

        ''' <summary>
        ''' Only this two-argument constructor exists, so the base receives no calledFrom value from
        ''' this class.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

    End Class


End Class
