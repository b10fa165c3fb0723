Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools
Imports DataTable = System.Data.DataTable
Imports DataColumn = System.Data.DataColumn
Imports DataRow = System.Data.DataRow

Partial Public Class ValisDoc


#Region "ValisPunkt - Class"


    ''' <summary>
    ''' XmlSerializer writes the public read-write properties and needs the parameterless
    ''' constructor; the source row, the owning ValisDoc and the get-only point properties are not
    ''' part of the XML.
    ''' </summary>
    <Serializable>
    Public Class ValisPunkt

        ''' <summary>
        ''' Owner used by drawGisObjectInCAD to attach data and extended data; instances from the
        ''' parameterless constructor, such as deserialized ones, have none.
        ''' </summary>
        Dim pValisDoc As ValisDoc  ' wenn 'nothing' dann ausserhalb ValisDoc (im Cache)

        ''' <summary>
        ''' Source row; the point properties read coordinates straight from it, so they need an
        ''' instance built from a row.
        ''' </summary>
        Dim pRow As DataRow = Nothing
        ''' <summary>
        ''' Set when a row is given; evaluation is marked only after all columns were copied and ID
        ''' is greater than 0.
        ''' </summary>
        Dim pRowIsValid As Boolean = False
        Dim pRowIsEvaluated As Boolean = False

#Region "Properties Enhanced"

        ' weitere Felder für den Aufruf aus AutoCAD heraus (nicht als Entity!)

        Dim tGisBlRefID As ObjectId = ObjectId.Null

        ''' <summary>
        ''' Punktblock in der Zeichnung, gesetzt beim Zeichnen und beim Wählen (nicht serialisiert)
        ''' </summary>
        <Browsable(False), XmlIgnore>
        Public ReadOnly Property GisBlRefID As ObjectId
            Get
                GisBlRefID = tGisBlRefID
            End Get
        End Property


