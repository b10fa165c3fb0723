' Writes and manages AutoCAD extended entity data for HMap objects. setEEDValues packs a block's
' attributes and custom properties into one positional xdata record on a block reference. The
' signature classes find their border and line entities by the xdata application name stored in
' Key. getAllGeom fills the shared fields pBorderObjID1, pBorderObjID2 and pSigLines;
' deleteSigLines, explodeSig and isBorderIncluded then work on those fields, so getAllGeom must
' run first (deleteSigLines calls it itself). Shared helpers build signature keys and block names
' from a prefix, a handle and a timestamp, list wildcards that match those names, and create or
' refill block definitions.
Partial Public Class HMapObjects
    Partial Public Class HMapBlock
        Inherits HMapObjectBase

#Region "Init block attributes with AutoCAD EED"
        ''' <summary>
        ''' Builds xdata under the HMapPoint application name as a fixed sequence of entries, so a
        ''' reader finds each value only by its position; adding, removing or reordering an entry
        ''' shifts every later one. Returns True only when assigning the xdata to BlRef succeeded,
        ''' either on the first try or after registering application names.
        ''' </summary>
        Private Function setEEDValues(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByRef Bl As HMapBlock) As Boolean
            ' BlRef is passed ByRef, so when it is open only for read, the caller's reference is
            ' replaced by the same object reopened for write within TrAct. Assigning XData below
            ' needs write access.
            If Not BlRef.IsWriteEnabled Then BlRef = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, BlRef.ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)

            Dim isOk As Boolean
            ' All entries go into this one buffer, which is disposed after the assignment on every
            ' path, because every error below is caught.
            Dim EEDRb As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer

            ' Group code 1001 names the registered application; 1000 entries hold strings, 1040
            ' entries hold reals and 1070 entries hold 16-bit integers. The GUID and base point
            ' slots are written as empty and zero placeholders.
            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, "HMapPoint"))
            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "")) 'HModelGUID
            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1040, CDbl(0))) 'BasePointX
            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1040, CDbl(0))) 'BasePointY

            Dim HoeheValue As Double = 0.0
            Try
                ' Val reads only a leading number and only a dot as the decimal sign, so commas
                ' become dots first: "12,5" becomes "12.5" and gives 12.5. Text with no leading
                ' number gives 0, and any exception while reading also leaves 0.
                If Not Bl("HOEHE") Is Nothing Then HoeheValue = Val(Bl("HOEHE").ToString.Replace(",", "."))
            Catch ex As Exception
                HoeheValue = 0.0
            End Try

            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1040, HoeheValue)) ' Höhe (noch als Double)

            ' A placeholder that keeps every later entry at its position.
            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, ""))                  'DeleteCursor (wird nur temp verwendet)
            ' When no CODE value exists, an empty string fills its slot, so the entry count stays
            ' the same.
            If Not Bl("CODE") Is Nothing Then
                EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, Bl("CODE")))          'CODE-String
            Else
                EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, ""))                  'Blockname
            End If

            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, ""))                  'FixBlockInsert (wird nur temp verwendet)

            ' A scale of zero or below is stored as 1.
            If pScale > 0 Then
                EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1040, pScale))          'Scale
            Else
                EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1040, CDbl(1)))         'Scale
            End If

            Dim HoeheVisibl As Short = 1
            Try
                ' IIf converts the attribute to Boolean and stores 1 for True and 0 for False; if
                ' reading or converting throws, the entry falls back to 1.
                HoeheVisibl = CType(IIf(Bl("HOEHE_Visible"), 1, 0), Short)
            Catch ex As Exception
                HoeheVisibl = 1
            End Try
            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1070, HoeheVisibl))         'HoeheVisibl

            Dim HoeheDecPlaces As Short = -1
            Try
                ' -1 is written only when reading or converting HOEHE_DecPlaces throws, for
                ' example text that is not a number or a value above 32767.
                HoeheDecPlaces = CType(Bl("HOEHE_DecPlaces"), Short)
            Catch ex As Exception
                HoeheDecPlaces = -1
            End Try
            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1070, HoeheDecPlaces))      'HOEHEDecPlaces

            Dim PNRVisibl As Short = 1
            Try
                ' Same rule as for HOEHE_Visible: 1 or 0 from the Boolean value, and 1 when
                ' conversion throws.
                PNRVisibl = CType(IIf(Bl("PNR_Visible"), 1, 0), Short)
            Catch ex As Exception
                PNRVisibl = 1
            End Try
            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1070, PNRVisibl))         'PNRVisibl

            Dim KGNrValue As String = ""
            Try
                ' KGNR is stored as text; it is empty when absent or when reading it throws.
                If Not Bl("KGNR") Is Nothing Then KGNrValue = Bl("KGNR").ToString
            Catch ex As Exception
                KGNrValue = ""
            End Try
            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, KGNrValue))    'KGNR

            ' Another placeholder that only holds its position.
            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, ""))    'Attribut: LAYERNAME (noch nicht verwendet)

            'Attribut: LCODE
            If Not Bl("LCODE") Is Nothing Then
                ' LCODE is taken from the attribute first, then from LCodeInternal, and is
                ' otherwise empty, so this slot is always written.
                EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, Bl("LCODE")))         'LCODE-String
            Else
                If Not Bl.LCodeInternal Is Nothing Then
                    EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, Bl.LCodeInternal))         'LCODE-String
                Else
                    EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, ""))         'LCODE-String
                End If
            End If

            'Sondereigenschaften mit Werten aus Properties-Liste abarbeiten:
            Dim isSec01Added As Boolean = False
            ' Every other property of the block is written as one "Name:Value" string; names
            ' already stored in fixed slots above are skipped.
            For Each EigObj As Object In Bl.GetAllProperties
                Dim prop As TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc.TORTERIOTypeDescProperty = TryCast(EigObj, TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc.TORTERIOTypeDescProperty)
                If Not prop Is Nothing Then
                    ' Wrapping the name in semicolons makes only whole names match. "PNR_X"
                    ' becomes ";PNR_X;", which is not in the list, while "pnr" becomes ";PNR;" and
                    ' is skipped.
                    If Not ";PNR;PNR_VISIBLE;HOEHE;CODE;LCODE;HOEHE_VISIBLE;HOEHE_DECPLACES;KGNR;".Contains(String.Concat(";", prop.Name.ToUpper, ";")) Then 'Diese Properties werden übersprungen, sie sind bereits mit EED drin
                        ' The USERDEFVARSEC01 marker is added just before the first written
                        ' property, so the section exists only when at least one property is
                        ' written.
                        If Not isSec01Added Then
                            EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "USERDEFVARSEC01"))
                            isSec01Added = True
                        End If
                        ' For example, a property named Width whose value is 3 is written as
                        ' "Width:3".
                        EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, prop.Name & ":" & prop.GetValue(Bl)))
                    End If
                Else
                    ' The first item that is not a TORTERIOTypeDescProperty ends the loop, so no
                    ' items after it are written.
                    Exit For
                End If
            Next
            ' The closing marker USERDEFVARSEC99 is written only to pair with an opening
            ' USERDEFVARSEC01.
            If isSec01Added Then
                EEDRb.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "USERDEFVARSEC99"))
            End If

            Try
                ' Assigning XData replaces the reference's xdata for the application name in the
                ' buffer.
                BlRef.XData = EEDRb
                isOk = True
            Catch ex As Exception

                ' An error whose upper-cased message starts with EREGAPPIDNOT counts as an
                ' unregistered application name: RegEEDAppNames is called with the same
                ' transaction and the assignment is tried once more. Any other error, or a second
                ' failure, is reported through MessageAdd and leaves the result False.
                If ex.Message.ToUpper Like "EREGAPPIDNOT*" Then
                    Call AcadDocHandler.RegEEDAppNames(TrAct)
                    Try
                        BlRef.XData = EEDRb
                        isOk = True

                    Catch ex2 As Exception
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Daten konnten nicht (vollständig) am Element gespeichert werden", "TORTERIO.HMap.HMapObjects.setEEDValues(1)", ex2, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    End Try

                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Daten konnten nicht (vollständig) am Element gespeichert werden", "TORTERIO.HMap.HMapObjects.setEEDValues(2)", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If

            End Try
            EEDRb.Dispose()
            Return isOk

        End Function

