' Adds GIS line creation, a small polygon type and the drawing of GIS labels to nested types of
' HMapValis2. Line creation gathers vertices from a picked polyline or from picked points. Each
' vertex gets a point ID, either by reusing a point-list row at the same plan position or by
' creating a new point through pPointCreation. A GRAFIK row holding the comma-joined IDs is then
' added and drawn as a HMapValis_GisLine. A label is drawn from one DataRow: a block is inserted
' at the row's X/Y with Z 0 and gets a TEXT attribute whose style, justification, rotation and
' offsets come from the row and the TEXTTAB entry for its CODE. The batch overloads walk the
' cached label table with one shared layer, block name and scale, and updateGisObj erases and
' redraws one label from a new row.
Imports System.ComponentModel

Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry

Imports TORTERIO.HMap.ValisEnvironmentContent
Imports TORTERIO.HMap.AppConstants


Partial Public Class HMapValis2

#Region "HMapValis_GisLine"

  Partial Class HMapValis_GisLine
    Inherits HMapValis2.HMapValis_GisObjBase

    Partial Public Class creationProperties

      ''' <summary>
      ''' The four *_PUNKT properties only forward to pPointCreation, so the values edited in the
      ''' property grid are the ones doAction uses when it creates vertex points.
      ''' </summary>
      <Browsable(True)>
      <DisplayName("Code (Punkt)")>
      <Description("Code für die Darstellung")>
      <Category("GisProperties-Punkte")>
      <TypeConverter(GetType(EnvSettingsFileItem_PUNKTTYPENTAB.PunktTypenStrListConverter))>
      Public Property Code_PUNKT() As Integer
        Get
          Return pPointCreation.Code
        End Get
        Set(value As Integer)
          pPointCreation.Code = value
        End Set
      End Property

      <Browsable(True)>
      <DisplayName("Mode (Punkt)")>
      <Description("Anzeige Symbol/Höhenwert/Punktnummer")>
      <Category("GisProperties-Punkte")>
      <TypeConverter(GetType(ModeStringConverter))>
      Public Property Mode_PUNKT() As Integer
        Get
          Return pPointCreation.Mode
        End Get
        Set(value As Integer)
          pPointCreation.Mode = value
        End Set
      End Property

      <Browsable(True)>
      <DisplayName("Layer (Punkt)")>
      <Description("Layername")>
      <Category("GisProperties-Punkte")>
      <TypeConverter(GetType(EnvSettingsFileItem_LAYERTAB.LayerTabListConverter))>
      Public Property LayerID_PUNKT() As Integer
        Get
          Return pPointCreation.LayerID
        End Get
        Set(value As Integer)
          pPointCreation.LayerID = value
        End Set
      End Property

      <Browsable(True)>
      <DisplayName("Erstellung (Punkt)")>
      <Description("Erstellung der Punkte durch wählen bestehender Punkte oder Erstellung neuer Punkte")>
      <Category("GisProperties-Punkte")>
      <TypeConverter(GetType(HMapValis_GisPoint.creationProperties.CreationTypeStringConverter))>
      Public Property CreationType_PUNKT() As Integer
        Get
          Return pPointCreation.CreationType
        End Get
        Set(value As Integer)
          pPointCreation.CreationType = value
          ' The choice is also written to the user settings and saved at once, so the last used
          ' point creation mode is kept on every change.
          My.Settings.VALIS_ObjCreateLastVal_PUNKT_CREATIONTYPE = value
          My.Settings.Save()
        End Set
      End Property


      ''' <summary>
      ''' Creates one line with its vertex points and returns the ObjectIds of the drawn entities:
      ''' each newly created point block whose id is valid, plus the line entity when drawing it
      ''' returned 1. Reused points add no id, and fewer than two vertices give an empty collection.
      ''' </summary>
      Public Function doAction(ByRef AcadDocED As Editor, ByRef TrAct As Transaction, ByRef DestSpace As BlockTableRecord, DwgScale As Double) As ObjectIdCollection
        Dim retListIDs As New ObjectIdCollection
        Dim requiredLayerNames As List(Of String) = Nothing

        Dim outValisPntDict As Generic.Dictionary(Of Integer, HMapValis_GisPoint) = HMapValis_GisPoint.getItems(AcadDocED.Document, TrAct)

        ' Die Scheitelpunkte: von einem gewählten Linienzug (Selektieren bestehender Objekte) oder
        ' gezeigt, bis die Eingabe endet (Erstellen neuer Linienzüge)
        Dim vertexPnts As New List(Of Point3d)
        ' CreationType 0 takes the vertices of one picked Polyline in vertex order; exact class
        ' matching rejects subclasses, and a cancelled pick leaves the list empty.
        If CreationType = 0 Then
          Dim selOpts As New PromptEntityOptions(vbCrLf & "Bestehenden Linienzug wählen: ")
          selOpts.SetRejectMessage("Gewähltes Objekt ist keine Polylinie")
          selOpts.AddAllowedClass(GetType(Polyline), True)
          Dim selRes As PromptEntityResult = AcadDocED.GetEntity(selOpts)
          If selRes.Status = PromptStatus.OK Then
            Dim selLine As Polyline = TrAct.GetObject(selRes.ObjectId, OpenMode.ForRead)
            For idx As Integer = 0 To selLine.NumberOfVertices - 1
              vertexPnts.Add(selLine.GetPoint3dAt(idx))
            Next
          End If
        Else
          ' Points are taken until a prompt ends with any status other than OK, so the last
          ' accepted point closes the list.
          Do
            Dim pntRes As PromptPointResult = AcadDocED.GetPoint(vbCrLf & If(vertexPnts.Count = 0, "Startpunkt zeigen: ", "Nächsten Punkt zeigen: "))
            If pntRes.Status <> PromptStatus.OK Then Exit Do
            vertexPnts.Add(pntRes.Value)
          Loop
        End If
        ' A line needs at least two vertices; one point or a cancelled pick returns before any
        ' point or GRAFIK row is created.
        If vertexPnts.Count < 2 Then Return retListIDs

        ' Je Scheitelpunkt die ID eines Valis-PUNKTs: ein bestehender Punkt der Punktliste an dieser
        ' Lage (Erstellung (Punkt) = Selektieren bestehender Objekte), sonst ein neuer Punkt
        Dim pntTB As DataTable = ValisApp.getValisDocCurrent(True).getValisPunktList.addRowsFromIDs("-1")
        Dim pntIDs As New List(Of String)
        For Each vertexPnt As Point3d In vertexPnts
          Dim pntID As Integer = 0
          ' With CreationType_PUNKT 0 the first row whose X/Y lies closer than 0.001 to the vertex
          ' in plan is reused; Z is ignored and rows without X are skipped. Example: vertex
          ' (100.0004, 200, 5) reuses a row at (100, 200), since the distance 0.0004 is below the
          ' tolerance.
          If CreationType_PUNKT = 0 Then
            For Each pntRow As DataRow In pntTB.Rows
              If Not IsDBNull(pntRow("X")) AndAlso New Point2d(Convert.ToDouble(pntRow("X")), Convert.ToDouble(pntRow("Y"))).GetDistanceTo(New Point2d(vertexPnt.X, vertexPnt.Y)) < 0.001 Then
                pntID = Convert.ToInt32(pntRow("ID"))
                Exit For
              End If
            Next
          End If
          ' An ID of 0 means nothing was matched, so a new point is created at the vertex; the ID
          ' listed for the vertex is whatever pntID holds after createPoint returns.
          If pntID = 0 Then
            Dim newBlkID As ObjectId = pPointCreation.createPoint(TrAct, DestSpace, DwgScale, vertexPnt, pntID)
            If newBlkID.IsValid Then retListIDs.Add(newBlkID)
          End If
          pntIDs.Add(pntID.ToString)
        Next

        ' Die Linie: Zeile in der GRAFIK-Tabelle (negative ID = noch nicht in der Datenbank), gezeichnet
        ' wie bei der Abfrage, mit dem 'changedFlag'
        Dim lineTB As DataTable = ValisDbConnect.addRowsToGRAFIKfromIDs("-1")
        ' Layer and line code are set before the row is added to the table, so the
        ' HMapValis_DbData built from it sees the complete row.
        Dim lineRow As DataRow = HMapValis_GisObjBase.newGisDbRow(lineTB, LayerID)
        lineRow("CODE") = CodeLine
        ' The point IDs are kept in vertex order, e.g. "12,15,18" for three vertices.
        lineRow("PUNKT_ID") = String.Join(",", pntIDs)
        lineTB.Rows.Add(lineRow)
        Dim newLine As New HMapValis_GisLine(New HMapValis_DbData(lineRow))
        ' Only a return value of 1 counts as drawn and adds the line's ObjID to the result.
        If newLine.drawGisObjectInCAD(TrAct, DestSpace, Nothing, True) = 1 Then retListIDs.Add(newLine.ObjID)

        Return retListIDs
      End Function

      ''' <summary>
      ''' Maps the stored integers 0 and 1 to the two display texts of the creation dropdown;
      ''' exclusive standard values limit the grid to these entries.
      ''' </summary>
      Public Class CreationTypeStringConverter
        Inherits StringConverter

        Private pValuesToUse As Integer() = {0, 1}
        Private pValuesToShow As String() = {("Selektieren bestehender Objekte"),
                                             ("Erstellen neuer Linienzüge")}
        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
          Return True
        End Function

        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
          Return True
        End Function

        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
          Return New StandardValuesCollection(pValuesToUse)
        End Function

        ''' <summary>
        ''' Looks up the display text and returns its integer; text matching neither entry falls
        ''' back to 1, e.g. "Erstellen neuer Linienzüge" and an unknown string both give 1.
        ''' </summary>
        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
          Dim retValue As Integer = 1
          Dim found As Boolean = False
          For idx As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
            If pValuesToShow(idx) = CType(value, String) Then
              retValue = pValuesToUse(idx)
              found = True
              Exit For
            End If
          Next
          Return retValue
        End Function

        ''' <summary>
        ''' Reverse lookup from the integer to its display text; a value other than 0 or 1 yields an
        ''' empty string.
        ''' </summary>
        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
          Dim retValue As String = ""
          Dim found As Boolean = False
          For idx As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
            If pValuesToUse(idx) = Convert.ToInt32(value) Then
              retValue = pValuesToShow(idx)
              found = True
              Exit For
            End If
          Next
          Return retValue
        End Function

      End Class

    End Class
  End Class

#End Region

#Region "HMapValis_GisPolygon / HMapValis_GisBeschr"

  ''' <summary>
  ''' Polygon type holding only its table name constants, a shared item dictionary and a constructor
  ''' passing the data row and entity id to the base class.
  ''' </summary>
  Class HMapValis_GisPolygon
    Inherits HMapValis2.HMapValis_GisObjBase

    Public Const GisTableNamePrefix As String = "FLAECHE"
    Public Const ObjectTypeDisplayName As String = "Valis-POLYGON"

    Private Const GisLineInsertZ0 As Boolean = True

    ''' <summary>
    ''' Shared by all polygon instances and starts as Nothing, so readers must handle Nothing.
    ''' </summary>
    Public Shared Property GisItems As Generic.Dictionary(Of Integer, HMapValis_GisPolygon) = Nothing

    Public Sub New(ByRef DbData As HMapValis_DbData, ByVal ObjID As ObjectId)
      MyBase.New(DbData, ObjID)
    End Sub

    ''' <summary>
    ''' The table name is the current version prefix followed by "FLAECHE", e.g. a prefix "X_" would
    ''' give "X_FLAECHE".
    ''' </summary>
    Friend Shared Function getGisTableName() As String
      Return (UC_ValisMain.SharedInstance.getVersionPrefix() & GisTableNamePrefix)
    End Function

  End Class

