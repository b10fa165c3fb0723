' Wraps a block reference in the model space as an HMap point and supports swapping its symbol,
' reading its point numbers and building sort keys. The Name setter replaces the block reference
' in a single locked transaction. It copies the old reference's values onto the new one, erases
' the old one and saves the cache, rolling the object's own fields back in Finally if nothing was
' committed. The point-number properties read the cached "PNR" and "KGNR" items. The PnrToSortStr
' overloads turn them into fixed-width sort keys. Private helpers turn a reference's attributes
' and its "HMapPoint" XData into keyed collections, and set pLCodeInternal and pScale along the
' way.
Imports System.Collections.ObjectModel
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.HMapDGM

' ==== HMapObjects-Klasse ----
Partial Public Class HMapObjects
#Region "HMAP-Point (Block)"
    Partial Public Class HMapBlock
        Inherits HMapObjectBase
#Region " == Public-Properties ---- "
        ''' <summary>
        ''' The getter only works after the cache has been loaded and throws otherwise. The setter
        ''' swaps the symbol by inserting a new block reference in place of the current one.
        ''' </summary>
        <System.ComponentModel.DisplayName("SymbolName"), System.ComponentModel.Description("HMap-SymbolName"), System.ComponentModel.Category("HMap-PunktEigenschaften")>
        Public Property Name() As String
            Get
                If CacheValuesOK Then
                    Return pBlock.BlockName
                Else
                    Throw New System.Exception("ElementData not cached")
                End If
            End Get
            Set(ByVal value As String)
                ' A swap happens only when the upper-cased value differs from the stored block
                ' name, so a value differing only in case from an upper-case stored name does
                ' nothing; a Nothing value throws here, outside the Try.
                If value.ToUpper <> pBlock.BlockName Then
                    ' Blocktausch
                    Dim BlAlt As String = pBlock.BlockName ' Alten Blocknamen speichern
                    Dim aDoc As Document = Nothing
                    Dim aDocLock As DocumentLock = Nothing
                    Dim trAct As Transaction = Nothing
                    ' The current object ID and definition are kept so that Finally can restore
                    ' them if the swap is not committed.
                    Dim oldObjID As ObjectId = Me.pObjID
                    Dim oldBlock As Type2Block = Me.pBlock
                    Dim bCommitted As Boolean = False
                    Try
                        aDoc = AcadDocHandler.AcadDoc
                        ' The lock is held for the whole swap and released in Finally, after the
                        ' transaction has been disposed.
                        aDocLock = aDoc.LockDocument
                        trAct = aDoc.TransactionManager.StartTransaction

                        Dim blTabRec As BlockTableRecord = getModelSpace(trAct, aDoc.Database, OpenMode.ForWrite)
                        Dim blRef As BlockReference = getObjectByObjectID(trAct, ObjID, OpenMode.ForWrite)
                        ' Without a point definition for the new name only a message is queued;
                        ' pObjID is unchanged, so Finally restores nothing.
                        Dim BlDefNew As Type2Block = HMapDGM.HMapSymbols.getPointDef(value)
                        If BlDefNew Is Nothing Then
                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Blockbestimmung für Symbolauswertung ... Blockname '" & value & "' nicht gefunden.")
                        Else
                            ' Two directories are passed for resolving the block file, the
                            ' preferred one first; in each, the "<TORTERIOAcadAppsPath>"
                            ' placeholder is replaced by the configured application path.
                            Dim BlFullNameInsert As String = BlockNameToFullName(trAct, aDoc, value, New String() {Replace(My.MySettings.Default.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.MySettings.Default.TORTERIOAcadAppsPath), Replace(My.MySettings.Default.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.MySettings.Default.TORTERIOAcadAppsPath)}, True)
                            Dim newRefID As ObjectId = New ObjectId
                            ' einfügen des neuen Blocks (Umskalierung aus Planbesatzdefinitionen erfolgt nach Einfügen)
                            If BlDefNew.ScaleToPlanscale = 1 Then
                                ' A definition with ScaleToPlanscale = 1 keeps the old reference's
                                ' scale factors; any other value inserts at 1,1,1 and leaves
                                ' rescaling to the plan settings.
                                newRefID = BlockRefInsert(trAct, aDoc, blTabRec, BlFullNameInsert, blRef.Position, blRef.LayerId, blRef.ScaleFactors, blRef.Rotation, True)
                            Else
                                Dim blScale As New Scale3d(1, 1, 1)
                                newRefID = BlockRefInsert(trAct, aDoc, blTabRec, BlFullNameInsert, blRef.Position, blRef.LayerId, blScale, blRef.Rotation, True)
                            End If
                            ' If the insert gives no valid ID, nothing is committed and disposing
                            ' the transaction discards the changes.
                            If newRefID.IsValid Then
                                ' ein neuer Blockverweis wurde eingefügt, jetzt sind Attibute und alles weitere zu übertragen
                                Me.pObjID = newRefID
                                ' The cache is reset and reloaded so that the object's data now
                                ' comes from the new reference.
                                Me.CacheValuesOK = False ' um Daten des neuen Punkts abzufragen ...
                                getCacheData(trAct)
                                ' evtl. alle übernehmbaren Attribute der alten Blockdefinition in die neue Blockdefinition übernehmen...
                                Dim newBlObj As New HMapBlock(blRef.ObjectId)
                                If newBlObj.getCacheData(trAct) Then
                                    For Each pd As Type2BlockProperties In pBlock.Properties
                                        Try
                                            MyBase.Item(pd.PropName.ToUpper) = newBlObj.Item(pd.PropName.ToUpper)
                                        Catch ex As Exception
                                        End Try
                                    Next
                                    ' Attributpositionen übernehmen, bei denen Attribute positionert bleiben sollen
                                    If BlDefNew.AttPosHold = 0 Then
                                        ' blDefalt is looked up from the new name and blDefneu
                                        ' from the old name; attributes are paired by equal
                                        ' default text, and only the first match per attribute is
                                        ' used.
                                        Dim blDefalt As Type2Block = HMapDGM.HMapSymbols.getPointDef(value.ToUpper)
                                        Dim blDefneu As Type2Block = HMapDGM.HMapSymbols.getPointDef(BlAlt)
                                        For Each att As Type2BlockAttributes In blDefalt.Attributes
                                            For Each attChg As Type2BlockAttributes In blDefneu.Attributes
                                                If att.TextString = attChg.TextString Then
                                                    ' gleicher Vorbelegungstext -> Übernahme des Inhalts und Position
                                                    Dim AttRefNew As AttributeReference = BlockRefGetAttRef(trAct, newRefID, att.AttName, OpenMode.ForWrite)
                                                    Dim AttRefOld As AttributeReference = BlockRefGetAttRef(trAct, blRef.ObjectId, attChg.AttName, OpenMode.ForRead)
                                                    ' When a match exists, the old attribute is read
                                                    ' again by its index, replacing the result of the
                                                    ' lookup by name.
                                                    If attChg IsNot Nothing Then AttRefOld = BlockRefGetAttRef(trAct, blRef.ObjectId, attChg.AttIndex, OpenMode.ForRead)
                                                    If attChg IsNot Nothing Then setPositionPoint(AttRefNew, getTextPositionPoint(AttRefOld))
                                                    Exit For
                                                End If
                                            Next
                                        Next
                                    End If
                                    ' die neue Blockdefinition dem HMapBlockobjekt mitteilen
                                    Me.pBlock = BlDefNew
                                    ' alten Blockverweis aus der Datenbank löschen 
                                    blRef.Erase(True)
                                    ' Transaktion committen ...
                                    If saveCacheData(trAct, False) Then
                                        ' The data are saved into the new reference within the
                                        ' same transaction; only if that succeeds is the
                                        ' transaction committed, otherwise disposing it undoes the
                                        ' insert and the erase.
                                        Me.isChanged = True
                                        trAct.Commit()
                                        bCommitted = True
                                        'Objekthandler explizit aktualisieren!
                                        Dim aSelSet As SelectionSet = aDoc.Editor.SelectImplied.Value
                                        ' When more than one object is selected implicitly, the
                                        ' selection is cleared after the swap.
                                        If Not aSelSet Is Nothing AndAlso aSelSet.GetObjectIds.Length > 1 Then
                                            aDoc.Editor.SetImpliedSelection(New Autodesk.AutoCAD.DatabaseServices.ObjectId() {})
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' Errors are reported only; the field rollback and the disposal follow in
                        ' Finally.
                        TORTERIOMessaging.MessageAdd("Fehler bei Blocktausch", "TORTERIO.HMap.HMapObjects.HMapBlock.Name", ex)
                    Finally
                        ' Without a commit, the object goes back to the old ID and definition, and
                        ' its cache is marked stale so that it is reread.
                        If Not bCommitted AndAlso Not Me.pObjID.Equals(oldObjID) Then
                            Me.pObjID = oldObjID
                            Me.pBlock = oldBlock
                            Me.CacheValuesOK = False
                        End If
                        ' The transaction is disposed before the document lock is released.
                        If trAct IsNot Nothing Then
                            trAct.Dispose()
                            trAct = Nothing
                        End If
                        If aDocLock IsNot Nothing Then
                            aDocLock.Dispose()
                            aDocLock = Nothing
                        End If
                    End Try
                End If
            End Set
        End Property
        ''' <summary>
        ''' Returns the "PNR" item as text, or "PNRunknown" if reading it throws.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property PNrSingle() As String
            Get
                Dim ret As String = ""
                Try
                    ret = CStr(MyBase.Item("PNR"))
                Catch ex As System.Exception
                    ret = "PNRunknown"
                End Try
                Return ret
            End Get
        End Property
        ''' <summary>
        ''' With the KGNR setting on, the KG number is appended after "@". For example, PNR "12" and
        ''' KGNR "4711" give "12@4711".
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property PNrFull() As String
            Get
                Dim ret As String = ""
                Try
                    ret = CStr(MyBase.Item("PNR"))
                Catch ex As System.Exception
                    ret = "PNRunknown"
                End Try
                If My.MySettings.Default.AppForm_Point_KGNrUsed Then
                    Try
                        ret &= "@" & CStr(MyBase.Item("KGNR"))
                    Catch ex As System.Exception
                        ret &= "@KGNRunknown"
                    End Try
                End If
                ' An empty KGNR leaves a trailing "@", which is cut off, so "12@" becomes "12".
                If ret.EndsWith("@") Then ret = ret.Substring(0, ret.Length - 1)
                Return ret
            End Get
        End Property
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property PNrSortStr() As String
            Get
                ' Delegates to the shared overload that reads KGNR and PNR from this point.
                Return PnrToSortStr(Me)
            End Get
        End Property

        ''' <summary>
        ''' Each includes_ property passes on the matching flag of the current definition and
        ''' returns False while no definition is set.
        ''' </summary>
        Public ReadOnly Property includes_PNR() As Boolean
            Get
                Dim ret As Boolean = False
                If pBlock IsNot Nothing Then
                    ret = pBlock.IncludesPNR
                End If
                Return ret
            End Get
        End Property

        Public ReadOnly Property includes_GNR() As Boolean
            Get
                Dim ret As Boolean = False
                If pBlock IsNot Nothing Then
                    ret = pBlock.IncludesGNR
                End If
                Return ret
            End Get
        End Property

        Public ReadOnly Property includes_GNRUNR() As Boolean
            Get
                Dim ret As Boolean = False
                If pBlock IsNot Nothing Then
                    ret = pBlock.IncludesGNRUNR
                End If
                Return ret
            End Get
        End Property

        Public ReadOnly Property includes_HOEHE() As Boolean
            Get
                Dim ret As Boolean = False
                If pBlock IsNot Nothing Then
                    ret = pBlock.IncludesHOEHE
                End If
                Return ret
            End Get
        End Property

        Public ReadOnly Property includes_HoeheMin() As Boolean
            Get
                Dim ret As Boolean = False
                If pBlock IsNot Nothing Then
                    ret = pBlock.IncludesHoeheMin
                End If
                Return ret
            End Get
        End Property

        Public ReadOnly Property includes_HoeheMax() As Boolean
            Get
                Dim ret As Boolean = False
                If pBlock IsNot Nothing Then
                    ret = pBlock.IncludesHoeheMax
                End If
                Return ret
            End Get
        End Property

        Public ReadOnly Property includes_Datum() As Boolean
            Get
                Dim ret As Boolean = False
                If pBlock IsNot Nothing Then
                    ret = pBlock.IncludesDATUM
                End If
                Return ret
            End Get
        End Property

        Public ReadOnly Property isDkmNutzung() As Boolean
            Get
                Dim ret As Boolean = False
                ' True when the definition's group name, upper-cased, contains "NUTZ"; False
                ' without a definition.
                If pBlock IsNot Nothing AndAlso pBlock.GroupName.ToUpper Like "*NUTZ*" Then
                    ret = True
                End If
                Return ret
            End Get
        End Property
        Public ReadOnly Property BlockName() As String
            Get
                ' Unlike Name, this does not need a loaded cache and returns an empty string when
                ' no definition is set.
                If Not pBlock Is Nothing Then
                    Return pBlock.BlockName
                Else
                    Return ""
                End If
            End Get
        End Property
        <System.ComponentModel.Category("kodierte Aufnahme"), System.ComponentModel.DisplayName("Code")>
        Public ReadOnly Property CodeInternal() As String
            Get
                Dim ret As String = ""
                ' Reads the "CODE" entry of the cached XData collection; if there is no cache or
                ' no such entry, the result is empty.
                If pEEDDataCached IsNot Nothing AndAlso pEEDDataCached.Contains("CODE") Then
                    ret = DirectCast(pEEDDataCached("CODE"), ISHXData).ValueStr
                End If
                Return ret
            End Get
        End Property

        <System.ComponentModel.Category("kodierte Aufnahme"), System.ComponentModel.DisplayName("LCode")>
        Public Property LCodeInternal() As String
            Get
                Return pLCodeInternal
            End Get
            Set(ByVal value As String)
                ' The value is stored trimmed, and isChanged is set only on a real change; a
                ' Nothing value throws at Trim.
                If pLCodeInternal <> value.Trim Then
                    pLCodeInternal = value.Trim
                    isChanged = True
                End If
            End Set
        End Property

#End Region

#Region " == Fubktionen ---- "
        ''' <summary>
        ''' Uses KGNR only when the KGNR setting is on; a failing or Nothing KGNR becomes empty, and
        ''' a failing PNR becomes "0".
        ''' </summary>
        Public Shared Function PnrToSortStr(ByRef HMapPnt As HMapObjects.HMapBlock) As String
            Dim ret As String = ""
            If HMapPnt IsNot Nothing AndAlso My.MySettings.Default.AppForm_Point_KGNrUsed Then
                Try
                    ret = CStr(HMapPnt.Item("KGNR"))
                Catch ex As System.Exception
                    ret = ""
                End Try
                If ret Is Nothing Then ret = ""
            End If
            ' The KG number is upper-cased, any "KGNR" text is removed, and it is left-padded with
            ' "$" to six characters, keeping the rightmost six. The two-string overload repeats
            ' this with no further change.
            ret = Right((StrDup(6, "$")) & Replace(ret.ToUpper, "KGNR", ""), 6)
            Dim sPNR As String = ""
            If HMapPnt IsNot Nothing Then
                Try
                    sPNR = CStr(HMapPnt.Item("PNR"))
                Catch ex As Exception
                    sPNR = "0"
                End Try
            End If
            Return PnrToSortStr(ret, sPNR)
        End Function
        ''' <summary>
        ''' Builds "KG#TEXT#NUMBER", where the PNR is split into a text prefix and its trailing
        ''' digits. Each part is padded with "$" to a fixed width, so in ordinal comparison "$"
        ''' (0x24) sorts before digits and letters and shorter numbers sort first.
        ''' </summary>
        Public Shared Function PnrToSortStr(ByVal KgNr As String, ByVal PNr As String) As String
            Dim ret As String = ""
            If KgNr Is Nothing Then
                ret = ""
            Else
                ret = KgNr.Trim
            End If
            Dim sPNR As String = ""
            If PNr Is Nothing Then
                sPNR = ""
            Else
                sPNR = PNr.Trim
            End If
            ' Example: KgNr "1234" becomes "$$1234"; a KG number longer than six characters loses
            ' its leading characters.
            ret = Right((StrDup(6, "$")) & Replace(ret.ToUpper, "KGNR", ""), 6)
            ' Sonderbehandlung für PNR
            Dim iPosFirstNotNumeric As Integer = 0
            ' The scan runs from the end to find the last non-digit; iPosFirstNotNumeric is the
            ' index after it, or 0 if every character is a digit.
            For i As Integer = sPNR.Length - 1 To 0 Step -1
                If "0123456789".IndexOf(sPNR.Substring(i, 1)) < 0 Then
                    iPosFirstNotNumeric = i + 1
                    Exit For
                End If
            Next
            Dim TeilText As String = ""
            ' Example: PNr "A12" gives TeilText "A" and TeilNr "12"; an empty or all-text PNr gets
            ' TeilNr "0".
            If iPosFirstNotNumeric > 0 Then TeilText = sPNR.Substring(0, iPosFirstNotNumeric)
            Dim TeilNr As String = "0"
            If iPosFirstNotNumeric < sPNR.Length Then TeilNr = sPNR.Substring(iPosFirstNotNumeric)
            ' Both parts are padded to 20 characters, so with KgNr "1234" and PNr "A12" the result
            ' is "$$1234#" followed by 19 "$", "A", "#", 18 "$" and "12".
            sPNR = Right((StrDup(20, "$")) & TeilText, 20) & "#" & Right((StrDup(20, "$")) & TeilNr, 20)
            Return ret & "#" & sPNR
        End Function
        ''' <summary>
        ''' Parses the "PNR@KGNR" form that PNrFull produces; the KG number is taken only when an
        ''' "@" is present.
        ''' </summary>
        Public Shared Function PnrToSortStr(ByVal PNrFull As String) As String
            If PNrFull Is Nothing Then
                PNrFull = ""
            Else
                PNrFull = PNrFull.Trim
            End If
            Dim KgNr As String = ""
            If PNrFull.IndexOf("@"c) >= 0 Then
                KgNr = TORTERIO_StringPart(PNrFull, -1, "@").Trim
            End If
            Dim PNr As String = ""
            PNr = TORTERIO_StringPart(PNrFull, 0, "@").Trim
            Return PnrToSortStr(KgNr, PNr)
        End Function
        ''' <summary>
        ''' Loads a temporary HMapBlock inside the caller's transaction and returns its PntX, PntY
        ''' and PntZ.
        ''' </summary>
        Public Shared Function getHMapBlockCoords(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef ObjID As ObjectId) As Point3d
            Dim ret As New Point3d()
            Try
                Dim hmapObj As New HMapObjects.HMapBlock(ObjID)
                If hmapObj IsNot Nothing Then
                    If hmapObj.getCacheData(TrAct) Then
                        ret = New Point3d(hmapObj.PntX, hmapObj.PntY, hmapObj.PntZ)
                    End If
                End If
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("HMapBlock-Eigenschaften konnten nicht abgefragt werden", "TORTERIO.HMap.HMapObjects.HMapBlock.getHMapBlockCoords", ex)
            End Try
            ' If loading fails or throws, the default Point3d, the origin, is returned, so callers
            ' cannot tell a failure from a point at 0,0,0.
            Return ret
        End Function