#End Region


        ''' <summary>
        ''' Strips folders and a .dwg extension from a path, leaving a block name. Example
        ''' 'C:\a\b.dwg': the last backslash is at index 4, and Mid is 1-based, so position 6 is the
        ''' 'b', giving 'b.dwg' and then 'b'. Null, empty or whitespace input is returned unchanged.
        ''' </summary>
        Public Shared Function DWGNameToBlockName(ByVal DwgName As String) As String
            Dim outStr As String = DwgName
            If Not String.IsNullOrWhiteSpace(DwgName) Then
                If outStr.Contains("\") Then outStr = Mid(outStr, outStr.LastIndexOf("\") + 2)
                ' Forward slashes are handled after backslashes, so mixed separators still cut at
                ' the last one of either kind: 'a\b/c.dwg' gives 'b/c.dwg' and then 'c.dwg'.
                If outStr.Contains("/") Then outStr = Mid(outStr, outStr.LastIndexOf("/") + 2)

                ' The extension test ignores case, so '.DWG' and '.dwg' are both removed; any
                ' other extension stays.
                If outStr.ToUpper.EndsWith(".DWG") Then
                    outStr = Left(outStr, outStr.Length - 4)
                End If
            End If
            Return outStr
        End Function


    End Class

    Partial Public MustInherit Class HMapSigBase
        Inherits HMapObjectBase

        ''' <summary>
        ''' Both constructors start with pSideDir at 0.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
            pSideDir = 0
        End Sub
        Public Sub New(ByRef ParentClassType As Type, ByRef ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal Key As String)
            MyBase.New(ParentClassType, ObjID, Key)
            pSideDir = 0
        End Sub

#Region "Implemented Properties, Methods, Functions"

        ''' <summary>
        ''' Disposes the collection of signature line IDs before the base cleanup. Because this
        ''' shadows the base myFinalize rather than overriding it, it runs only when called through
        ''' an HMapSigBase or derived reference.
        ''' </summary>
        Public Overloads Sub myFinalize()

            If Not pSigLines Is Nothing Then
                pSigLines.Dispose()
                pSigLines = Nothing
            End If


            MyBase.myFinalize()

        End Sub

        ''' <summary>
        ''' Holt alle relevanten Geometrieinfos für das Objekt - kann für das bessere Abfangen von Änderungen (wie der Borders) ReInit erzwingen
        ''' </summary>
        ''' <param name="TrAct">Aktuelle Transaktion</param>
        ''' <param name="AcadDoc">Aktuelles AcadDoc</param>
        ''' <param name="ReInit">True = alle Infos werden neu eingeholt (langsamer), False = Infos werden nur bei Bedarf eingeholt (schneller)</param>
        ''' <returns>Boolean-Wert - ob Info eingeholt / erfolgreich</returns>
        Public Overloads Function getAllGeom(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal ReInit As Boolean) As Boolean
            Dim isOk As Boolean = False
            ' Without a Key there is nothing to search for, so the result is False.
            If Key IsNot Nothing AndAlso Key.Length > 0 Then
                Try
                    ' On the cached path (not ReInit and the first border ID already valid),
                    ' nothing is searched again and the result is True, even if pSigLines is
                    ' empty.
                    If Not ReInit AndAlso Not pBorderObjID1.IsNull AndAlso pBorderObjID1.IsValid Then
                        'Die Daten wurden bereits geholt - also nichts mehr machen:
                        '-----------------------------------------------------------
                        isOk = True
                    Else
                        ' A new search always starts from an empty line collection, and the old
                        ' one is disposed first. The border IDs are not cleared; they are only
                        ' overwritten when found.
                        If Not pSigLines Is Nothing AndAlso Not pSigLines.IsDisposed Then pSigLines.Dispose()
                        pSigLines = New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection

                        Dim stdEditor As Autodesk.AutoCAD.EditorInput.Editor = AcadDoc.Editor
                        ' Selects entities carrying xdata for application Key; each is then opened
                        ' for read so its xdata entries can be scanned.
                        Dim SS As Autodesk.AutoCAD.EditorInput.SelectionSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByEEDAppName(stdEditor, Key, False, "")
                        If Not SS Is Nothing AndAlso SS.GetObjectIds.Length > 0 Then
                            For Each SelObject As Autodesk.AutoCAD.EditorInput.SelectedObject In SS
                                Dim tValArr() As Autodesk.AutoCAD.DatabaseServices.TypedValue = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, SelObject.ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead).XData.AsArray
                                For v As Integer = 0 To tValArr.GetUpperBound(0)
                                    ' Only a 1001 entry equal to Key counts, and the entry right
                                    ' after it selects the role. If that 1001 entry is the last
                                    ' one, v + 1 is out of range; the exception is caught below
                                    ' and the remaining objects are not scanned.
                                    If tValArr(v).TypeCode = 1001 AndAlso tValArr(v).Value.ToString = Key Then
                                        'the Key-Val must have the code 1001 - just to be done and secured...

                                        Select Case CInt(tValArr(v + 1).Value)

                                            ' 8448 marks the first border, 8704 the second border
                                            ' and 8193 a signature line; any other value is
                                            ' ignored. If several objects carry the same border
                                            ' value, the last one scanned wins.
                                            Case 8448 '= &H2100
                                                pBorderObjID1 = SelObject.ObjectId

                                            Case 8704 '= &H2200
                                                pBorderObjID2 = SelObject.ObjectId

                                            Case 8193 '= &H2001
                                                pSigLines.Add(SelObject.ObjectId)

                                        End Select

                                    End If

                                Next

                            Next

                        End If
                    End If
                Catch ex As Exception

                End Try

                ' After a search, success needs a valid first border and at least one signature
                ' line; the second border is optional.
                If pBorderObjID1.IsValid AndAlso Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then
                    isOk = True
                End If

            Else
                isOk = False
            End If

            Return isOk
        End Function



        ''' <summary>
        ''' Löscht alle Objekte von denen der Schluessel eingetragen ist (BorderObj1, BorderObj2+SigLines an der Signatur)
        ''' </summary>
        ''' <param name="TrAct"></param>
        ''' <param name="AcadDoc"></param>
        ''' <returns></returns>
        Public Function deleteSigLines(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            ' Stays True unless an exception escapes the outer block; failures on single entities
            ' are swallowed and do not change it.
            Dim isOk As Boolean = True

            Try
                'Alle Objekte ermitteln:
                Call getAllGeom(TrAct, AcadDoc, True)

                'Erase:
                If Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then
                    ' Walks the collection backwards and erases each entity found. For a block
                    ' reference, its block definition is opened for write and erased first. Border
                    ' entities are not touched here.
                    For i As Integer = pSigLines.Count - 1 To 0 Step -1
                        Try
                            Dim eID As Autodesk.AutoCAD.DatabaseServices.ObjectId = pSigLines.Item(i)
                            ' IDs that are invalid or already erased are skipped.
                            If eID.IsValid AndAlso Not eID.IsErased Then
                                ' The entity is opened for write through the helper, and a null
                                ' result is skipped.
                                Dim tDbObj As Autodesk.AutoCAD.DatabaseServices.DBObject = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, eID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                                If Not tDbObj Is Nothing Then
                                    ' The type test is exact, so a subclass of BlockReference does
                                    ' not get its definition erased.
                                    If tDbObj.GetType.Equals(GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference)) = True Then
                                        TrAct.GetObject(DirectCast(tDbObj, Autodesk.AutoCAD.DatabaseServices.BlockReference).BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite).Erase()
                                    End If
                                    tDbObj.Erase(True)
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                    Next

                End If

                'Anschließend Bordercollections bereinigen
                If Not pSigLines Is Nothing Then
                    ' Afterwards pSigLines is Nothing, while the border IDs keep their values.
                    If Not pSigLines.IsDisposed Then pSigLines.Dispose()
                    pSigLines = Nothing
                End If

            Catch ex As Exception
                isOk = False
            End Try
            Return isOk
        End Function

        ''' <summary>
        ''' Löst die Signatur (also Border etc.) auf (mit explode)
        ''' </summary>
        ''' <param name="TrAct"></param>
        ''' <param name="EraseSigLines"></param>
        ''' <returns></returns>
        Public Function explodeSig(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal EraseSigLines As Boolean) As Boolean

            ' Works on pBorderObjID1, pBorderObjID2 and pSigLines as getAllGeom left them; this
            ' function does not call getAllGeom. Returns True only when no exception occurs;
            ' otherwise it falls through and returns the default False.
            Try
                ' One-element arrays for the COM SetXData call. A lone 1001 entry with Key clears
                ' that application's xdata on the entity, and the second pair carries HMapSig as
                ' the application name.
                Dim RemKeyArr(0) As Short
                Dim RemKeyValArr(0) As Object

                Dim AddKeyArr(0) As Short
                Dim AddKeyValArr(0) As Object

                RemKeyArr(0) = 1001
                RemKeyValArr(0) = Key

                AddKeyArr(0) = 1001
                AddKeyValArr(0) = "HMapSig"

                'HMap-Eintraege löschen:
                If pBorderObjID1.IsValid Then CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(RemKeyArr, RemKeyValArr)
                ' Both borders lose their Key xdata through the COM entity behind each managed
                ' object; an invalid ID is skipped.
                If pBorderObjID2.IsValid Then CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID2, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(RemKeyArr, RemKeyValArr)

                If Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then
                    ' With EraseSigLines, every line is erased; otherwise block references are
                    ' exploded and other entities are retagged.
                    If EraseSigLines Then
                        'Einfach alle löschen:
                        For i As Integer = 0 To pSigLines.Count - 1
                            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pSigLines.Item(i), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite).Erase(True)
                        Next
                    Else
                        'Signaturzeichenlinien explodieren:
                        For i As Integer = 0 To pSigLines.Count - 1
                            Dim SigLine As Autodesk.AutoCAD.DatabaseServices.Entity = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pSigLines.Item(i), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                            ' A reference is exploded only when its type is exactly BlockReference
                            ' and HMapAnnoScalingIsCurrentlyActive is False; otherwise it is
                            ' retagged like any other line.
                            If SigLine.GetType.Equals(GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference)) AndAlso Not F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                                'Test auf Blockreference:
                                'Da ist was - erstmal prüfen ob corr BReference:

                                Dim explObjColl As New Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
                                Dim tLayerID As Autodesk.AutoCAD.DatabaseServices.ObjectId = SigLine.LayerId
                                ' SigLine.BlockId is the space that owns the reference, so the
                                ' exploded parts land in the same space, on the reference's layer
                                ' saved in tLayerID.
                                Dim BTR As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, SigLine.BlockId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)

                                Try
                                    CType(SigLine, Autodesk.AutoCAD.DatabaseServices.BlockReference).Explode(explObjColl)
                                Catch ex As Exception
                                Finally
                                    ' Finally erases the reference even when Explode throws; in
                                    ' that case explObjColl stays empty and nothing replaces the
                                    ' reference.
                                    SigLine.Erase()
                                End Try

                                If Not explObjColl Is Nothing AndAlso explObjColl.Count > 0 Then
                                    For Each DbObj As Autodesk.AutoCAD.DatabaseServices.Entity In explObjColl
                                        DbObj.LayerId = tLayerID
                                        ' Explode returns new objects that are not yet in the
                                        ' database, so each must be appended and registered with
                                        ' the transaction.
                                        BTR.AppendEntity(DbObj)
                                        TrAct.AddNewlyCreatedDBObject(DbObj, True)
                                    Next
                                End If

                            Else
                                ' Lines that are not exploded first lose their Key entry and then
                                ' get HMapSig as their application entry, so a later search by
                                ' this Key no longer finds them.
                                CType(SigLine.AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(RemKeyArr, RemKeyValArr)
                                CType(SigLine.AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(AddKeyArr, AddKeyValArr)
                            End If

                        Next
                    End If

                End If


                Return True
            Catch ex As Exception

            End Try


        End Function
        ''' <summary>
        ''' Prüft ob Border am Items enthalten ist
        ''' </summary>
        ''' <param name="ObjIDs"></param>
        ''' <returns></returns>
        Public Function isBorderIncluded(ByRef ObjIDs As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection) As Boolean
            Dim isIncl As Boolean = False

            ' ObjIDs must not be Nothing. Returns True when either border ID is in the collection;
            ' the second ID is checked only if the first is absent.
            If ObjIDs.Contains(pBorderObjID1) Then isIncl = True
            If Not isIncl AndAlso ObjIDs.Contains(pBorderObjID2) Then isIncl = True

            Return isIncl
        End Function


