' Implements three property-grid commands that act on block references, plus the settings object
' for inserting points along a curve. The rotate and scale commands share one flow. They take the
' pickfirst set or, if that holds no blocks, prompt for INSERT entities. They then lock the
' document, change every chosen block inside one transaction, commit and redraw. Success is judged
' by whether the message log's last ID grew during the run: if it grew, the list is shown; if not,
' the current properties are written to My.Settings as next defaults. A UITypeEditor lets the grid
' take an angle from the drawing, and a StringConverter maps rotation-mode codes to German display
' labels.
Imports System.ComponentModel
Imports System.IO
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIODateTimeTools

Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports ACAD = Bricscad.ApplicationServices.Application
Imports System.Windows.Forms
Imports TORTERIO.HMap.HMapLoad
Imports System.ComponentModel.TypeConverter
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.Serialization.Formatters
Imports TORTERIO.ISHDBConn
Imports TORTERIO.HMap.HMapLoad.HMapCommands
Imports System.Drawing.Design
Imports System.Runtime.ExceptionServices
Imports TORTERIO.HMap.HMapLTDefinitions.typeStruct
Imports TORTERIO.HMap.modulHMapDataDef.HMapViewObjects

Imports TORTERIO.TORTERIOTypeDescriptor
Imports System.Diagnostics.Eventing.Reader

Imports TORTERIO.TORTERIODkmTools.TORTERIODkmManagement
Imports TORTERIO.TORTERIODkmTools.TORTERIODkmProperty
Imports TORTERIO.HMap.modHMBauung
Imports System.Collections.ObjectModel