#End Region

#Region " == Attribute-Funktionen ---- "

        ''' <summary>
        ''' Maps each attribute reference to the definition attribute whose AttIndex equals its
        ''' position in the reference's AttributeCollection, and keys the wrapper by its Key.
        ''' </summary>
        Private Function getAttValues(ByRef TrAct As Transaction, ByRef BlRef As BlockReference, ByRef HMapBlockAtts As Microsoft.VisualBasic.Collection) As Microsoft.VisualBasic.Collection
            Dim ret As New Microsoft.VisualBasic.Collection()
            ' With no transaction, no reference or no attributes, an empty collection is returned.
            If TrAct Is Nothing OrElse BlRef Is Nothing OrElse BlRef.AttributeCollection Is Nothing OrElse BlRef.AttributeCollection.Count <= 0 Then
                Return ret
            End If
            ' ----- Auswertung der Attribute (Alle AttRef in Block !!!!)
            Dim iAtt As Integer = 0 ' Zählvariable für eine verlässliche Zuordnung der eund aus im Block enthaltenen Attribute im HMap-Format
            For Each AttRefID As ObjectId In BlRef.AttributeCollection
                Dim attRef As AttributeReference
                Try
                    ' Block-infos auslesen - sichert eine genaue Zuordnung des ermittelten Wertes und des zugehörigen Feldnamens
                    attRef = getObjectByObjectID(TrAct, AttRefID, OpenMode.ForRead)
                    ' Only the first definition with a matching index is used; a position without
                    ' a definition adds nothing.
                    For Each blAtt As Type2BlockAttributes In HMapBlockAtts
                        If blAtt.AttIndex = iAtt Then
                            Dim bAttRef As TORTERIOAttRef = New TORTERIOAttRef(attRef, blAtt)
                            ' A duplicate key throws and is swallowed, so that attribute is
                            ' dropped.
                            ret.Add(bAttRef, bAttRef.Key)
                            Exit For
                        End If
                    Next
                Catch ex As System.Exception
                End Try
                ' iAtt advances for every attribute reference, also when reading or adding
                ' it throws, so later attributes keep their definition index.
                iAtt += 1
            Next
            Return ret
        End Function