#Region "drawGisObjectInCAD() / crearteUpdateGisPoint()"

        Public Const ObjectTypeDisplayName As String = "Valis-PUNKT"
        Const GisPntInsertZ0 As Boolean = True
        Const GisPntAttFill As Boolean = True
        ''' <summary>
        ''' Attribute tags in the point block that receive elevation, point number, ID and code when
        ''' the block is drawn.
        ''' </summary>
        Const GisPntAttNameElev As String = "HOEHE"
        Const GisPntAttNamePnr As String = "PNR"
        Const GisPntAttNameID As String = "VALIS_ID"
        Const GisPntAttNameCODE As String = "VALIS_CODE"

        Const runDbEvaluateAutomatically As Boolean = True

        ''' <summary>
        ''' Inserts the point block at the point's XY with Z 0, fills its attributes, then attaches
        ''' serialized data and extended data through the owning ValisDoc. Returns 1 when a block
        ''' was inserted and 0 otherwise; errors are reported, not thrown, so callers can add up the
        ''' results as a count.
        ''' </summary>
        Public Function drawGisObjectInCAD(ByRef TrAct As Transaction, ByRef DestSpace As BlockTableRecord, Optional ByVal BlockFullName As String = "", Optional ByVal LayID As ObjectId = Nothing, Optional ByVal BlScale As Double = -1, Optional ByVal setChangedFlag As Boolean = False) As Integer
            drawGisObjectInCAD = 0

            Try

                Dim tmpLayID As ObjectId = LayID
                ' An omitted LayID is ObjectId.Null, which is not valid, so the ValisGisPoint
                ' layer with color 254 is used instead.
                If tmpLayID.IsValid = False Then
                    tmpLayID = DwgConnect.createLayer(((DestSpace.Database)), TrAct, "ValisGisPoint", 254, True, -1, True)
                End If

                Dim BlScaleV As New Scale3d

                ' A scale of 0 or below means drawing scale divided by 1000, e.g. 500 gives 0.5; a
                ' positive value is used as given.
                If BlScale <= 0.0 Then
                    BlScaleV = New Scale3d((AppGlobal.getDwgScale() / 1000))
                Else
                    BlScaleV = New Scale3d((BlScale))
                End If

                Dim tmpBlockName As String = BlockFullName
                If String.IsNullOrWhiteSpace(tmpBlockName) Then tmpBlockName = AppConstants.getValisGisPoint_BlockNameFile()
                ' The insertion point has Z 0, while the elevation from the row goes into the
                ' HOEHE attribute.
                Dim BlkRefID As ObjectId = BlockRefInsert(TrAct, DestSpace, tmpBlockName, GisPntInsertionPoint, ((tmpLayID)), BlScaleV, 0, True, TORTERIOMessaging.MsgTypes.AllMainAndDlg)
                If BlkRefID.IsValid Then

                    ' Objektverknüpfungen schreiben/updaten
                    tGisBlRefID = BlkRefID
                    ' Opened for read; saveDataToEntity and saveGisBaseEED upgrade it to write
                    ' when they need to.
                    Dim tmpBlockRef As BlockReference = TrAct.GetObject(BlkRefID, OpenMode.ForRead)


                    Dim SetAtts As Boolean = True

                    ' Pnt3D reads the row here, so this step needs an instance built from a row.
                    BlockRefSetAttValue(TrAct, tmpBlockRef.AttributeCollection, GisPntAttNamePnr, NR, False, False)
                    BlockRefSetAttValue(TrAct, tmpBlockRef.AttributeCollection, GisPntAttNameElev, Pnt3D.Z.ToString, False, False)
                    BlockRefSetAttValue(TrAct, tmpBlockRef.AttributeCollection, GisPntAttNameID, ID.ToString, False, False)
                    BlockRefSetAttValue(TrAct, tmpBlockRef.AttributeCollection, GisPntAttNameCODE, Code.ToString, False, False)


                    '' DbData zu DB-Entity zuweisen
                    If pValisDoc.saveDataToEntity(TrAct, tmpBlockRef, Me) = False Then
                        ' Needs pValisDoc, set only by the row constructor; a failure is reported,
                        ' but the block stays and still counts as drawn.
                        TORTERIOMessaging.MessageAdd2("Fehler bei GIS-PunktBlock Datenzuordnung aus DB in DbEnt", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                    End If

                    '' DbData zu DB-EED zuweisen
                    If pValisDoc.saveGisBaseEED(TrAct, tmpBlockRef, Me) = False Then
                        TORTERIOMessaging.MessageAdd2("Fehler bei GIS-PunktBlock Datenzuordnung EED in DbEnt", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                    End If

                    ' A negative ID marks the block as changed even when setChangedFlag is False.
                    If setChangedFlag = True OrElse Me.ID < 0 Then
                        ' Flag-EED-Daten an Objekt hängen
                        If pValisDoc.setEED_changedFlag(DestSpace.Database, TrAct, tmpBlockRef) = False Then
                            TORTERIOMessaging.MessageAdd2("Fehler bei GIS-PunktBlock Datenzuordnung des 'changedFlag'", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)

                        End If
                    End If


                    ' Also reached when attaching data failed, since those failures only add
                    ' messages.
                    drawGisObjectInCAD = 1
                Else
                    TORTERIOMessaging.MessageAdd2("Fehler bei GIS-PunktBlock einfügen", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler bei GIS-PunktBlock einfügen", ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                drawGisObjectInCAD = 0
            End Try

        End Function


#End Region

#Region "selectItemInModelspace()"

        ''' <summary>
        ''' Lets the user pick one block reference and rebuilds its point from the stored data. The
        ''' pick counts only when the extended data names ValisPunkt and its stored handle equals
        ''' the block's own handle; a copied block keeps the stored old handle and is rejected.
        ''' Returns Nothing on cancel, mismatch or error.
        ''' </summary>
        Public Shared Function selectItemInModelspace(ByRef AcadDoc As Document, ByRef TrAct As Transaction) As ValisPunkt
            selectItemInModelspace = Nothing

            Try
                Dim PE_PromptOption As New Bricscad.EditorInput.PromptEntityOptions(vbCrLf & "Valis-PUNKT wählen: ")
                PE_PromptOption.SetRejectMessage("Gewähltes Objekt ist keine Blockeinfügung (Valis-PUNKT)")
                ' Exact match True accepts BlockReference itself but not classes derived from it.
                PE_PromptOption.AddAllowedClass(GetType(BlockReference), True)
                TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()

                Dim PE_PromptResult As Bricscad.EditorInput.PromptEntityResult = AcadDoc.Editor.GetEntity(PE_PromptOption)

                If PE_PromptResult IsNot Nothing Then

                    If PE_PromptResult.Status = Bricscad.EditorInput.PromptStatus.OK Then


                        Dim tmpBlockRef As BlockReference = TrAct.GetObject(PE_PromptResult.ObjectId, OpenMode.ForRead)
                        Dim eedClassTypeName As String = ""
                        Dim eedTableName As String = ""
                        Dim eedID As Integer = -1
                        Dim eedHandleHexStr As String = ""
                        If getGisBaseEED(TrAct, tmpBlockRef, eedClassTypeName, eedTableName, eedID, eedHandleHexStr) = True Then
                            If tmpBlockRef.Handle.ToString() = eedHandleHexStr AndAlso eedClassTypeName = GetType(ValisPunkt).Name Then

                                ' The table name comes from the extended data, so the key prefix
                                ' matches the one used when the block was drawn.
                                Dim tmpObj = getGisDataFromEntity(TrAct, tmpBlockRef, eedTableName)
                                If tmpObj IsNot Nothing Then
                                    ' The block id is not in the XML, so it is set after
                                    ' deserializing.
                                    tmpObj.tGisBlRefID = tmpBlockRef.ObjectId
                                    Return tmpObj
                                Else
                                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein gültiges Element gewählt, nicht ident zu Valis-PUNKT", True, False, True)

                                End If

                            Else
                                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kopiertes Element, stimmt nicht mit internen Daten zusammen, Typ: Valis-PUNKT", True, False, True)

                            End If
                        Else
                            TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein gültiger Block gewählt, nicht ident zu Valis-PUNKT", True, False, True)

                        End If

                    End If

                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler während Selektion/Auswertung", ex, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                selectItemInModelspace = Nothing
            End Try

        End Function

#End Region

#End Region


#Region "Properties (editing dialogs)"

#Region "ValisDB-Data"

        ''' <summary>
        ''' Fields mirror the database columns; evaluateDbRow copies all of them except version and
        ''' plan, so pVersion keeps 4 and pPlan 0 unless set through their properties.
        ''' </summary>
        Dim pTableName As String = ""
        Dim pID As Integer = 0
        Dim pLayerID As Integer = 0

        Dim pProjektionID As Integer = 3
        Dim pVersion As Integer = 4
        Dim pPlan As Integer = 0
        Dim pUserID As Integer = 0
        Dim pDate As DateTime
        Dim pLastUserID As Integer = 0
        Dim pLastUpdate As DateTime
        Dim pPublUser1ID As Integer = 0
        Dim pPublDate1 As DateTime
        Dim pPublIDs1Str As String
        Dim pPublUser2ID As Integer = 0
        Dim pPublDate2 As DateTime
        Dim pPublIDs2Str As String
        Dim pObjRef As Integer = 0
        Dim pRef As Integer = 0
        Dim pDelStatus As Integer = 0


        Dim pCode As Integer = 0
        Dim pMode As Integer = 0
        Dim pX As Double = 0.0
        Dim pY As Double = 0.0
        Dim pZ As Double = 0.0

        Dim pXN As Double = 0.0
        Dim pYN As Double = 0.0
        Dim pRN As Double = 0.0
        Dim pXH As Double = 0.0
        Dim pYH As Double = 0.0
        Dim pRH As Double = 0.0
        Dim pNR As String = ""

#End Region

#End Region

        ''' <summary>
        ''' Created on first use by getSharedSerializer and shared by all instances.
        ''' </summary>
        Private Shared pSerializer As XmlSerializer = Nothing


        ''' <summary>
        ''' Starts from the values last entered for new points, kept in user settings. XmlSerializer
        ''' also uses this constructor and then overwrites values from the XML through the setters.
        ''' </summary>
        Public Sub New()
            pCode = My.Settings.VALIS_ObjCreateLastVal_PUNKT_CODE
            pLayerID = My.Settings.VALIS_ObjCreateLastVal_PUNKT_LAYERID
            pMode = My.Settings.VALIS_ObjCreateLastVal_PUNKT_MODE
            pXN = My.Settings.VALIS_ObjCreateLastVal_PUNKT_XN
            pYN = My.Settings.VALIS_ObjCreateLastVal_PUNKT_YN
            pRN = My.Settings.VALIS_ObjCreateLastVal_PUNKT_RN
            pXH = My.Settings.VALIS_ObjCreateLastVal_PUNKT_XH
            pYH = My.Settings.VALIS_ObjCreateLastVal_PUNKT_YH
            pRH = My.Settings.VALIS_ObjCreateLastVal_PUNKT_RH
            pRowIsValid = False
            pRowIsEvaluated = False

        End Sub

        ''' <summary>
        ''' Binds to a row and its owner and reads the row at once; a failed read is reported inside
        ''' evaluateDbRow, and fields set before the failure keep their new values.
        ''' </summary>
        Public Sub New(ByRef ValisDoc As ValisDoc, ByRef Row As DataRow)
            pValisDoc = ValisDoc
            pRow = Row
            pRowIsValid = Row IsNot Nothing
            pRowIsEvaluated = False

            Dim result As Boolean = True

            evaluateDbRow(True)

        End Sub

        ''' <summary>
        ''' Copies every column into the fields; reRead True forces a new read. Without it, an
        ''' instance already evaluated returns True without reading, and one not yet evaluated reads
        ''' again. A missing column or a DBNull value makes a conversion throw; the error is
        ''' reported and False returned.
        ''' </summary>
        Private Function evaluateDbRow(ByVal reRead As Boolean) As Boolean

            evaluateDbRow = True

            If reRead = True Then
                ' Reset-Flag
                pRowIsEvaluated = False
            End If


            If pRowIsValid AndAlso pRow IsNot Nothing AndAlso Not pRowIsEvaluated Then
                Try
                    pID = Convert.ToInt32(pRow("ID"))

                    pLayerID = Convert.ToInt32(pRow("LAYER"))
                    pProjektionID = Convert.ToInt32(pRow("PROJEKTION"))
                    pUserID = Convert.ToInt32(pRow("USER"))
                    pDate = Convert.ToDateTime(pRow("DATE"))
                    pLastUserID = Convert.ToInt32(pRow("LAST_USER"))
                    pLastUpdate = Convert.ToDateTime(pRow("LAST_UPDATE"))
                    pPublUser1ID = Convert.ToInt32(pRow("PUBL_USER1"))
                    pPublDate1 = Convert.ToDateTime(pRow("PUBL_DATE1"))
                    pPublIDs1Str = pRow("PUBL_ID1").ToString
                    pPublUser2ID = Convert.ToInt32(pRow("PUBL_USER2"))
                    pPublDate2 = Convert.ToDateTime(pRow("PUBL_DATE2"))
                    pPublIDs2Str = pRow("PUBL_ID2").ToString
                    pObjRef = Convert.ToInt32(pRow("OBJ_REF"))
                    pRef = Convert.ToInt32(pRow("REF"))
                    pDelStatus = Convert.ToInt32(pRow("DEL_STATUS"))

                    pCode = Convert.ToInt32(pRow("CODE"))
                    pMode = Convert.ToInt32(pRow("MODE"))
                    pX = Convert.ToDouble(pRow("X"))
                    pY = Convert.ToDouble(pRow("Y"))
                    pZ = Convert.ToDouble(pRow("Z"))

                    pXN = Convert.ToDouble(pRow("XN"))
                    pYN = Convert.ToDouble(pRow("YN"))
                    pRN = Convert.ToDouble(pRow("RN"))
                    pXH = Convert.ToDouble(pRow("XH"))
                    pYH = Convert.ToDouble(pRow("YH"))
                    pRH = Convert.ToDouble(pRow("RH"))
                    pNR = pRow("NR").ToString

                    ' A row with ID 0 or below is read but not marked evaluated, so the next call
                    ' with reRead False reads it again.
                    pRowIsEvaluated = (pID > 0)


                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Fehler beim Auswerten der DbDaten zu Klasseninstanz (Typ: " & Me.GetType.Name & ")", Nothing, TORTERIOMessaging.MsgTypes.AllMainAndDlg, False, Nothing)
                    evaluateDbRow = False
                End Try

            Else
                If pRowIsEvaluated AndAlso pRowIsValid AndAlso pID <> 0 Then
                    Return True
                Else
                    evaluateDbRow = False
                End If
            End If
        End Function

        Friend Shared Function getSharedSerializer() As XmlSerializer
            ' Built once for the ValisPunkt type; saveDataToEntity and getGisDataFromEntity both
            ' use this instance, so writing and reading agree.
            If pSerializer Is Nothing Then pSerializer = New XmlSerializer(GetType(ValisPunkt))
            Return pSerializer
        End Function

        Friend Function getSerializer() As XmlSerializer
            Return getSharedSerializer()
        End Function

        Friend Function getTableName() As String
            ' Taken from the row's table once and kept; without row and name this stays empty, and
            ' that empty name then goes into the Xrecord key.
            If String.IsNullOrEmpty(pTableName) AndAlso pRow IsNot Nothing Then pTableName = pRow.Table.TableName
            Return pTableName
        End Function


#Region "Properties (editing dialogs)"
#Region "db data-related"
        ''' <summary>
        ''' ReadOnly only affects the property grid; code can still set the value.
        ''' </summary>
        <Browsable(True), [ReadOnly](True), DisplayName("ID"), Description("ID"), Category("GisProperties")>
        Public Property ID() As Integer
            Get
                ID = pID
            End Get
            Set(value As Integer)
                pID = value
            End Set
        End Property

        <Browsable(True), DisplayName("Layer"), Description("Layername"), Category("GisProperties"), TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.LayerTabListConverter))>
        Public Property LayerID() As Integer
            Get
                LayerID = pLayerID
            End Get
            Set(value As Integer)
                pLayerID = value
                ' This setter and those of Code, Mode and the offsets save the value at once as
                ' the default for the next new point, so any assignment, also during XML
                ' deserialization, changes the defaults.
                My.Settings.VALIS_ObjCreateLastVal_PUNKT_LAYERID = pLayerID
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Projektion"), Description("Projektion"), Category("GisProperties")>
        Public Property Projektion() As Integer
            Get
                Projektion = pProjektionID
            End Get
            Set(value As Integer)
                pProjektionID = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Version"), Description("Version"), Category("GisProperties")>
        Public Property Version() As Integer
            Get
                Version = pVersion
            End Get
            Set(value As Integer)
                pVersion = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Plan"), Description("Plan"), Category("GisProperties")>
        Public Property Plan() As Integer
            Get
                Plan = pPlan
            End Get
            Set(value As Integer)
                pPlan = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("User"), Description("User"), Category("GisProperties")>
        Public Property User() As Integer
            Get
                User = pUserID
            End Get
            Set(value As Integer)
                pUserID = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Date"), Description("Date"), Category("GisProperties")>
        Public Property DateX() As DateTime
            Get
                DateX = pDate
            End Get
            Set(value As DateTime)
                pDate = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Last User"), Description("Last User"), Category("GisProperties")>
        Public Property LastUser() As Integer
            Get
                LastUser = pLastUserID
            End Get
            Set(value As Integer)
                pLastUserID = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Last Update"), Description("Last Update"), Category("GisProperties")>
        Public Property Lastupdate() As DateTime
            Get
                Lastupdate = pLastUpdate
            End Get
            Set(value As DateTime)
                pLastUpdate = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Publ User1"), Description("Publ User1"), Category("GisProperties")>
        Public Property PublUser1ID() As Integer
            Get
                PublUser1ID = pPublUser1ID
            End Get
            Set(value As Integer)
                pPublUser1ID = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Publ ID1"), Description("Publ ID1"), Category("GisProperties")>
        Public Property PublDate1() As DateTime
            Get
                PublDate1 = pPublDate1
            End Get
            Set(value As DateTime)
                pPublDate1 = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Publ ID1"), Description("Publ ID1"), Category("GisProperties")>
        Public Property PublIDs1Str() As String
            Get
                PublIDs1Str = pPublIDs1Str
            End Get
            Set(value As String)
                pPublIDs1Str = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Publ User2"), Description("Publ User2"), Category("GisProperties")>
        Public Property PublUser2ID() As Integer
            Get
                PublUser2ID = pPublUser2ID
            End Get
            Set(value As Integer)
                pPublUser2ID = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Publ ID2"), Description("Publ ID2"), Category("GisProperties")>
        Public Property PublDate2() As DateTime
            Get
                PublDate2 = pPublDate2
            End Get
            Set(value As DateTime)
                pPublDate2 = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Publ ID2"), Description("Publ ID2"), Category("GisProperties")>
        Public Property PublIDs2Str() As String
            Get
                PublIDs2Str = pPublIDs2Str
            End Get
            Set(value As String)
                pPublIDs2Str = value
            End Set
        End Property


        <Browsable(True), [ReadOnly](True), DisplayName("ObjRef"), Description("ObjRef"), Category("GisProperties")>
        Public Property ObjRef() As Integer
            Get
                ObjRef = pObjRef
            End Get
            Set(value As Integer)
                pObjRef = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Ref"), Description("Ref"), Category("GisProperties")>
        Public Property Ref() As Integer
            Get
                Ref = pRef
            End Get
            Set(value As Integer)
                pRef = value
            End Set
        End Property

        <Browsable(True), [ReadOnly](True), DisplayName("Del Status"), Description("Del Status"), Category("GisProperties")>
        Public Property DelStatus() As Integer
            Get
                DelStatus = pDelStatus
            End Get
            Set(value As Integer)
                pDelStatus = value
            End Set
        End Property

        <Browsable(True), DisplayName("Code"), Description("Code für die Darstellung"), Category("GisProperties"), TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_PUNKTTYPENTAB.PunktTypenStrListConverter))>
        Public Property Code() As Integer
            Get
                Code = pCode
            End Get
            Set(value As Integer)
                ' A negative code is refused with a message box and the old value is kept.
                If value >= 0 Then
                    pCode = value
                    My.Settings.VALIS_ObjCreateLastVal_PUNKT_CODE = value
                    My.Settings.Save()
                Else
                    MsgBox("Wert für Code muss >= 0 sein")
                End If
            End Set
        End Property

        <Browsable(True), DisplayName("Mode"), Description("Anzeige Symbol/Höhenwert/Punktnummer"), Category("GisProperties"), TypeConverter(GetType(ValisEnvironmentContent.ModeStringConverter))>
        Public Property Mode() As Integer
            Get
                Mode = pMode
            End Get
            Set(value As Integer)
                pMode = value
                My.Settings.VALIS_ObjCreateLastVal_PUNKT_MODE = value
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True), DisplayName("Nummer X"), Description("Anzeige Nummer Versatz X"), Category("GisProperties")>
        Public Property XN() As Double
            Get
                XN = pXN
            End Get
            Set(value As Double)
                pXN = value
                My.Settings.VALIS_ObjCreateLastVal_PUNKT_XN = value
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True), DisplayName("Nummer Y"), Description("Anzeige Nummer Versatz Y"), Category("GisProperties")>
        Public Property YN() As Double
            Get
                YN = pYN
            End Get
            Set(value As Double)
                pYN = value
                My.Settings.VALIS_ObjCreateLastVal_PUNKT_YN = value
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True), DisplayName("Nummer Drehung"), Description("Anzeige Nummer Drehung"), Category("GisProperties")>
        Public Property RN() As Double
            Get
                RN = pRN
            End Get
            Set(value As Double)
                pRN = value
                My.Settings.VALIS_ObjCreateLastVal_PUNKT_RN = value
                My.Settings.Save()
            End Set
        End Property


        <Browsable(True), DisplayName("Höhe X"), Description("Anzeige Höhe Versatz X"), Category("GisProperties")>
        Public Property XH() As Double
            Get
                XH = pXH
            End Get
            Set(value As Double)
                pXH = value
                My.Settings.VALIS_ObjCreateLastVal_PUNKT_XH = value
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True), DisplayName("Höhe Y"), Description("Anzeige Höhe Versatz Y"), Category("GisProperties")>
        Public Property YH() As Double
            Get
                YH = pYH
            End Get
            Set(value As Double)
                pYH = value
                My.Settings.VALIS_ObjCreateLastVal_PUNKT_YH = value
                My.Settings.Save()
            End Set
        End Property

        <Browsable(True), DisplayName("Höhe Drehung"), Description("Anzeige Höhe Drehung"), Category("GisProperties")>
        Public Property RH() As Double
            Get
                RH = pRH
            End Get
            Set(value As Double)
                pRH = value
                My.Settings.VALIS_ObjCreateLastVal_PUNKT_RH = value
                My.Settings.Save()
            End Set
        End Property


        <Browsable(True), [ReadOnly](True), DisplayName("NR"), Description("NR"), Category("GisProperties")>
        Public Property NR() As String
            Get
                NR = pNR
            End Get
            Set(value As String)
                pNR = value
            End Set
        End Property

