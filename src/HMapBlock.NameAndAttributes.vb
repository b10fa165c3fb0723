' Extends HMapBlock, a point symbol held as a block reference, with its symbol name, point-number
' and code properties and the helpers that read and write its attribute and extended-entity data.
' Setting Name swaps the block reference for a newly inserted symbol inside one document lock and
' transaction. It copies matching properties and attribute positions from the old reference,
' erases the old one and commits only after saveCacheData succeeds. The PnrToSortStr overloads
' turn a point number plus an optional KgNr into a padded string that sorts by text prefix and
' then by number. getEEDValues and setEEDValues read and write the "HMapPoint" extended data in a
' fixed positional layout, with user-defined properties placed between two marker strings.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Public Class HMapObjects

    Partial Public Class HMapBlock
        Inherits HMapObjectBase

        'HMapSymbole/Blöcke
        '--------------------------------------------------------------------------------------------------------------------------

        <Category("HMap-PunktEigenschaften")> _
        <Description("HMap-SymbolName")> _
        <DisplayName("SymbolName")> _
        Public Overloads Property Name() As String
            Get
                ' The name comes only from the cached configuration, so getCacheData must have
                ' succeeded first; otherwise reading the name throws instead of returning an empty
                ' string.
                If Me.CacheValuesOK = True Then
                    Return pBlock.BlockName
                Else
                    Throw New Exception("ElementData not cached")
                End If
            End Get
            Set(value As String)
                ' The upper-cased new value is compared with the stored name as it is, so a
                ' request that only repeats the current name leaves the symbol untouched and opens
                ' no transaction.
                If value.ToUpper = pBlock.BlockName Then
                    Exit Property
                End If

                'Tausch des HMap-Symbole
                '   -> Achtung: Alle anderen Eigenschaften sollen bestehen bleiben
                Dim OldBlName As String = pBlock.BlockName
                Dim AcDoc As Document = Nothing
                Dim DocLock As DocumentLock = Nothing
                Dim TrAct As Transaction = Nothing
                Dim NewObjID As ObjectId
                ' The old object id and configuration are kept so that the Finally block can put
                ' them back when the swap does not reach its commit.
                Dim OldObjID As ObjectId = Me.pObjID
                Dim OldBlock As Type2Block = pBlock
                Dim Committed As Boolean = False

                Try
                    'Dokumentsperre , um ungewollte Aktivitäten zu verhindern -> insbesondere von BricsCAD
                    AcDoc = AcadDocHandler.AcadDoc
                    ' The lock and the transaction stay open through every step below and are
                    ' disposed only in Finally, so each early Exit Property leaves the drawing
                    ' unchanged.
                    DocLock = AcDoc.LockDocument()
                    TrAct = AcDoc.TransactionManager.StartTransaction()

                    'alte Block-Eigenschaften sichern
                    'Vorbelegung der Attribute des neuen Symbole aus dem Template
                    'erzeuge neuen Block mit deren Attributen
                    'frage- und prüfe Eigenschaften aus Template ab
                    'tausche Block

                    'hole notwendige Objekte und Infos
                    Dim ModelBtr As Teigha.DatabaseServices.BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcDoc.Database, OpenMode.ForWrite)
                    ' The old reference is opened for write because it is erased further down,
                    ' after its position, layer, scale and attributes have been read.
                    Dim BlRef As BlockReference = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, ObjID, OpenMode.ForWrite)

                    'Template-Symbol-Konfiguration bestimmen
                    Dim HMapSymbConfig As Type2Block

                    ' An unknown symbol name stops the swap with a message; the transaction is
                    ' then disposed without a commit.
                    HMapSymbConfig = HMapSymbols.getPointDef(value)
                    If HMapSymbConfig Is Nothing Then
                        'keine Konfiguration vorhanden -> Abbruch
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Blockbestimmung für Symbolauswertung ... Blockname '" & value & "' nicht gefunden.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.None, False, Nothing)
                        Exit Property
                    End If

                    'Blockname in echten Blocknamen wandeln
                    Dim SymbPath As String = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName( _
                        TrAct, AcDoc, value, _
                        New String() {Replace(My.Settings.HMapSymbolDirPreferred, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath, Compare:=CompareMethod.Text), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, _
                        True)

                    'Block tauschen
                    If HMapSymbConfig.ScaleToPlanscale = 1 Then
                        ' With ScaleToPlanscale = 1 the new symbol takes over the old reference's
                        ' scale factors; any other value inserts it at a unit scale of 1,1,1.
                        ' Position, layer and rotation are always taken from the old reference.
                        NewObjID = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, AcDoc, ModelBtr, SymbPath, _
                                    BlRef.Position, BlRef.LayerId, BlRef.ScaleFactors, BlRef.Rotation, _
                                    True, TORTERIOTools.TORTERIOMessaging.MsgTypes.None)
                    Else
                        Dim scl As New Scale3d(1, 1, 1)
                        NewObjID = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, AcDoc, ModelBtr, SymbPath, _
                                    BlRef.Position, BlRef.LayerId, scl, BlRef.Rotation, _
                                    True, TORTERIOTools.TORTERIOMessaging.MsgTypes.None)
                    End If

                    ' An invalid id means the insert failed; nothing is committed and Finally
                    ' restores the old object id if it was changed.
                    If NewObjID.IsValid = True Then

                        'auswerten
                        Me.pObjID = NewObjID
                        ' The cache is marked stale and reloaded in the same transaction, so this
                        ' object now describes the newly inserted reference.
                        Me.CacheValuesOK = False
                        Me.getCacheData(TrAct)

                        ' A second object reads the old reference's cached data, so its property
                        ' values can be copied onto the new symbol before the old reference is
                        ' erased.
                        Dim Pnt As New HMapBlock(BlRef.ObjectId)
                        Dim res As Boolean = Pnt.getCacheData(TrAct)

                        If res = True Then
                            'Tauschprozess
                            'Property-Übertragung: Neuer Blockname und alle diejenigen Attribute, die in altem und neuem Symbol identisch vorhanden sind -> Text muss gleich sein.
                            'Attributzuordnung: zu diejenigen Attribute, deren Text gleich bleibt, müssen neue passende Objekte erzeugt weden. -> Text kann ja neu generiert werden.
                            'Von alten und neuen Attributen wird jeweils die Position in Relation zum Basepoint ermittelt. Für die neuen Attribute wird die Position gesetzt.
                            'Attribute, deren Tags im neuen Symbol nicht vorhanden sind, werden gelöscht.

                            'Property-Übertragung
                            For Each PropConf As Type2BlockProperties In pBlock.Properties
                                ' A property missing on either symbol makes the indexer throw, and
                                ' that property is skipped; all others are still copied.
                                Try
                                    Me(PropConf.PropName.ToUpper) = Pnt(PropConf.PropName.ToUpper)
                                Catch exP As Exception
                                    'err-Property nicht an neuem Symbol vorhanden
                                End Try
                            Next

                            'Attribut-Textposition verschieben
                            If HMapSymbConfig.AttPosHold = 0 Then
                                'Attribute bleiben an gleicher Stelle im Symbol
                                Dim OldHMapSymbConfig As Type2Block = HMapSymbols.getPointDef(value.ToUpper)
                                ' Both configurations are fetched: the one for the requested name
                                ' (held in OldHMapSymbConfig) and the one for the previous name.
                                ' An attribute of the new symbol is matched with the first old
                                ' attribute that has the same TextString.
                                Dim HMapSymbConfigOld As Type2Block = HMapSymbols.getPointDef(OldBlName)
                                For Each AttConf As Type2BlockAttributes In OldHMapSymbConfig.Attributes
                                    'Pos. neues Attribut bestimmen
                                    For Each AttConfOld As Type2BlockAttributes In HMapSymbConfigOld.Attributes
                                        If AttConf.TextString = AttConfOld.TextString Then
                                            'aktuelles Attribut des neuen Blocks bestimmen und Position setzen
                                            Dim NewBlRefAttRef As AttributeReference = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefGetAttRef( _
                                                        TrAct, NewObjID, AttConf.AttName, OpenMode.ForWrite)
                                            ' The lookup by attribute name is replaced by a lookup
                                            ' by AttIndex on the old reference, so the old
                                            ' attribute's position in the collection decides which
                                            ' text position is used.
                                            Dim OldBlRefAttRef As AttributeReference = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefGetAttRef( _
                                                        TrAct, BlRef.ObjectId, AttConfOld.AttName, OpenMode.ForRead)

                                            'attIndex bevorzugt, wenn vorhanden
                                            If AttConfOld IsNot Nothing Then _
                                                OldBlRefAttRef = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefGetAttRef( _
                                                        TrAct, BlRef.ObjectId, AttConfOld.AttIndex, OpenMode.ForRead)

                                            ' The new attribute is moved to the old attribute's
                                            ' text position point, so labels stay where they were
                                            ' in the drawing instead of taking the template's
                                            ' default offsets.
                                            If AttConfOld IsNot Nothing Then _
                                                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setPositionPoint( _
                                                    NewBlRefAttRef, _
                                                    TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getTextPositionPoint(OldBlRefAttRef))

                                            ' Only the first matching old attribute is used for
                                            ' each new attribute.
                                            Exit For
                                        End If
                                    Next
                                Next
                            End If
                            'Update der Configuration an dem Punktobjekt
                            pBlock = HMapSymbConfig

                            'erase old BlockRef
                            BlRef.Erase(True)

                            'delete old symbolname from eed, if different
                            'add new symbolname to eed, if not already existent
                            If saveCacheData(TrAct, False) = True Then
                                'auf Bricscad: Kein commit, wenn   BricsCAD auf neu(v13) und HMapInterface auf alt(v13)
                                'auf Bricscad: Schon doppelt commit, wenn auch HMapInterface neu(v13)
                                isChanged = True
                                ' The commit happens only when saveCacheData succeeded, and
                                ' Committed is set right after it, so Finally no longer rolls back
                                ' the object id.
                                TrAct.Commit()
                                Committed = True
                                ' When more than one object is pre-selected, the implied selection
                                ' is cleared after the swap, because the old reference in it has
                                ' been erased.
                                Dim SelSet As SelectionSet = AcDoc.Editor.SelectImplied.Value
                                If SelSet IsNot Nothing Then
                                    If SelSet.GetObjectIds.Length > 1 Then
                                        'Deselect aller Obj's für das Update aus der Ebenensteuerobjektedit-Form
                                        AcDoc.Editor.SetImpliedSelection(New ObjectId() {})
                                    End If
                                End If
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' Any exception ends here; the transaction was not committed, so the
                    ' uncommitted insert and erase are discarded when it is disposed in Finally.
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Blocktausch", "TORTERIO.HMap.HMapObjects.HMapBlock.Name", ex)
                Finally
                    ' If the swap failed after pObjID was moved to the new reference, the old id
                    ' and configuration are restored and the cache is marked stale, so the next
                    ' read reloads the old block.
                    If Not Committed AndAlso Me.pObjID <> OldObjID Then
                        Me.pObjID = OldObjID
                        pBlock = OldBlock
                        Me.CacheValuesOK = False
                    End If
                    'Sperre aufheben
                    If TrAct IsNot Nothing Then
                        ' Disposing the transaction comes before releasing the document lock, so
                        ' both the work and the rollback of an uncommitted transaction happen
                        ' while the document is still locked.
                        TrAct.Dispose()
                        TrAct = Nothing
                    End If
                    If DocLock IsNot Nothing Then
                        DocLock.Dispose()
                        DocLock = Nothing
                    End If
                End Try
            End Set
        End Property
        <Browsable(False)> _
        Public ReadOnly Property PNrSingle() As String
            Get
                Dim res As String = ""
                Try
                    ' A missing PNR property makes the indexer throw, and the fixed text
                    ' "PNRunknown" is returned instead.
                    res = Me("PNR")
                Catch ex As Exception
                    res = "PNRunknown"
                End Try
                Return res
            End Get
        End Property
        <Browsable(False)> _
        Public ReadOnly Property PNrFull() As String
            Get
                Dim res As String = ""
                'evtl. FullKey(KgNr@PNr)

                Try
                    res = Me("PNR")
                Catch ex As Exception
                    res = "PNRunknown"
                End Try

                ' The "@KgNr" suffix is added only when the setting enables KgNr. Example: PNR
                ' "12" and KGNR "45001" give "12@45001". An empty KGNR gives "12@", which the
                ' trailing-"@" step below shortens to "12".
                If My.Settings.AppForm_Point_KGNrUsed = True Then
                    Try
                        res = res & "@" & Me("KGNR")
                    Catch ex As Exception
                        res = res & "@" & "KGNRunknown"
                    End Try
                End If
                'remove trailing @ if exists
                If res.EndsWith("@") Then
                    res = res.Substring(0, res.Length - 1)
                End If
                Return res
            End Get
        End Property
        <Browsable(False)> _
        Public ReadOnly Property PNrSortStr() As String
            Get
                'sortierbarer Text für ObjectID: pnrSort = KgNr@Pnr(Präfix + Alphasort+Nr#ObjID

                Dim pnr As String = Me.PnrToSortStr(Me)

                ' The sort key is built by the shared PnrToSortStr overload that takes an
                ' HMapBlock, so the format matches keys built from plain strings.
                Return pnr
            End Get
        End Property

        ''' <summary>
        ''' This and the following includes_ properties return False when no symbol configuration is
        ''' loaded; otherwise they pass on the matching flag of the configuration.
        ''' </summary>
        Public ReadOnly Property includes_PNR() As Boolean
            Get
                Dim res As Boolean = False
                If Me.pBlock IsNot Nothing Then
                    Return pBlock.IncludesPNR
                End If
                Return res
            End Get
        End Property

        Public ReadOnly Property includes_GNR() As Boolean
            Get
                Dim res As Boolean = False
                If Me.pBlock IsNot Nothing Then
                    Return pBlock.IncludesGNR
                End If
                Return res
            End Get
        End Property

        Public ReadOnly Property includes_GNRUNR() As Boolean
            Get
                Dim res As Boolean = False
                If Me.pBlock IsNot Nothing Then
                    Return pBlock.IncludesGNRUNR
                End If
                Return res
            End Get
        End Property
        Public ReadOnly Property includes_HOEHE() As Boolean
            Get
                Dim res As Boolean = False
                If Me.pBlock IsNot Nothing Then
                    Return pBlock.IncludesHOEHE
                End If
                Return res
            End Get
        End Property
        Public ReadOnly Property includes_HoeheMin() As Boolean
            Get
                Dim res As Boolean = False
                If Me.pBlock IsNot Nothing Then
                    Return pBlock.IncludesHoeheMin
                End If
                Return res
            End Get
        End Property

        Public ReadOnly Property includes_HoeheMax() As Boolean
            Get
                Dim res As Boolean = False
                If Me.pBlock IsNot Nothing Then
                    Return pBlock.IncludesHoeheMax
                End If
                Return res
            End Get
        End Property

        Public ReadOnly Property includes_Datum() As Boolean
            Get
                Dim res As Boolean = False
                If Me.pBlock IsNot Nothing Then
                    Return pBlock.IncludesDATUM
                End If
                Return res
            End Get
        End Property
        Public ReadOnly Property isDkmNutzung() As Boolean
            Get
                Dim res As Boolean = False
                If Me.pBlock IsNot Nothing Then
                    ' The group name is upper-cased before the match, so any group name containing
                    ' "nutz" in any letter case counts.
                    If pBlock.GroupName.ToUpper Like "*NUTZ*" Then _
                        Return True
                End If
                Return res
            End Get
        End Property

        Public ReadOnly Property BlockName() As String
            Get
                If Me.pBlock IsNot Nothing Then
                    ' Unlike Name, this returns "" instead of throwing when no configuration is
                    ' loaded.
                    Return Me.pBlock.BlockName
                Else
                    Return ""
                End If
            End Get
        End Property
        'Kodierung
        '--------------------------------------------------------------------------------------------------------------------------
        <Category("kodierte Aufnahme")> _
        <DisplayName("Code")> _
        Public ReadOnly Property CodeInternal() As String
            Get
                Dim res As String = ""
                ' The code is read from the cached extended data; without a cache or without a
                ' "CODE" entry the result is "".
                If pEEDDataCached IsNot Nothing Then
                    If pEEDDataCached.Contains("CODE") Then
                        res = CType(pEEDDataCached.Item("CODE"), ISHXData).ValueStr
                    End If
                End If
                Return res
            End Get
        End Property

        <Category("kodierte Aufnahme")> _
        <DisplayName("LCode")> _
        Public Property LCodeInternal() As String
            Get
                Return pLCodeInternal
            End Get
            Set(value As String)
                ' The value is trimmed before the comparison, so " L1 " over a stored "L1" is not
                ' a change and isChanged stays as it was.
                If pLCodeInternal <> value.Trim Then
                    pLCodeInternal = value.Trim
                    isChanged = True
                End If
            End Set
        End Property

        Public Overloads Shared Function PnrToSortStr(ByRef HMapPnt As HMap.HMapObjects.HMapBlock) As String
            Dim KgNr As String = ""

            If HMapPnt IsNot Nothing Then
                If My.Settings.AppForm_Point_KGNrUsed = True Then
                    Try
                        ' The indexer throws when the point has no KGNR property; the KgNr then
                        ' stays empty and is padded to "$$$$$$".
                        KgNr = HMapPnt("KGNR")
                    Catch ex As Exception
                        KgNr = ""
                    End Try
                End If
                If KgNr Is Nothing Then KgNr = ""
            End If
            ' The KgNr is padded here once and again in the string overload. A value that is
            ' already six characters comes through the second padding unchanged.
            KgNr = Right(StrDup(6, "$") & Replace(KgNr.ToUpper, "KGNR", ""), 6)

            Dim PNr As String = ""
            If HMapPnt IsNot Nothing Then
                Try
                    ' A missing PNR property becomes "0", while a Nothing point passes an empty
                    ' PNr; both end up with the numeric part "0" in the sort key.
                    PNr = HMapPnt("PNR")
                Catch ex As Exception
                    PNr = "0"
                End Try
            End If

            Return PnrToSortStr(KgNr, PNr)

        End Function
        Public Overloads Shared Function PnrToSortStr(ByVal KgNr As String, ByVal PNr As String) As String
            'sortierbarer Text für ObjectID: pnrSort = KgNr@Pnr(Präfix + Alphasort+Nr#ObjID
            'KgNr
            Dim kg = ""
            If KgNr IsNot Nothing Then
                kg = KgNr.Trim
            End If
            Dim pnrTxt = ""
            If PNr IsNot Nothing Then
                pnrTxt = PNr.Trim
            End If

            ' The upper-cased KgNr loses any "KGNR" text and is left-padded with "$" to exactly
            ' six characters; longer values keep only their last six. Example: "kgnr123" becomes
            ' "$$$123".
            kg = Right(StrDup(6, "$") & Replace(kg.ToUpper, "KGNR", ""), 6)

            'führende Ziffern (alphasort) speichern und in Folge immer links stehen um alle positiven oder negativen Ziffern benutzen zu könen
            'auffüllen mit So viele $-Zeichen bis die insgesamt erforderliche Länge erreicht.
            Dim pos As Integer = 0
            ' The loop scans from the end for the last non-digit; pos is the index just after it.
            ' Example: "A12" gives pos 1, so AlphaSort is "A" and NumSort is "12". "123" gives pos
            ' 0 with no text part, and "-5" gives AlphaSort "-" and NumSort "5".
            For i As Integer = pnrTxt.Length - 1 To 0 Step -1
                If "0123456789".IndexOf(pnrTxt.Substring(i, 1)) < 0 Then
                    pos = i + 1
                    Exit For
                End If
            Next
            Dim AlphaSort As String = ""
            If pos > 0 Then
                AlphaSort = Left(pnrTxt, pos)
            End If
            ' An empty point number, or one that ends in a non-digit, keeps NumSort at "0".
            Dim NumSort As String = "0"
            If pos < pnrTxt.Length Then _
                NumSort = pnrTxt.Substring(pos)
            ' Each part is left-padded with "$" to 20 characters. "$" comes before all digits in
            ' an ordinal comparison, so "$$9" sorts before "$10" and shorter numbers come first.
            ' Example: KgNr "123" with PNr "A12" gives "$$$123#" plus 19 "$" and "A", then "#",
            ' then 18 "$" and "12".
            pnrTxt = Right(StrDup(20, "$") & AlphaSort, 20) & "#" & Right(StrDup(20, "$") & NumSort, 20)
            pnrTxt = kg & "#" & pnrTxt

            Return pnrTxt
        End Function
        Public Overloads Shared Function PnrToSortStr(ByVal PNrFull As String) As String
            'evtl. FullKey(KgNr@PNr)

            If PNrFull Is Nothing Then
                PNrFull = ""
            Else
                PNrFull = PNrFull.Trim
            End If

            Dim KgNr = ""
            ' The KgNr part is taken only when the text contains "@", as in the PNr@KgNr form
            ' built by PNrFull; the point-number part is always taken with the same helper.
            If (PNrFull.IndexOf("@"c) >= 0) Then
                KgNr = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(PNrFull, -1, "@").Trim
            End If
            Dim pnr = ""
            pnr = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(PNrFull, 0, "@").Trim

            Return PnrToSortStr(KgNr, pnr)
        End Function
        Public Shared Function getHMapBlockCoords(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef ObjID As Teigha.DatabaseServices.ObjectId) As Teigha.Geometry.Point3d
            ' A new Point3d is the origin, so a block whose data cannot be loaded reports 0,0,0
            ' instead of throwing.
            Dim res As Teigha.Geometry.Point3d = New Point3d
            Try
                Dim HMapPNT As HMapObjects.HMapBlock = New HMapObjects.HMapBlock(ObjID)

                If HMapPNT IsNot Nothing Then
                    ' The coordinates come from the cached data of a new HMapBlock for the id,
                    ' read in the caller's transaction.
                    If HMapPNT.getCacheData(TrAct) Then
                        res = New Teigha.Geometry.Point3d(HMapPNT.PntX, HMapPNT.PntY, HMapPNT.PntZ)
                    End If
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("HMapBlock-Eigenschaften konnten nicht abgefragt werden", "TORTERIO.HMap.HMapObjects.HMapBlock.getHMapBlockCoords", ex)
            End Try

            Return res
        End Function
        Private Function getAttValues(ByRef TrAct As Transaction, ByRef BlRef As BlockReference, ByRef HMapBlockAtts As Collection) As Collection
            'isAttValues checked Symbol-Attribute gegen HMapBlockAtts

            Dim res As New Collection

            ' Without a transaction, a reference or any attributes, an empty collection is
            ' returned.
            If TrAct IsNot Nothing AndAlso _
                BlRef IsNot Nothing AndAlso _
                BlRef.AttributeCollection IsNot Nothing AndAlso _
                BlRef.AttributeCollection.Count > 0 Then

                ' Pos counts attributes in collection order, and each one is matched with the
                ' configuration entry whose AttIndex equals that position.
                Dim Pos As Integer = 0
                For Each AttId As Object In BlRef.AttributeCollection
                    Dim AttObj As Teigha.DatabaseServices.ObjectId = CType(AttId, Teigha.DatabaseServices.ObjectId)

                    Try
                        'attRef holen
                        Dim attRef As AttributeReference = _
                            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, AttObj, OpenMode.ForRead)

                        'Attributdefinitionen eingelesen  und checken
                        For Each at As Type2BlockAttributes In HMapBlockAtts
                            ' Only the first configuration entry with a matching AttIndex is used.
                            ' The value is added under its own key; a second value with the same
                            ' key throws and is dropped by the catch below.
                            If at.AttIndex = Pos Then
                                'Wert setzen
                                Dim AttRfVal As TORTERIOAttRef = New TORTERIOAttRef(attRef, at)
                                'property als Object wird zurückgeliefert , als ReferenzTypeTORTERIOObject
                                '   direkt an TorterioValue ablegen
                                '   TORTERIOObjects sind letztendliche DataBinding-Zielobjekte
                                'alternativ : Objekte durchwandern Branch for Branch via case-Anweisungen durchlaufen ... Reflexion für Faule ... und langsam machen

                                res.Add(AttRfVal, AttRfVal.Key)
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        'nichts zu tun -> Wert bleibt wie gehabt und ist ungültig
                    End Try
                    'eins weiter
                    Pos += 1
                Next
            End If

            Return res
        End Function

        Private Function getEEDValues(ByRef BlRef As BlockReference) As Collection
            Dim res As New Collection

            If BlRef IsNot Nothing AndAlso BlRef.XData IsNot Nothing Then
                Try
                    ' Only the extended data of the application "HMapPoint" is read; a reference
                    ' without it yields an empty collection.
                    Dim resbuf = BlRef.GetXDataForApplication("HMapPoint")
                    If resbuf IsNot Nothing Then

                        Dim buffer() As TypedValue = BlRef.GetXDataForApplication("HMapPoint").AsArray()
                        If buffer IsNot Nothing Then
                            If buffer.GetLength(0) >= 0 Then
                                'first liefert appname
                                Dim userDef As Boolean = False
                                'sonst nur definierte Attribute , 3 & 4 = Pnr- und Höhen-Attribut, Userdef-Attribute, andere Attribute
                                For Pos As Integer = 0 To buffer.GetLength(0) - 1
                                    Try
                                    ' Each value is wrapped together with its index in the buffer,
                                    ' so the order written by setEEDValues is what is read back
                                    ' here.
                                    Dim tv As New ISHXData(BlRef, Pos, buffer(Pos))

                                    ' The USERDEFVARSEC markers that enclose the user-defined
                                    ' section are skipped; the values between them are kept.
                                    If Not tv.Key.ToUpper.StartsWith("USERDEFVARSEC") Then
                                        'UserDef-Attribut-Bereichsmarken nicht speichern
                                        res.Add(tv, tv.Key)
                                    End If

                                    ' Besides filling the collection, the reading updates the
                                    ' pLCodeInternal field from "LCode".
                                    If tv.Key = "LCode" Then
                                        pLCodeInternal = tv.ValueStr
                                    End If
                                    If tv.Key = "PointScale" Then
                                        ' A comma is turned into a point before Val, so "2,5"
                                        ' reads as 2.5. A zero, negative or unreadable scale
                                        ' leaves pScale unchanged.
                                        If Val(tv.ValueStr.Replace(",", ".")) > 0 Then
                                            pScale = Val(tv.ValueStr.Replace(",", "."))
                                        End If
                                    End If
                                    Catch ex As Exception
                                        ' A value that cannot be read or added (e.g. a duplicate
                                        ' key) is skipped; the remaining values are still read.
                                    End Try

                                Next
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If

            Return res
        End Function
        Private Function setEEDValues(ByRef TrAct As Transaction, ByRef BlRef As BlockReference, ByRef Bl As HMapObjects.HMapBlock) As Boolean
            Dim res As Boolean

            ' A read-only reference is reopened for write; since BlRef is ByRef, the caller's
            ' variable also receives the writable object.
            If BlRef.IsWriteEnabled = False Then
                'BlRef schreibbar holen und schlüssig bleiben.
                BlRef = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, BlRef.ObjectId, OpenMode.ForWrite)
            End If

            Dim rbNew As Teigha.DatabaseServices.ResultBuffer
            rbNew = New Teigha.DatabaseServices.ResultBuffer

            ' The layout is positional: application name, an empty text, two zero reals, height,
            ' an empty text, code, an empty text, scale, three short flags, KgNr, an empty text,
            ' LCode, then the optional user section. getEEDValues reads values by their index, so
            ' adding or removing an entry shifts every later one.
            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1001, "HMapPoint"))
            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, ""))
            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1040, 0.0))
            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1040, 0.0))

            Dim hoehe As Double = 0.0
            Try
                If Bl("HOEHE") IsNot Nothing Then
                    ' The height text is parsed with a comma turned into a point, so "12,35" is
                    ' stored as 12.35. A missing or faulty value stores 0.0.
                    hoehe = Val(Bl("HOEHE").ToString.Replace(",", "."))
                End If
            Catch ex As Exception
                hoehe = 0.0
            End Try
            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1040, hoehe))

            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, ""))
            If Bl("CODE") IsNot Nothing Then
                rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, Bl("CODE")))
            Else
                rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, ""))
            End If
            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, ""))

            ' A scale that is not positive is written as 1.0, so the stored scale is always above
            ' zero.
            If pScale > 0 Then
                rbNew.Add(New Teigha.DatabaseServices.TypedValue(1040, pScale))
            Else
                rbNew.Add(New Teigha.DatabaseServices.TypedValue(1040, 1.0))
            End If

            Dim ivoe As Short = 1
            Try
                ' True becomes 1 and False 0. A missing property or one that cannot be converted
                ' keeps the default 1; the same holds for PNR_Visible below, while the number of
                ' decimal places defaults to -1.
                ivoe = IIf(Bl("HOEHE_Visible"), 1, 0)
            Catch ex As Exception
                ivoe = 1
            End Try
            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1070, ivoe))

            Dim idip As Short = -1
            Try
                idip = Bl("HOEHE_DecPlaces")
            Catch ex As Exception
                idip = -1
            End Try
            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1070, idip))

            Dim ipvi As Short = 1
            Try
                ipvi = IIf(Bl("PNR_Visible"), 1, 0)
            Catch ex As Exception
                ipvi = 1
            End Try
            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1070, ipvi))

            Dim kgNr As String = ""
            Try
                If Bl("KGNR") IsNot Nothing Then
                    kgNr = Bl("KGNR").ToString
                End If
            Catch ex As Exception
                kgNr = ""
            End Try
            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, kgNr))

            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, ""))
            If Bl("LCODE") IsNot Nothing Then
                ' The LCODE property is preferred; the LCodeInternal field is used only when that
                ' property is Nothing, and "" otherwise.
                rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, Bl("LCODE")))
            ElseIf Bl.LCodeInternal IsNot Nothing Then
                rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, Bl.LCodeInternal))
            Else
                rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, ""))
            End If

            'UserDef-Attribute
            Dim IsUserDefVarGiven As Boolean = False
            ' The scan stops at the first item that is not a TORTERIOTypeDescProperty, so only the
            ' properties before it are looked at.
            For Each UserProp As Object In Bl.GetAllProperties
                If TypeOf UserProp Is TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc.TORTERIOTypeDescProperty Then
                    Dim tdProp As TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc.TORTERIOTypeDescProperty
                    tdProp = UserProp

                    ' The names are wrapped in ";" on both sides, so only exact names are excluded
                    ' and a name such as "PNRX" is not mistaken for "PNR".
                    If Not (";PNR;PNR_VISIBLE;HOEHE;CODE;LCODE;HOEHE_VISIBLE;HOEHE_DECPLACES;KGNR;").Contains(";" & tdProp.Name.ToUpper & ";") Then

                        If IsUserDefVarGiven = False Then
                            rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, "USERDEFVARSEC01"))

                            IsUserDefVarGiven = True
                        End If
                        ' Each user property is stored as Name:Value; for example, a property
                        ' Material with the value Stein gives "Material:Stein". The start and end
                        ' markers are written only when at least one such property exists.
                        rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, tdProp.Name & ":" & tdProp.GetValue(Bl)))
                    End If
                Else
                    Exit For
                End If
            Next
            If IsUserDefVarGiven = True Then
                rbNew.Add(New Teigha.DatabaseServices.TypedValue(1000, "USERDEFVARSEC99"))
            End If

            Try
                BlRef.XData = rbNew
                res = True
            Catch ex As Exception
                ' If the error message starts with EREGAPPIDNOT, the application names are
                ' registered and the assignment is tried exactly once more; any other error is
                ' only reported and the result stays False.
                If ex.Message.ToUpper Like "EREGAPPIDNOT*" Then
                    AcadDocHandler.RegEEDAppNames(TrAct)

                    'Nach Registerung neuer Versuch
                    Try
                        BlRef.XData = rbNew
                        res = True
                    Catch exI As Exception
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Daten konnten nicht (vollständig) am Element gespeichert werden", "TORTERIO.HMap.HMapObjects.setEEDValues(1)", exI)
                    End Try
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Daten konnten nicht (vollständig) am Element gespeichert werden", "TORTERIO.HMap.HMapObjects.setEEDValues(2)", ex)
                End If
            End Try
            ' The buffer is disposed whether the assignment succeeded or not; the result reports
            ' whether the XData was set.
            rbNew.Dispose()

            Return res
        End Function

        ''' <summary>
        ''' Takes the text after the last "\" and after the last "/", then removes a ".dwg" ending
        ''' in any letter case. Example: "C:\Symbole\Baum.DWG" gives "Baum". A null or blank input
        ''' is returned as it is.
        ''' </summary>
        Shared Function DWGNameToBlockName(DwgName As String) As String
            'Blockname aus Dateiname ohne Pfad und Endung
            Dim res As String = DwgName

            If Not String.IsNullOrWhiteSpace(DwgName) Then
                If res.Contains("\") Then
                    'bis zum letzten \ abschneiden
                    res = Mid(res, res.LastIndexOf("\") + 2)
                End If
                If res.Contains("/") Then
                    'bis zum letzten / abschneiden
                    res = Mid(res, res.LastIndexOf("/") + 2)
                End If
                If res.ToUpper.EndsWith(".DWG") Then
                    res = Left(res, res.Length - 4)
                End If
            End If

            Return res
        End Function

    End Class

End Class