Partial Public Class HMapClassesAG
    Partial Public Class AGBlockRotate
        Inherits HMapClassBaseAG

        ' Eigenschaften der Klasse
        ' Rotation Block

        Public Function startCommand() As Boolean
            'Aktion auslösen
            Dim messIDStart As Long = MessagesLastID()

            ' Declared outside the Try so the Finally block can dispose whatever was created, even
            ' when an exception stops the work halfway.
            Dim AcDoc As Document = Nothing
            Dim AcDocLock As DocumentLock = Nothing
            Dim AcTrans As Transaction = Nothing
            Try
                ' The command always works on the currently active drawing, whichever one has
                ' focus when the grid button is pressed.
                AcDoc = ACAD.DocumentManager.MdiActiveDocument
                If Not AcDoc.Database Is Nothing Then

                    ' Collects the ids to rotate; it is filled from the preselection first, and
                    ' the interactive prompt is used only when that yields nothing.
                    Dim selidClipObjs As New ObjectIdCollection
                    'zuerst am aktuellen Selection set
                    Dim preselSet As PromptSelectionResult = AcDoc.Editor.SelectImplied()
                    ' SelectImplied returns the pickfirst set; both the result and its Value are
                    ' checked because there may be no preselection at all.
                    If Not preselSet Is Nothing AndAlso Not preselSet.Value Is Nothing AndAlso preselSet.Value.GetObjectIds.Length > 0 Then
                        For Each eidsClip As ObjectId In preselSet.Value.GetObjectIds()
                            ' Keeps only valid, non-erased entities whose DXF class is INSERT, so
                            ' other preselected entities are dropped silently; three lines and two
                            ' blocks give two ids.
                            If eidsClip.IsValid AndAlso Not eidsClip.IsErased AndAlso eidsClip.ObjectClass.DxfName = "INSERT" Then
                                selidClipObjs.Add(eidsClip)
                            End If
                        Next
                    End If
                    ' The prompt appears only when the preselection produced zero usable blocks,
                    ' so a preselection of only lines still leads to the prompt.
                    If selidClipObjs.Count <= 0 Then
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                        'Falls nichts am selectionSet war
                        'oder nichts gewählt ist -> Selection Set anzeigen

                        Dim eSet As SelectionSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByObjectType(AcDoc.Editor, "INSERT", "*", True, True, "Blöcke für Drehung wählen: ")
                        ' Ids from the prompt pass the same INSERT filter as the preselected ones,
                        ' so both paths feed identical ids into the loop.
                        If Not eSet Is Nothing AndAlso eSet.GetObjectIds.Length > 0 Then
                            For Each eidsClip As ObjectId In eSet.GetObjectIds()
                                If eidsClip.IsValid AndAlso Not eidsClip.IsErased AndAlso eidsClip.ObjectClass.DxfName = "INSERT" Then
                                    selidClipObjs.Add(eidsClip)
                                End If
                            Next
                        End If
                    End If

                    ' When nothing was chosen or the prompt was cancelled, no lock or transaction
                    ' is created, and the command goes straight to the message-ID check.
                    If selidClipObjs.Count > 0 Then
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()

                        ' The lock is taken before the transaction and released after it in
                        ' Finally, so the document stays locked for the whole write.
                        AcDocLock = AcDoc.LockDocument()
                        AcTrans = AcDoc.Database.TransactionManager.StartTransaction()

                        For Each AcEid As ObjectId In selidClipObjs
                            ' GetObject returns a DBObject that is assigned to a BlockReference
                            ' without a cast; the INSERT filter above is what makes this
                            ' assignment hold.
                            Dim AcBRef As BlockReference = AcTrans.GetObject(AcEid, OpenMode.ForWrite)
                            Dim newRotateAngle As Double = 0.0
                            Dim rotateAngleDiff As Double = 0
                            ' Relative mode adds the property's degrees, converted to radians, to
                            ' the block's current angle: 30° on a block at 0.5 rad gives 0.5 +
                            ' 0.5236 = 1.0236 rad.
                            If pRotAngleIsRelative = True Then
                                newRotateAngle = AcBRef.Rotation + pRotAngleDeg / 180 * Math.PI
                                ' rotateAngleDiff is used only by the "AttOnly" case in relative
                                ' mode, where it equals pRotAngleDeg in radians.
                                rotateAngleDiff = newRotateAngle - AcBRef.Rotation
                            Else
                                ' Absolute mode ignores the current angle for the target: 90°
                                ' gives π/2 ≈ 1.5708 rad. The difference still uses it, so a block
                                ' at 0.5 rad gives 1.0708.
                                newRotateAngle = pRotAngleDeg / 180 * Math.PI
                                rotateAngleDiff = newRotateAngle - AcBRef.Rotation
                            End If
                            ' pRotType holds the internal codes supplied by RotateTypeConverter.
                            ' Any other value matches no case, leaves the block untouched, and the
                            ' transaction still commits.
                            Select Case pRotType
                                ' The target angle is absolute in both modes at this point,
                                ' because relative mode already added the current rotation.
                                Case "Block"
                                    ' ganzen Block
                                    'als Funktion (damit auch in Paperspace funktioniert)
                                    TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefRotation(AcTrans, AcBRef, newRotateAngle)

                                Case "AttOnly"
                                    'nur Attribute
                                    If Not AcBRef.AttributeCollection Is Nothing AndAlso AcBRef.AttributeCollection.Count > 0 Then
                                        ' Rotates the attributes about the insertion point and
                                        ' block normal while the block keeps its own rotation.
                                        ' Relative mode turns them by the difference; absolute
                                        ' mode turns each attribute from its own rotation to the
                                        ' target angle. Example: attribute at 10°, absolute target
                                        ' 90° gives a turn of 80°.
                                        Dim curAttMtrx As Matrix3d = CType(Matrix3d.Rotation(rotateAngleDiff, AcBRef.Normal, AcBRef.Position), Matrix3d)
                                        ' Each attribute reference is opened for write in the same
                                        ' transaction as its block, so all of them commit or roll
                                        ' back together.
                                        For Each eidsAtt As ObjectId In AcBRef.AttributeCollection
                                            If eidsAtt.IsValid AndAlso Not eidsAtt.IsErased Then
                                                Dim acAttRef As AttributeReference = AcTrans.GetObject(eidsAtt, OpenMode.ForWrite)
                                                ' Relative mode reuses the single matrix built
                                                ' before the loop. Absolute mode builds a new matrix
                                                ' per attribute, because each attribute starts from
                                                ' its own angle.
                                                If pRotAngleIsRelative = True Then
                                                    acAttRef.TransformBy(curAttMtrx)
                                                Else
                                                    acAttRef.TransformBy(Matrix3d.Rotation(newRotateAngle - acAttRef.Rotation, AcBRef.Normal, AcBRef.Position))
                                                End If
                                            End If
                                        Next
                                    End If

                                ' Setting Rotation directly turns only the block's own geometry.
                                ' Attribute references are separate entities and are not
                                ' transformed here, so they keep their angles and positions.
                                Case "SymbOnly"
                                    'nur Symbol
                                    AcBRef.Rotation = newRotateAngle

                            End Select

                        Next

                        ' The commit happens once after the loop. An exception on any block skips
                        ' it, and disposing the uncommitted transaction in Finally discards the
                        ' changes to every block.
                        AcTrans.Commit()
                        AcDoc.Editor.UpdateScreen()
                    End If


                End If
            Catch ex As System.Exception
                ' The exception is only logged. The resulting growth of the message log is what
                ' later triggers the error list and prevents the defaults from being saved.
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                ' The transaction is disposed before the lock, the reverse of the order in which
                ' they were created.
                If Not AcTrans Is Nothing Then
                    AcTrans.Dispose()
                    AcTrans = Nothing
                End If
                If Not AcDocLock Is Nothing Then
                    AcDocLock.Dispose()
                    AcDocLock = Nothing
                End If
            End Try

            'Kommando beendet
            'auf Erfolg oder Fehler prüfen
            Dim messIDEnd As Long = MessagesLastID()
            ' Any message added during the run counts as failure, including messages from helper
            ' calls. For example, a start ID of 42 and an end ID of 43 show the messages from 42
            ' on, and the defaults are not saved.
            If messIDEnd > messIDStart Then
                'Fehler aufgetreten -> Fehlerliste anzeigen
                MessagesShow(messIDStart, showDialog:=False)
            Else
                'alle Werte als Defaults sichern
                saveAsDefaults()
            End If

            Return False
        End Function
        ''' <summary>
        ''' Copies the angle, the relative flag and the rotation type into My.Settings and persists
        ''' them; a failure while saving is only logged.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim AllOK As Boolean = False
            Try
                'globale Vorgabewerte in den Settings speichern
                My.Settings.HMapAG_BlockRotate_AngleDeg = Me.pRotAngleDeg
                My.Settings.HMapAG_BlockRotate_AngleIsRelative = Me.pRotAngleIsRelative
                My.Settings.HMapAG_BlockRotate_RotType = Me.pRotType
                'alle Defaults sichern
                My.Settings.Save()

            Catch ex As System.Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
            End Try
        End Function

        ''' <summary>
        ''' With updateCommandNameOnly set, the grid keeps its current object and only the command
        ''' name is refreshed; otherwise this instance becomes the grid's selected object.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(updateCommandNameOnly As Boolean, Optional NewBlockName As String = "") As Boolean
            If Not updateCommandNameOnly Then
                pPG.SelectedObject = Me
            End If
            setCommandName()
        End Function
        ''' <summary>
        ''' Grid editor for the angle property. It asks for an angle in the drawing and returns it
        ''' in degrees, or the old value on cancel or error.
        ''' </summary>
        Public Class AcGetAngleConverter
            Inherits System.Drawing.Design.UITypeEditor

            ''' <summary>
            ''' Modal style makes the grid show an ellipsis button that calls EditValue.
            ''' </summary>
            Public Overrides Function GetEditStyle(Context As System.ComponentModel.ITypeDescriptorContext) _
                As System.Drawing.Design.UITypeEditorEditStyle

                Return UITypeEditorEditStyle.Modal

            End Function

            ''' <summary>
            ''' The incoming value is converted first, so every early exit returns the property's
            ''' previous number unchanged.
            ''' </summary>
            Public Overrides Function EditValue(Context As System.ComponentModel.ITypeDescriptorContext, Provider As System.IServiceProvider, Value As Object) As Object
                'Value enthält anfangs den "alten" Wert,
                'diesen mit neuem Wert überschreiben und dann retournieren
                Dim retDouble As Double = CDbl(Value)
                Try
                    ' The editor service is only checked for presence and is never used to show a
                    ' dialog; without it, the old value is returned.
                    Dim wfes As System.Windows.Forms.Design.IWindowsFormsEditorService =
                              CType(Provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)),
                              System.Windows.Forms.Design.IWindowsFormsEditorService)
                    If Not wfes Is Nothing Then

                        ' Winkel in der Zeichnung zeigen lassen
                        Dim AcDoc As Document = Nothing
                        ' The inner Try swallows editor failures, which leaves retDouble at the
                        ' old value instead of passing the error to the grid.
                        Try
                            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()

                            AcDoc = ACAD.DocumentManager.MdiActiveDocument
                            ' A cancelled or failed prompt gives a status other than OK, so
                            ' nothing is overwritten.
                            Dim ppdrAngle As PromptDoubleResult = AcDoc.Editor.GetAngle("Winkel zeigen: ")
                            If ppdrAngle.Status = PromptStatus.OK Then
                                'das ist ein gedrehter Winkel !!
                                'Rotation auf Zeichnungsrichtung und Nullrichtung zurück abziehen
                                Dim viewDirAngle As Double = AcDoc.Editor.GetCurrentView.ViewDirection.AngleOnPlane(New Plane())
                                ' AngleOnPlane against a default Plane measures the UCS X axis
                                ' inside the world XY plane. This is the UCS twist that is added
                                ' back to the picked angle.
                                Dim UCSAngle As Double = AcDoc.Editor.CurrentUserCoordinateSystem.CoordinateSystem3d.Xaxis.AngleOnPlane(New Plane())
                                Dim AngBaseAngle As Double = AcDoc.Database.Angbase
                                ' The picked value is taken as relative to UCS and ANGBASE and
                                ' turned into a world angle in degrees. For example, 0.5236 rad
                                ' with no UCS twist and ANGBASE 0 gives 30°, while ANGBASE π/2
                                ' gives 120°.
                                retDouble = (ppdrAngle.Value + UCSAngle + AngBaseAngle) * 180 / Math.PI
                            End If
                        Catch ex As System.Exception
                        End Try

                    End If

                Catch ex As System.Exception
                    ' The outer handler also restores the original value, for example when the
                    ' provider itself fails.
                    retDouble = CDbl(Value)
                End Try
                Return retDouble

            End Function

        End Class
        ' Dropdown mit vorgaben Blockrotation
        Public Class RotateTypeConverter
            Inherits System.ComponentModel.StringConverter

            ' Property

            Private pValuesToUse() As String = {"Block", "AttOnly", "SymbOnly"}
            ''' <summary>
            ''' Runs parallel to pValuesToUse: the label at each index belongs to the code at the
            ''' same index, so both arrays must keep the same length and order.
            ''' </summary>
            Private pValuesToShow() As String = {"Block als ganzes", "nur Attribute", "nur Symbol"}
            Private pColl As Collection

            ''' <summary>
            ''' Returning True makes the grid offer a dropdown built from GetStandardValues.
            ''' </summary>
            Public Overrides Function GetStandardValuesSupported(
                        ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' Exclusive means the user can only choose from the list, not type free text.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) _
                        As TypeConverter.StandardValuesCollection
                ' The grid receives the internal codes and shows each one through ConvertTo.
                Return New TypeConverter.StandardValuesCollection(pValuesToUse)
            End Function

            ' Von Anzeige-String in Ausgabewert konvertieren
            Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext,
                      ByVal culture As System.Globalization.CultureInfo,
                      ByVal value As Object) As Object
                ' Maps a display label back to its code, for example "nur Attribute" to "AttOnly".
                ' Text matching no label falls back to "Block".
                Dim retName As String = "Block"
                Dim bExists As Boolean = False
                'im Array mit Anzeige-Strings die Stelle finden und den Ausgabewert nehmen
                For ixVal As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(ixVal) = CStr(value) Then
                        retName = pValuesToUse(ixVal).ToString
                        bExists = True
                        Exit For
                    End If
                Next
                'Return the value.
                Return retName
            End Function

            'Von Ausgabewert in Anzeige-String konvertieren
            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext,
                      ByVal culture As System.Globalization.CultureInfo,
                      ByVal value As Object,
                      ByVal destinationType As System.Type) As Object
                ' Maps a code to its label, for example "SymbOnly" to "nur Symbol". An unknown
                ' value returns an empty string, and destinationType is not consulted.
                Dim retShowName As String = ""
                Dim bExist As Boolean = False
                'im Array mit Ausgabewerten die Stelle finden und den Anzeige-String nehmen
                For ixVal As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    ' Object is compared with String late-bound, so a code stored as a string
                    ' matches its array entry by text.
                    If pValuesToUse(ixVal) = value Then
                        retShowName = pValuesToShow(ixVal)
                        bExist = True
                        Exit For
                    End If
                Next
                Return retShowName
            End Function

        End Class
    End Class
    ''' <summary>
    ''' Scales the chosen block references. Blocks recognised as HMap symbols are changed through
    ''' their cached symbol data, and all other blocks are scaled through BlockRefScale.
    ''' </summary>
    Public Class AGBlockScale
        Inherits HMapClassBaseAG
        ''' <summary>
        ''' This name is handed to the base class by both constructors.
        ''' </summary>
        Const thisCommandName = "AG_BLOCKSCALE"

        ' Eigenschaften der Klasse
        ' Scale Block
        Private pScaleFactor As Double
        ''' <summary>
        ''' True multiplies the block's current scale by pScaleFactor; False assigns pScaleFactor as
        ''' the new scale.
        ''' </summary>
        Private pScaleFactorIsRelative As Boolean

        'Konstruktor immer oben (vor den Eigenschaften)
        ' ---------
        ' zuerst den Konstr. der von HMapClassBaseAG geerbt wird
        ' dabei Parameter sauber angeben !!

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            ' The base constructor must run first; the fields are then seeded from the values
            ' saved by the last successful run.
            MyBase.New(PG, TxtBox, thisCommandName)
            pScaleFactor = My.Settings.HMapAG_BlockScale_ScaleFactor
            pScaleFactorIsRelative = My.Settings.HMapAG_BlockScale_ScaleFactorIsRelative
        End Sub
        ''' <summary>
        ''' Same seeding as the other overload, but this one passes the caller's ValueSource to the
        ''' base class.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pScaleFactor = My.Settings.HMapAG_BlockScale_ScaleFactor
            pScaleFactorIsRelative = My.Settings.HMapAG_BlockScale_ScaleFactorIsRelative
        End Sub

        ' Scale Eigenschaften für Propertygrid mit Attributen dek. 
        '
        <System.ComponentModel.DisplayName("Skalierfaktor")>
        <System.ComponentModel.Description("Skalierfaktor für Block")>
        <System.ComponentModel.Category("Punkt-/Block-Skalieren")>
        Public Property ScaleFactor As Double
            Get
                Return pScaleFactor
            End Get
            Set(value As Double)
                'erst prüfen ob > 0.0
                If value <= 0 Then
                    ' Zero or negative input only raises a message box and keeps the previous
                    ' factor, so this setter never stores a non-positive value.
                    MsgBox("Wert 'Skalierfaktor' muss > 0.0 sein")
                Else
                    pScaleFactor = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The mode is read once per block in startCommand, so a change applies to the whole next
        ''' run.
        ''' </summary>
        <System.ComponentModel.DisplayName("Skalierfaktor ist Relativangabe")>
        <System.ComponentModel.Description("Skalierfaktor ist 'relativ' zu aktueller Skalierung (Multiplikator) oder 'absolut' ... Block bekommt diesen Skalierfaktor zugewiesen.")>
        <System.ComponentModel.Category("Punkt-/Block-Skalieren")>
        Public Property ScaleFactorIsRelativ As Boolean
            Get
                Return pScaleFactorIsRelative
            End Get
            Set(value As Boolean)
                pScaleFactorIsRelative = value
            End Set
        End Property


        '
        'Standardbefehl wenn in PropertyGrid "Start Command" gedrückt wurde
        '
        Public Function startCommand() As Boolean
            'Aktion auslösen
            Dim messIDStart As Long = MessagesLastID()

            Dim AcDoc As Document = Nothing
            Dim AcDocLock As DocumentLock = Nothing
            Dim AcTrans As Transaction = Nothing
            Try
                AcDoc = ACAD.DocumentManager.MdiActiveDocument
                If Not AcDoc.Database Is Nothing Then

                    ' The selection works exactly as in the rotation command: the pickfirst set
                    ' first, then a prompt, with only valid, non-erased INSERT entities kept.
                    Dim selidClipObjs As New ObjectIdCollection
                    'zuerst am aktuellen Selection set
                    Dim preselSet As PromptSelectionResult = AcDoc.Editor.SelectImplied()
                    If Not preselSet Is Nothing AndAlso Not preselSet.Value Is Nothing AndAlso preselSet.Value.GetObjectIds.Length > 0 Then
                        For Each eidsClip As ObjectId In preselSet.Value.GetObjectIds()
                            If eidsClip.IsValid AndAlso Not eidsClip.IsErased AndAlso eidsClip.ObjectClass.DxfName = "INSERT" Then
                                selidClipObjs.Add(eidsClip)
                            End If
                        Next
                    End If
                    If selidClipObjs.Count <= 0 Then
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                        'Falls nichts am selectionSet war
                        'oder nichts gewählt ist -> Selection Set anzeigen

                        Dim eSet As SelectionSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByObjectType(AcDoc.Editor, "INSERT", "*", True, True, "Blöcke für Skalierung wählen: ")
                        If Not eSet Is Nothing AndAlso eSet.GetObjectIds.Length > 0 Then
                            For Each eidsClip As ObjectId In eSet.GetObjectIds()
                                If eidsClip.IsValid AndAlso Not eidsClip.IsErased AndAlso eidsClip.ObjectClass.DxfName = "INSERT" Then
                                    selidClipObjs.Add(eidsClip)
                                End If
                            Next
                        End If
                    End If

                    If selidClipObjs.Count > 0 Then
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()

                        AcDocLock = AcDoc.LockDocument()
                        AcTrans = AcDoc.Database.TransactionManager.StartTransaction()

                        For Each AcEid As ObjectId In selidClipObjs
                            Dim AcBRef As BlockReference = AcTrans.GetObject(AcEid, OpenMode.ForWrite)
                            ' The decision is made by block name. Recognised HMap blocks keep
                            ' their scale in cache data, so they are not scaled geometrically
                            ' here.
                            If HMapSymbols.torteRioMapKnownBlock(AcBRef.Name) = True Then
                                'ist HMapObjekt -> mit hMapObject-Klasse arbeiten 
                                Dim ohpBlk As New HMapObjects.HMapBlock(AcBRef.ObjectId)
                                If Not ohpBlk Is Nothing Then
                                    ' Loading and saving use the same transaction as the rest of
                                    ' the loop, so the final commit or rollback covers the cached
                                    ' scale too.
                                    If ohpBlk.getCacheData(AcTrans) Then
                                        'Properties im Objekt updaten
                                        'hier scale Werte an neu skalierten Block zuweisen
                                        If pScaleFactorIsRelative = True Then
                                            ' "relativ" Scale wird mit aktuellem Scale Wert multipliziert
                                            ohpBlk.PntSymbScale = ohpBlk.PntSymbScale * pScaleFactor
                                        Else
                                            ' Skalierung wird direkt übernommen
                                            ohpBlk.PntSymbScale = pScaleFactor
                                        End If
                                        'die Cache Daten des neu skalierten Blocks werden geschrieben. 
                                        ohpBlk.saveCacheData(AcTrans, False)

                                    End If
                                End If

                            ElseIf pScaleFactorIsRelative = True Then
                                ' den relativen Scale mit dem aktuellen Scale multiplizieren
                                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefScale(AcTrans, AcBRef, (AcBRef.ScaleFactors.X * pScaleFactor))
                            Else
                                ' den neuen absoluten Scale Faktor auf den Block anwenden
                                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefScale(AcTrans, AcBRef, pScaleFactor)
                            End If
                        Next

                        AcTrans.Commit()
                        AcDoc.Editor.UpdateScreen()
                    End If


                End If
            Catch AcEx As Teigha.Runtime.Exception
                ' Teigha exceptions derive from System.Exception, so this handler must stay before
                ' the general one or it could never be reached.
                MessageAdd2("AutoCAD-Fehler aufgetreten:", AcEx)
            Catch ex As System.Exception
                MessageAdd2("Unbekannter Fehler aufgetreten:", ex)
            Finally
                If Not AcTrans Is Nothing Then
                    AcTrans.Dispose()
                    AcTrans = Nothing
                End If
                If Not AcDocLock Is Nothing Then
                    AcDocLock.Dispose()
                    AcDocLock = Nothing
                End If
            End Try

            'Kommando beendet
            'auf Erfolg oder Fehler prüfen
            Dim messIDEnd As Long = MessagesLastID()
            If messIDEnd > messIDStart Then
                'Fehler aufgetreten -> Fehlerliste anzeigen
                MessagesShow(messIDStart, showDialog:=False)
            Else
                'alle Werte als Defaults sichern
                If Not My.Settings.HMapAGSettingsNoSaveAsDefault Then
                    ' Unlike the rotation command, saving here can be switched off with
                    ' HMapAGSettingsNoSaveAsDefault, even after a run without errors.
                    saveAsDefaults()
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Persists the factor and its mode; a failure while saving is only logged.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim AllOK As Boolean = False
            Try
                'globale Vorgabewerte in den Settings speichern
                My.Settings.HMapAG_BlockScale_ScaleFactor = Me.pScaleFactor
                My.Settings.HMapAG_BlockScale_ScaleFactorIsRelative = Me.pScaleFactorIsRelative
                'alle Defaults sichern
                My.Settings.Save()

            Catch ex As System.Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
            End Try
        End Function

        ''' <summary>
        ''' With updateCommandNameOnly set, the grid keeps its current object and only the command
        ''' name is refreshed.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(updateCommandNameOnly As Boolean, Optional NewBlockName As String = "") As Boolean
            If Not updateCommandNameOnly Then
                pPG.SelectedObject = Me
            End If
            setCommandName()
        End Function


    End Class
    ''' <summary>
    ''' Grid front end for inserting points along a curve. When created from the menu, it puts a
    ''' fresh AGPunktDetail_Menu into the grid instead of itself.
    ''' </summary>
    Public Class AGBlockAlongCurve
        Inherits HMapClassBaseAG

        Const thisCommandName = "HMapPointAlongCurve"

        Private pObjSettings_calledFromMenu As AGPunktDetail_Menu = Nothing

        'Konstruktor immer oben (vor den Eigenschaften)
        ' ---------
        ' zuerst den Konstr. der von HMapClassBaseAG geerbt wird
        ' dabei Parameter sauber angeben !!

        ''' <summary>
        ''' Konstruktor beim Start (Neustart) der Klasse aufgerufen
        ''' </summary>
        ''' <param name="PG"></param>
        ''' <param name="TxtBox"></param>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub
        ''' <summary>
        ''' setPropertyGridContent an Objekt (standard und als HMapPointAlongCurve verwendet)
        ''' </summary>
        ''' <param name="updateCommandNameOnly"></param>
        ''' <returns></returns>
        Public Overrides Function setPropertyGridContent(updateCommandNameOnly As Boolean, Optional NewBlockName As String = "") As Boolean
            ' The menu path creates a new settings object on each full refresh. A supplied
            ' NewBlockName goes through the BlockName setter, which validates it and saves it to
            ' settings.
            If Me.pCalledFromMenu Then
                If Not updateCommandNameOnly Then
                    pPG.SelectedObject = New AGPunktDetail_Menu(pPG)
                    If Not String.IsNullOrEmpty(NewBlockName) Then
                        CType(pPG.SelectedObject, AGPunktDetail_Menu).BlockName = NewBlockName
                    End If
                End If

            ElseIf Me.pCalledFromSelectedObject Then
                'wird als Command gleich unten gesetzt
            Else
                ' A caller that is neither the menu nor a selected object gets an exception, and
                ' setCommandName is not reached.
                Throw New System.Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If
            setCommandName()

        End Function

        'Einstellungen Punktdetails für Menu (Vorgaben und Einstellungen)

        ''' <summary>
        ''' Private Fields für Auslösen der Menu Kommandos (Point Point with Details, ...)
        ''' - Layername
        ''' - Blockname
        ''' - Punktnummer
        ''' </summary>
        ''' <remarks></remarks>
        Public Class AGPunktDetail_Menu 'AG_POINTSDETAILS

            ''' <summary>
            ''' Kept so that startCommand can put this object back into the grid after the insert
            ''' has run.
            ''' </summary>
            Private pPG As PropertyGrid = Nothing

            'Eigenschaften zur Anzeige des Punktes (Punktnummer, ...)
            'Eigenschaften für Layer und Block
            'Eigenschaften für Punktnummer

            Private pObjLayerName As String = My.Settings.HMapAG_BlockInsert_LayerNameDefault
            ''' <summary>
            ''' Field initialisers read the settings, so each new instance starts with the last
            ''' saved layer, block, next point number and counting flag.
            ''' </summary>
            Private pObjBlockName As String = My.Settings.HMapAG_BlockInsert_BlocknameDefault
            Private pPnrNext As String = My.Settings.AppForm_Point_VorgabePNR
            Private pPnrCount As Boolean = My.Settings.HMapAG_BlockInsert_PnrCount '29.4.2021

            ''' <summary>
            '''     Layername für HMap Objekt-Insert
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            <Browsable(True), DisplayName("Layername"),
             Description("Layername für Punkt-/Block-Objekt"),
             Category("Punkt/Block")>
            Public Property LayerName() As String
                Get
                    Return pObjLayerName
                End Get
                Set(ByVal value As String)
                    ' The input is trimmed, so " Points " becomes "Points". An empty name or one
                    ' containing any of the listed characters only raises a message box and keeps
                    ' the old value.
                    Dim newLayerName As String = value.Trim
                    If String.IsNullOrEmpty(newLayerName) Then
                        MsgBox("Ungültiger Layername, darf nicht leer sein")
                    ElseIf newLayerName.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                        MsgBox("Ungültige Zeichen in Layername (ungültig: \/|:;""'=*?<>)")
                    Else
                        ' Settings are written immediately, but only when the name actually
                        ' changes, which avoids a Save for identical input.
                        If pObjLayerName <> newLayerName Then
                            pObjLayerName = newLayerName
                            My.Settings.HMapAG_BlockInsert_LayerNameDefault = newLayerName
                            My.Settings.Save()
                        End If
                    End If

                End Set
            End Property
            ''' <summary>
            '''     Blockname für HMap Objekt-Insert
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            <Browsable(True), DisplayName("Blockname"),
             Description("Blockname für Punkt-/Block-Objekt"),
             Category("Punkt/Block")>
            Public Property BlockName() As String
                Get
                    Return pObjBlockName
                End Get
                Set(ByVal value As String)
                    ' The same trimming and validation as for the layer name; an accepted change
                    ' is also persisted at once.
                    Dim newBlockName As String = value.Trim
                    If String.IsNullOrEmpty(newBlockName) Then
                        MsgBox("Ungültiger Blockname, darf nicht leer sein")
                    ElseIf newBlockName.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                        MsgBox("Ungültige Zeichen in Blockname (ungültig: \/|:;""'=*?<>)")
                    Else
                        If pObjBlockName <> newBlockName Then
                            pObjBlockName = newBlockName
                            'der Blockname für das nächste Punktziel wird gesichert !!
                            My.Settings.HMapAG_BlockInsert_BlocknameDefault = newBlockName
                            My.Settings.Save()
                        End If
                    End If
                End Set
            End Property
            ''' <summary>
            '''     Punktnummer für Insertobjekt (kann bei Punkt-Distanz-Insert und anderen variabel sein)
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            <DisplayName("Punktnummer nächste"),
             Description("Punktnummer, welche als nächste zu verwenden ist (gilt nur für Blöcke mit Punktnummer)"),
             Category("Punkt/Block")>
            Public Property Point_VorgabePNR As String
                Get
                    Return pPnrNext
                End Get
                Set(ByVal value As String)
                    ' Kept in the field only; it is persisted when startCommand calls
                    ' saveAsDefaults.
                    pPnrNext = value
                End Set
            End Property
            ''' <summary>
            '''     Punktnummer mit jedem neuen Setzen automatisch hochzählen
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            <DisplayName("Punktnummer hochzählen"),
             Description("Punktnummer mit jedem neuen Setzen autom. hochzählen."),
             Category("Punkt/Block")>
            Public Property Point_PnrCount As Boolean
                Get
                    Return pPnrCount
                End Get
                Set(ByVal value As Boolean)
                    ' Persisted together with the point number in saveAsDefaults, not by this
                    ' setter.
                    pPnrCount = value
                End Set
            End Property

            'Konstruktor
            '--------
            ''' <summary>
            ''' neue Instanz mit PropertyGrid erstellen
            ''' </summary>
            ''' <param name="PG"></param>
            ''' <remarks></remarks>
            Public Sub New(ByRef PG As PropertyGrid)
                ' Stores the grid that shows this object, so startCommand can refresh it.
                Me.pPG = PG
            End Sub

            ''' <summary>
            ''' StartCommand als SubRoutine (entweder button.Click oder von ContextMenu aus)
            ''' 
            ''' </summary>
            ''' <remarks></remarks>
            Public Shared Function startCommand(ByRef HMapObj As AGPunktDetail_Menu) As Boolean

                ' The return value is set through the function name before any work is done.
                startCommand = True         'default: kein weiteres Bearbeiten des Commands

                'Parameter als default sichern
                saveAsDefaults(HMapObj)

                Dim BlkName As String

                'hier nur den command zum Start ausführen
                '  - kein Editieren mehr möglich ...-------
                '---------------------------------------
                'im PointAlongCurve werden die Namen global gesetzt und dann als Klassen-Variablen gesichert
                'bei Wiedereintritt gleich anzeigen

                'Datei-Suchpfad richtig setzen
                BlkName = HMapObj.pObjBlockName
                ' The symbol folder is resolved two levels above the application directory, and a
                ' file named as the block plus ".dwg" is searched in it and all its subfolders.
                Dim fullPath = Path.Combine(My.Application.Info.DirectoryPath,
                                            "..\..\Symbols\HMap\")
                Dim fileList = My.Computer.FileSystem.GetFiles(
                        fullPath,
                    Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, BlkName & ".dwg")
                Dim thisPath As String = ""
                If Not fileList Is Nothing AndAlso fileList.Count > 0 Then
                    ' The first match replaces the bare name with a full path; if there is no
                    ' match, the bare block name is kept.
                    BlkName = fileList(0)
                End If
                ' The case-insensitive check stops a found path from getting a second extension,
                ' while a bare name such as "Baum" becomes "Baum.DWG".
                If Not BlkName.ToUpper.EndsWith(".DWG") Then
                    BlkName = BlkName & ".DWG"
                End If


                '-----------------HMapPointAlongCurveInternal------------
                'im PointAlongCurve werden die Werte global gesetzt und dann als Klassen-Variablen gesichert
                'bei Wiedereintritt gleich anzeigen


                'AG_POINTSDETAILS
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                ' After the insert, the next point number is reloaded from settings, so the grid
                ' shows whatever value settings hold at that point. The object is then reassigned
                ' to the grid, which refreshes the full property display for the next run.
                TORTERIO.HMap.HMapLoad.HMapCommands.HMapPointAlongCurveInternal(BlkName, HMapObj.pObjLayerName, HMapObj.pPnrNext)

                'zurücksetzen der PNR (unkritisch da jeweils als Default geholt wird)
                'entweder von PointAlong oder vom MenuCommand
                '29.4.2021
                'sonst keine Ausrichtung auf den Default beim letzten Mal (bei PnrCount)

                HMapObj.pPnrNext = My.Settings.AppForm_Point_VorgabePNR

                'continous mode
                '--> PG Kommando neu setzen
                HMapObj.pPG.SelectedObject = HMapObj        'refresh NOT updateCommandNamesOnly !!!

                ' The result is True whenever the method runs to its end.
                Return startCommand

            End Function


            ''' <summary>
            ''' - Parameter als default sichern
            ''' </summary>
            Public Shared Function saveAsDefaults(ByRef HMapObj As AGPunktDetail_Menu) As Boolean
                ' Saves only the next point number and the counting flag; the layer and block
                ' names are already saved by their own setters.
                Dim ALLOK As Boolean = False
                Try
                    'Nummern der Punkte
                    My.Settings.AppForm_Point_VorgabePNR = HMapObj.pPnrNext
                    'Pnr hochzählen
                    My.Settings.HMapAG_BlockInsert_PnrCount = HMapObj.pPnrCount
                    My.Settings.Save()

                Catch ex As System.Exception
                    MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
                End Try

            End Function

        End Class

    End Class
    Partial Public Class AGBlockManip 'AG_POINTSMANIPULATE
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Name handed to the base class, matching the tag beside the class declaration.
        ''' </summary>
        Const thisCommandName = "AG_POINTSMANIPULATE"


        ' Eigenschaften der Klasse
        ' Höhen-Manipulation
        Private pElevChange As Boolean
        Private pElevNew As Double
        Private pElevNewIsRelative As Boolean
        ' Pnr-Manipulation
        Private pPntNrChange As Boolean
        Private pPntNrNew As String

    End Class

End Class
