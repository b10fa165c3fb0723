Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports Teigha.DatabaseServices

Imports Teigha.Runtime
Imports Teigha.Geometry

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
#If BCAD_Ende = 2021 Then
Imports TORTERIO.HMap.BricscadDb
Imports TORTERIO.HMap.BricscadApp
Imports TORTERIO.HMap.BricscadEditor
#Else
Imports BricscadDb
Imports BricscadApp
Imports BricscadEditor
#End If

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class HMapObjects

    ''' <summary>
    ''' Basisklasse Signaturen
    '''     diffuse Klassenvariablen und Methoden
    ''' </summary>
    Partial Public MustInherit Class HMapSigBase
        Inherits HMapObjectBase

#Region "Methoden"

        ''' <summary>
        ''' bindet alle Geoemtrien der Signatur ein
        ''' </summary>
        Public Function getAllGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean

            Dim ret As Boolean = False
            If Not Me.Key Is Nothing AndAlso Me.Key.Length > 0 Then
                Try

                    ' Without ReInit, a valid first border keeps the cached IDs and returns True,
                    ' even if pSigLines is empty or Nothing.
                    If ReInit = False AndAlso Me.pBorderObjID1.IsNull = False AndAlso Me.pBorderObjID1.IsValid = True Then
                        ' bereits vorhandene Daten beibehalten
                        ret = True
                    Else
                        ' Signaturlinien
                        If Not pSigLines Is Nothing AndAlso Not pSigLines.IsDisposed Then pSigLines.Dispose()
                        pSigLines = New ObjectIdCollection

                        ' alle Objekt mit passender Signaturkennung selektieren
                        Dim SigSelSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, Me.Key, False)
                        If SigSelSet Is Nothing = False AndAlso SigSelSet.GetObjectIds.Length > 0 Then
                            ' Elemente übernehmen
                            For Each actObj As SelectedObject In SigSelSet
                                ' Typ des Elementes ermitteln (Rahmen oder Teilobjekt)
                                Dim xdataSubObj As TypedValue() = TORTERIOAcTools.getObjectByObjectID(TrAct, actObj.ObjectId, OpenMode.ForRead).XData.AsArray
                                Dim tvsLenSubObj As Integer = xdataSubObj.GetUpperBound(0)

                                For i As Integer = 0 To tvsLenSubObj
                                    Dim tv As TypedValue = xdataSubObj(i)

                                    ' Only XData of this key's application counts. The value right
                                    ' after the application name holds the entity's role.
                                    If tv.TypeCode = 1001 AndAlso tv.Value.ToString = Me.Key Then
                                        ' Signatur gefunden 
                                        Select Case CInt(xdataSubObj(i + 1).Value)
                                            Case HMapSigBase.SigEntityType.Border1
                                                ' Rahmen gefunden und angegebene Plotlänge als Breite bzw. Plotlänge übernehmen
                                                pBorderObjID1 = actObj.ObjectId
                                            Case HMapSigBase.SigEntityType.Border2
                                                ' Aufmass 
                                                pBorderObjID2 = actObj.ObjectId
                                            Case HMapSigBase.SigEntityType.SubEnt
                                                ' Signaturlinie übernehmen
                                                pSigLines.Add(actObj.ObjectId)
                                        End Select
                                    End If
                                Next i
                            Next actObj
                        End If

                    End If

                Catch ex As System.Exception

                End Try

                ' Success needs a valid first border and at least one signature line. The second
                ' border is optional. Exceptions above are swallowed, so this may judge partially
                ' collected results.
                If pBorderObjID1.IsValid AndAlso Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then ret = True

            Else
                ret = False
            End If

            Return ret

        End Function

        ''' <summary>
        ''' die Signaturlinien der Signatur löschen
        ''' </summary>
        Public Function deleteSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean

            Dim ret As Boolean = True
            Try
                ' ReInit forces the line IDs to be reread from the drawing instead of taking the
                ' cached ones.
                Me.getAllGeom(TrAct, AcadDoc, True)
                ' löschen der temporären Signaturgrafik
                If Not Me.pSigLines Is Nothing AndAlso Me.pSigLines.Count > 0 Then
                    For i As Integer = (Me.pSigLines.Count - 1) To 0 Step -1
                        ' Each line is erased in its own Try, so one failing entity does not stop
                        ' the rest.
                        Try
                            Dim tmpObjID As ObjectId = pSigLines.Item(i)
                            If tmpObjID.IsValid AndAlso tmpObjID.IsErased = False Then
                                Dim tmpObj As DBObject = TORTERIOAcTools.getObjectByObjectID(TrAct, tmpObjID, OpenMode.ForWrite)
                                If Not tmpObj Is Nothing Then
                                    ' Exact type match. For a block reference its block definition
                                    ' is erased too, so the generated block does not remain in the
                                    ' block table.
                                    If tmpObj.GetType.Equals(GetType(Teigha.DatabaseServices.BlockReference)) Then
                                        TrAct.GetObject(CType(tmpObj, Teigha.DatabaseServices.BlockReference).BlockTableRecord, OpenMode.ForWrite).Erase()
                                    End If
                                    tmpObj.Erase(True)
                                End If
                            End If
                        Catch ex As System.Exception
                        End Try
                    Next
                End If

                ' Afterwards pSigLines is Nothing. If the first border is valid, getAllGeom only
                ' rebuilds the list when called with ReInit.
                If Not Me.pSigLines Is Nothing Then
                    If Not Me.pSigLines.IsDisposed Then Me.pSigLines.Dispose()
                    Me.pSigLines = Nothing
                End If

            Catch ex As System.Exception
                ret = False
            End Try

            ' Failures on single lines are ignored. False only results from an exception outside
            ' the loop.
            Return ret

        End Function

        ''' <summary>
        ''' exploded die Rahmengeometrie
        ''' </summary>
        Public Function explodeSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal EraseSigLines As Boolean) As Boolean

            Try
                Dim tvHMapSigUsed(0) As Short
                Dim tvHMapSigValuesUsed(0) As Object

                Dim tvHMapSig1(0) As Short
                Dim tvHMapSigValues1(0) As Object

                ' Writing only the application name with no values clears that application's
                ' XData, so borders and lines lose their link to this signature key.
                tvHMapSigUsed(0) = 1001     'EED-Key
                tvHMapSigValuesUsed(0) = Me.Key

                tvHMapSig1(0) = 1001    ' Kennung Signaturelement
                tvHMapSigValues1(0) = "HMapSig"

                ' Rahmen
                If Me.pBorderObjID1.IsValid Then
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pBorderObjID1, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(tvHMapSigUsed, tvHMapSigValuesUsed)
                End If
                If Me.pBorderObjID2.IsValid Then
                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pBorderObjID2, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(tvHMapSigUsed, tvHMapSigValuesUsed)
                End If
                ' Signaturlinien
                If Not Me.pSigLines Is Nothing AndAlso Me.pSigLines.Count > 0 Then
                    If EraseSigLines = True Then
                        ' IDs are erased without any check, so pSigLines must already hold
                        ' current, unerased IDs, e.g. from getAllGeom. explodeSig does not refresh
                        ' them.
                        For i As Integer = 0 To (Me.pSigLines.Count - 1)
                            ' Signaturlinie löschen
                            TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pSigLines.Item(i), OpenMode.ForWrite).Erase(True)
                        Next
                    Else
                        For i As Integer = 0 To (Me.pSigLines.Count - 1)
                            Dim tmpEnt As Entity = TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pSigLines.Item(i), OpenMode.ForWrite)
                            ' Block references are only exploded while annotative scaling is not
                            ' active. Otherwise they keep their block and only have their XData
                            ' cleared below.
                            If tmpEnt.GetType.Equals(GetType(BlockReference)) AndAlso Not F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                                ' wenn Signaturlinien kopiert werden explodieren (wenn "Alt-Signatur" von Neu-Signatur übergeführt werden 'F_TORTERIOPlanListEdit.Form_Load')
                                Dim tmpDbColl As New DBObjectCollection
                                ' Layer and owning space are read before the reference is erased.
                                ' The exploded parts are appended there, on that layer.
                                Dim tmpID As ObjectId = tmpEnt.LayerId
                                Dim BTRpire As Teigha.DatabaseServices.BlockTableRecord = TORTERIOAcTools.getObjectByObjectID(TrAct, tmpEnt.BlockId, OpenMode.ForWrite)
                                Try
                                    CType(tmpEnt, Teigha.DatabaseServices.BlockReference).Explode(tmpDbColl)
                                Catch ex As System.Exception
                                Finally
                                    ' The reference is erased even when Explode throws. In that
                                    ' case nothing replaces it.
                                    tmpEnt.Erase()
                                End Try

                                If Not tmpDbColl Is Nothing AndAlso tmpDbColl.Count > 0 Then
                                    For Each elm As Entity In tmpDbColl
                                        elm.LayerId = tmpID
                                        BTRpire.AppendEntity(elm)
                                        TrAct.AddNewlyCreatedDBObject(elm, True)
                                    Next
                                End If
                            Else

                                CType(tmpEnt.AcadObject, BricscadDb.AcadEntity).SetXData(tvHMapSigUsed, tvHMapSigValuesUsed)

                                CType(tmpEnt.AcadObject, BricscadDb.AcadEntity).SetXData(tvHMapSig1, tvHMapSigValues1)
                            End If
                        Next
                    End If
                End If

                Return True

            Catch ex As System.Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Überprüfen ob der Rahmen gleich dem aktuellen Rahmen der ist
        '''     überprüfung über ObjectID's der eincodierten Rahmen
        ''' </summary>
        ''' <param name="ObjIDs">ObjectIDs die mit dem Rahmen der Kollektion überprüft werden sollen</param>
        Public Function isBorderIncluded(ByRef ObjIDs As ObjectIdCollection) As Boolean

            Dim ret As Boolean = False

            ' ObjIDs must not be Nothing. The result is True when either border ID is in the
            ' collection.
            If ObjIDs.Contains(Me.pBorderObjID1) Then
                ret = True
            End If

            If ret = False AndAlso ObjIDs.Contains(Me.pBorderObjID2) Then
                ret = True
            End If

            Return ret

        End Function

        ''' <summary>
        ''' erstellt einen Key-Wert (wschl. einmalig) der als Signaturkennung in die
        ''' Grafik-/Zeichnungselemente geschrieben wird.
        '''     über Sig-Prefix und Handle der Referenzgeometrie einmaliger Schlüssel
        '''     über Timestamp Handle ist nicht einmalig
        '''     30.09.15: es wird zum HandleStr noch der Timestamp angehängt, um den
        '''         Fall bei TORTERIOAcTools.CopyBlockContentFromOtherDB abzufangen, in dem
        '''         der zu kopierende Block schon in der Zielzeichnung vorhanden ist
        '''         und abgefragt wird, ob ein Block der gleichen Definition vorhanden
        '''         ist, in diesem Fall kann nicht mehr über HandleStr gesucht werden
        '''         und nur mit Prefix wird es schon unspezifisch, also mus ein
        '''         weiteres Kriterium her
        '''     21.12.2021:
        '''         HandleStr leer -> kein Boeschungs- oder Mauerhandle
        '''             z.B. wenn eine Signatur in einer Zeichnung kopiert wird muss ein
        '''             Key/BlockName eindeutig erzeugt werden daher wird der 
        '''             DB-Name verwendet. Also muss der HandleStr uniquifiziert werden
        '''             wenn es vom gleichen Typ mehrer gibt.
        ''' </summary>
        Public Shared Function CreateSigKey(ByVal SigPrefix As String, ByVal HandleStr As String) As String

            ' The key has the form prefix$handle$timestamp, with local time as yyyyMMddHHmmssffff
            ' (18 digits, down to 0.1 ms). Two keys made from the same prefix and handle within
            ' the same 0.1 ms are equal. getAllGeom searches for this key as the XData application
            ' name.
            Return SigPrefix & "$" & HandleStr & "$" & Format(Now, "yyyyMMddHHmmssffff")

        End Function

        ''' <summary>
        ''' erstellt einen (wschl. einmalige) Block-Namen für eingewiesene Block der Signatur 
        ''' in Sig-Prefix und Handle der Referenzgeometrie einpflegen
        ''' </summary>
        Public Shared Function CreateBlockName(ByVal SigPrefix As String, ByVal HandleStr As String, ByVal AnnoScaleValue As Double) As String

            Return SigPrefix & "$" & HandleStr & "$" & getAnnoScaleValueAsStr(AnnoScaleValue) & "$" & Format(Now, "yyyyMMddHHmmssffff")

        End Function

        ''' <summary>
        ''' gibt den Maßstab als String zurück (wird für DXF-Exchange verwendet)
        ''' </summary>
        Public Shared Function getAnnoScaleValueAsStr(ByVal AnnoScaleValue As Double) As String

            ' The result has at least seven integer digits and three decimals. Both separators are
            ' replaced, so the result does not depend on culture. For example, 500 gives
            ' "0000500_000" and 0.5 gives "0000000_500".
            Return Format(AnnoScaleValue, "#0000000.000").Replace(".", "_").Replace(",", "_")

        End Function

        Public Shared Function getBlockNamesToSelect() As String

            ' Comma-separated wildcard filter matching block names made by CreateBlockName with
            ' these four prefixes.
            Dim tmpString As String = ""
            tmpString = tmpString & "HMapBoesch$*,"
            tmpString = tmpString & "HMapMauer$*,"
            tmpString = tmpString & "HMapZaun$*,"
            tmpString = tmpString & "HMapTreppe$*,"

            Return tmpString

        End Function

        ''' <summary>
        ''' erstellt eine neue Blockdefinition oder gibt den vorhandenen Blockname zurück
        ''' </summary>
        ''' <returns>Blockdefinition</returns>
        Friend Overloads Shared Function createBlockDef(ByRef TrAct As Transaction, ByRef AcadDocDB As Database, _
                                                        ByVal BlockName As String, ByVal BlockUnits As Teigha.DatabaseServices.UnitsValue, _
                                                        ByRef newEntities As DBObjectCollection, ByVal eraseExistingEntities As Boolean) As Teigha.DatabaseServices.BlockTableRecord

            Dim BlkTbl As BlockTable = TrAct.GetObject(AcadDocDB.BlockTableId, OpenMode.ForRead)
            Dim BlkDef As BlockTableRecord = Nothing

            ' check ob Block Name schon vorhanden ist
            For Each blkDefID As ObjectId In BlkTbl
                If blkDefID.IsValid = True AndAlso blkDefID.IsErased = False Then
                    Dim blkDefTmp As BlockTableRecord = TrAct.GetObject(blkDefID, OpenMode.ForRead)
                    ' The stored name is uppercased but BlockName is not, so a match is only found
                    ' when BlockName is passed in uppercase.
                    If blkDefTmp.Name.ToUpper = BlockName Then
                        ' Signatur gefunden
                        BlkDef = CType(blkDefTmp, BlockTableRecord)
                        Exit For
                    End If
                End If
            Next

            ' An existing definition is reused. Its old entities are removed only when
            ' eraseExistingEntities is set; otherwise new entities are added beside them.
            If Not BlkDef Is Nothing Then
                ' wenn Blockname schon Vorhanden ist Erfase Entities wenn angefordert
                If eraseExistingEntities = True Then
                    For Each elmID As ObjectId In BlkDef
                        TrAct.GetObject(elmID, OpenMode.ForWrite).Erase()
                    Next
                End If
            Else
                ' Signaturdefinition erstellen
                BlkDef = New BlockTableRecord
                BlkDef.Name = BlockName
                BlkDef.Units = BlockUnits

                ' The block table is opened for write only when a new record must be added.
                If BlkTbl.IsWriteEnabled = False Then BlkTbl.UpgradeOpen()
                BlkTbl.Add(BlkDef)
                TrAct.AddNewlyCreatedDBObject(BlkDef, True)
            End If

            ' newEntities must hold entities not yet in the database. Each is appended to the
            ' definition and registered with the transaction. Nothing adds none.
            If Not BlkDef Is Nothing AndAlso Not newEntities Is Nothing Then
                For Each elm As Entity In newEntities
                    BlkDef.AppendEntity(elm)
                    TrAct.AddNewlyCreatedDBObject(elm, True)
                Next
            End If

            Return BlkDef

        End Function

#End Region

    End Class

End Class
