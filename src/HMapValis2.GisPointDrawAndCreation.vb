' Draws, finds and saves GIS point objects in a CAD drawing, and keeps the settings used to create
' new ones. drawDispRepObj turns a point's data row into a symbol block reference with optional
' number and height attributes. Which of these appear is chosen by bits of Mode, and their look
' comes from lookup tables keyed by the point code and the drawing scale. The block is tagged with
' display XData, which findDispRepObjs later matches by table name and ID. updateDatabase writes a
' point to an Oracle table with an INSERT assembled from getSqlInsertString_FIELDS and
' getSqlInsertString_VALUES, then writes the new row ID into the entity's XData.
' creationProperties persists each creation value to the application settings as soon as it
' changes, and its doAction loop passes each chosen position to createPoint, which adds a
' point-list row and draws it.
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Colors
Imports Bricscad.ApplicationServices.Application
Imports System.Xml.Serialization
Imports Bricscad.Windows
Imports Teigha.Internal
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn


Partial Public Class HMapValis2

    Partial Public Class HMapValis_GisPoint
        Inherits HMapValis_GisObjBase

        ''' <summary>
        ''' Builds the CAD representation of this point inside the caller's transaction and returns
        ''' False only when an exception was caught and logged. A missing type or symbol definition
        ''' is only reported, so the method can still return True with nothing drawn.
        ''' </summary>
        Public Overrides Function drawDispRepObj(ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                                    ByRef DestSpace As Teigha.DatabaseServices.BlockTableRecord,
                                                    ByVal DwgScale As Double) As Boolean

            Dim retValue As Boolean = True

            ' The point code read here is the key for every later lookup: point type, point symbol
            ' and, through the type, the text definitions.
            Dim PKode As String = GisDbDataRow("CODE").ToString
            Dim tmpPointObjID As New ObjectId
            Try

                If (GisDbDataTable IsNot Nothing) AndAlso (GisDbDataTable IsNot Nothing) Then
                    ' Both lookups pass the scale as text, so the same code can map to different
                    ' definitions at different drawing scales. A missing type stops only the
                    ' attribute part further down; symbol creation still runs.
                    Dim CSV_TYP As ValisEnvironmentContent.EnvSettingsFileItem_PUNKTTYPENTAB.Item = ValisEnvironmentContent.getPUNKTTYP(PKode, DwgScale.ToString)
                    If CSV_TYP Is Nothing Then
                        TORTERIOMessaging.MessageAdd2("Ungültiger PUNKTTYP '" & PKode & "'",
                                                 Nothing, TORTERIOMessaging.MsgTypes.Err,
                                                 False,
                                                 Nothing)
                    End If

                    Dim CSV_PKTDEF As ValisEnvironmentContent.EnvSettingsFileItem_PUNKTSYMBOLTAB.Item = ValisEnvironmentContent.getPUNKTSYMBOL(PKode, DwgScale.ToString)
                    If CSV_PKTDEF Is Nothing Then
                        TORTERIOMessaging.MessageAdd2("Ungültiger PUNKT-CODE '" & PKode & "'",
                                                 Nothing, TORTERIOMessaging.MsgTypes.Err,
                                                 False,
                                                 Nothing)
                    Else
                        ' Mode is read as bit flags: 4 draws the symbol block, 1 adds the NR
                        ' attribute and 2 adds the HOEHE attribute. For example, Mode 7 gives all
                        ' three, and Mode 5 gives the symbol and the number but no height.
                        If (Mode And 4) = 4 Then
                            ' The symbol definition creates the block entities itself and returns
                            ' their IDs. Each one is opened for write so that it can receive
                            ' XData.
                            Dim BlkIDCol As ObjectIdCollection = CSV_PKTDEF.createCadEnt(DestSpace.Database, TrAct, Me, DwgScale.ToString)
                            If (BlkIDCol IsNot Nothing) AndAlso ((BlkIDCol.Count > 0)) Then
                                For Each tmpBlkID As Teigha.DatabaseServices.ObjectId In BlkIDCol
                                    Dim tmpPointObj As Teigha.DatabaseServices.BlockReference = TrAct.GetObject(tmpBlkID, OpenMode.ForWrite)
                                    ' When several blocks come back, this keeps only the last ID,
                                    ' so the attributes and the second XData pass below all go to
                                    ' that last block.
                                    tmpPointObjID = tmpBlkID

                                    ' The display-representation XData written here is what
                                    ' findDispRepObjs searches for, using the app name and the
                                    ' stored table name and ID.
                                    saveDispRepEED(TrAct, tmpPointObj, Me.GetType)
                                    ' A negative ID marks a point that is not yet in the database,
                                    ' as createPoint produces. Such blocks also get the changed
                                    ' flag so that they can be picked up for saving.
                                    If Me.ID < 0 Then
                                        If Not setEED_changedFlag(DestSpace.Database, TrAct, tmpPointObj) Then
                                            TORTERIOMessaging.MessageAdd2("Fehler bei GIS-Zuordnung des 'changedFlag'",
                                                                     Nothing, TORTERIOMessaging.MsgTypes.Err,
                                                                     False,
                                                                     Nothing)
                                        End If
                                    End If

                                Next
                            Else
                                ' Reached when the symbol definition returned no IDs, so
                                ' tmpPointObjID stays unset for the rest of the method.
                                TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung der Darstellungselemente, fehlerhafte Datenspeicherung an GIS-Basiselement",
                                                         Nothing, TORTERIOMessaging.MsgTypes.Err,
                                                         False,
                                                         Nothing)
                            End If
                        End If
                    End If

                    If CSV_TYP IsNot Nothing Then

                        Dim AcadDBCurrLayer As Teigha.DatabaseServices.ObjectId = DestSpace.Database.Clayer
                        ' The scale is fixed at 1, so each offset is multiplied by 1000 alone. For
                        ' example, XN = 0.5 and YN = -0.2 shift the number by (500, -200, 0)
                        ' drawing units.
                        Dim ScaleVec As New Teigha.Geometry.Scale3d(1.0)
                        'allfällig benötigte Texte erstellen
                        If (Mode And 1) = 1 AndAlso (Not IsDBNull(GisDbDataRow("NR"))) Then
                            ' The number attribute is hung on the block recorded by the symbol
                            ' loop above, starting at the block's insertion point.
                            Dim tmpPointObj As Teigha.DatabaseServices.BlockReference = TrAct.GetObject(tmpPointObjID, OpenMode.ForWrite)

                            'Nummer erstellen
                            Dim myAttref As New Teigha.DatabaseServices.AttributeReference
                            myAttref.Position = tmpPointObj.Position
                            myAttref.Height = 1.0
                            myAttref.Tag = "NR"
                            myAttref.TextString = GisDbDataRow("NR").ToString
                            If RN <> 0 Then
                                ' The rotation turns the attribute about its own position around
                                ' Z, and Matrix3d.Rotation takes the angle in radians. Because the
                                ' rotation is applied before the shift, the XN/YN offset is not
                                ' rotated and always runs along the drawing axes.
                                myAttref.TransformBy(Teigha.Geometry.Matrix3d.Rotation(RN, Teigha.Geometry.Vector3d.ZAxis, myAttref.Position))
                            End If
                            If XN <> 0 OrElse YN <> 0.0 Then
                                myAttref.TransformBy(Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(XN * ScaleVec.X * 1000, YN * ScaleVec.Y * 1000, 0.0)))
                            End If
                            ' The text style for the number comes from the point type's Pnr_Code,
                            ' looked up at the same scale. If it is missing, the attribute keeps
                            ' the plain height of 1.0 set above.
                            Dim CSV_TxtDef As ValisEnvironmentContent.EnvSettingsFileItem_TEXTTAB.Item = ValisEnvironmentContent.getTEXTDEF(CSV_TYP.Pnr_Code, DwgScale.ToString)
                            If CSV_TxtDef IsNot Nothing Then
                                CSV_TxtDef.setPropertiesToObject(DestSpace.Database, TrAct, myAttref, DwgScale)
                            End If
                            ' The attribute is first appended to the block reference and then
                            ' registered with the transaction, so it is committed or rolled back
                            ' together with the block.
                            tmpPointObj.AttributeCollection.AppendAttribute(myAttref)
                            TrAct.AddNewlyCreatedDBObject(myAttref, True)
                        End If

                        'Höhenwert erstellen 
                        If (Mode And 2) = 2 AndAlso (Not IsDBNull(GisDbDataRow("Z"))) Then
                            ' Same steps as for the number, but tagged HOEHE, filled from the Z
                            ' column, and using RH, XH and YH with the Hoehe_Code text definition.
                            Dim tmpPointObj As Teigha.DatabaseServices.BlockReference = TrAct.GetObject(tmpPointObjID, OpenMode.ForWrite)

                            Dim myAttref As New Teigha.DatabaseServices.AttributeReference
                            myAttref.Position = tmpPointObj.Position
                            myAttref.Height = 1.0
                            myAttref.Tag = "HOEHE"
                            myAttref.TextString = GisDbDataRow("Z").ToString
                            ' A rotation of 0 skips the transform, leaving the attribute upright
                            ' at the block position.
                            If RH <> 0.0 Then
                                myAttref.TransformBy(Teigha.Geometry.Matrix3d.Rotation(RH, Teigha.Geometry.Vector3d.ZAxis, myAttref.Position))
                            End If
                            If XH <> 0 OrElse YH <> 0.0 Then
                                myAttref.TransformBy(Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(XH * ScaleVec.X * 1000, YH * ScaleVec.Y * 1000, 0.0)))
                            End If
                            ' The height text has its own text-table entry, kept apart from the
                            ' number's, so the two can be styled differently at each scale.
                            Dim CSV_TxtDef As ValisEnvironmentContent.EnvSettingsFileItem_TEXTTAB.Item = ValisEnvironmentContent.getTEXTDEF(CSV_TYP.Hoehe_Code, DwgScale.ToString)
                            If CSV_TxtDef IsNot Nothing Then
                                CSV_TxtDef.setPropertiesToObject(DestSpace.Database, TrAct, myAttref, DwgScale)
                            End If

                            tmpPointObj.AttributeCollection.AppendAttribute(myAttref)
                            TrAct.AddNewlyCreatedDBObject(myAttref, True)
                        End If

                        ' An invalid ID means no block was drawn, so the XData is written again
                        ' only when a block exists. At this point the block also carries any
                        ' attributes just added.
                        If tmpPointObjID.IsValid Then
                            Dim tmpPointObj As Teigha.DatabaseServices.BlockReference = TrAct.GetObject(tmpPointObjID, OpenMode.ForWrite)
                            saveDispRepEED(TrAct, tmpPointObj, Me.GetType)
                            If ID < 0 Then
                                'wenn neues objekt, muss Dummy ID gesetzt werden
                                If Not setEED_changedFlag(DestSpace.Database, TrAct, tmpPointObj) Then
                                    TORTERIOMessaging.MessageAdd2("Fehler bei GIS-Zuordnung des 'changedFlag'",
                                                             Nothing, TORTERIOMessaging.MsgTypes.Err,
                                                             False,
                                                             Nothing)
                                End If
                            End If

                        End If

                    End If

                End If

            Catch ex As Exception
                ' Every exception from the drawing steps ends up here: it is logged with the
                ' exception attached and the method reports False.
                TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung der Darstellungselemente",
                                         ex, TORTERIOMessaging.MsgTypes.Err, False,
                                         Nothing)
                retValue = False
            End Try

            Try

            Catch ex As Exception

            End Try

            Return retValue

        End Function

        ''' <summary>
        ''' Returns every display entity whose display XData names the given GIS table and object
        ''' ID. The parameter called OpenMode hides the enum of the same name, which is why the enum
        ''' is written out in full in the body.
        ''' </summary>
        Public Shared Function findDispRepObjs(ByRef AcadDoc As Bricscad.ApplicationServices.Document,
                                               ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                               ByVal GisTableName As String,
                                               ByVal GisObjID As Integer,
                                               ByVal OpenMode As Teigha.DatabaseServices.OpenMode) As Teigha.DatabaseServices.DBObjectCollection


            Dim retColl As New Teigha.DatabaseServices.DBObjectCollection

            ' The candidate set is narrowed first to entities that carry the "ValisDispRep" XData
            ' app, so only tagged entities are read and parsed.
            Dim AcadObjSlt As Bricscad.EditorInput.SelectionSet = TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, "ValisDispRep", False, "")
            If AcadObjSlt IsNot Nothing Then
                For Each ent_id As Teigha.DatabaseServices.ObjectId In AcadObjSlt.GetObjectIds
                    ' Erased or invalid IDs are skipped before opening, so only live entities are
                    ' read.
                    If ent_id.IsValid AndAlso (Not ent_id.IsErased) Then
                        Dim tmpEnt As Teigha.DatabaseServices.Entity = TrAct.GetObject(ent_id, Teigha.DatabaseServices.OpenMode.ForRead)

                        Dim foundGisTableName As String = ""
                        Dim foundGisTableID As Integer
                        Dim foundSectIndex As String = ""
                        Dim foundGroupName As String = ""
                        Dim foundVersion As String = ""
                        ' Only entities whose XData parses are compared. Both the table name and
                        ' the integer ID must be equal for a match.
                        If getDispRepEED(TrAct, tmpEnt, foundGroupName, foundGisTableName, foundGisTableID, foundSectIndex, foundVersion) Then
                            If GisTableName = foundGisTableName AndAlso GisObjID = foundGisTableID Then
                                If OpenMode = Teigha.DatabaseServices.OpenMode.ForWrite Then
                                    ' Entities are always opened for read first and upgraded only
                                    ' on request, so a read-only caller never holds write locks.
                                    tmpEnt.UpgradeOpen()
                                End If
                                retColl.Add(tmpEnt)
                            End If
                        End If
                    End If
                Next
            End If
            ' With no selection or no match the collection is empty, never Nothing.
            Return retColl
        End Function

        ''' <summary>
        ''' Finds the loaded point whose ID equals SegID and hands DbData to it. An unknown ID is
        ''' reported only when OutputErrMsg is set and still returns True.
        ''' </summary>
        Public Shared Function saveObjectDataToEntities(ByRef AcadDocDB As Teigha.DatabaseServices.Database,
                                                           ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                                           ByRef DbData As HMapValis_DbData,
                                                           ByVal SegID As Integer,
                                                           ByVal SegType As Integer,
                                                           ByVal OutputErrMsg As Boolean) As Boolean

            Dim retValue As Boolean = True

            ' getItems builds a map of the drawing's points keyed by ID for this transaction, so
            ' it is built again on every call.
            Dim PunktItems As Dictionary(Of Integer, HMapValis_GisPoint) = getItems(AcadDocDB, TrAct)
            If PunktItems.ContainsKey(SegID) Then
                Dim tmpPunkt As HMapValis_GisPoint = PunktItems(SegID)

                retValue = retValue And tmpPunkt.saveObjectDataToEntity(TrAct, DbData)
            Else
                If OutputErrMsg Then
                    TORTERIOMessaging.MessageAdd2("In den vorhandenen Punkten kann ID=" & SegID.ToString & "' nicht gefunden werden, Element aus Tabelle '" & DbData.DbDataTableName & "' nicht zuordenbar",
                                                 Nothing, TORTERIOMessaging.MsgTypes.Err, False,
                                                 Nothing)
                End If
            End If
            Return retValue
        End Function

        Friend Shared Function getGisTableName() As String
            ' The table name is the version prefix followed by the class's fixed table prefix.
            ' Both this method and updateDatabase rely on it to name the same table.
            Return UC_ValisMain.SharedInstance.getVersionPrefix & GisTableNamePrefix
        End Function

        ''' <summary>
        ''' Writes this point as a new row. The symbol's insertion point gives the coordinates, and
        ''' the point list or an owning line gives the code. Returns True only when the INSERT
        ''' succeeded; the new row's ID is then written into the entity's XData.
        ''' </summary>
        Public Function updateDatabase(ByRef TrAct As Transaction,
                                                    ByRef Ent As Entity,
                                                    isNewObject As Boolean,
                                                    ResetConnection As Boolean,
                                                    outputMsgBox As Boolean,
                                                    outputErrMsg As Boolean) As Boolean
            Dim retValue As Boolean = False

            Try
                Dim GEOMT As String = "XXX"
                ' The code is taken from the point's own row in the point list first. Only if that
                ' row or its CODE is missing are the drawing's lines searched, and the first line
                ' whose point list holds this ID supplies its code.
                Dim PKode As String = "XXX" '(hat es in Punktliste ? Sonst Code Kurve)
                Dim GisTableName As String = getGisTableName()
                Dim PntListRow As DataRow = ValisApp.getValisDocCurrent(False).getValisPunktList.addRowsFromIDs("-1").Rows.Find(ID)
                If PntListRow IsNot Nothing AndAlso Not IsDBNull(PntListRow("CODE")) Then
                    PKode = PntListRow("CODE").ToString
                Else
                    For Each LineItem As HMapValis_GisLine In HMapValis_GisLine.getItems(Ent.Database, TrAct).Values
                        If LineItem.PunktListe.Contains(ID) Then
                            PKode = LineItem.CODE
                            Exit For
                        End If
                    Next
                End If

                ' Ent must be a BlockReference. Any other entity type fails the cast, and the
                ' exception is caught and logged below, giving False.
                Dim PointObj As Teigha.DatabaseServices.BlockReference = CType(Ent, Teigha.DatabaseServices.BlockReference)

                Dim SDOStr As String = "SDO_GEOMETRY" & "(2001, NULL, MDSYS.SDO_POINT_TYPE(" _
                    & PointObj.Position.X.ToString.Replace(",", ".") & ", " _
                    & PointObj.Position.Y.ToString.Replace(",", ".") & ", NULL), " _
                    & "NULL, " _
                    & "NULL)"
                Dim sqlInsertString As String = ""
                ' For an object flagged new that already has a positive ID, no INSERT is built and
                ' retValue stays False.
                If isNewObject AndAlso ID > 0 Then
                    'Warum: Ein Liniensegment könnte schon gepseichert sein, aber muss durch grabbing updated werden
                Else
                    sqlInsertString = "INSERT INTO " & GisTableName & " ("
                    sqlInsertString &= getSqlInsertString_FIELDS() & ","
                    ' MODE is quoted because Oracle treats quoted names as exact identifiers, so a
                    ' word like MODE can be used as a column name. The column order must match the
                    ' values appended after it.
                    sqlInsertString &= "CODE,""MODE"",X,Y,Z,XN,YN,RN,XH,YH,RH,NR"
                    sqlInsertString &= ") VALUES ("
                    ' This is the bind-variable name for the geometry. Its value is supplied as
                    ' PARAM_SDO in the parameter list below.
                    Dim SDOVal As String = String.Concat(":PARAM_SDO")
                    ' The shared values come first, in the exact order of
                    ' getSqlInsertString_FIELDS: the SDO placeholder, the computed ID, then
                    ' seventeen fixed or user and date values.
                    sqlInsertString &= getSqlInsertString_VALUES(GisTableName, SDOVal) & ","
                    ' The code goes in as the bind variable :PARAM_CODE, as text like its column.
                    sqlInsertString &= ":PARAM_CODE, "
                    ' Mode is a plain integer, so it goes into the SQL text as digits. The
                    ' following doubles need the decimal separator normalised.
                    sqlInsertString &= Mode.ToString & ", "
                    ' ToString uses the current culture. Under a culture with a decimal comma,
                    ' 2600123,45 becomes 2600123.45 after the replace, which is the form Oracle
                    ' SQL needs.
                    sqlInsertString &= PointObj.Position.X.ToString.Replace(",", ".") & ", "
                    sqlInsertString &= PointObj.Position.Y.ToString.Replace(",", ".") & ", "
                    sqlInsertString &= PointObj.Position.Z.ToString.Replace(",", ".") & ", "
                    sqlInsertString &= XN.ToString.Replace(",", ".") & ", "
                    sqlInsertString &= YN.ToString.Replace(",", ".") & ", "
                    sqlInsertString &= RN.ToString.Replace(",", ".") & ", "
                    sqlInsertString &= XH.ToString.Replace(",", ".") & ", "
                    sqlInsertString &= YH.ToString.Replace(",", ".") & ", "
                    sqlInsertString &= RH.ToString.Replace(",", ".") & ", "
                    sqlInsertString &= "'" & "XXX" & "'"
                    sqlInsertString &= ")"

                    ' The geometry is built as an Oracle spatial object from X and Y only and
                    ' bound through PARAM_SDO, rather than written into the SQL text. The Z value
                    ' goes only into its own column.
                    Dim test As HMapValisDbConnector.TORTERIOSpatialItems.TORTERIOSpatialGeom = HMapValis2_GeomToOracle.convertPntToOraObj(PointObj.Position.X, PointObj.Position.Y)
                    Dim myCmdParams As New List(Of HMapValisDbConnector.TORTERIOOraDefs.TORTERIOOraParameter)
                    myCmdParams.Add(New HMapValisDbConnector.TORTERIOOraDefs.TORTERIOOraParameter("PARAM_SDO", test))
                    myCmdParams.Add(New HMapValisDbConnector.TORTERIOOraDefs.TORTERIOOraParameter("PARAM_CODE", PKode))

                    ' The connection is fetched on every save. ResetConnection, outputMsgBox and
                    ' outputErrMsg are passed straight through to control reconnecting and
                    ' messages.
                    retValue = HMapValisDbConnector.TORTERIOOracleConnect.saveGeom2(ValisDbConnect.getDbConn(ResetConnection, outputMsgBox, outputErrMsg).OraConn, sqlInsertString, myCmdParams)
                    ' The point's XData, from which the next save reads its ID, takes the ID that the INSERT gave
                    ' the row (the table's highest), so that the next save updates that row.
                    If retValue Then
                        ' MAX(ID) is read after the INSERT; the row just written received the old
                        ' maximum plus one.
                        Dim NewID As Integer = Convert.ToInt32(ValisDbConnect.getData("SELECT MAX(ID) AS ID FROM " & GisTableName, False, False, GisTableName, False, outputMsgBox, outputErrMsg).Rows(0)("ID"))
                        ' Both the generic base-data XData record and the table-specific one are
                        ' rewritten, so the two always carry the same ID.
                        For Each AppName As String In {"ValisGisBaseData", "ValisGisBaseData_" & GisTableName}
                            Dim EedArr() As TypedValue = Ent.GetXDataForApplication(AppName).AsArray
                            ' The ID sits at index 3 of each XData record and is stored as a
                            ' 32-bit integer. The other entries are written back unchanged.
                            EedArr(3) = New TypedValue(DxfCode.ExtendedDataInteger32, NewID)
                            Ent.XData = New ResultBuffer(EedArr)
                        Next
                    End If

                End If


            Catch ex As System.Exception
                ' Any failure in lookup, casting, SQL or XData ends here and leaves retValue as it
                ' was, so a failure after a successful INSERT still returns True.
                TORTERIOMessaging.MessageAdd2("Error saving back to database",
                                         ex, TORTERIOMessaging.MsgTypes.Err, False,
                                         Nothing)
            End Try

            Return retValue
        End Function

        Friend Function getSqlInsertString_FIELDS() As String
            ' These are 19 columns. USER and DATE are quoted for the same reason as MODE, and
            ' getSqlInsertString_VALUES must produce exactly one value for each, in this order.
            Return "SDO,ID,LAYER,PROJEKTION,VERSION,PLAN,""USER"",""DATE"",LAST_USER,LAST_UPDATE,PUBL_USER1,PUBL_DATE1,PUBL_ID1,PUBL_USER2,PUBL_DATE2,PUBL_ID2,OBJ_REF,REF,DEL_STATUS"
        End Function

        ''' <summary>
        ''' Returns the 19 value expressions matching the field list. The geometry expression and
        ''' the table name for the ID subquery come from the caller, and all other values are fixed
        ''' apart from the time stamps.
        ''' </summary>
        Friend Function getSqlInsertString_VALUES(TableName As String, SdoStr As String) As String
            Dim retStr As String = ""

            Dim objLayer As Integer = 16383 ' (LEBENDE.NET oder TOTE.NET)
            Dim objPRO As Integer = 3 ' (0=keine oder gemessen, 1=ESRI-WKT, 2= WKT, 3= EPSG-Nr), immer 3
            Dim objVersion As Integer = 4  ' immer 4
            Dim objPlan As Integer = 3  ' (0=bis Inbetriebnahme; 1=ab Inbetriebn. Projekt; 2=Bestand zu ausserer Dok., X=xxx Zustand)
            Dim objUser As Integer = 100   ' nur für temp GIS ! nur fix als Tests
            ' Now is read once, so USER DATE, LAST_UPDATE and both PUBL dates all get the same
            ' second.
            Dim objNow As DateTime = Now
            Dim objPubUser2 As Integer = 0
            Dim objPubID2 As Integer = 0

            retStr &= SdoStr & ","
            ' The ID is computed inside the INSERT as the current maximum plus one. For example,
            ' MAX(ID)=41 gives 42. On an empty table MAX returns NULL, which COALESCE turns into 0,
            ' so the first row gets 1.
            retStr &= "(SELECT COALESCE(MAX(ID), 0) as MAXID FROM " & TableName & ")+1,"
            retStr &= objLayer.ToString & ","
            retStr &= objPRO.ToString & ","
            retStr &= objVersion.ToString & ","
            retStr &= objPlan.ToString & ","
            retStr &= objUser.ToString & ","
            ' The date is formatted to text and turned back with TO_DATE using an explicit mask,
            ' so the result does not depend on the session's date settings. For example, 14:05:09
            ' on a day becomes 'yyyy-MM-dd 14:05:09' with the date filled in.
            retStr &= "TO_DATE('" & Format(objNow, "yyyy-MM-dd HH:mm:ss") & "', 'YYYY-MM-DD HH24:MI:SS'),"
            ' The same user value fills USER, LAST_USER, PUBL_USER1 and PUBL_USER2.
            retStr &= objUser.ToString & ", "
            retStr &= "TO_DATE('" & Format(objNow, "yyyy-MM-dd HH:mm:ss") & "', 'YYYY-MM-DD HH24:MI:SS'), "
            retStr &= objUser.ToString & ", "
            retStr &= "TO_DATE('" & Format(objNow, "yyyy-MM-dd HH:mm:ss") & "', 'YYYY-MM-DD HH24:MI:SS'), "
            ' The PUBL_ID columns take a one-element VARRAY_LONG holding 0 instead of a plain
            ' number.
            retStr &= "VARRAY_LONG(0), "
            retStr &= objUser.ToString & ", "
            retStr &= "TO_DATE('" & Format(objNow, "yyyy-MM-dd HH:mm:ss") & "', 'YYYY-MM-DD HH24:MI:SS'), "
            retStr &= "VARRAY_LONG(0), "
            ' OBJ_REF and REF both take objPubUser2, and DEL_STATUS takes objPubID2, all 0.
            retStr &= objPubUser2.ToString & ", "
            retStr &= objPubUser2.ToString & ", "
            retStr &= objPubID2.ToString 'DEL_STATUS
            Return retStr
        End Function

        ''' <summary>
        ''' Holds the values a new point is created with and shows them in a property grid. The
        ''' constructor loads the last used values from settings, and every setter saves a change at
        ''' once, so the next instance starts from the latest input.
        ''' </summary>
        Public Class creationProperties
            Public Sub New()
                ' In VB, field initializers run before this constructor body, so these settings
                ' values replace the defaults declared next to each field.
                pCode = My.Settings.VALIS_ObjCreateLastVal_PUNKT_CODE
                pLayerID = My.Settings.VALIS_ObjCreateLastVal_PUNKT_LAYERID
                pMode = My.Settings.VALIS_ObjCreateLastVal_PUNKT_MODE
                pXN = My.Settings.VALIS_ObjCreateLastVal_PUNKT_XN
                pYN = My.Settings.VALIS_ObjCreateLastVal_PUNKT_YN
                pRN = My.Settings.VALIS_ObjCreateLastVal_PUNKT_RN
                pXH = My.Settings.VALIS_ObjCreateLastVal_PUNKT_XH
                pYH = My.Settings.VALIS_ObjCreateLastVal_PUNKT_YH
                pRH = My.Settings.VALIS_ObjCreateLastVal_PUNKT_RH
                pCreationType = My.Settings.VALIS_ObjCreateLastVal_PUNKT_CREATIONTYPE
            End Sub
            ''' <summary>
            ''' This default of 10 is always overwritten by the constructor. The code is kept as an
            ''' integer and turned into text only when written to a row.
            ''' </summary>
            Private pCode As Integer = 10
            <System.ComponentModel.Browsable(True),
            System.ComponentModel.DisplayName("Code"),
            System.ComponentModel.Description("Code für die Darstellung"),
            System.ComponentModel.Category("GisProperties"),
            System.ComponentModel.TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_PUNKTTYPENTAB.PunktTypenStrListConverter))>
            Public Property Code As Integer
                Get
                    Return pCode
                End Get
                Set(value As Integer)
                    pCode = value
                    ' Each setter calls Save right away, so changing several grid values writes
                    ' the settings file once per change.
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_CODE = value
                    My.Settings.Save()
                End Set
            End Property

            Private pLayerID As Integer = 1
            <System.ComponentModel.Browsable(True),
            System.ComponentModel.DisplayName("Layer"),
            System.ComponentModel.Description("Layername"),
            System.ComponentModel.Category("GisProperties"),
            System.ComponentModel.TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.LayerTabListConverter))>
            Public Property LayerID As Integer
                Get
                    Return pLayerID
                End Get
                Set(value As Integer)
                    pLayerID = value
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_LAYERID = pLayerID
                    My.Settings.Save()
                End Set
            End Property

            Private pMode As Integer = 0
            <System.ComponentModel.Browsable(True),
            System.ComponentModel.DisplayName("Mode"),
            System.ComponentModel.Description("Anzeige Symbol/Höhenwert/Punktnummer"),
            System.ComponentModel.Category("GisProperties"),
            System.ComponentModel.TypeConverter(GetType(ValisEnvironmentContent.ModeStringConverter))>
            Public Property Mode As Integer
                Get
                    Return pMode
                End Get
                Set(value As Integer)
                    pMode = value
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_MODE = value
                    My.Settings.Save()
                End Set
            End Property

            Private pXN As Double = 0.0
            <System.ComponentModel.Browsable(True),
            System.ComponentModel.DisplayName("Nummer X"),
            System.ComponentModel.Description("Anzeige Nummer Versatz X"),
            System.ComponentModel.Category("GisProperties")>
            Public Property XN As Double
                Get
                    Return pXN
                End Get
                Set(value As Double)
                    pXN = value
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_XN = value
                    My.Settings.Save()
                End Set
            End Property


            Private pYN As Double = 0.0
            <System.ComponentModel.Browsable(True),
            System.ComponentModel.DisplayName("Nummer Y"),
            System.ComponentModel.Description("Anzeige Nummer Versatz Y"),
            System.ComponentModel.Category("GisProperties")>
            Public Property YN As Double
                Get
                    Return pYN
                End Get
                Set(value As Double)
                    pYN = value
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_YN = value
                    My.Settings.Save()
                End Set
            End Property


            Private pRN As Double = 0.0
            <System.ComponentModel.Browsable(True),
            System.ComponentModel.DisplayName("Nummer Drehung"),
            System.ComponentModel.Description("Anzeige Nummer Drehung"),
            System.ComponentModel.Category("GisProperties")>
            Public Property RN As Double
                Get
                    Return pRN
                End Get
                Set(value As Double)
                    pRN = value
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_RN = value
                    My.Settings.Save()
                End Set
            End Property

            Private pXH As Double = 0.0
            <System.ComponentModel.Browsable(True),
            System.ComponentModel.DisplayName("Höhe X"),
            System.ComponentModel.Description("Anzeige Höhe Versatz X"),
            System.ComponentModel.Category("GisProperties")>
            Public Property XH As Double
                Get
                    Return pXH
                End Get
                Set(value As Double)
                    pXH = value
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_XH = value
                    My.Settings.Save()
                End Set
            End Property


            Private pYH As Double = 0.0
            <System.ComponentModel.Browsable(True),
            System.ComponentModel.DisplayName("Höhe Y"),
            System.ComponentModel.Description("Anzeige Höhe Versatz Y"),
            System.ComponentModel.Category("GisProperties")>
            Public Property YH As Double
                Get
                    Return pYH
                End Get
                Set(value As Double)
                    pYH = value
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_YH = value
                    My.Settings.Save()
                End Set
            End Property


            Private pRH As Double = 0.0
            <System.ComponentModel.Browsable(True),
            System.ComponentModel.DisplayName("Höhe Drehung"),
            System.ComponentModel.Description("Anzeige Höhe Drehung"),
            System.ComponentModel.Category("GisProperties")>
            Public Property RH As Double
                Get
                    Return pRH
                End Get
                Set(value As Double)
                    pRH = value
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_RH = value
                    My.Settings.Save()
                End Set
            End Property

            ''' <summary>
            ''' Nothing shown assigns this field, and createPoint writes it into the NR column of
            ''' every new row.
            ''' </summary>
            Private pNrStart As String = ""

            Private pCreationType As Integer = 0
            <System.ComponentModel.Browsable(True),
            System.ComponentModel.DisplayName("Erstellung"),
            System.ComponentModel.Description("Erstellung der Punkte durch wählen bestehender Punkte oder Erstellung neuer Punkte"),
            System.ComponentModel.Category("GisProperties"),
            System.ComponentModel.TypeConverter(GetType(CreationTypeStringConverter))>
            Public Property CreationType As Integer
                Get
                    Return pCreationType
                End Get
                Set(value As Integer)
                    pCreationType = value
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_CREATIONTYPE = value
                    My.Settings.Save()
                End Set
            End Property

            ''' <summary>
            ''' Lets the grid show CreationType as one of two fixed texts while the property stores
            ''' 0 or 1. The two arrays are paired by index.
            ''' </summary>
            Public Class CreationTypeStringConverter
                Inherits System.ComponentModel.StringConverter
                Private pValuesToUse As Integer() = {0, 1}
                Private pValuesToShow As String() = {"Selektieren bestehender Objekte", "Erstellen neuer Punkte"}

                Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function
                ''' <summary>
                ''' Exclusive values mean the grid offers only the listed entries and no free text.
                ''' </summary>
                Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function
                Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                    Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pValuesToUse)
                End Function

                ''' <summary>
                ''' Turns the shown text back into its value by index, so "Erstellen neuer Punkte"
                ''' gives 1. Text that matches no entry also gives 1.
                ''' </summary>
                Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
                    Dim result As Integer = 1
                    Dim found As Boolean = False
                    For ix As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToShow(ix) = CType(value, String) Then
                            result = pValuesToUse(ix)
                            found = True
                            Exit For
                        End If
                    Next
                    Return result
                End Function

                ''' <summary>
                ''' Turns 0 or 1 into its display text. Any other number gives an empty string.
                ''' </summary>
                Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
                    Dim result As String = ""
                    Dim found As Boolean = False
                    For ix As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToUse(ix) = Convert.ToInt32(value) Then
                            result = pValuesToShow(ix)
                            found = True
                            Exit For
                        End If
                    Next
                    Return result
                End Function
            End Class

            ''' <summary>
            ''' Creates points until the user ends a prompt with anything other than OK. Returns the
            ''' block IDs of every point that was drawn; failed creations are left out.
            ''' </summary>
            Public Function doAction(ByRef AcadDocED As Editor,
                                     ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                     ByRef DestSpace As Teigha.DatabaseServices.BlockTableRecord,
                                     DwgScale As Double) As ObjectIdCollection

                Dim RetIDs As New ObjectIdCollection
                Dim PromptKeyWordList As List(Of String) = Nothing

                ' Je gezeigter Position (Erstellen neuer Punkte) bzw. je gewähltem Punkt/Block (Selektieren
                ' bestehender Objekte) ein neuer Valis-PUNKT, bis die Eingabe mit Enter/Esc endet
                Do
                    Dim PntPos As Point3d
                    ' CreationType 0 takes the position of a picked point or block. Any other
                    ' value asks for a free position.
                    If CreationType = 0 Then
                        Dim PE_PromptOption As New PromptEntityOptions(vbCrLf & "Bestehenden Punkt/Block wählen: ")
                        PE_PromptOption.SetRejectMessage("Gewähltes Objekt ist kein Punkt/Block")
                        ' Only DBPoint and BlockReference pass the pick. The cast below therefore
                        ' treats every non-DBPoint as a BlockReference.
                        PE_PromptOption.AddAllowedClass(GetType(DBPoint), True)
                        PE_PromptOption.AddAllowedClass(GetType(BlockReference), True)
                        Dim PE_PromptResult As PromptEntityResult = AcadDocED.GetEntity(PE_PromptOption)
                        If PE_PromptResult.Status <> PromptStatus.OK Then Exit Do
                        Dim SelEnt As Entity = TrAct.GetObject(PE_PromptResult.ObjectId, OpenMode.ForRead)
                        PntPos = If(TypeOf SelEnt Is DBPoint, CType(SelEnt, DBPoint).Position, CType(SelEnt, BlockReference).Position)
                    Else
                        Dim PP_PromptResult As PromptPointResult = AcadDocED.GetPoint(vbCrLf & "Punkt zeigen: ")
                        If PP_PromptResult.Status <> PromptStatus.OK Then Exit Do
                        PntPos = PP_PromptResult.Value
                    End If
                    Dim NewPntID As Integer
                    ' NewPntID receives the row ID of each new point but is not collected here.
                    ' Only the block ID is kept.
                    Dim NewBlkID As ObjectId = createPoint(TrAct, DestSpace, DwgScale, PntPos, NewPntID)
                    If NewBlkID.IsValid Then RetIDs.Add(NewBlkID)
                Loop

                Return RetIDs
            End Function

            ''' <summary>
            ''' Neuer Valis-PUNKT an PntPos mit den Werten dieser Eigenschaften: die Zeile kommt in die
            ''' Punktliste des ValisDoc (negative ID = noch nicht in der Datenbank) und wird gezeichnet wie
            ''' bei der Abfrage, mit dem 'changedFlag'. Liefert den Punktblock, NewPntID die ID der Zeile.
            ''' </summary>
            Friend Function createPoint(ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                        ByRef DestSpace As Teigha.DatabaseServices.BlockTableRecord,
                                        DwgScale As Double, PntPos As Point3d, ByRef NewPntID As Integer) As ObjectId
                ' Unlike updateDatabase, this call passes True when fetching the current document,
                ' and the same point-list table receives the new row.
                Dim ValisDocAct As ValisDoc = ValisApp.getValisDocCurrent(True)
                Dim PntTB As DataTable = ValisDocAct.getValisPunktList.addRowsFromIDs("-1")
                ' newGisDbRow creates the row with its ID and the layer, and the ID is read from
                ' it at once for the caller.
                Dim PntRow As DataRow = HMapValis_GisObjBase.newGisDbRow(PntTB, LayerID)
                NewPntID = Convert.ToInt32(PntRow("ID"))
                PntRow("CODE") = Code.ToString
                PntRow("MODE") = Mode
                PntRow("X") = PntPos.X
                PntRow("Y") = PntPos.Y
                PntRow("Z") = PntPos.Z
                PntRow("XN") = XN
                PntRow("YN") = YN
                PntRow("RN") = RN
                PntRow("XH") = XH
                PntRow("YH") = YH
                PntRow("RH") = RH
                PntRow("NR") = pNrStart
                ' The row is added to the table before the ValisPunkt is built from it and drawn.
                PntTB.Rows.Add(PntRow)

                Dim NewPnt As New ValisDoc.ValisPunkt(ValisDocAct, PntRow)
                ' The scale is passed divided by 1000, so a DwgScale of 500 arrives as 0.5. Only a
                ' return value of 1 counts as success and yields the block ID; anything else gives
                ' ObjectId.Null, which doAction skips.
                If NewPnt.drawGisObjectInCAD(TrAct, DestSpace, "", Nothing, DwgScale / 1000.0, True) = 1 Then Return NewPnt.GisBlRefID
                Return ObjectId.Null
            End Function
        End Class

    End Class
    Partial Public Class HMapValis_GisLine
        Inherits HMapValis_GisObjBase

        ''' <summary>
        ''' Fixed table prefix for lines.
        ''' </summary>
        Public Const GisTableNamePrefix As String = "GRAFIK"
        Public Const ObjectTypeDisplayName As String = "Valis-GRAFIK"

        ''' <summary>
        ''' A compile-time switch for lines, fixed to True.
        ''' </summary>
        Public Const GisLineInsertZ0 As Boolean = True

        ''' <summary>
        ''' Holds point IDs as integers for the line.
        ''' </summary>
        Private pPunktListeCached As List(Of Integer)


    End Class


End Class