#End Region

#Region " == EEDData-Funktionen ---- "
        ''' <summary>
        ''' Reads the "HMapPoint" XData of the reference into a keyed collection and, as side
        ''' effects, sets pLCodeInternal and pScale.
        ''' </summary>
        Private Function getEEDValues(ByRef BlRef As BlockReference) As Microsoft.VisualBasic.Collection
            Dim ret As New Microsoft.VisualBasic.Collection()
            If Not BlRef Is Nothing AndAlso Not BlRef.XData Is Nothing Then
                ' ----- Auswertung der EED-Infos (XData auf Userdata HMapPoint)
                Try
                    Dim RBuf As ResultBuffer = BlRef.GetXDataForApplication("HMapPoint")
                    If Not RBuf Is Nothing Then
                        Dim aVals() As TypedValue = BlRef.GetXDataForApplication("HMapPoint").AsArray
                        If Not aVals Is Nothing AndAlso aVals.GetLength(0) >= 0 Then
                            Dim origPScaleSet As Boolean = False
                            For r As Integer = 0 To aVals.GetLength(0) - 1
                                Try
                                ' Each TypedValue is wrapped together with its position r; keys
                                ' starting with "USERDEFVARSEC" are kept out of the collection.
                                Dim xRead As ISHXData = New ISHXData(BlRef, r, aVals(r))
                                If xRead.Key.ToUpper.StartsWith("USERDEFVARSEC") = False Then
                                    ' A duplicate key makes Add throw. The inner Catch then
                                    ' skips only this entry, and the loop goes on with the
                                    ' remaining values.
                                    ret.Add(xRead, xRead.Key)
                                End If
                                ' The "LCode" key is matched case-sensitively, and its value
                                ' becomes the internal LCode without setting isChanged.
                                If xRead.Key = "LCode" Then
                                    pLCodeInternal = xRead.ValueStr
                                End If
                                ' Commas are turned into dots because Val only reads a dot as the
                                ' decimal separator; for example "2,5" gives 2.5. Only values
                                ' above zero replace pScale.
                                If xRead.Key = "PointScale" AndAlso Val(xRead.ValueStr.Replace(",", ".")) > 0 Then
                                    pScale = Val(xRead.ValueStr.Replace(",", "."))
                                End If
                                Catch ex As System.Exception
                                End Try
                            Next
                        End If
                    End If
                Catch ex As System.Exception
                End Try
            End If
            ' Failures while reading the XData are swallowed, so a partly read or empty collection
            ' may be returned.
            Return ret
        End Function

#End Region
    End Class
#End Region
End Class
' ====