#End Region


#Region "HMapValis_GisBeschriftung"

  ''' <summary>
  ''' VALIS-GIS-Beschriftung
  ''' </summary>
  Partial Class HMapValis_GisBeschriftung
    Inherits HMapValis2.HMapValis_GisObjBase

    ''' <summary>
    ''' Name der DB-Tabelle
    ''' </summary>
    ''' <remarks>Zusammen mit Versions-Prefix</remarks>
    Public Const GisTableNamePrefix As String = "BESCH"

    ''' <summary>
    ''' Anzeigenamen des GIS-Objekts
    ''' </summary>
    Public Const ObjectTypeDisplayName As String = "Valis-BESCHriftung"

    Private Const GisPntAttFill As Boolean = True
    Private Const GisPntInsertZ0 As Boolean = True

    Public Sub New(ByRef DbData As HMapValis_DbData)
      MyBase.New(DbData)
    End Sub

    Public Sub New(ByRef DbData As HMapValis_DbData, ByVal ObjID As ObjectId)
      MyBase.New(DbData, ObjID)
    End Sub

    ''' <summary>
    ''' Overloads hides the base property but returns the base value unchanged.
    ''' </summary>
    Public Overloads ReadOnly Property isValid() As Boolean
      Get
        Return MyBase.isValid
      End Get
    End Property

    ''' <summary>
    ''' ToString turns a DBNull CODE into an empty string, which is then passed to getTEXTDEF.
    ''' </summary>
    Public ReadOnly Property CODE As String
      Get
        Return GisDbDataRow.Item("CODE").ToString
      End Get
    End Property

    Public ReadOnly Property Pnt2D() As Point2d
      Get
        Dim X As Double = Convert.ToDouble(GisDbDataRow.Item("X"))
        Dim Y As Double = Convert.ToDouble(GisDbDataRow.Item("Y"))
        Return (New Point2d(X, Y))
      End Get
    End Property

    ''' <summary>
    ''' Keeps X/Y and forces Z to 0, ignoring the Z column.
    ''' </summary>
    Public ReadOnly Property Pnt25D() As Point3d
      Get
        Dim X As Double = Convert.ToDouble(GisDbDataRow.Item("X"))
        Dim Y As Double = Convert.ToDouble(GisDbDataRow.Item("Y"))
        Return (New Point3d(X, Y, 0))
      End Get
    End Property

    Public ReadOnly Property Pnt3D() As Point3d
      Get
        Dim X As Double = Convert.ToDouble(GisDbDataRow.Item("X"))
        Dim Y As Double = Convert.ToDouble(GisDbDataRow.Item("Y"))
        Dim Z As Double = Convert.ToDouble(GisDbDataRow.Item("Z"))
        Return (New Point3d(X, Y, Z))
      End Get
    End Property

    ''' <summary>
    ''' Labels are always inserted at Pnt25D, so they lie on Z 0 whatever the row's Z value.
    ''' </summary>
    Public ReadOnly Property GisPntInsertionPoint As Point3d
      Get
        Dim Z0 As Boolean = GisPntInsertZ0
        Return Pnt25D
      End Get
    End Property

    ''' <summary>
    ''' The offset, justification, spacing, rotation and DASTART getters map DBNull to 0, so a row
    ''' without these values draws an unrotated, left-justified label with no X/Y offset.
    ''' </summary>
    Private ReadOnly Property XOFFSET As Double
      Get
        Return If(Not IsDBNull(GisDbDataRow.Item("XOFFSET")), Convert.ToDouble(GisDbDataRow.Item("XOFFSET")), 0)
      End Get
    End Property
    Private ReadOnly Property YOFFSET As Double
      Get
        Return If(Not IsDBNull(GisDbDataRow.Item("YOFFSET")), Convert.ToDouble(GisDbDataRow.Item("YOFFSET")), 0)
      End Get
    End Property

    Private ReadOnly Property TEXT As String
      Get
        Return GisDbDataRow.Item("TEXT").ToString
      End Get
    End Property

    Private ReadOnly Property HJUST As Integer
      Get
        Return If(Not IsDBNull(GisDbDataRow.Item("HJUST")), Convert.ToInt32(GisDbDataRow.Item("HJUST")), 0)
      End Get
    End Property

    Private ReadOnly Property VJUST As Integer
      Get
        Return If(Not IsDBNull(GisDbDataRow.Item("VJUST")), Convert.ToInt32(GisDbDataRow.Item("VJUST")), 0)
      End Get
    End Property

    Private ReadOnly Property LINEPATH As Integer
      Get
        Return If(Not IsDBNull(GisDbDataRow.Item("LINEPATH")), Convert.ToInt32(GisDbDataRow.Item("LINEPATH")), 0)
      End Get
    End Property

    Private ReadOnly Property GAP As Double
      Get
        Return If(Not IsDBNull(GisDbDataRow.Item("GAP")), Convert.ToDouble(GisDbDataRow.Item("GAP")), 0)
      End Get
    End Property

    Private ReadOnly Property LINESPACE As Double
      Get
        Return If(Not IsDBNull(GisDbDataRow.Item("LINESPACE")), Convert.ToDouble(GisDbDataRow.Item("LINESPACE")), 0)
      End Get
    End Property

    Private ReadOnly Property ROT As Double
      Get
        Return If(Not IsDBNull(GisDbDataRow.Item("ROT")), Convert.ToDouble(GisDbDataRow.Item("ROT")), 0)
      End Get
    End Property

    Private ReadOnly Property DASTART As Integer
      Get
        Return If(Not IsDBNull(GisDbDataRow.Item("DASTART")), Convert.ToInt32(GisDbDataRow.Item("DASTART")), 0)
      End Get
    End Property

    ''' <summary>
    ''' Inserts the label block for this row and attaches the TEXT attribute. Returns 1 when the
    ''' block was inserted and 0 when insertion failed or an exception occurred; problems after
    ''' insertion are only reported and still return 1. Batch callers pass a ready layer, block name
    ''' and scale so these are not resolved per label.
    ''' </summary>
    Public Function drawGisObjectInCAD(ByRef TrAct As Transaction, ByRef DestSpace As BlockTableRecord, Optional BlockFullName As String = "", Optional LayID As ObjectId = Nothing, Optional BlScale As Double = -1.0, Optional setChangedFlag As Boolean = False) As Integer
      Dim retrVal As Integer = 0

      Try
        Dim CurrentLayID As ObjectId = LayID
        ' Without a valid layer id, the layer "ValisGisLabel" is obtained through createLayer on
        ' each call.
        If (Not CurrentLayID.IsValid) Then
          CurrentLayID = DwgConnect.createLayer(DestSpace.Database, TrAct, "ValisGisLabel", 254, True, -1, True)
        End If

        Dim BlScaleFact As New Scale3d
        ' A BlScale of 0 or below selects the drawing scale divided by 1000, e.g. drawing scale
        ' 500 gives a uniform block scale of 0.5.
        If BlScale <= 0 Then
          BlScaleFact = New Scale3d(AppGlobal.getDwgScale() / 1000.0)
        Else
          BlScaleFact = New Scale3d(BlScale)
        End If

        Dim BlName As String = BlockFullName
        If String.IsNullOrWhiteSpace(BlName) Then BlName = AppConstants.getValisGisLabel_BlockNameFile()
        Dim GisItmObjID As ObjectId = TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, DestSpace, BlName, GisPntInsertionPoint, CurrentLayID, BlScaleFact)
        If GisItmObjID.IsValid Then
          Me.ObjID = GisItmObjID
          Dim GisItemBlockID As Integer = Me.ID

          ' DwgScale holds the inserted block's own scale factors, which the offsets below use
          ' instead of BlScaleFact.
          Dim DbEnt As BlockReference = TrAct.GetObject(GisItmObjID, OpenMode.ForRead)
          Dim AttValueVertical As Boolean = True
          Dim DwgScale As Scale3d = DbEnt.ScaleFactors

          Dim VisCat As New AttributeReference()
          ' Height 1.0 is only the default; a TEXTTAB definition may replace it, and the vertical
          ' shift below uses whatever height results.
          VisCat.Height = 1.0
          VisCat.Tag = "TEXT"
          VisCat.TextString = getTextContent(TrAct, DestSpace.Database, Me.TEXT)

          ' The TEXTTAB entry is looked up by CODE and by the scale as a string, e.g. block scale
          ' 0.5 gives "500"; without a match the attribute keeps its defaults.
          Dim TextDef As ValisEnvironmentContent.EnvSettingsFileItem_TEXTTAB.Item = ValisEnvironmentContent.getTEXTDEF(Me.CODE, (BlScaleFact.X * 1000.0).ToString)
          If TextDef IsNot Nothing Then
            TextDef.setPropertiesToObject(DestSpace.Database, TrAct, VisCat, BlScaleFact.X * 1000.0)
          End If

          ' hltVJust2 turns VJUST into a shift of the middle-aligned text in multiples of its
          ' height: 0 is minus one height, 1 minus half, 2 none, 3 plus half, 4 plus one. With
          ' height 2.5 and VJUST 0 it is -2.5; other values are reported and leave it at 0.
          Dim hltVJust As Double = 0.0
          Dim hltVJust2 As Double = 0.0
          VisCat.VerticalMode = TextVerticalMode.TextVerticalMid
          Select Case Me.VJUST
            Case 0 : hltVJust2 = -1.0 * VisCat.Height * 1.0
            Case 1 : hltVJust2 = -1.0 * VisCat.Height * 0.5
            Case 2 : hltVJust2 = -1.0 * VisCat.Height * 0.0
            Case 3 : hltVJust2 = +1.0 * VisCat.Height * 0.5
            Case 4 : hltVJust2 = +1.0 * VisCat.Height * 1.0
            Case Else : TORTERIOTools.TORTERIOMessaging.MessageAdd2("VJUST Wert ungültig: " & Me.VJUST.ToString)
          End Select
          ' HJUST 5 and 6 are left and right justification with a space added on the side facing
          ' the insertion point, moving the text one space away from it; values other than 0, 1,
          ' 2, 5 and 6 are reported and keep the default mode.
          Select Case Me.HJUST
            Case 0 : VisCat.HorizontalMode = TextHorizontalMode.TextLeft
            Case 1 : VisCat.HorizontalMode = TextHorizontalMode.TextMid
            Case 2 : VisCat.HorizontalMode = TextHorizontalMode.TextRight
            Case 5 : VisCat.HorizontalMode = TextHorizontalMode.TextLeft : VisCat.TextString = " " & VisCat.TextString
            Case 6 : VisCat.HorizontalMode = TextHorizontalMode.TextRight : VisCat.TextString = VisCat.TextString & " "
            Case Else : TORTERIOTools.TORTERIOMessaging.MessageAdd2("HJUST Wert ungültig: " & Me.HJUST.ToString)
          End Select

          TORTERIOAcadConn.TORTERIOAcTools.setPositionPoint(VisCat, GisPntInsertionPoint)
          ' AdjustAlignment recalculates the text geometry for the chosen modes, so rotation and
          ' offsets below are measured from the aligned position.
          VisCat.AdjustAlignment(DbEnt.Database)
          VisCat.LayerId = ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.createDispRepLayer(DestSpace.Database, TrAct, GisDbDataRow)

          ' Rotation turns the text about its own position point and runs before the offsets, so
          ' VisCat.Rotation read below carries the new direction.
          If (ROT <> 0) Then
            VisCat.TransformBy(Matrix3d.Rotation(ROT, Vector3d.ZAxis, TORTERIOAcadConn.TORTERIOAcTools.getTextPositionPoint2(VisCat)))
          End If

          ' Only the attribute moves, the block stays in place. Example: XOFFSET 2 with block
          ' scale 0.5 moves the text 2 * 0.5 * 1000 = 1000 units along its rotation direction.
          If Not ((Me.XOFFSET = 0) AndAlso ((Me.YOFFSET + hltVJust2) = 0)) Then
            Dim TxtEnt As Point3d = TORTERIOAcadConn.TORTERIOAcTools.getTextPositionPoint2(VisCat)
            If Not (Me.XOFFSET = 0) Then
              TxtEnt = TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(TORTERIOAcadConn.TORTERIOAcTools.getTextPositionPoint2(VisCat), ((Me.XOFFSET * DwgScale.X * 1000.0)), VisCat.Rotation)
            End If

            ' Starts from the X-shifted point and steps YOFFSET plus hltVJust2/1000, scaled like
            ' the X step, at rotation plus PIH. With YOFFSET 0, hltVJust2 -2.5 and scale 0.5 the
            ' step is -0.0025 * 0.5 * 1000 = -1.25.
            If Not ((Me.YOFFSET + hltVJust2) = 0) Then
              TxtEnt = TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(TxtEnt, ((Me.YOFFSET + (hltVJust2 / 1000.0)) * DwgScale.Y * 1000.0), (VisCat.Rotation + TORTERIOGisGlobals.PIH))
            End If

            TORTERIOAcadConn.TORTERIOAcTools.setPositionPoint(VisCat, TxtEnt)
          End If

          ' The attribute is appended to the block reference first, then registered with the
          ' transaction as a new object.
          DbEnt.AttributeCollection.AppendAttribute(VisCat)
          TrAct.AddNewlyCreatedDBObject(VisCat, True)

          ' Copies the row's GIS data and the base EED onto the block reference; a failure is only
          ' reported and the method still returns 1.
          If Not (saveGisDataToEntity(TrAct, CType(DbEnt, Entity))) Then TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-BeschriftungsBlock Datenzuordnung aus DB in DbEnt")
          If Not (saveGisBaseEED(TrAct, CType(DbEnt, Entity), Me.GetType)) Then TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-BeschriftungsBlock Datenzuordnung EED in DbEnt")

          ' A negative ID marks a label not yet stored in the database, so it is flagged as
          ' changed even when setChangedFlag is False.
          If (setChangedFlag OrElse (Me.ID < 0)) Then
            If Not (setEED_changedFlag(DestSpace.Database, TrAct, CType(DbEnt, Entity))) Then TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-PunktBlock Datenzuordnung des 'changedFlag'")
          End If

          retrVal = 1
        Else
          TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-PunktBlock einfügen")
        End If
      Catch ex As Exception
        ' Any exception is reported with its details and yields 0.
        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-PunktBlock einfügen", ex)
        retrVal = 0
      End Try

      Return retrVal
    End Function

    Private Function getTextContent(ByRef TrAct As Transaction, ByRef AcadDocDB As Database, ByVal SourceText As String, Optional SourceDataRow As DataRow = Nothing) As String
      Return SourceText
    End Function

    Private Function getSourceDataRow(ByRef TrAct As Transaction, ByRef AcadDocDB As Database, ByVal TableName As String, ByVal ID As Integer, ByVal getValueFromDB As Boolean) As DataRow
      Return Nothing
    End Function

    ''' <summary>
    ''' Draws the cached label rows whose PLAN is 3 or 0 into model space and returns the sum of the
    ''' per-row results. When ModelSpaceOnly is False, or no row exists or matches, nothing is drawn
    ''' and 0 is returned.
    ''' </summary>
    Public Shared Function drawGisObjectsInCAD(ByRef TrAct As Transaction, ByRef AcadDocDB As Database, ByVal ModelSpaceOnly As Boolean) As Integer
      Dim retrVal As Integer = 0

      Dim tmpTabName As String = UC_ValisMain.SharedInstance.getVersionPrefix()

      Dim GisObjTB As DataTable = ValisDbConnect.getTableCached_BESCHRIFTUNG(Nothing, True)
      If (Not (GisObjTB Is Nothing)) AndAlso (GisObjTB.Rows.Count > 0) Then
        If ModelSpaceOnly Then
          Dim GisObjTBName As String = GisObjTB.TableName
          Dim SelRows As DataRow() = GisObjTB.Select("(PLAN = 3) or (PLAN = 0)")
          ' CopyToDataTable throws on an empty row set, so the copy is made only when Select found
          ' rows; the original table name is then set on the copy.
          GisObjTB = If(SelRows.Length > 0, SelRows.CopyToDataTable, Nothing)
          If (Not (GisObjTB Is Nothing)) AndAlso (GisObjTB.Rows.Count > 0) Then
            GisObjTB.TableName = GisObjTBName
            Dim ModelSpace As BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDocDB, OpenMode.ForWrite)
            retrVal = HMapValis_GisBeschriftung.drawGisObjectsInCAD(TrAct, ModelSpace, GisObjTB)
          Else
          End If
        Else
        End If
      Else
      End If

      Return retrVal
    End Function

    ''' <summary>
    ''' Draws every row of TB as a label and returns the count of successfully inserted blocks.
    ''' Block name, scale and layer are resolved once and passed to each item, and setChangedFlag
    ''' False leaves the changed flag to rows with negative IDs.
    ''' </summary>
    Public Shared Function drawGisObjectsInCAD(ByRef TrAct As Transaction, ByRef DestSpace As BlockTableRecord, ByRef TB As DataTable) As Integer
      Dim retrVal As Integer = 0

      Dim T0 As Date = Now
      Dim ObjCount_Created As Integer = 0
      If (Not (TB Is Nothing)) AndAlso (TB.Rows.Count > 0) Then
        Dim BlockFullName As String = AppConstants.getValisGisLabel_BlockNameFile()
        Dim BlScale As Double = AppGlobal.getDwgScale() / 1000.0
        Dim LayID As ObjectId = DwgConnect.createLayer(DestSpace.Database, TrAct, "ValisGisLabel", 254, True, -1, True)

        For Each TBRow As DataRow In TB.Rows
          Dim hltData As New HMapValis_DbData(TBRow)
          Dim hltGisItem As New HMapValis_GisBeschriftung(hltData)
          retrVal += hltGisItem.drawGisObjectInCAD(TrAct, DestSpace, BlockFullName, LayID, BlScale, False)

          ObjCount_Created += 1
          ' Progress and total time go only to Debug output; the counter includes failed rows.
          If (ObjCount_Created Mod 1000 = 0) Then Debug.Print("Lables created: " & ObjCount_Created.ToString)
        Next
      End If
      Debug.Print("Lables created (all): " & ObjCount_Created.ToString)
      Debug.Print("Time used: " & (Now - T0).TotalSeconds)

      Return retrVal
    End Function

    ''' <summary>
    ''' Replaces the label's entity: the old block is erased, the new row becomes this object's data
    ''' and the label is redrawn in model space with the changed flag set. Returns True only when
    ''' drawing returned 1; the old block is erased even if redrawing fails.
    ''' </summary>
    Public Overloads Function updateGisObj(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef NewDbRow As DataRow, ByVal DwgScale As Double) As Boolean
      Dim resultOK As Boolean = True

      ' Invalid or already erased ids are skipped, and ObjID is cleared so it never points to the
      ' erased block.
      If (Me.ObjID.IsValid AndAlso Not Me.ObjID.IsErased) Then
        TrAct.GetObject(Me.ObjID, OpenMode.ForWrite).Erase()
        Me.ObjID = ObjectId.Null
      End If

      Dim DestSpace As BlockTableRecord = Nothing

      If resultOK Then
        Dim hltData As New HMapValis_DbData(NewDbRow)
        Me.setNewDbData(hltData)
        DestSpace = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
        ' Empty block name, a null layer id and scale -1 select the defaults in
        ' drawGisObjectInCAD: the configured label block, the "ValisGisLabel" layer and the
        ' drawing scale divided by 1000.
        resultOK = (Me.drawGisObjectInCAD(TrAct, DestSpace, "", Nothing, -1, True) = 1)
      End If

      If resultOK Then
      End If

      Return resultOK
    End Function

    Public Shared Function updateText(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByVal GisEntTableName As String, ByVal GisEntID As Integer, ByVal ObjDataTableName As String, ByVal ObjDataID As Integer) As Boolean
      Dim resultOK As Boolean = True

      Return resultOK
    End Function

  End Class

#End Region

End Class