#End Region

#Region "other (not db-related)"


        <Browsable(False), Category("GisOther")>
        Public ReadOnly Property Pnt2D() As Point2d
            Get
                ' Coordinates come from the row, not from pX and pY, so changing those fields does
                ' not move the point.
                Dim X As Double = Convert.ToDouble(pRow("X"))
                Dim Y As Double = Convert.ToDouble(pRow("Y"))

                Return New Point2d(X, Y)
            End Get
        End Property

        <Browsable(False), Category("GisOther")>
        Public ReadOnly Property Pnt25D() As Point3d
            Get
                Dim X As Double = Convert.ToDouble(pRow("X"))
                Dim Y As Double = Convert.ToDouble(pRow("Y"))

                ' Same X and Y with Z forced to 0.
                Return New Point3d(X, Y, 0.0)
            End Get
        End Property

        <Browsable(False), Category("GisOther")>
        Public ReadOnly Property Pnt3D() As Point3d
            Get
                Dim X As Double = Convert.ToDouble(pRow("X"))
                Dim Y As Double = Convert.ToDouble(pRow("Y"))
                Dim Z As Double = Convert.ToDouble(pRow("Z"))

                Return New Point3d(X, Y, Z)
            End Get
        End Property


        <Browsable(False), Category("GisOther")>
        Public ReadOnly Property GisPntInsertionPoint() As Point3d
            Get
                Dim GisPntInsertZ0 As Boolean = True


                ' Insertion uses the 2.5D point, so blocks lie at Z 0.
                Return Pnt25D
            End Get
        End Property
