Imports Teigha.DatabaseServices.TextHorizontalMode
Imports Teigha.DatabaseServices.TextVerticalMode
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports STP = BricscadDb
Imports ACAD = BricscadApp
Imports Teigha.Colors
Imports System.Xml.Serialization
Imports System.IO
Imports TORTERIO.TORTERIOTools
Imports DataTable = System.Data.DataTable
Imports DataColumn = System.Data.DataColumn
Imports DataRow = System.Data.DataRow

Partial Public Class ValisDoc

    '************************************************** ValisDoc Object  **********************************************************
    '**
    '** ValisDoc Object
    '**
    '** Class representing the docdata for one Dwg
    '**
    '******************************************************************************************************************************

#Region "ValisDoc Object Variables"

    ''' <summary>
    ''' Drawing this object is bound to; set only by the constructor and cleared by myFinalize, and
    ''' every drawing access in the class goes through it.
    ''' </summary>
    Private pAcadDoc As Document = Nothing
    ''' <summary>
    ''' Set after the first successful save has registered the application names, so later saves by
    ''' this instance skip that step.
    ''' </summary>
    Private pAcadDocEED_isInitialized As Boolean = False
    ''' <summary>
    ''' Database name read from or written to the model-space extended data; a blank name means the
    ''' drawing is not bound to a database.
    ''' </summary>
    Private pValisDbName As String = ""
    ''' <summary>
    ''' Stays -1 until read or saved; it builds table names such as the point table name in
    ''' ValisPunktList and the prefix in the filter path of queryItemsFromDB.
    ''' </summary>
    Private pValisDbID As Integer = -1
    ''' <summary>
    ''' Stored validity only; isValid also re-checks the live document before trusting it.
    ''' </summary>
    Private pIsValid As Boolean = False

    ''' <summary>
    ''' Point cache for this drawing, created by every constructor run, even without a document, so
    ''' getValisPunktList returns an object until myFinalize drops it.
    ''' </summary>
    Private pValisPunktList As ValisPunktList = Nothing

#End Region

    ''' <summary>
    ''' Binds to the document only when it and its database exist. The instance becomes valid only
    ''' when the model-space extended data gives a non-blank database name. A drawing without that
    ''' data, or with the flag 0, leaves the instance invalid, but a later saveValisInfoToEED can
    ''' still bind it.
    ''' </summary>
    Public Sub New(ByRef AcadDoc As Document)
        If AcadDoc IsNot Nothing AndAlso AcadDoc.Database IsNot Nothing Then

            pAcadDoc = AcadDoc
            If getValisInfoFromEED() = True Then
                If String.IsNullOrWhiteSpace(pValisDbName) = False Then
                    pIsValid = True
                End If
            End If

        End If

        If pValisPunktList Is Nothing Then pValisPunktList = New ValisPunktList(Me)

    End Sub

    ''' <summary>
    ''' Releases the point cache, then drops the document reference and marks the instance invalid,
    ''' so isValid is False afterwards whatever state the drawing is in.
    ''' </summary>
    Public Sub myFinalize()

        If pValisPunktList IsNot Nothing Then
            pValisPunktList.myFinalize()
            pValisPunktList = Nothing
        End If

        pAcadDoc = Nothing
        pIsValid = False
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Combines the stored flag with live checks: the document and its database must exist and not
    ''' be disposed, and the name must be non-blank. Closing the drawing thus turns this False
    ''' without pIsValid being cleared.
    ''' </summary>
    Public ReadOnly Property isValid As Boolean
        Get
            isValid = pIsValid
            If isValid = True Then
                isValid = (pAcadDoc IsNot Nothing) AndAlso (pAcadDoc.IsDisposed = False) AndAlso (pAcadDoc.Database IsNot Nothing) AndAlso (pAcadDoc.Database.IsDisposed = False) AndAlso (String.IsNullOrWhiteSpace(pValisDbName) = False)
            End If
        End Get
    End Property

    Public ReadOnly Property AcadDoc As Document
        Get
            AcadDoc = pAcadDoc
        End Get
    End Property

    Public ReadOnly Property AcadDocED As Editor
        Get
            AcadDocED = Nothing
            If pAcadDoc IsNot Nothing Then AcadDocED = pAcadDoc.Editor
        End Get
    End Property

    Public ReadOnly Property AcadDocDB As Database
        Get
            AcadDocDB = Nothing
            If pAcadDoc IsNot Nothing Then AcadDocDB = pAcadDoc.Database
        End Get
    End Property

    ''' <summary>
    ''' Empty unless isValid holds, so an empty name also signals an unusable instance.
    ''' </summary>
    Public ReadOnly Property ValisDocName As String
        Get
            ValisDocName = ""
            If Me.isValid = True Then
                ValisDocName = pAcadDoc.Name
            End If
        End Get
    End Property
    Public ReadOnly Property ValisDbName As String
        Get
            ValisDbName = pValisDbName
        End Get
    End Property


#End Region

#Region "Methods (Cache/EED etc.)"


    '' CacheHandling (lists of items)
    Public Function getValisPunktList() As ValisPunktList
        getValisPunktList = pValisPunktList
    End Function

    '' EED-Handling 

    Public Function getValisInfoFromEED() As Boolean
        ' Reads the record on model space under ValisDwgSettings: index 0 is the application name,
        ' 1 the flag, 2 the database name and 3 the id, the layout written by saveValisInfoToEED.
        ' Returns True also when no such record exists; only an exception gives False.
        getValisInfoFromEED = True
        Dim TrAct As Transaction = Nothing
        Try

            ' This transaction is only read from and is disposed in Finally without a commit.
            TrAct = pAcadDoc.Database.TransactionManager.StartTransaction()

            Dim BlkTabRecMS As BlockTableRecord = getModelSpace(TrAct, pAcadDoc.Database, OpenMode.ForRead)

            Dim resBuf As ResultBuffer = BlkTabRecMS.GetXDataForApplication("ValisDwgSettings")
            If resBuf IsNot Nothing Then

                Dim xVals As TypedValue() = resBuf.AsArray()

                ' Flag 0 means no database is stored; the fields then keep their previous values.
                If CType(xVals(1).Value, Short) = 0 Then

                Else
                    pValisDbName = xVals(2).Value.ToString
                    pValisDbID = xVals(3).Value

                End If
            End If

        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Fehler beim Abfragen der ValisDb-Daten von EED", ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
            getValisInfoFromEED = False
        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' With setAsDoc True the name and id are first taken from the selection in
    ''' HMapValis2_AdminTables, binding the drawing to that database before writing.
    ''' </summary>
    Public Function saveValisInfoToEED(ByVal setAsDoc As Boolean) As Boolean
        saveValisInfoToEED = True
        Dim docLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        If setAsDoc = True Then
            pValisDbName = HMapValis2_AdminTables.getProjName
            pValisDbID = HMapValis2_AdminTables.getVID
        End If

        ' Nothing is written for a null or empty name. With setAsDoc False this returns True
        ' silently; with setAsDoc True it reports that no database is selected and returns False.
        If String.IsNullOrEmpty(pValisDbName) = False Then
            Try

                ' The document is locked before the write transaction starts; Finally disposes the
                ' transaction first, then the lock.
                docLock = pAcadDoc.LockDocument()

                ' DB-Transaction abrufen
                TrAct = pAcadDoc.Database.TransactionManager.StartTransaction()

                ' Ziel-BlockModelspaceRec in Write Modus abrufen
                Dim BlkTabRecModelSpace As BlockTableRecord = getModelSpace(TrAct, pAcadDoc.Database, OpenMode.ForWrite)


                ' Application names must be registered in the drawing before XData using them can
                ' be attached; this is done once per instance.
                If pAcadDocEED_isInitialized = False Then
                    ' EED-Applications registrieren
                    AcadDocHandler.RegEEDAppNames_ValisData(pAcadDoc.Database, TrAct)

                    pAcadDocEED_isInitialized = True

                End If


                ' XData-Buffer vorbereiten
                Dim xRb As New ResultBuffer()
                xRb.Add(New TypedValue(1001, "ValisDwgSettings")) ' Application name 
                ' The check above only excludes null or empty names, so a name of spaces gets
                ' here. With setAsDoc False it then writes only the application name and flag 0,
                ' e.g. for the name "   ".
                If String.IsNullOrWhiteSpace(pValisDbName) = False OrElse setAsDoc = True Then
                    xRb.Add(New TypedValue(1070, 1)) ' Flag für "ValisDb-Daten vorhanden"
                    xRb.Add(New TypedValue(1000, pValisDbName)) ' ValisDbName
                    xRb.Add(New TypedValue(1070, pValisDbID)) ' ValisDbID

                    ' Writing the full record makes this instance valid even if the constructor
                    ' did not.
                    pIsValid = True

                Else
                    xRb.Add(New TypedValue(1070, 0)) ' Flag für "keine ValisDb-Daten vorhanden"

                End If


                ' XDaten an Block-MS-Enti hängen
                BlkTabRecModelSpace.XData = xRb


                ' Without this commit, disposing the transaction would discard the new XData and
                ' any newly registered names.
                TrAct.Commit()

            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der ValisDb-Daten in EED", ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                saveValisInfoToEED = False
            Finally
                If TrAct IsNot Nothing Then
                    TrAct.Dispose()
                    TrAct = Nothing
                End If
                If docLock IsNot Nothing Then
                    docLock.Dispose()
                    docLock = Nothing
                End If
            End Try
        Else
            If setAsDoc = True Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der ValisDb-Daten in EED, keine ValisDB in HMap-Valis-UI selektiert.", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                saveValisInfoToEED = False
            End If
        End If

    End Function

    '' localSwitch
    Public Function setUI() As Boolean
        ' sets the current UI item (currently selected valis database) to the one stored in this dwg


        setUI = Me.isValid
        ' Only a valid instance passes its database name to the shared UI instance; an exception
        ' there is reported and turns the result False.
        If setUI = True Then
            Try
                UC_ValisMain.SharedInstance.CMD_01_SetDbFromDWG(pValisDbName)
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Setzen der aktuellen Valis-DB auf '" & pValisDbName & "'", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                setUI = False
            End Try
        End If

    End Function


#End Region

#Region "Methods - Draw/Update"

    ''' <summary>
    ''' Runs a full query-and-draw pass. It binds the drawing to the selected database and asks for
    ''' an optional area. It loads points, graphics, polygons and labels through that area or
    ''' through a user SQL filter. It then draws points, lines and labels into model space in one
    ''' transaction. The area is a window from two picked points, a square around a point, or
    ''' Nothing for whole tables.
    ''' </summary>
    Public Sub queryItemsFromDB(AskForQueryWindow As Boolean, AskForPointAndDist As Boolean, zoomExtents As Boolean, AskWithFilter As Boolean, FilterTableName As String, FilterSqlWhere As String)


        ' Message id before the run; after Finally only messages added since then are shown, in
        ' one dialog.
        Dim idNow As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.AllMainAndDlg)
        ' Events are switched off for the run and restored to their earlier state after the Try
        ' block, on every path that leaves it.
        Dim hmapEvents_enabled As Boolean = ValisApp.HMapEventsEnabled
        ValisApp.HMapEventsEnabled = False
        HMapValis2.createValisCommandID()


        Dim debugMode As Boolean = True


        Dim AcadDoc As Document = pAcadDoc
        Dim acadDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing
        Dim addedSomeContent As Boolean = False
        Try

            ' Despite its name this is a go-on flag, not a transaction state: each failed prompt,
            ' check or query sets it False, and later steps test it and are skipped.
            Dim TrActIsOpen As Boolean = True

            ' Saving with setAsDoc True binds the drawing to the selected database and sets
            ' pIsValid, which the validity check below depends on.
            saveValisInfoToEED(True)

            ' in Modellbereich fragen
            If Me.isValid = True Then
                ' Querying is refused unless model space is the current space.
                If AcadDoc.Database.CurrentSpaceId <> getModelSpaceID(AcadDoc.Database) Then
                    TORTERIOMessaging.MessageAdd2("Abfrage funktioniert nur in Modellbereich, Funktion abgebrochen!", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                    TrActIsOpen = False
                End If
            Else
                TORTERIOMessaging.MessageAdd2("Fehler bei Zugriff auf DWG, Basiseinstellungen können nicht gespeichert werden. Funktion abgebrochen!", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                TrActIsOpen = False
            End If


            ' Query area as x1, y1, x2, y2; Nothing means querying without an area.
            Dim dbWindowCoords_Point2d() As Double = Nothing

            Dim tmpPnt1Wcs As Point3d
            Dim tmpPnt2Wcs As Point3d

            If (AskForQueryWindow = True) Then


                Dim PP_PromptOption As PromptPointOptions
                Dim PP_PromptResult As PromptPointResult
                If TrActIsOpen = True Then

                    PP_PromptOption = New Bricscad.EditorInput.PromptPointOptions("Punkt 1 für Fensterauswahl zeigen: ")
                    PP_PromptResult = AcadDoc.Editor.GetPoint(PP_PromptOption)
                    If PP_PromptResult.Status = Bricscad.EditorInput.PromptStatus.OK Then
                        tmpPnt1Wcs = PP_PromptResult.Value
                    Else
                        TrActIsOpen = False
                    End If

                End If

                If TrActIsOpen = True Then

                    Dim RectangleJig As New TORTERIO.TORTERIOAcadConn.TORTERIOAcJig.RectangleJig(AcadDoc, tmpPnt1Wcs, "Punkt 2 für Fensterwahl zeigen: ")

                    ' The jig shows a rectangle from the first point; only a cancel stops the run,
                    ' any other status takes its second point.
                    AcadDoc.Editor.Drag(RectangleJig)
                    If RectangleJig.ReturnStatus <> SamplerStatus.Cancel Then
                        tmpPnt2Wcs = RectangleJig.Pnt2
                    Else
                        TrActIsOpen = False

                    End If

                End If

                If TrActIsOpen = True Then
                    ' Corners are stored in the order they were picked, not sorted into minimum
                    ' and maximum.
                    ReDim dbWindowCoords_Point2d(3)

                    dbWindowCoords_Point2d(0) = tmpPnt1Wcs.X
                    dbWindowCoords_Point2d(1) = tmpPnt1Wcs.Y
                    dbWindowCoords_Point2d(2) = tmpPnt2Wcs.X
                    dbWindowCoords_Point2d(3) = tmpPnt2Wcs.Y


                End If

            ElseIf AskForPointAndDist AndAlso TrActIsOpen = True Then
                ' Set False first and back to True only after both a point and a distance were
                ' given, so cancelling either prompt stops the run.
                TrActIsOpen = False

                Dim PP_PromptResult As Bricscad.EditorInput.PromptPointResult
                Dim PD_PromptResult As PromptDoubleResult
                PP_PromptResult = AcadDoc.Editor.GetPoint("Punkt zeigen: ")
                If PP_PromptResult IsNot Nothing Then
                    If PP_PromptResult.Status = Bricscad.EditorInput.PromptStatus.OK Then
                        Dim PD_PromptOption = New Bricscad.EditorInput.PromptDistanceOptions("Abstand: ")
                        ' The prompt itself rejects zero, negative and empty input, so the square
                        ' always has a positive size.
                        PD_PromptOption.AllowZero = False
                        PD_PromptOption.AllowNegative = False
                        PD_PromptOption.AllowNone = False

                        PD_PromptResult = AcadDoc.Editor.GetDistance(PD_PromptOption)
                        If PD_PromptResult IsNot Nothing Then
                            If PD_PromptResult.Status = Bricscad.EditorInput.PromptStatus.OK Then
                                ReDim dbWindowCoords_Point2d(3)

                                ' Square with half-width equal to the distance: point (100, 200)
                                ' and distance 5 give 95, 195, 105, 205.
                                dbWindowCoords_Point2d(0) = PP_PromptResult.Value.X - PD_PromptResult.Value
                                dbWindowCoords_Point2d(1) = PP_PromptResult.Value.Y - PD_PromptResult.Value
                                dbWindowCoords_Point2d(2) = PP_PromptResult.Value.X + PD_PromptResult.Value
                                dbWindowCoords_Point2d(3) = PP_PromptResult.Value.Y + PD_PromptResult.Value


                                TrActIsOpen = True
                            End If
                        End If

                    End If

                End If
            Else
                dbWindowCoords_Point2d = Nothing

            End If


            ' Tables for the current database id; a missing or empty result ends the run with a
            ' message.
            Dim tDicTableNameItems As Generic.Dictionary(Of String, HMapValis2_AdminTables.ValisAdmin_TableNameItem) = HMapValis2_AdminTables.ValisAdmin_TableNameItem.getTables(pValisDbID, False, False, True)

            If tDicTableNameItems IsNot Nothing AndAlso tDicTableNameItems.Count > 0 Then
                ' userSelectlist OK!


                Dim importStarted As DateTime = Now

                ' Caches are emptied so each table below is fetched fresh for this run.
                ValisDbConnect.clearCacheAll()


                Dim tblPnt As DataTable = Nothing
                Dim tblGrafik As DataTable = Nothing
                Dim tblPoly As DataTable = Nothing
                Dim tblBesch As DataTable = Nothing

                Dim tblBaseItems As DataTable = Nothing

                'Punkte
                If Not AskWithFilter Then


                    ' Points come from the list's own cache, which getDbContent queries again only
                    ' when the area differs from its last query.
                    tblPnt = pValisPunktList.getDbContent(dbWindowCoords_Point2d, False)
                    Dim PntCount As Integer = If(tblPnt?.Rows.Count, 0)
                    ' debugMode is fixed True, so each row count always goes to the command line.
                    If debugMode = True Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & pValisPunktList.TableName & " - Abfrage 1: " & PntCount.ToString, True, False, True)

                    'Grafik
                    tblGrafik = ValisDbConnect.getTableCached_GRAFIK(dbWindowCoords_Point2d, False)
                    Dim GrafikCount As Integer = If(tblGrafik?.Rows.Count, 0)
                    If debugMode = True Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(tblGrafik.TableName & " - Abfrage 1: " & GrafikCount.ToString, True, False, True)

                    'Fläche
                    tblPoly = ValisDbConnect.getTableCached_POLYGON(dbWindowCoords_Point2d, False)
                    Dim PolyCount As Integer = If(tblPoly?.Rows.Count, 0)
                    If debugMode = True Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(tblPoly.TableName & " - Abfrage 1: " & PolyCount.ToString, True, False, True)

                    'Beschriftung
                    tblBesch = ValisDbConnect.getTableCached_BESCHRIFTUNG(dbWindowCoords_Point2d, False)
                    Dim BeschCount As Integer = If(tblBesch?.Rows.Count, 0)
                    If debugMode = True Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(tblBesch.TableName & " - Abfrage 1: " & BeschCount.ToString, True, False, True)

                ElseIf String.IsNullOrWhiteSpace(FilterTableName) OrElse String.IsNullOrWhiteSpace(FilterSqlWhere) Then
                    TORTERIOMessaging.MessageAdd2("Keine Filtertabelle bzw. kein Filterkriterium eingegeben, Funktion abgebrochen", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                    TrActIsOpen = False
                Else
                    ' The user clause is wrapped in parentheses and joined with the area filter,
                    ' e.g. table V_12_PUNKT with clause CODE=5 and an area gives SELECT * FROM
                    ' V_12_PUNKT WHERE (CODE=5) AND (area condition).
                    Dim sqlString As String = "SELECT * FROM " & FilterTableName & " WHERE (" & FilterSqlWhere & ")"
                    If dbWindowCoords_Point2d IsNot Nothing Then sqlString = sqlString & " AND (" & ValisDbConnect.getSdoFilterSql(FilterTableName, dbWindowCoords_Point2d) & ")"
                    Try
                        tblBaseItems = ValisDbConnect.getData(sqlString, False, False, "TB_QueryBaseItems", False, False, True)
                        If tblBaseItems IsNot Nothing AndAlso tblBaseItems.Rows.Count > 0 Then


                            ' A LAYER column marks rows of an object table itself: the object kind
                            ' comes from the table name, and each row's ID is merged into the
                            ' matching table.
                            If tblBaseItems.Columns.Contains("LAYER") = True Then
                                Dim tablePrefix As String = "V_" & pValisDbID.ToString & "_"
                                For Each rowInfoBase As DataRow In tblBaseItems.Rows
                                    ' Strips the prefix V_<id>_: with database id 12 the prefix
                                    ' V_12_ has 5 characters, so Mid from position 6 turns
                                    ' V_12_FLAECHE into FLAECHE.
                                    Dim currObjectName = Mid(FilterTableName, tablePrefix.Length + 1)
                                    Select Case currObjectName
                                        Case "PUNKT"
                                            tblPnt = getValisPunktList.addRowsFromIDs(rowInfoBase.Item("ID").ToString)
                                        Case "BESCH"
                                            tblBesch = ValisDbConnect.addRowsToBESCHRIFTUNGfromIDs(rowInfoBase.Item("ID").ToString)
                                        Case "SYMBOL"
                                            Debug.Print("XX")
                                        Case "HEKTAR"

                                        Case "GRAFIK"
                                            tblGrafik = ValisDbConnect.addRowsToGRAFIKfromIDs(rowInfoBase.Item("ID").ToString)
                                        Case "BEMASS"

                                        Case "FLAECHE"
                                            tblPoly = ValisDbConnect.addRowsToPOLYGONfromIDs(rowInfoBase.Item("ID").ToString)
                                        Case "RASTER"

                                    End Select

                                Next
                                ' After the loop, polygons bring in their graphics and graphics
                                ' their points; the order matters, since each call takes the table
                                ' produced by the one before it.
                                tblBesch = ValisDbConnect.addRowsToBESCHRIFTUNGfromIDs("-1")
                                tblPoly = ValisDbConnect.addRowsToPOLYGONfromIDs("-1")
                                tblGrafik = ValisDbConnect.addRowsToGRAFIKfromPOLYGON(tblPoly)
                                tblPnt = ValisDbConnect.addRowsToPUNKTfromGRAFIK(tblGrafik)

                            ElseIf tblBaseItems.Columns.Contains("SEGMENT_ID") = True Then

                                ' Rows here hold SEGMENT_ID and SEGMENT_TYPE as parallel arrays;
                                ' each id is routed by the type at the same index.
                                For Each rowInfoBase As DataRow In tblBaseItems.Rows
                                    Dim itemSegmentID() As Integer = rowInfoBase.Item("SEGMENT_ID")
                                    Dim itemSegmentTYPE() As Integer = rowInfoBase.Item("SEGMENT_TYPE")

                                    Dim maxIDX As Integer = itemSegmentID.GetUpperBound(0)
                                    Dim i As Integer
                                    For i = 0 To maxIDX
                                        Dim SegID As Integer = itemSegmentID(i)
                                        Dim SegTyp As Integer = itemSegmentTYPE(i)
                                        ' E.g. ids {101, 102} with types {0, 4} add 101 to points
                                        ' and 102 to graphics; types 2, 3, 5 and 8 are accepted
                                        ' but add nothing, and any other type is reported.
                                        Select Case SegTyp
                                            Case 0 ' Punkte
                                                tblPnt = getValisPunktList.addRowsFromIDs(SegID.ToString)
                                            Case 1 ' Bechriftung
                                                tblBesch = ValisDbConnect.addRowsToBESCHRIFTUNGfromIDs(SegID.ToString)
                                            Case 2 ' Bemassung
                                            Case 3 ' Symbol
                                            Case 4 ' Grafik
                                                tblGrafik = ValisDbConnect.addRowsToGRAFIKfromIDs(SegID.ToString)
                                            Case 5 ' Hektar
                                            Case 6 ' Fläche
                                                tblPoly = ValisDbConnect.addRowsToPOLYGONfromIDs(SegID.ToString)
                                            Case 8
                                            Case Else
                                                TORTERIOMessaging.MessageAdd2("Ungültiger SEGMENT_TYPE: " & SegTyp.ToString & " in Table '" & FilterTableName & "' / ID=" & rowInfoBase.Item("ID").ToString, Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)

                                        End Select

                                    Next
                                Next
                                tblBesch = ValisDbConnect.addRowsToBESCHRIFTUNGfromIDs("-1")
                                tblPoly = ValisDbConnect.addRowsToPOLYGONfromIDs("-1")
                                tblGrafik = ValisDbConnect.addRowsToGRAFIKfromPOLYGON(tblPoly)
                                tblPnt = ValisDbConnect.addRowsToPUNKTfromGRAFIK(tblGrafik)

                            End If
                        Else
                            ' An empty filter result stops the run, with the clause shown in the
                            ' message.
                            TORTERIOMessaging.MessageAdd2("keine Elemente für Filter gefunden" & vbCrLf & FilterSqlWhere, Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                            TrActIsOpen = False

                        End If
                    Catch ex As Exception
                        ' Any exception while querying or merging is reported with the SQL text
                        ' and stops the run.
                        TORTERIOMessaging.MessageAdd2("Ungültiger SQL String" & vbCrLf & sqlString, ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                        TrActIsOpen = False

                    End Try

                End If


                ' With an area and graphics loaded, polygons add their graphics and graphics their
                ' points once more; the results are not assigned, so the counts printed next read
                ' the existing table objects.
                If TrActIsOpen = True AndAlso dbWindowCoords_Point2d IsNot Nothing AndAlso tblGrafik IsNot Nothing Then
                    ValisDbConnect.addRowsToGRAFIKfromPOLYGON(tblPoly)
                    If debugMode = True Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(tblGrafik.TableName & " - Abfrage 2: " & tblGrafik.Rows.Count.ToString, True, False, True)
                    ValisDbConnect.addRowsToPUNKTfromGRAFIK(tblGrafik)
                    If debugMode = True Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(tblPnt.TableName & " - Abfrage 2: " & tblPnt.Rows.Count.ToString, True, False, True)

                End If

                ' Above 5000 graphics rows the user must confirm before drawing; Cancel stops the
                ' run.
                Dim maxElemCount As Integer = 5000
                If TrActIsOpen = True AndAlso tblGrafik IsNot Nothing AndAlso tblGrafik.Rows.Count > maxElemCount Then
                    If MsgBox("Mehr als " & maxElemCount.ToString & " Segmente (gesamt Segmente/Punkte: " & tblGrafik.Rows.Count.ToString & "/" & tblPnt.Rows.Count.ToString & "), fortsetzen?", MsgBoxStyle.OkCancel) <> vbOK Then
                        TrActIsOpen = False
                    Else
                        TrActIsOpen = True

                    End If

                End If


                If TrActIsOpen = True AndAlso AcadDoc.Database IsNot Nothing Then

                    ' tblPnt bezieht sich auf die aufbereitete/aggregierte PunktListe!

                    Dim LastMessageID As Long


                    ' The document stays locked from here until Finally, which covers all drawing
                    ' below.
                    acadDocLock = AcadDoc.LockDocument


                    LastMessageID = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.AllMainAndDlg)

                    ' Environment settings are prepared before any object is drawn.
                    ValisEnvironmentContent.initEnvironment(False, False, False)


                    ' PUNKT

                    If TrAct Is Nothing Then
                        ' One transaction is shared by points, lines and labels; these guards
                        ' reuse it rather than starting another.
                        TrAct = AcadDoc.Database.TransactionManager.StartTransaction()
                    End If

                    Dim pointsDrawnCount As Integer = pValisPunktList.drawGisObjectsInCAD(TrAct, AcadDoc.Database, True)

                    addedSomeContent = (pointsDrawnCount > 0)

                    ' LINIE

                    If TrAct Is Nothing Then
                        TrAct = AcadDoc.Database.TransactionManager.StartTransaction()
                    End If

                    Dim linesDrawnCount As Integer = HMapValis2.HMapValis_GisLine.drawGisObjectsInCAD(TrAct, AcadDoc.Database)

                    addedSomeContent = (addedSomeContent OrElse linesDrawnCount > 0)


                    '' BESCHRIFTUNG
                    If TrAct Is Nothing Then
                        TrAct = AcadDoc.Database.TransactionManager.StartTransaction()
                    End If

                    Dim textsDrawnCount As Integer = HMapValis2.HMapValis_GisBeschriftung.drawGisObjectsInCAD(TrAct, AcadDoc.Database, True)

                    addedSomeContent = (addedSomeContent OrElse textsDrawnCount > 0)

                    ' Object data is written only when at least one point, line or label was
                    ' drawn.
                    If addedSomeContent = True Then
                        HMapValis2.HMapValis_DbData.saveObjectDataToEntities(AcadDoc.Database, TrAct, tDicTableNameItems, dbWindowCoords_Point2d, False)
                    End If


                    ' Commit happens only if something was drawn; otherwise disposing the
                    ' transaction without a commit discards every change made in it.
                    If addedSomeContent = True Then
                        TrAct.Commit()
                        If zoomExtents = True Then
                            TORTERIOAcadConn.TORTERIOAcConn.AcadAppCOM.ZoomExtents()

                        End If

                    End If
                    If TrAct IsNot Nothing Then
                        TrAct.Dispose()
                    End If



                ElseIf AcadDoc Is Nothing Then

                    TORTERIOMessaging.MessageAdd2("No AutoCAD Drawing active", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)

                Else
                    ' A run stopped earlier by the go-on flag ends here with a short command-line
                    ' note.
                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Abfrage abgebrochen", True, False, True)
                End If
            Else

                TORTERIOMessaging.MessageAdd2("No tables to import available", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)

            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Error accessing AutoCAD drawing document", ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
        Finally
            ' Runs on every path: the transaction is disposed before the lock, then the command
            ' prompt is restored.
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If acadDocLock IsNot Nothing Then
                acadDocLock.Dispose()
                acadDocLock = Nothing
            End If
            TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
        End Try

        ' Shows only the messages raised during this run; a failure while showing them is ignored.
        If idNow < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.AllMainAndDlg) Then
            Try
                TORTERIOMessaging.MessagesShow(idNow, TORTERIOMessaging.MsgTypes.AllMainAndDlg, Nothing, True, False)
            Catch ex As Exception
            End Try
        End If

        ValisApp.HMapEventsEnabled = hmapEvents_enabled


    End Sub


    ''' <summary>
    ''' fügt einem Table eine Zeile aus einem andern Table hinzu, geht über MainGisBase-Rows (siehe TB_QueryBaseItems) der IDs
    ''' </summary>
    ''' <param name="IDs"></param>
    ''' <param name="ExistingTable"></param>
    ''' <param name="TableName"></param>
    ''' <returns></returns>
    Friend Shared Function addRowsFromIDs(ByVal IDs As String, ByRef ExistingTable As DataTable, ByVal TableName As String) As DataTable

        ' Merges rows fetched for comma-separated IDs into ExistingTable. Without a table yet, the
        ' fetched table becomes it, with ID as its primary key. Otherwise only rows whose ID is
        ' not yet present are added, so duplicates are skipped. ExistingTable is ByRef, so the
        ' caller's variable is updated as well as returned.
        Dim tmpIDs As String = IDs
        If ExistingTable Is Nothing Then
            ExistingTable = getTableByIDs(tmpIDs, TableName)
            ExistingTable.PrimaryKey = New DataColumn() {ExistingTable.Columns("ID")}
            ExistingTable.AcceptChanges()
        Else
            Dim tableAdditional As DataTable = getTableByIDs(tmpIDs, TableName)
            If tableAdditional IsNot Nothing AndAlso tableAdditional.Rows.Count > 0 Then
                For Each rowInfoBase As DataRow In tableAdditional.Rows
                    ' Rows.Contains looks up the primary key, so ExistingTable must be keyed on
                    ' ID, as set when it was created here or in getDbContent.
                    If ExistingTable.Rows.Contains(rowInfoBase.Item("ID").ToString) = False Then
                        ExistingTable.Rows.Add(rowInfoBase.ItemArray)
                    End If

                Next

            End If

        End If
        Return ExistingTable

    End Function

    ''' <summary>
    ''' Returns Nothing for blank IDs; otherwise IDs such as "5,7,9" are split at commas and turned
    ''' into a WHERE clause on ID by splitWherePart.
    ''' </summary>
    Private Shared Function getTableByIDs(ByVal IDs As String, ByVal TableName As String) As DataTable
        getTableByIDs = Nothing
        If Not String.IsNullOrWhiteSpace(IDs) Then
            Dim wherePart As String = ValisDbConnect.splitWherePart(IDs.Split(","c), "ID")
            Dim sqlString As String = "SELECT * FROM " & TableName & " " & wherePart
            Dim tableFromQuery As DataTable = ValisDbConnect.getData(sqlString, False, True, TableName, False, False, True)

            Return tableFromQuery
        End If
        Return Nothing
    End Function

#Region "DbData Methods"


    ''' <summary>
    ''' Stores the point's XML form in the entity's extension dictionary under the key from
    ''' getXRecKey. The Xrecord holds three text values prefixed TABLENAME:, ID: and SERIALIZED:,
    ''' which getGisDataFromEntity reads back by position. Failures are reported and return False
    ''' rather than throwing.
    ''' </summary>
    Friend Function saveDataToEntity(ByRef TrAct As Transaction, ByRef DestGisBaseEnt As Entity, ByRef SourceObj As ValisPunkt) As Boolean
        saveDataToEntity = True

        Dim tableName As String = SourceObj.getTableName
        Dim ID As Integer = SourceObj.ID

        Dim xmlStr As String = ""
        Dim serializedWithSdo As Boolean

        If saveDataToEntity = True AndAlso (SourceObj IsNot Nothing) AndAlso (SourceObj.getSerializer IsNot Nothing) Then
            Try
                Dim serializer As XmlSerializer = SourceObj.getSerializer
                Using sw As New StringWriter()
                    serializer.Serialize(sw, SourceObj)
                    xmlStr = sw.ToString()
                End Using

                serializedWithSdo = False

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern von Objektdaten an Element (" & SourceObj.GetType.Name & ").", ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                saveDataToEntity = False
            End Try

        End If

        ' An empty XML string counts as a failure before anything is written to the entity.
        If saveDataToEntity = True AndAlso String.IsNullOrWhiteSpace(xmlStr) Then
            TORTERIOMessaging.MessageAdd2("Fehler beim Speichern von Objektdaten an Element (deserializing '" & SourceObj.GetType.Name & "' failed).", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
            saveDataToEntity = False
        End If


        If saveDataToEntity = True Then


            Try

                ' The entity may be open for read only; it must be writable before an extension
                ' dictionary can be created on it.
                If DestGisBaseEnt.IsWriteEnabled = False Then
                    DestGisBaseEnt.UpgradeOpen()
                End If
                If DestGisBaseEnt.ExtensionDictionary.IsValid = False Then DestGisBaseEnt.CreateExtensionDictionary()
                Dim dbxDic As DBDictionary = TrAct.GetObject(DestGisBaseEnt.ExtensionDictionary, OpenMode.ForWrite)
                Dim sRecName As String = getXRecKey(tableName, ID)
                ' An existing record for the same table and ID is removed first, so drawing the
                ' same point again replaces its data instead of failing on a duplicate key.
                If dbxDic.Contains(sRecName) Then dbxDic.Remove(sRecName)
                If dbxDic.Contains(sRecName) = False Then
                    Dim newXrec As Xrecord = New Xrecord()
                    newXrec.Data = New ResultBuffer(New TypedValue(300, "TABLENAME:" & tableName), New TypedValue(300, "ID:" & ID.ToString), New TypedValue(300, "SERIALIZED:" & xmlStr))
                    dbxDic.SetAt(sRecName, newXrec)
                    ' The new Xrecord is registered with the transaction so it is stored when the
                    ' transaction commits.
                    TrAct.AddNewlyCreatedDBObject(newXrec, True)
                    HMapValis2.pLastXmlStr = xmlStr
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler bei Speichern von DbData an Objekt", ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                saveDataToEntity = False

            End Try

        End If

    End Function

    ''' <summary>
    ''' Reads back the point stored by saveDataToEntity. Only the first dictionary key starting with
    ''' the table's prefix is used; its third value, minus the SERIALIZED: prefix, is deserialized.
    ''' Returns Nothing without a dictionary or matching key, and throws when the data gives no
    ''' point with a non-zero ID.
    ''' </summary>
    Friend Shared Function getGisDataFromEntity(ByRef TrAct As Transaction, ByRef Ent As Entity, ByVal TableName As String) As ValisPunkt
        getGisDataFromEntity = Nothing

        If Ent.ExtensionDictionary.IsValid = False Then Exit Function

        Dim dbxDic As DBDictionary = TrAct.GetObject(Ent.ExtensionDictionary, OpenMode.ForRead)

        Dim enumerator As DbDictionaryEnumerator = dbxDic.GetEnumerator()
        While enumerator.MoveNext()
            If enumerator.Key Like getXRecKeyPrefix(TableName) & "*" Then
                Dim dicEntry As DBDictionaryEntry = enumerator.Current()
                Dim xRec As Xrecord = TrAct.GetObject(dicEntry.Value, OpenMode.ForRead)
                ' SERIALIZED: has 11 characters, so Mid from position 12 yields the XML text.
                Dim xmlstr As String = Mid(xRec.Data.AsArray(2).Value.ToString, "SERIALIZED:".Length + 1)


                Using reader As StringReader = New StringReader(xmlstr)

                    Dim serializer As XmlSerializer = ValisPunkt.getSharedSerializer

                    Dim retObj As ValisPunkt = Nothing

                    Try

                        retObj = CType(serializer.Deserialize(reader), ValisPunkt)

                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd2("Fehler in XML-Deserialisierung" & vbCrLf & xmlstr, ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                        retObj = Nothing

                    End Try

                    If retObj IsNot Nothing AndAlso retObj.ID <> 0 Then
                        Return retObj
                    Else
                        ' The entity handle is shown in hexadecimal so the block can be found.
                        Throw New Exception("Ungültige Daten an Element (Handle: &h" & Hex(Ent.ObjectId.Handle.Value) & ") für Tabelle: '" & TableName & "'.")

                    End If
                End Using
                Exit While
            End If
        End While

    End Function


#End Region

#Region "GIS/EED-Base methods"
    ''' <summary>
    ''' Writes the link from a drawn entity back to its database row as extended data: class name,
    ''' table name, ID and the entity's own handle. The handle lets selectItemInModelspace tell a
    ''' copied block from the original. Returns False only when an exception occurs.
    ''' </summary>
    Friend Function saveGisBaseEED(ByRef TrAct As Transaction, ByRef DestEnt As Entity, ByRef SourceObj As ValisPunkt) As Boolean
        saveGisBaseEED = False

        Dim tableName As String = SourceObj.getTableName
        Dim ID As Integer = SourceObj.ID

        Try

            'Check if ValisGisBaseData regapp/xrecord exists, otherwise add it
            Dim regTable As RegAppTable = TrAct.GetObject(DestEnt.Database.RegAppTableId, OpenMode.ForRead, False)

            ' Both application names must be registered before XData using them is attached; the
            ' table is upgraded to write only when a name is missing.
            If regTable.Has("ValisGisBaseData") = False Then

                regTable.UpgradeOpen()

                Dim regTableRow As New RegAppTableRecord
                regTableRow.Name = "ValisGisBaseData"
                regTable.Add(regTableRow)

                TrAct.TransactionManager.AddNewlyCreatedDBObject(regTableRow, True)

                saveGisBaseEED = True

            Else

                saveGisBaseEED = True

            End If

            If regTable.Has("ValisGisBaseData_" & tableName) = False Then

                If regTable.IsWriteEnabled = False Then regTable.UpgradeOpen()

                Dim regTableRow As New RegAppTableRecord
                regTableRow.Name = "ValisGisBaseData_" & tableName
                regTable.Add(regTableRow)

                TrAct.TransactionManager.AddNewlyCreatedDBObject(regTableRow, True)

                saveGisBaseEED = True

            Else

                saveGisBaseEED = True

            End If


            If saveGisBaseEED = True Then
                Dim xRecordBuffer As ResultBuffer = Nothing

                'Full link from Entity to DbData
                xRecordBuffer = New ResultBuffer()

                ' Order matters: getGisBaseEED reads class name, table name, ID and handle at
                ' indexes 1 to 4.
                xRecordBuffer.Add(New TypedValue(1001, "ValisGisBaseData"))
                xRecordBuffer.Add(New TypedValue(1000, SourceObj.GetType.Name))
                xRecordBuffer.Add(New TypedValue(1000, tableName))
                xRecordBuffer.Add(New TypedValue(1071, ID))
                xRecordBuffer.Add(New TypedValue(1000, DestEnt.Handle.ToString))

                If DestEnt.IsWriteEnabled = False Then DestEnt.UpgradeOpen()
                DestEnt.XData = xRecordBuffer


            End If

            If saveGisBaseEED = True Then
                Dim xRecordBuffer As ResultBuffer = Nothing

                'Full link from Entity to DbData
                xRecordBuffer = New ResultBuffer()

                ' Same values again, under the table-specific application name registered above.
                xRecordBuffer.Add(New TypedValue(1001, "ValisGisBaseData_" & tableName))
                xRecordBuffer.Add(New TypedValue(1000, SourceObj.GetType.Name))
                xRecordBuffer.Add(New TypedValue(1000, tableName))
                xRecordBuffer.Add(New TypedValue(1071, ID))
                xRecordBuffer.Add(New TypedValue(1000, DestEnt.Handle.ToString))

                If DestEnt.IsWriteEnabled = False Then DestEnt.UpgradeOpen()
                DestEnt.XData = xRecordBuffer


            End If

        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Fehler bei Zuweisung der Gis-Base-EED-Daten an Gis-Basiselement", ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
            saveGisBaseEED = False

        End Try

    End Function

    ''' <summary>
    ''' Reads the ValisGisBaseData record written by saveGisBaseEED into the ByRef parameters;
    ''' without that record it returns False and leaves them unchanged.
    ''' </summary>
    Friend Shared Function getGisBaseEED(ByRef TrAct As Transaction, ByRef Ent As Entity, ByRef RetClassTypeName As String, ByRef RetTableName As String, ByRef RetID As Integer, ByRef RetHandleHexStr As String) As Boolean
        getGisBaseEED = False
        Dim xRecordBuffer As ResultBuffer = Ent.GetXDataForApplication("ValisGisBaseData")
        If xRecordBuffer IsNot Nothing Then

            Dim xVals As TypedValue() = xRecordBuffer.AsArray()

            RetClassTypeName = xVals(1).Value.ToString
            RetTableName = xVals(2).Value.ToString
            RetID = xVals(3).Value
            RetHandleHexStr = xVals(4).Value.ToString

            getGisBaseEED = True

        End If

    End Function

    ''' <summary>
    ''' Marks an entity as modified by attaching the text modified under ValisGisBaseChangedFlag,
    ''' registering that name first if needed.
    ''' </summary>
    Friend Function setEED_changedFlag(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef DestEnt As Entity) As Boolean
        setEED_changedFlag = True


        Try

            Dim regTable As RegAppTable = TrAct.GetObject(AcadDocDB.RegAppTableId, OpenMode.ForWrite, False)

            If regTable.Has("ValisGisBaseChangedFlag") = False Then
                Dim regTableRow As New RegAppTableRecord
                regTableRow.Name = "ValisGisBaseChangedFlag"
                regTable.Add(regTableRow)
                TrAct.TransactionManager.AddNewlyCreatedDBObject(regTableRow, True)

                setEED_changedFlag = True

            Else

                setEED_changedFlag = True

            End If


            ' The result is cleared before the assignment and set back after it, so an exception
            ' during the XData assignment leaves False.
            If setEED_changedFlag = True Then

                setEED_changedFlag = False

                Dim xRecordBuffer As ResultBuffer

                xRecordBuffer = New ResultBuffer()
                xRecordBuffer.Add(New TypedValue(1001, "ValisGisBaseChangedFlag"))
                xRecordBuffer.Add(New TypedValue(1000, "modified"))
                DestEnt.XData = xRecordBuffer

                setEED_changedFlag = True

            End If


        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Error setting changed flag", ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)

        End Try


    End Function

    ''' <summary>
    ''' Writes the flag application name with no value after it, so the modified text is no longer
    ''' attached to the entity.
    ''' </summary>
    Friend Function setEED_changedFlag_CLEAR(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef DestEnt As Entity) As Boolean
        setEED_changedFlag_CLEAR = True


        Try

            Dim regTable As RegAppTable = TrAct.GetObject(AcadDocDB.RegAppTableId, OpenMode.ForWrite, False)

            If regTable.Has("ValisGisBaseChangedFlag") = False Then
                Dim regTableRow As New RegAppTableRecord
                regTableRow.Name = "ValisGisBaseChangedFlag"
                regTable.Add(regTableRow)
                TrAct.TransactionManager.AddNewlyCreatedDBObject(regTableRow, True)

                setEED_changedFlag_CLEAR = True

            Else

                setEED_changedFlag_CLEAR = True

            End If


            If setEED_changedFlag_CLEAR = True Then

                setEED_changedFlag_CLEAR = False

                Dim xRecordBuffer As ResultBuffer

                xRecordBuffer = New ResultBuffer()
                xRecordBuffer.Add(New TypedValue(1001, "ValisGisBaseChangedFlag"))
                DestEnt.XData = xRecordBuffer

                setEED_changedFlag_CLEAR = True

            End If


        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Error setting changed flag", ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)

        End Try


    End Function


#End Region

#Region "ValisDoc/ValisPunkt - shared"

    Private Const SerializeSDO As Boolean = False

    ''' <summary>
    ''' Serializer cache shared by all ValisDoc instances and keyed by table name, so each table's
    ''' serializer is built once.
    ''' </summary>
    Private Shared pSerializerList As Generic.Dictionary(Of String, XmlSerializer) = New Generic.Dictionary(Of String, XmlSerializer)

    Friend Shared Function getSerializer(ByVal TableName As String) As XmlSerializer
        getSerializer = Nothing

        If pSerializerList Is Nothing Then pSerializerList = New Generic.Dictionary(Of String, XmlSerializer)

        If pSerializerList.ContainsKey(TableName) = False Then

            ' One row is fetched only to learn the table's columns; the SDO column is removed
            ' before the serializer is built.
            Dim dbRow As DataTable = ValisDbConnect.getData("SELECT * FROM " & TableName & " WHERE ROWNUM=1", False, True, TableName, False, False, True)
            If dbRow.Columns.Contains("SDO") Then
                dbRow.Columns.Remove("SDO")
                getSerializer = New XmlSerializer(dbRow.GetType)

            Else
                getSerializer = New XmlSerializer(dbRow.GetType)


            End If
            pSerializerList.Add(TableName, getSerializer)

        Else
            getSerializer = pSerializerList(TableName)

        End If

    End Function


    Public Shared Function getXRecKeyPrefix(ByVal TableName As String) As String
        ' Key layout is HMapDB$$, the table name, then $$; getXRecKey appends the ID, e.g.
        ' V_12_PUNKT and 345 give HMapDB$$V_12_PUNKT$$345. getGisDataFromEntity matches on the
        ' prefix alone.
        getXRecKeyPrefix = "HMapDB$$" & TableName & "$$"

    End Function

    Public Shared Function getXRecKey(ByVal TableName As String, ByVal ID As Integer) As String
        getXRecKey = getXRecKeyPrefix(TableName) & ID.ToString

    End Function

#End Region

#End Region

End Class