#End Region

#Region "New required Shared Functions"

        Public Shared Function CreateSigKey(ByVal SigPrefix As String, ByVal HandleStr As String) As String
            ' The key layout is PREFIX$HANDLE$timestamp, where the timestamp is 18 digits from the
            ' year down to ten-thousandths of a second. For example, prefix HMapBoesch and handle
            ' 2A3 give 'HMapBoesch$2A3$' followed by those digits. Two calls within the same clock
            ' tick give the same key.
            Return SigPrefix & "$" & HandleStr & "$" & Format(Now, "yyyyMMddHHmmssffff")
        End Function

        ''' <summary>
        ''' Works like CreateSigKey but puts the scale text between the handle and the timestamp, so
        ''' names differ per annotation scale.
        ''' </summary>
        Public Shared Function CreateBlockName(ByVal SigPrefix As String, ByVal HandleStr As String, ByVal AnnoScaleValue As Double) As String
            'Blockname: [PREFIX]$[HANDLESTR]$[ANNOSCALEVALUE]$[DATETIME]
            Return SigPrefix & "$" & HandleStr & "$" & getAnnoScaleValueAsStr(AnnoScaleValue) & "$" & Format(Now, "yyyyMMddHHmmssffff")
        End Function

        Public Shared Function getAnnoScaleValueAsStr(ByVal AnnoScaleValue As Double) As String
            ' Gives fixed width with at least 7 integer digits and 3 decimals, and turns the
            ' decimal sign into an underscore whatever the culture: 500 gives '0000500.000' and
            ' then '0000500_000', and 1234.5 gives '0001234_500'.
            Return Format(AnnoScaleValue, "#0000000.000").Replace(".", "_").Replace(",", "_")
        End Function

        ''' <summary>
        ''' Comma-separated wildcard patterns for the four prefixes, each followed by $, so names
        ''' built like CreateBlockName match. The list ends with a trailing comma.
        ''' </summary>
        Public Shared Function getBlockNamesToSelect() As String
            Dim Ret As String = ""
            Ret &= "HMapBoesch$*,"
            Ret &= "HMapMauer$*,"
            Ret &= "HMapZaun$*,"
            Ret &= "HMapTreppe$*,"
            Return Ret
        End Function
        ''' <summary>
        ''' Erstellt Blockdefinition (gibt bei Erfolg BlockTableRecord zurück ansonsten Nothing)
        ''' </summary>
        ''' <param name="TrAct"></param>
        ''' <param name="AcadDocDB"></param>
        ''' <param name="BlockName"></param>
        ''' <param name="newEntities"></param>
        ''' <param name="eraseExistingEntities"></param>
        ''' <returns></returns>
        Friend Shared Function createBlockDef(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, ByVal BlockName As String, ByVal BlockUnits As Autodesk.AutoCAD.DatabaseServices.UnitsValue, ByRef newEntities As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection, ByVal eraseExistingEntities As Boolean) As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord

            ' The table is first opened for read and is upgraded to write only when a record has
            ' to be added.
            Dim BT As Autodesk.AutoCAD.DatabaseServices.BlockTable = TrAct.GetObject(AcadDocDB.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            Dim BTr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing

            'BlockTableRecord suchen
            For Each bID As Autodesk.AutoCAD.DatabaseServices.ObjectId In BT
                If bID.IsValid AndAlso Not bID.IsErased Then
                    Dim tBTr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = TrAct.GetObject(bID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    ' Record names are upper-cased before the comparison while BlockName is not,
                    ' so a match needs BlockName in upper case. Invalid or erased records are
                    ' skipped.
                    If tBTr.Name.ToUpper = BlockName Then
                        BTr = tBTr
                        Exit For
                    End If
                End If
            Next

            If Not BTr Is Nothing Then
                'Block gefunden - bereinigen?!
                If eraseExistingEntities Then
                    ' With eraseExistingEntities, every entity of the found definition is erased
                    ' before the new ones are added, so the definition is refilled rather than
                    ' extended.
                    For Each bEID As Autodesk.AutoCAD.DatabaseServices.ObjectId In BTr
                        TrAct.GetObject(bEID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite).Erase()
                    Next

                End If
            Else
                'Kein Block gefunden -> erstellen!
                BTr = New Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
                ' A new definition takes BlockName exactly as given, along with the requested
                ' units.
                BTr.Name = BlockName
                BTr.Units = BlockUnits
                If Not BT.IsWriteEnabled Then BT.UpgradeOpen()
                BT.Add(BTr)
                TrAct.AddNewlyCreatedDBObject(BTr, True)
            End If

            ' Each object in newEntities must be an Entity not yet in a database; it becomes owned
            ' by the definition and registered with the transaction. A null collection leaves the
            ' definition as found, or empty if new.
            If Not BTr Is Nothing AndAlso Not newEntities Is Nothing Then
                'Entities einfügen:
                For Each newEnt As Autodesk.AutoCAD.DatabaseServices.Entity In newEntities
                    BTr.AppendEntity(newEnt)
                    TrAct.AddNewlyCreatedDBObject(newEnt, True)
                Next
            End If

            Return BTr
        End Function


#End Region


    End Class

    Partial Public Class HMapSigBoesch
        Inherits HMapSigBase

        ''' <summary>
        ''' Only forwards to the base constructor, which sets pSideDir to 0.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
        End Sub


#Region "Implemented Properties, Methods, Functions"

        ''' <summary>
        ''' Shadows the base myFinalize and just calls it, so the line IDs are disposed the same
        ''' way.
        ''' </summary>
        Public Overloads Sub myFinalize()

            MyBase.myFinalize()

        End Sub


#End Region

#Region "Sonderproperties"

        ''' <summary>
        ''' DefaultValue only tells the property grid which value counts as default; it does not set
        ''' pSigLenLong. The setter keeps the old value and shows a message box for values at or
        ''' below 0 or below SigLenShort; a value equal to SigLenShort is accepted.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
         <System.ComponentModel.DefaultValue(CDbl(20.0))> _
         <System.ComponentModel.DisplayName("Länge Signaturlinien lang")> _
         <System.ComponentModel.Description("Länge der langen Signaturlinien bei 'begrenzter Länge', aus Verhältnis lang/kurz wird auch das Verhältnis bei 'unbegrenzter Länge' berechnet")> _
        <System.ComponentModel.Category("HMapSig-Böschung")> _
         Public Property SigLenLong() As Double
            Get
                Return pSigLenLong
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then
                    MsgBox("Ungültiger Wert, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                ElseIf value < SigLenShort Then
                    MsgBox("Ungültiger Wert, muss > 'Länge Signaturlinien kurz' sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                Else
                    pSigLenLong = value
                End If

            End Set
        End Property

        ''' <summary>
        ''' This check is stricter than the one in SigLenLong, because a value equal to SigLenLong
        ''' is rejected. Example with long at 20: 19.5 is stored, while 20 and 0 are refused with a
        ''' message box.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
         <System.ComponentModel.DefaultValue(CDbl(10.0))> _
         <System.ComponentModel.DisplayName("Länge Signaturlinien kurz")> _
         <System.ComponentModel.Description("Länge der kurzen Signaturlinien bei 'begrenzter Länge', aus Verhältnis lang/kurz wird auch das Verhältnis bei 'unbegrenzter Länge' berechnet")> _
        <System.ComponentModel.Category("HMapSig-Böschung")> _
         Public Property SigLenShort() As Double
            Get
                Return pSigLenShort
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then
                    MsgBox("Ungültiger Wert, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                ElseIf value >= SigLenLong Then
                    MsgBox("Ungültiger Wert, muss < 'Länge Signaturlinien lang' sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                Else
                    pSigLenShort = value
                End If

            End Set
        End Property

        ''' <summary>
        ''' Any positive value is stored; 0 or less shows a message box and keeps the old value.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
         <System.ComponentModel.DefaultValue(0)> _
         <System.ComponentModel.DisplayName("Abstand SignaturLinien")> _
         <System.ComponentModel.Description("Abstand der Signaturlinien (mm am Plot)")> _
        <System.ComponentModel.Category("HMapSig-Böschung")> _
         Public Property SigDist() As Double
            Get
                Return pSigDist
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                Else
                    pSigDist = value
                End If

            End Set
        End Property

        ''' <summary>
        ''' Accepts 0 to 25 inclusive; anything else shows a message box and keeps the old value.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
         <System.ComponentModel.DefaultValue(0)> _
         <System.ComponentModel.DisplayName("Signaturlinien-Freilassungen")> _
         <System.ComponentModel.Description("Anzahl der Freilassungen/Abstände zwischen Signaturliniengruppen (0-25)")> _
        <System.ComponentModel.Category("HMapSig-Böschung")> _
         Public Property SigStep() As Integer
            Get
                Return pStep
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value > 25 Then
                    MsgBox("Wert unzulässig, erlaubt: 0-25", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                Else
                    pStep = value
                End If

            End Set
        End Property

        ''' <summary>
        ''' Stored without any range check.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.DefaultValue(0)> _
        <System.ComponentModel.DisplayName("Darstellungstyp")> _
       <System.ComponentModel.Description("Darstellungstyp der Böschungslinien")> _
      <System.ComponentModel.Category("HMapSig-Böschung")> _
         Public Property CalcType() As Integer
            Get
                Return pCalcType
            End Get
            Set(ByVal value As Integer)
                pCalcType = value
            End Set
        End Property

        ''' <summary>
        ''' Also stored without a check; nothing here gives a meaning to particular values.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
         <System.ComponentModel.DefaultValue(0)> _
         <System.ComponentModel.DisplayName("Längentyp")> _
         <System.ComponentModel.Description("'begrenzte' oder 'unbegrenzte' Länge der Signaturlinien, bei 'unbegrenzt' werden die Signaturlinien bis zur Böschungsunterkante geführt, bei 'begrenzt' wird die Maximallänge von 'Länge Signaturlinien ...' ermittelt")> _
        <System.ComponentModel.Category("HMapSig-Böschung")> _
         Public Property SigLenType() As Integer
            Get
                Return pLenType
            End Get
            Set(ByVal value As Integer)
                pLenType = value
            End Set
        End Property


#End Region

    End Class


End Class
