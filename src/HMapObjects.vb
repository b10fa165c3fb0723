' Places traffic point blocks interactively and maintains them afterwards. It classifies traffic
' blocks by their attribute tags, moves their reference-line attributes and copies their ID
' attributes from one block to another. It also splits ground-marking text into one attribute per
' character. getHMapSelFromDBObj recognises HMap objects in a database object, either as a known
' block or through XData application names, and collects them into an HMapSelection. The color
' helpers convert between Teigha colors and strings, and AcColorToStringConverter uses them to
' edit such strings in a property grid. The class-level warning flag is set during recognition and
' reported later by ProfileInactiveWarning_SendNow.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports BricscadDb
Imports BricscadGeometry
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap.HMapSigBase
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Teigha.Runtime

<Assembly: CLSCompliant(False)> 

Partial Public Class HMapObjects

    Public Shared pPlaneXY As New Plane

    ''' <summary>
    ''' Set by getHMapSelFromDBObj when a profile object is skipped because auto-update is off.
    ''' Because it is only a flag, a batch of many such objects produces one message when
    ''' ProfileInactiveWarning_SendNow is called, not one per object.
    ''' </summary>
    Private Shared ProfileInactiveWarningToSend As Boolean = False
    ''' <summary>
    ''' Sends the deferred warning at most once, then clears the flag so further calls stay silent
    ''' until another profile object is skipped.
    ''' </summary>
    Public Shared Sub ProfileInactiveWarning_SendNow()
        If ProfileInactiveWarningToSend Then
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & "HMapProfil-Autoupdate deaktiviert", True, False, True)
            ProfileInactiveWarningToSend = False
        End If
    End Sub
    ''' <summary>
    ''' Holds the insertion point and rotation of a traffic point block. Its shared helpers work on
    ''' existing traffic block references through their attribute tags.
    ''' </summary>
    Public Class HMapVerkPunkt


        ''' <summary>
        ''' Tags compared with upper-cased attribute tags. The two reference-line names contain "*"
        ''' and are matched with Like, so any suffix after the ";" is accepted.
        ''' </summary>
        Public Const AttName_MASTID As String = "MAST_ID"
        Public Const AttName_MASTSICHTID As String = "MASTSICHT_ID"
        ''' <summary>
        ''' The ";" after MAST keeps this pattern from matching tags that start with
        ''' "$BlInsLine_MASTSICHT;", so the two reference lines stay apart.
        ''' </summary>
        Public Const AttName_VerweisLinie_MAST As String = "$BlInsLine_MAST;*"
        Public Const AttName_VerweisLinie_MASTSICHT As String = "$BlInsLine_MASTSICHT;*"

        ''' <summary>
        ''' Set by createObj to the point converted to WCS. It is also the base point for the
        ''' rotation prompt.
        ''' </summary>
        Friend pInsPnt As Point3d
        Friend pInsRot As Double

        ''' <summary>
        ''' The numeric values are turned into type-definition keys through IDtoKey. unknown is -1
        ''' so that the PktTyp &gt;= 0 check in createObj rejects it before any lookup.
        ''' </summary>
        Public Enum HMapVerkehrPointType
            unknown = -1
            Befestigung = 300
            Betrachtung = 301
            BodenMarkText = 302
            VerkehrsZeichen = 900
        End Enum


        Public Sub New()
            pInsRot = 0
        End Sub
        Public Sub myFinalize()
        End Sub


        ''' <summary>
        ''' Asks for point and rotation, then looks up the type definition, resolves the symbol
        ''' file, creates the layer, works out the scale and inserts the block into model space.
        ''' Ground-marking text also asks for the text and its rotation. Returns the new point
        ''' object only when the insert gives a valid ObjectId. A cancelled point prompt, an unknown
        ''' type, an empty block name, a failed insert or an exception all give Nothing. Everything
        ''' is written through the caller's transaction, which this method neither commits nor
        ''' aborts.
        ''' </summary>
        Public Shared Function createObj(ByRef TrAct As Transaction,
                                         ByRef AcadDoc As Document,
                                         ByVal PktTyp As HMapVerkehrPointType) As HMapVerkPunkt

            Dim retVal As HMapVerkPunkt = Nothing
            Dim InsPnt As Point3d
            Try
                ' getPoint returns False when the user cancels, so nothing is created and Nothing
                ' is returned.
                If TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getPoint(AcadDoc.Editor, ControlChars.CrLf & "Punkt zeigen: ", InsPnt) Then
                    Dim AddBoesch As New HMap.HMapObjects.HMapVerkPunkt
                    ' Input arrives in the current UCS and is converted to WCS before it is used
                    ' for insertion.
                    AddBoesch.pInsPnt = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getWcsPoint(AcadDoc, InsPnt)

                    AddBoesch.pInsRot = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getRotAngle(AcadDoc.Editor, ControlChars.CrLf & "Drehung: ", AddBoesch.pInsPnt, True)


                    ' The definition is only looked up for non-negative types whose IDtoKey key
                    ' exists in the collection. Otherwise the method falls through and returns
                    ' Nothing without a message.
                    Dim VerkehrsDef As HMapVerkBase.HMapVerkTypeDef = Nothing
                    'suche typedefinition
                    If PktTyp >= 0 AndAlso HMapVerkBase.HMapVerkTypes.HMapVerkTypeDefs.Contains(HMapVerkBase.HMapVerkTypeDef.IDtoKey(PktTyp)) Then
                        VerkehrsDef = HMapVerkBase.HMapVerkTypes.HMapVerkTypeDefs(HMapVerkBase.HMapVerkTypeDef.IDtoKey(PktTyp))

                        ' A definition without a block name inserts nothing and returns Nothing
                        ' silently.
                        If VerkehrsDef.PBlockName IsNot Nothing AndAlso VerkehrsDef.PBlockName.Length > 0 Then

                            'Blockdefinition sichern  
                            Dim ModSp As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                            Dim BlCntSymbolPath As String = ""
                            ' Two search directories are passed in order: the preferred one, then
                            ' the general one. In both, the placeholder is replaced by the apps
                            ' path setting. The preferred string is upper-cased first, which is
                            ' why the placeholder is searched in upper case there.
                            BlCntSymbolPath = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, VerkehrsDef.PBlockName,
                                {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath),
                                Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)


                            ' The layer takes its name from the type definition and is created
                            ' with color index 7.
                            Dim LayerId As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database,
                                                                               VerkehrsDef.ALayerName0, 7)

                            ' Unit scale is the fallback for a cancelled size prompt and for types
                            ' no case below handles.
                            Dim Scl As New Scale3d(1, 1, 1)

                            ' Derived mode: scale = block scale × type factor × drawing scale /
                            ' 1000. For example block scale 1, factor 2 and drawing scale 500 give
                            ' 1 × 2 × 0.5 = 1.0. The start value uses the fastening factor, so
                            ' types without their own case (ground marking, traffic sign) are
                            ' scaled like a fastening point.
                            If My.Settings.HMapVerk_VZScaleFromMassstab = False Then
                                'diverse scales
                                Dim sfield As Double = VerkehrsDef.PBlockScale * UC_HMapConfig.HMapSettings_VerkehrDBInterface.SharedRef.ScaleBef * (AppGlobal.getDwgScale() / 1000)
                                Select Case PktTyp
                                    Case HMapVerkehrPointType.Befestigung
                                        sfield = VerkehrsDef.PBlockScale * UC_HMapConfig.HMapSettings_VerkehrDBInterface.SharedRef.ScaleBef * (AppGlobal.getDwgScale() / 1000)
                                    Case HMapVerkehrPointType.Betrachtung
                                        sfield = VerkehrsDef.PBlockScale * UC_HMapConfig.HMapSettings_VerkehrDBInterface.SharedRef.ScaleBetr * (AppGlobal.getDwgScale() / 1000)
                                End Select
                                Scl = New Scale3d(sfield, sfield, sfield)

                            Else

                                ' Direct mode: the entered mast diameter or viewing height becomes
                                ' the uniform scale. A cancelled prompt keeps 1, and traffic signs
                                ' always keep 1.
                                Select Case PktTyp
                                    Case HMapVerkehrPointType.Befestigung
                                        Dim sfield As PromptDoubleResult = AcadDoc.Editor.GetDistance(ControlChars.CrLf & "Mastdurchmesser (m): ")
                                        If sfield.Status = PromptStatus.OK Then
                                            Scl = New Scale3d(sfield.Value, sfield.Value, sfield.Value)
                                        End If
                                    Case HMapVerkehrPointType.Betrachtung
                                        Dim sfield As PromptDoubleResult = AcadDoc.Editor.GetDistance(ControlChars.CrLf & "Betrachtungshöhe (m): ")
                                        If sfield.Status = PromptStatus.OK Then
                                            Scl = New Scale3d(sfield.Value, sfield.Value, sfield.Value)
                                        End If
                                    Case HMapVerkehrPointType.BodenMarkText
                                        Scl = New Scale3d(1, 1, 1)

                                End Select
                            End If


                            ' Insertion uses the WCS point, the created layer, the chosen scale
                            ' and the prompted rotation.
                            Dim BlRefId As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc,
                                    ModSp, BlCntSymbolPath, AddBoesch.pInsPnt, LayerId, Scl, AddBoesch.pInsRot, True)
                            If BlRefId.IsValid Then

                                ' Ground marking: the text goes into TEXTSPLIT and an integer
                                ' rotation in degrees into TEXTSPLITROTATE, stored as a string. If
                                ' the text prompt is cancelled the block stays without text, but
                                ' the object is still returned.
                                If PktTyp = HMapVerkehrPointType.BodenMarkText Then
                                    Dim pField As PromptResult = AcadDoc.Editor.GetString(ControlChars.CrLf & "Beschriftungstext: ")
                                    If pField.Status = PromptStatus.OK Then
                                        Dim BlRef As BlockReference = DirectCast(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, BlRefId, OpenMode.ForWrite), BlockReference)
                                        If BlRef.AttributeCollection IsNot Nothing AndAlso
                                            BlRef.AttributeCollection.Count > 0 Then
                                            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, BlRef.AttributeCollection, "TEXTSPLIT", pField.StringResult)

                                            ' Cancelling this prompt leaves TEXTSPLITROTATE
                                            ' unchanged. The split below then reads whatever value
                                            ' the attribute already holds.
                                            Dim pField2 As PromptIntegerResult = AcadDoc.Editor.GetInteger(ControlChars.CrLf & "Drehung des Textes (bez 90 gegen UZ): ")
                                            If pField2.Status = PromptStatus.OK Then
                                                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, BlRef.AttributeCollection, "TEXTSPLITROTATE", pField2.Value.ToString)
                                            End If
                                        End If
                                        ' Must come after both attribute writes, because
                                        ' setBodenMarkTextAttributes reads TEXTSPLIT and
                                        ' TEXTSPLITROTATE back to build the per-character
                                        ' attributes. It also runs when the block has no
                                        ' attributes, in which case it does nothing.
                                        setBodenMarkTextAttributes(TrAct, BlRef)
                                        'in createatts -buchstaben-details -rotabhängig
                                    End If
                                End If
                                retVal = AddBoesch
                            Else
                                ' The layer and the block definition may already exist at this
                                ' point; only the reference is missing, and Nothing is returned.
                                MessageAdd("Fehler bei Blockeinfügung", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.createObj")
                            End If

                        End If
                    Else

                    End If

                Else

                End If
            Catch ex As Exception
                ' Any failure is reported and gives Nothing. The caller decides whether to commit
                ' what was already written.
                MessageAdd("Fehler bei Blockeinfügung", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.createObj", ex)
            End Try

            Return retVal

        End Function

        ''' <summary>
        ''' Wraps the transaction overload in its own short transaction. The transaction is disposed
        ''' without a commit, which is enough because the lookup only reads. Exceptions are
        ''' swallowed, so errors give unknown.
        ''' </summary>
        Public Shared Function getVerkehrBlockType(ByRef AcadDoc As Document, ByRef BlRef As BlockReference) As HMapVerkehrPointType
            Dim RetVal As HMapVerkehrPointType = HMapVerkehrPointType.unknown
            Dim Acttr As Transaction = Nothing
            Try
                Acttr = AcadDoc.TransactionManager.StartTransaction
                RetVal = getVerkehrBlockType(Acttr, BlRef)
            Catch ex As Exception

            Finally
                If Acttr IsNot Nothing Then
                    Acttr.Dispose()
                    Acttr = Nothing
                End If
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Classifies by which tags are present, with a fixed priority: a reference line to the
        ''' viewing point means traffic sign, then MASTSICHT_ID means viewing point, then MAST_ID
        ''' means fastening. For example, a block with both MAST_ID and MASTSICHT_ID gives
        ''' Betrachtung. Attribute order does not matter. BodenMarkText is never returned, and
        ''' blocks without any of these tags give unknown.
        ''' </summary>
        Public Shared Function getVerkehrBlockType(ByRef TrAct As Transaction, ByRef BlRef As BlockReference) As HMapVerkehrPointType
            Dim RetVal As HMapVerkehrPointType = HMapVerkehrPointType.unknown

            Dim HasF07 As Boolean = False
            Dim HasF08 As Boolean = False
            Dim HasF09 As Boolean = False

            If TrAct IsNot Nothing AndAlso BlRef IsNot Nothing AndAlso BlRef.AttributeCollection IsNot Nothing AndAlso
                    BlRef.AttributeCollection.Count > 0 Then
                For Each AttId As ObjectId In BlRef.AttributeCollection
                    Dim AttRef As AttributeReference = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, AttId, OpenMode.ForRead)
                    If AttRef.Tag.ToUpper = AttName_MASTID Then
                        HasF07 = True
                    ElseIf AttRef.Tag.ToUpper = AttName_MASTSICHTID Then
                        HasF08 = True
                    ElseIf AttRef.Tag.ToUpper Like AttName_VerweisLinie_MASTSICHT.ToUpper Then
                        HasF09 = True
                        Exit For
                    End If
                Next
            End If

            If HasF09 Then
                RetVal = HMapVerkehrPointType.VerkehrsZeichen
            ElseIf HasF08 Then
                RetVal = HMapVerkehrPointType.Betrachtung
            ElseIf HasF07 Then
                RetVal = HMapVerkehrPointType.Befestigung
            End If

            Return RetVal
        End Function

        ''' <summary>
        ''' Returns the first attribute whose tag matches AttName, ignoring case. If AttName
        ''' contains "*" or "?" it is used as a Like pattern, otherwise tags must be equal. Every
        ''' attribute visited before the match is opened in the requested mode. No match, no
        ''' attributes or an exception give Nothing.
        ''' </summary>
        Public Shared Function getVerkehrBlockAtt(ByRef TrAct As Transaction, ByRef BlRef As BlockReference, ByVal AttName As String, ByVal OpenMode As Teigha.DatabaseServices.OpenMode) As AttributeReference
            Dim RetVal As AttributeReference = Nothing
            Dim AttRef As AttributeReference
            Try
                If BlRef IsNot Nothing AndAlso BlRef.AttributeCollection IsNot Nothing AndAlso
                        BlRef.AttributeCollection.Count > 0 Then
                    For Each AttId As ObjectId In BlRef.AttributeCollection
                        AttRef = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, AttId, OpenMode)
                        If AttName.IndexOfAny({CType("*", Char), CType("?", Char)}) >= 0 Then
                            If AttRef.Tag.ToUpper Like AttName.ToUpper Then
                                RetVal = AttRef
                            End If
                        Else
                            If AttRef.Tag.ToUpper = AttName.ToUpper Then
                                RetVal = AttRef
                            End If
                        End If
                        If RetVal IsNot Nothing Then
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                MessageAdd("AttributReferenzen konnten nicht abgearbeitet werden", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt", ex)
                RetVal = Nothing
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Moves the mast reference-line attribute to BefInsPnt and the viewing reference-line
        ''' attribute to BetrInsPnt. After each move it calls updateVerweisLinie to redraw the line
        ''' for that attribute. The second line is only handled if the first exists, and a missing
        ''' second line is not an error. Returns False only if the first attribute is missing or an
        ''' exception occurs.
        ''' </summary>
        Public Shared Function setVerkehrBlockVerweisLinien(ByRef AcadDoc As Document,
                ByRef TrAct As Transaction,
                ByRef ModSp As BlockTableRecord,
                ByRef BlRef As BlockReference,
                ByVal BefInsPnt As Point3d, ByVal BetrInsPnt As Point3d, ByVal updateDrawOrder As Boolean) As Boolean
            Dim RetVal As Boolean = True
            Dim AttRefVerweisLinie_V01 As AttributeReference
            Dim AttRefVerweisLinie_V02 As AttributeReference

            'Umsetzen LL-Verweisline von Befestigungspunkt
            Try
                AttRefVerweisLinie_V01 = getVerkehrBlockAtt(TrAct, BlRef, AttName_VerweisLinie_MAST, OpenMode.ForWrite)
                If AttRefVerweisLinie_V01 IsNot Nothing Then
                    ' The position must be set before updateVerweisLinie is called, because the
                    ' update is given the attribute after the move.
                    AttRefVerweisLinie_V01.Position = BefInsPnt
                    TORTERIO.HMap.HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie(AcadDoc, TrAct, ModSp, BlRef, AttRefVerweisLinie_V01, updateDrawOrder)
                    AttRefVerweisLinie_V02 = Nothing
                    AttRefVerweisLinie_V02 = getVerkehrBlockAtt(TrAct, BlRef, AttName_VerweisLinie_MASTSICHT, OpenMode.ForWrite)
                    If AttRefVerweisLinie_V02 IsNot Nothing Then
                        AttRefVerweisLinie_V02.Position = BetrInsPnt
                        TORTERIO.HMap.HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie(AcadDoc, TrAct, ModSp, BlRef, AttRefVerweisLinie_V02, updateDrawOrder)
                    End If
                Else
                    MessageAdd("Verweislinienupdate nicht erfolgreich", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockVerweisLinien")
                    RetVal = False
                End If
            Catch ex As Exception
                MessageAdd("Verweislinienupdate nicht erfolgreich", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockVerweisLinien", ex)
                RetVal = False
            End Try

            Return RetVal
        End Function



        ''' <summary>
        ''' Copies the MAST_ID and MASTSICHT_ID values from the master block to the slave block. The
        ''' two IDs are handled in separate Try blocks, so a failure on the first does not stop the
        ''' second. A missing MAST_ID on either block is reported and gives False. A missing
        ''' MASTSICHT_ID on the master is ignored, while one missing on the slave gives False
        ''' without stopping anything. Exceptions in the second part are swallowed.
        ''' </summary>
        Public Shared Function setVerkehrBlockAttIDs(ByRef TrAct As Transaction,
                ByRef MasterBlRef As BlockReference, ByRef SlaveBlRef As BlockReference) As Boolean
            Dim RetVal As Boolean = True

            Try
                Dim AttRef_1 As AttributeReference = getVerkehrBlockAtt(TrAct, MasterBlRef, AttName_MASTID, OpenMode.ForRead)
                If AttRef_1 IsNot Nothing Then
                    Dim AttRef_2 As AttributeReference = getVerkehrBlockAtt(TrAct, SlaveBlRef, AttName_MASTID, OpenMode.ForWrite)
                    If AttRef_2 IsNot Nothing Then
                        AttRef_2.TextString = AttRef_1.TextString
                    Else
                        MessageAdd("untergeordnete BlockReference enthält kein Attribut für MastID, Abbruch", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockAttIDs")
                        RetVal = False
                    End If
                ElseIf AttRef_1 Is Nothing Then
                    MessageAdd("übergeordnete BlockReference enthält kein Attribut für MastID, Abbruch", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockAttIDs")
                    RetVal = False
                End If

            Catch ex As Exception
                MessageAdd("AttributReferenzen konnten nicht abgearbeitet werden", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockAttIDs", ex)
                RetVal = False
            End Try
            Try
                Dim AttRef_1 As AttributeReference = getVerkehrBlockAtt(TrAct, MasterBlRef, AttName_MASTSICHTID, OpenMode.ForRead)
                If AttRef_1 IsNot Nothing Then
                    Dim AttRef_2 As AttributeReference = getVerkehrBlockAtt(TrAct, SlaveBlRef, AttName_MASTSICHTID, OpenMode.ForWrite)
                    If AttRef_2 IsNot Nothing Then
                        AttRef_2.TextString = AttRef_1.TextString
                    Else
                        MessageAdd("untergeordnete BlockReference enthält kein Attribut für MastSichtID, Abbruch", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockAttIDs")
                        RetVal = False
                    End If
                ElseIf AttRef_1 Is Nothing Then
                End If

            Catch ex As Exception
            End Try


            Return RetVal
        End Function


        ''' <summary>
        ''' Rebuilds the per-character attributes of a ground marking from TEXTSPLIT and
        ''' TEXTSPLITROTATE. Old TEXTSPLITCHAR* attributes are erased first, so repeated calls
        ''' replace the split instead of stacking it. Always returns True; errors are only reported.
        ''' </summary>
        Public Shared Function setBodenMarkTextAttributes(ByRef TrAct As Transaction,
                ByRef BlRef As BlockReference) As Boolean
            Dim RetVal As Boolean = True
            Dim TextSplit As String
            Dim TextSplitRotInt As Integer
            Dim AttRefSource As AttributeReference
            Dim RotAng As Double

            If TrAct IsNot Nothing AndAlso BlRef IsNot Nothing AndAlso BlRef.AttributeCollection IsNot Nothing AndAlso
                    BlRef.AttributeCollection.Count > 0 Then
                TextSplit = ""
                TextSplitRotInt = 0
                AttRefSource = Nothing
                Try
                    TextSplit = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "TEXTSPLIT")
                    ' Val gives 0 for an empty or non-numeric value, which leads to the single
                    ' unsplit attribute below.
                    TextSplitRotInt = Val(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "TEXTSPLITROTATE"))

                    ' Degrees to radians: for example 90 gives π/2, which stacks the characters
                    ' along the block's Y axis.
                    RotAng = TextSplitRotInt * Math.PI / 180

                    For Each AttId As ObjectId In BlRef.AttributeCollection
                        Dim AttRef As AttributeReference = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, AttId, OpenMode.ForWrite)
                        ' Only the generated TEXTSPLITCHAR attributes are erased. The TEXTSPLIT
                        ' source attribute is kept as the template for style, height and layer.
                        If AttRef.Tag.ToUpper Like "TEXTSPLITCHAR*" Then
                            AttRef.Erase(True)
                        ElseIf AttRef.Tag.ToUpper = "TEXTSPLIT" Then
                            AttRefSource = AttRef
                        End If
                    Next
                    If AttRefSource IsNot Nothing Then
                        ' Rotation 0 keeps the whole text in one attribute with index -1, whose
                        ' tag becomes TEXTSPLITCHAR-1.
                        If TextSplitRotInt = 0 Then
                            createAtt(TrAct, BlRef, AttRefSource, RotAng, -1)
                        Else
                            ' One attribute per character of the TEXTSPLIT value. For example,
                            ' "BUS" at 90 degrees gives TEXTSPLITCHAR0 to TEXTSPLITCHAR2.
                            For IX = 0 To TextSplit.Length - 1
                                createAtt(TrAct, BlRef, AttRefSource, RotAng, IX)
                            Next
                        End If
                    End If
                Catch ex As Exception
                    MessageAdd("Fehler bei Textaufteilung von Bodenmarkierung", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setBodenMarkTextAttributes", ex)
                End Try
            End If


            Return RetVal

        End Function
        ''' <summary>
        ''' Builds one attribute in block-definition coordinates and copies its look from the source
        ''' attribute. It then moves the attribute into world space with the block transform and
        ''' adds it to the block reference. Index -1 means the whole text at the block origin;
        ''' otherwise the index selects the character and its place along the row.
        ''' </summary>
        Private Shared Function createAtt(ByRef TrAct As Transaction, ByRef BlRef As BlockReference, ByRef AttRefSource As AttributeReference,
                                   RotAng As Double, Index As Integer) As Boolean
            Dim RetVal As Boolean = False

            Try
                Dim Charname As String = "TEXTSPLITCHAR" & Index.ToString

                Dim Attref_Char As New AttributeReference(New Point3d(0, 0, 0),
                                                                "", Charname,
                                                                  TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getTextStyleID(AttRefSource))
                ' With centre/baseline justification, AlignmentPoint rather than Position decides
                ' where the text lands.
                Attref_Char.HorizontalMode = TextHorizontalMode.TextCenter
                Attref_Char.VerticalMode = TextVerticalMode.TextBase

                If Index = -1 Then
                    Attref_Char.TextString = AttRefSource.TextString
                    Attref_Char.AlignmentPoint = New Point3d(0, 0, 0)
                Else
                    If Not AttRefSource.TextString.Length < Index Then Attref_Char.TextString = AttRefSource.TextString.Substring(Index, 1)
                    ' Characters are spaced 1.2 × text height along the RotAng direction. For
                    ' example, height 0.5 and RotAng 0 put index 2 at (1.2, 0). At 90 degrees the
                    ' same character goes to (0, 1.2).
                    Attref_Char.AlignmentPoint = New Point3d(Index * 1.2 * AttRefSource.Height * Math.Cos(RotAng), Index * 1.2 * AttRefSource.Height * Math.Sin(RotAng), 0)
                End If

                Attref_Char.Color = AttRefSource.Color
                Attref_Char.Height = AttRefSource.Height
                Attref_Char.Invisible = False
                Attref_Char.LayerId = AttRefSource.LayerId
                Attref_Char.LinetypeId = AttRefSource.LinetypeId
                Attref_Char.LinetypeScale = AttRefSource.LinetypeScale
                Attref_Char.LineWeight = AttRefSource.LineWeight
                Attref_Char.Oblique = AttRefSource.Oblique
                ' The text itself stays unrotated in block space, and only the row follows RotAng.
                ' The block's own rotation is added by TransformBy below.
                Attref_Char.Rotation = 0
                Attref_Char.WidthFactor = AttRefSource.WidthFactor

                ' This applies the reference's insertion point, scale and rotation to coordinates
                ' built relative to the block origin. It has to happen before the attribute is
                ' appended.
                Attref_Char.TransformBy(BlRef.BlockTransform)
                BlRef.AttributeCollection.AppendAttribute(Attref_Char)
                ' Registering the new attribute with the transaction lets it be committed together
                ' with the block reference.
                TrAct.AddNewlyCreatedDBObject(Attref_Char, True)

                RetVal = True

            Catch ex As Exception
                MessageAdd("Fehler bei Textaufteilung von Bodenmarkierung", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setBodenMarkTextAttributes", ex)
            End Try

            Return RetVal
        End Function
    End Class  'end Class HMapVerkpunkt


    ''' <summary>
    ''' Adds every HMap object recognised in DBObj to HMapSelSet. HMapSelSet is created here when
    ''' the caller passes Nothing. Known blocks become HMapBlock entries. XData application names
    ''' containing HMAP are dispatched by prefix to the matching class. Objects whose key is already
    ''' in AllObjColl are skipped, and an object is added only if getCacheData succeeds. The result
    ''' is True when the whole selection holds anything, including entries from earlier calls, so it
    ''' does not tell whether this call added something.
    ''' </summary>
    Public Shared Function getHMapSelFromDBObj(ByRef Tract As Transaction, ByRef AcadDoc As Document, ByRef DBObj As DBObject, ByRef HMapSelSet As HMapSelection) As Boolean
        Dim RetVal As Boolean = False

        If HMapSelSet Is Nothing Then
            HMapSelSet = New HMapSelection
        End If

        If Tract IsNot Nothing AndAlso DBObj IsNot Nothing AndAlso
                Not TypeOf DBObj Is DBDictionary Then
            Try
                Dim bFieldTrue As Boolean = False
                Dim CheckExtendedEntityData As Boolean = False
                Dim HMapObject As HMapObjects.HMapBlock
                Dim ObjName As String = DirectCast(DBObj.AcadObject, IAcadObject).ObjectName
                ' With both local flags False, this condition always holds, whatever the setting.
                If Not (bFieldTrue OrElse CheckExtendedEntityData) OrElse My.Settings.HMapDGM_UpdateRaisesEvent Then
                    If TypeOf DBObj Is BlockReference AndAlso
                        (HMapSymbols.torteRioMapKnownBlock(Tract, DirectCast(DBObj, BlockReference))) Then
                        HMapObject = New HMapObjects.HMapBlock(DBObj.ObjectId)
                        If HMapObject IsNot Nothing Then
                            If Not HMapSelSet.AllObjColl.Contains(HMapObject.Key) Then
                                If HMapObject.getCacheData(Tract) Then
                                    HMapSelSet.AddPoint(HMapObject)
                                End If
                            Else

                            End If
                        End If

                    End If

                    ' XData type code 1001 holds a registered application name. Any name
                    ' containing HMAP in any case is taken as an HMap entry, and the name doubles
                    ' as the selection key.
                    If DBObj.XData IsNot Nothing Then
                        Dim TVal() As TypedValue = DBObj.XData.AsArray

                        If TVal IsNot Nothing AndAlso TVal.Length > 0 Then
                            'check if hmapentry  
                            For Each TV As TypedValue In TVal
                                If TV.TypeCode = 1001 AndAlso TV.Value.ToString.ToUpper Like "*HMAP*" Then
                                    Dim XDName As String = TV.Value.ToString
                                    If Not HMapSelSet.AllObjColl.Contains(XDName) Then
                                        ' Points found only through XData are not added. They only
                                        ' produce a warning with the object handle.
                                        If XDName Like "HMapPoint*" Then
                                            MessageAdd("Punkttyp, der nicht als HMap-Objekt abgehandelt wurde (Handle: '" & Hex(DBObj.Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.getHMapObjectsFromEnt", Nothing, MsgTypes.Warning)
                                        ElseIf XDName Like "HMapBoesch*" Then
                                            Dim MapObj As New HMapSigBoesch(DBObj.ObjectId, XDName)
                                            If MapObj IsNot Nothing Then
                                                If MapObj.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddSigBoesch(MapObj)
                                                End If
                                            End If
                                        ElseIf XDName Like "HMapMauer*" Then
                                            Dim MapObj As New HMapSigMauer(DBObj.ObjectId, XDName)
                                            If MapObj IsNot Nothing Then
                                                If MapObj.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddSigMauer(MapObj)
                                                End If
                                            End If
                                        ElseIf XDName Like "HMapZaun*" Then
                                            Dim MapObj As New HMapSigZaun(DBObj.ObjectId, XDName)
                                            If MapObj IsNot Nothing Then
                                                If MapObj.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddSigZaun(MapObj)
                                                End If
                                            End If
                                        ElseIf XDName Like "HMapTreppe*" Then
                                            Dim MapObj As New HMapSigTreppe(DBObj.ObjectId, XDName)
                                            If MapObj IsNot Nothing Then
                                                If MapObj.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddSigTreppe(MapObj)
                                                End If
                                            End If
                                        ElseIf XDName Like "HMapProf$*" Then
                                            ' Profiles are only collected while auto-update is on.
                                            ' Otherwise only the deferred warning flag is set.
                                            If My.Settings.HMapPro_AutoUpdate Then
                                                Dim MapObj As New HMapObjects.HMapProfile(DBObj.ObjectId, XDName)
                                                If MapObj IsNot Nothing Then
                                                    If MapObj.getCacheData(Tract, AcadDoc, True) Then
                                                        HMapSelSet.AddProfile(MapObj)
                                                    End If
                                                End If 'Objekt UDX-Type ist bekannt
                                            Else
                                                ProfileInactiveWarningToSend = True
                                            End If

                                        ElseIf XDName Like "HMapVerkehrFlaeche$*" Then
                                            Dim MapObj As New HMapObjects.HMapVerkFlaeche(DBObj.ObjectId, XDName)
                                            If MapObj IsNot Nothing Then
                                                If MapObj.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddVerkFlaeche(MapObj)
                                                End If
                                            End If 'Objekt UDX-Type ist bekannt
                                        ElseIf XDName Like "HMapVerkehrLinie$*" Then
                                            Dim MapObj As New HMapObjects.HMapVerkLinie(DBObj.ObjectId, XDName)
                                            If MapObj IsNot Nothing Then
                                                If MapObj.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddVerkLinie(MapObj)
                                                End If
                                            End If 'Objekt UDX-Type ist bekannt
                                        ElseIf XDName Like "HMapParkplatzFlaeche$*" Then


                                            Dim MapObj As New HMapObjects.HMapVerkParkplatzFlaeche(DBObj.ObjectId, XDName)
                                            If MapObj IsNot Nothing Then
                                                If MapObj.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddVerkParkplatzflaeche(MapObj)
                                                End If
                                            End If 'Objekt UDX-Type ist bekannt

                                        End If
                                    End If
                                End If
                            Next
                        End If

                    End If
                End If
                ' This counts the whole selection passed in, so a set that was filled earlier
                ' returns True even if this object matched nothing.
                If HMapSelSet IsNot Nothing AndAlso HMapSelSet.Count("") > 0 Then
                    RetVal = True
                End If
            Catch ex As Exception
                ' An exception leaves RetVal False even if entries were already added to the set
                ' during this call.
                MessageAdd("HMap-Objekt-Erkennung gescheitert (Handle: '" & Hex(DBObj.Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.getHMapObjectsFromEnt", ex)
            End Try
        End If

        Return RetVal

    End Function

    ''' <summary>
    ''' Parses the string format written by ColorToColorStr, ignoring case and surrounding spaces,
    ''' with ";" accepted as the RGB separator. "byLayer" gives ByLayer with index 256, and
    ''' "byBlock" gives ByBlock with index 0. A value without a comma is read as an ACI index, for
    ''' example "7". Otherwise the first three parts are read as R, G and B, so "255;128;0" gives
    ''' RGB 255,128,0.
    ''' </summary>
    Public Shared Function ColorStrToColor(ByVal ColStr As String) As Teigha.Colors.Color
        Dim RetVal As Teigha.Colors.Color = Nothing
        Dim ColStrNorm As String = ColStr.ToUpper.Trim.Replace(";", ",")
        Select Case ColStrNorm
            Case "BYLAYER"
                RetVal = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 256)
            Case "BYBLOCK"
                RetVal = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByBlock, 0)
            Case Else
                If ColStrNorm.IndexOf(","c) < 0 Then
                    RetVal = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, Val(ColStrNorm))
                Else
                    Dim SplStr() As String = Split(ColStrNorm, ",")

                    Dim AcColRGB As Teigha.Colors.Color = Teigha.Colors.Color.FromRgb(SplStr(0), SplStr(1), SplStr(2))
                    RetVal = AcColRGB
                End If
        End Select

        Return RetVal

    End Function
    ''' <summary>
    ''' Inverse of ColorStrToColor. Nothing and ByLayer give "byLayer", ByBlock gives "byBlock", ACI
    ''' colors give their index, and anything else gives "R,G,B", for example "255,128,0". Parsing
    ''' the result again gives back an equal color.
    ''' </summary>
    Public Shared Function ColorToColorStr(ByVal Col As Teigha.Colors.Color) As String
        Dim RetVal As String = "byLayer"

        If Col IsNot Nothing Then
            If Col.IsByLayer Then
                RetVal = "byLayer"
            ElseIf Col.IsByBlock Then
                RetVal = "byBlock"
            ElseIf Col.IsByAci Then
                RetVal = Col.ColorIndex.ToString
            Else
                RetVal = Col.ColorValue.R.ToString & "," &
                        Col.ColorValue.G.ToString & "," &
                        Col.ColorValue.B.ToString
            End If
        Else
            RetVal = "byLayer"
        End If
        Return RetVal
    End Function


    ''' <summary>
    ''' Property-grid editor for colors stored as strings. The modal style shows a button that opens
    ''' the CAD color dialog. The current string is parsed into a color, edited in the dialog and
    ''' written back in the ColorToColorStr format.
    ''' </summary>
    Public Class AcColorToStringConverter
        Inherits System.Drawing.Design.UITypeEditor


        Public Overloads Overrides Function GetEditStyle(ByVal Context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return System.Drawing.Design.UITypeEditorEditStyle.Modal
        End Function

        Public Overloads Overrides Function EditValue(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal Provider As System.IServiceProvider, ByVal Value As Object) As Object
            ' Without an editor service, or on any exception, the original string is returned
            ' unchanged.
            Dim RetVal As String = Value.ToString

            Dim CurVal As Teigha.Colors.Color = HMapObjects.ColorStrToColor(RetVal)

            Try

                Dim EditorService As System.Windows.Forms.Design.IWindowsFormsEditorService =
                            DirectCast(Provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)

                If EditorService IsNot Nothing Then
                    Dim acColDia As New Bricscad.Windows.ColorDialog
                    ' Offers the ACI and true-color tabs plus ByLayer/ByBlock, matching the three
                    ' kinds of color the string format can hold.
                    acColDia.SetDialogTabs(Bricscad.Windows.ColorDialog.ColorTabs.ACITab Or Bricscad.Windows.ColorDialog.ColorTabs.TrueColorTab)
                    acColDia.Color = CurVal
                    acColDia.IncludeByBlockByLayer = True
                    If acColDia.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        CurVal = acColDia.Color
                    End If

                    ' Also runs after a cancel, so the unchanged value comes back normalised, for
                    ' example "BYLAYER" becomes "byLayer".
                    RetVal = HMapObjects.ColorToColorStr(CurVal)
                End If

            Catch ex As Exception

            End Try

            Return RetVal
        End Function

    End Class


End Class