#End Region

#End Region

    End Class

#End Region

#Region "ValisPunktList - Class"


    ''' <summary>
    ''' Per-drawing cache of the point table, together with the area of its last query, so repeated
    ''' requests for the same area reuse it.
    ''' </summary>
    Public Class ValisPunktList

        Dim pDoc As ValisDoc = Nothing
        Dim pTableName As String = ""
        Dim pTableCached As DataTable = Nothing
        ''' <summary>
        ''' Area of the cached query, kept as the same array object that was passed in.
        ''' </summary>
        Dim pTableCached_WindowCoords() As Double = Nothing

        Public Sub New(ByRef Doc As ValisDoc)
            pDoc = Doc
        End Sub

        Friend Sub myFinalize()
            ' Clears and disposes the cached table; the next getDbContent queries the database
            ' again.
            If pTableCached IsNot Nothing Then
                pTableCached.Clear()
                pTableCached.Dispose()
                pTableCached = Nothing
            End If
        End Sub

        Friend ReadOnly Property TableName As String
            Get
                ' Built on first read, e.g. database id 12 gives V_12_PUNKT, and kept even if the
                ' database id changes later.
                If pTableName = "" Then
                    pTableName = "V_" & pDoc.pValisDbID.ToString & "_PUNKT"
                End If
                Return pTableName
            End Get
        End Property


        Friend Function getDbContent(ByVal WindowCoords() As Double, ByVal useLastWindowCoords As Boolean) As DataTable
            ' A query always runs when nothing is cached. Otherwise the cache is reused when both
            ' areas are Nothing, when useLastWindowCoords is True, or when the new area equals the
            ' cached one value by value. A switch from or to no area, a different length or any
            ' differing coordinate queries again.
            Dim runDbQuery As Boolean = (pTableCached Is Nothing)

            If runDbQuery = False Then
                If WindowCoords Is Nothing AndAlso pTableCached_WindowCoords Is Nothing Then
                    ' Dbquery not needed, 'WindowCoords' is Nothing and will never return any coords
                    ' and tableCached already queried with 'nothing'

                Else
                    If useLastWindowCoords = True Then
                        ' using the coords of the last run db query - no update needed
                        runDbQuery = False

                    Else

                        If pTableCached_WindowCoords Is Nothing AndAlso WindowCoords IsNot Nothing Then
                            ' create a new table now, that one that exist was previously created without a query windows...
                            runDbQuery = True

                        ElseIf pTableCached_WindowCoords IsNot Nothing AndAlso WindowCoords Is Nothing Then
                            '... and after selecting a window this got obsolete
                            runDbQuery = True

                        ElseIf pTableCached_WindowCoords.Count <> WindowCoords.Count Then
                            ' count is different -> must be different
                            runDbQuery = True

                        Else
                            ' check on each coordinate
                            Dim idx As Integer
                            For idx = 0 To pTableCached_WindowCoords.Count - 1
                                ' Exact comparison: {0, 0, 10, 10} against {0, 0, 10, 20} differs
                                ' at index 3 and queries again.
                                If pTableCached_WindowCoords(idx) <> WindowCoords(idx) Then

                                    ' we found a difference - get table again
                                    runDbQuery = True
                                    Exit For
                                End If
                            Next


                        End If

                    End If

                End If
            End If
            If runDbQuery = True Then

                ' The old table is disposed before querying, so an empty result leaves no cache
                ' and Nothing is returned.
                If pTableCached IsNot Nothing Then
                    pTableCached.Dispose()
                    pTableCached = Nothing
                End If
                Dim sqlStr As String = "Select * FROM " & TableName
                ' getSdoFilterSql supplies the area condition; pTableName is already set by the
                ' TableName read on the line above.
                If WindowCoords IsNot Nothing Then sqlStr = sqlStr & " WHERE " & ValisDbConnect.getSdoFilterSql(pTableName, WindowCoords)
                Dim table As DataTable = ValisDbConnect.getData(sqlStr, False, True, pTableName, False, False, True)
                If table IsNot Nothing AndAlso table.Rows.Count > 0 Then
                    ' ID becomes the primary key so addRowsFromIDs can find rows already present.
                    table.PrimaryKey = New DataColumn() {table.Columns("ID")}
                    table.AcceptChanges()

                    pTableCached = table
                    ' The area is stored only with a non-empty result, so after an empty result
                    ' the next call queries again.
                    pTableCached_WindowCoords = WindowCoords
                End If
            End If

            Return pTableCached

        End Function

        Friend Function addRowsFromIDs(ByRef SegID As String) As DataTable
            ' Merges rows for the comma-separated IDs into the cache, creating it when empty, and
            ' keeps the result as the new cache.
            pTableCached = ValisDoc.addRowsFromIDs(SegID, pTableCached, TableName)
            Return pTableCached
        End Function

        ''' <summary>
        ''' Draws the cached points into model space, using only rows with PLAN 3 or PLAN 0. With
        ''' ModelSpaceOnly False nothing is drawn and 0 is returned.
        ''' </summary>
        Public Function drawGisObjectsInCAD(ByRef TrAct As Transaction, ByRef AcadDocDB As Database, ByVal ModelSpaceOnly As Boolean) As Integer
            drawGisObjectsInCAD = 0

            If pTableCached IsNot Nothing AndAlso pTableCached.Rows.Count > 0 Then
                If ModelSpaceOnly = True Then
                    Dim modelSpaceRows As DataRow() = pTableCached.Select("(PLAN = 3) or (PLAN = 0)")
                    Dim dTBModelSpace As DataTable = Nothing
                    ' CopyToDataTable is called only for a non-empty selection, because it cannot
                    ' build a table from no rows.
                    If modelSpaceRows.Length > 0 Then dTBModelSpace = modelSpaceRows.CopyToDataTable

                    If dTBModelSpace IsNot Nothing AndAlso dTBModelSpace.Rows.Count > 0 Then

                        ' The copy is renamed to the point table name because each ValisPunkt
                        ' takes its table name from its row's table, and that name goes into the
                        ' Xrecord key and the extended data.
                        dTBModelSpace.TableName = TableName

                        Dim DestSpace As BlockTableRecord = getModelSpace(TrAct, AcadDocDB, OpenMode.ForWrite)

                        drawGisObjectsInCAD = drawGisObjectsInCAD(TrAct, DestSpace, dTBModelSpace)

                    End If
                Else

                End If
            Else

            End If
        End Function

        ''' <summary>
        ''' Creates one ValisPunkt per row and adds up their results, giving the number of blocks
        ''' inserted. Block name and scale are fixed for the whole run, and progress goes to the
        ''' debug output every 1000 rows.
        ''' </summary>
        Public Function drawGisObjectsInCAD(ByRef TrAct As Transaction, ByRef DestSpace As BlockTableRecord, ByRef FilteredTB As DataTable) As Integer
            drawGisObjectsInCAD = 0

            Dim StartedAt As DateTime = Now

            Dim DrawnPlan As Integer = 0

            If FilteredTB IsNot Nothing AndAlso FilteredTB.Rows.Count > 0 Then

                Dim tmpBlockName As String = AppConstants.getValisGisPoint_BlockNameFile()
                Dim tmpScale As Double = AppGlobal.getDwgScale() / 1000

                Dim tmpLayID As ObjectId = DwgConnect.createLayer(((DestSpace.Database)), TrAct, "ValisGisPoint", 254, True, -1, True)

                For Each PntRow As DataRow In FilteredTB.Rows

                    Dim VP As New ValisPunkt(pDoc, PntRow)
                    ' Passing Nothing as layer lets each point fall back to the ValisGisPoint
                    ' layer inside drawGisObjectInCAD.
                    drawGisObjectsInCAD = drawGisObjectsInCAD + VP.drawGisObjectInCAD(TrAct, DestSpace, tmpBlockName, Nothing, tmpScale, False)

                    DrawnPlan = DrawnPlan + 1
                    If DrawnPlan Mod 1000 = 0 Then
                        Debug.Print("Points created: " & DrawnPlan.ToString)
                    End If

                Next

            End If

            Debug.Print("Points created (all): " & DrawnPlan.ToString)
            Debug.Print("Time used: " & (Now - StartedAt).TotalSeconds)


        End Function


    End Class

#End Region


End Class
