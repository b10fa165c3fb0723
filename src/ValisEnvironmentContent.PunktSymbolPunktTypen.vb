' Extends ValisEnvironmentContent with three nested setting-file classes: one for point symbols,
' one for point types and one for text. A point-symbol item builds a named block definition from
' its outline lines and inserts a reference to it. That reference takes the position and rotation
' of an existing block reference found through a GIS point, and sits on a layer derived from the
' GIS data row. The point-type table reads a tab-separated text file whose header gives the VALIS
' version, builds one Item per entry, keys the items by code and rejects duplicates. A string
' converter maps point-type display names to integer values for property grids, caching both lists
' on first use.
Imports System.Collections.Generic
Imports System.ComponentModel

Imports Teigha.Runtime
Imports IAcad = BricscadApp
Imports Acad = Teigha
Imports AcadDb = Teigha.DatabaseServices
Imports AcadGeo = Teigha.Geometry
Imports AcadInterop = BricscadDb

Imports TORTERIO.HMap.AppConstants
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOGisConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOLib
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOStrConversions
Imports TORTERIO.TORTERIOTypeDescriptor.TypeDescriptors

Imports TORTERIO.TORTERIO_RegUpdate
Imports TORTERIO.HMapValisDbConnector
Imports System.Drawing.Color


Partial Public Class ValisEnvironmentContent

#Region "Nested class EnvSettingsFileItem_PUNKTSYMBOLTAB"

  Partial Public Class EnvSettingsFileItem_PUNKTSYMBOLTAB
    Inherits EnvSettingFileItem

#Region "Nested class EnvSettingsFileItem_PUNKTSYMBOLTAB.Item"

    Partial Public Class Item
      Inherits EnvSettingsFileItem_SubItem


#Region "use to create cad ent"

      ''' <summary>
      ''' Returns Nothing instead of an empty collection when nothing was inserted, so callers must
      ''' test for Nothing. GisGeomItem.ObjID must identify a block reference: its position and
      ''' rotation are reused, and the new reference is added to the same block table record that
      ''' owns it.
      ''' </summary>
      Public Function createCadEnt(ByRef AcadDocDB As Acad.DatabaseServices.Database, ByRef TrAct As Acad.DatabaseServices.Transaction,
                                   ByRef GisGeomItem As HMapValis2.HMapValis_GisPoint,
                                   ScaleCodeStr As String) As AcadDb.ObjectIdCollection

        Dim newCadEntIDColl As New AcadDb.ObjectIdCollection

        ' Reuses the existing definition for this item or builds it from pLines inside the same
        ' transaction.
        Dim BlkDefID As AcadDb.ObjectId = getSymbAsBlockDef(AcadDocDB, TrAct, ScaleCodeStr)
        If BlkDefID.IsValid AndAlso Not BlkDefID.IsErased Then
          ' The insert below addresses the definition by this name, not by BlkDefID.
          Dim blkName As String = ValisEnvironmentContent.getBlockName(KeyAsStr)

          ' The layer is chosen from the GIS data row, not from the existing reference's layer.
          Dim LayerID As AcadDb.ObjectId = EnvSettingsFileItem_LAYERTAB.createDispRepLayer(AcadDocDB, TrAct, GisGeomItem.GisDbDataRow)
          Dim BlockRef As AcadDb.BlockReference
          Dim BlockTableRec As AcadDb.BlockTableRecord
          ' The existing reference is only read; its owner record (BlockRef.BlockId) is opened for
          ' write because the new reference is appended there.
          BlockRef = TrAct.GetObject(GisGeomItem.ObjID, AcadDb.OpenMode.ForRead)
          BlockTableRec = TrAct.GetObject(BlockRef.BlockId, AcadDb.OpenMode.ForWrite)
          Dim Scale3D As AcadGeo.Scale3d = getScaleFromScaleCodeStr(ScaleCodeStr)

          ' The new reference gets the old one's position and rotation, with the scale derived
          ' from ScaleCodeStr.
          Dim NewBlockRefId As Acad.DatabaseServices.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, BlockTableRec, blkName, BlockRef.Position, LayerID,
                                                                                          Scale3D, BlockRef.Rotation, True, TORTERIOMessaging.MsgTypes.Undefined)


          If NewBlockRefId.IsValid AndAlso Not NewBlockRefId.IsErased Then
            newCadEntIDColl.Add(NewBlockRefId)
          Else
            TORTERIOMessaging.MessageAdd2("Error inserting block '" & blkName & "' for Point Code '" & pCode & "'.", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
          End If
        Else
          TORTERIOMessaging.MessageAdd2("Error: Blockdefinition could not be created for Key '" & KeyAsStr & "'", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
        End If

        ' The collection is created above and never set to Nothing before this point, so only the
        ' count test decides; an empty result is disposed and Nothing is returned.
        If Not newCadEntIDColl Is Nothing AndAlso newCadEntIDColl.Count = 0 Then
          newCadEntIDColl.Dispose()
          newCadEntIDColl = Nothing
        End If
        Return newCadEntIDColl


      End Function

      ''' <summary>
      ''' Looks up a block definition or creates it. An existing, non-erased definition is returned
      ''' as is, so later changes to pLines or ScaleCodeStr do not reach it. ScaleCodeStr is used
      ''' only to look up line definitions while the block is being built.
      ''' </summary>
      Friend Function getSymbAsBlockDef(ByRef AcadDocDB As AcadDb.Database, ByRef TrAct As AcadDb.Transaction, ScaleCodeStr As String) As AcadDb.ObjectId
        Dim retObjId As AcadDb.ObjectId = AcadDb.ObjectId.Null
        Dim blkName As String = getBlockName()
        Dim blkTab As AcadDb.BlockTable = TrAct.GetObject(AcadDocDB.BlockTableId, AcadDb.OpenMode.ForRead)
        If blkTab.Has(blkName) Then
          retObjId = blkTab(blkName)
        End If
        ' The empty Then branch keeps a usable id; a missing or erased definition falls into the
        ' creation branch.
        If retObjId.IsValid AndAlso Not retObjId.IsErased Then
        Else
          Dim blkTabRec As New AcadDb.BlockTableRecord
          blkTabRec.Name = blkName
          ' The block table is reopened for write only when the read-only copy from above is still
          ' in use.
          If Not blkTab.IsWriteEnabled Then blkTab = TrAct.GetObject(AcadDocDB.BlockTableId, AcadDb.OpenMode.ForWrite)
          retObjId = blkTab.Add(blkTabRec)
          ' The new record must be registered with the transaction right after Add so that it is
          ' committed or rolled back with the transaction.
          TrAct.AddNewlyCreatedDBObject(blkTabRec, True)

          ' Now create the symbol (block)
          For Each punktLineEnt As ValisLine In pLines
            ' Vertices are appended at the current end index, so file order is kept; bulge 0 and
            ' widths 0 give straight, thin segments.
            Dim borders As Acad.DatabaseServices.Polyline = New Acad.DatabaseServices.Polyline(punktLineEnt.VertexCount)

            For Each Point2D As Double() In punktLineEnt.Vertices
              borders.AddVertexAt(borders.NumberOfVertices,
                      New Acad.Geometry.Point2d(Point2D(0),
                                        Point2D(1)),
                                        0,
                      0, 0)
            Next
            ' Each outline line becomes either a drawn polyline or a solid hatch mask, depending
            ' on its wipeout flag.
            If Not punktLineEnt.isWipeout Then
              Select Case punktLineEnt.Linetype
                ' Line types 1, 3 and 5 only produce a message here. The polyline is not appended
                ' to the block and is disposed at the end of the loop.
                Case 1, 3, 5
                  TORTERIOMessaging.MessageAdd2("Error creating filling for linetype = '" & (punktLineEnt.Linetype).ToString & "' not supported yet " &
                                           "(code = '" & pCode.ToLower & ").",
                                           Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)

                Case Else
                  ' When no colour entry exists, the polyline is still appended, with its default
                  ' colour and without the layer being set.
                  Dim fitem As EnvSettingsFileItem_FARBENTAB.Item = ValisEnvironmentContent.getFARBE(punktLineEnt.Color)
                  If Not fitem Is Nothing Then
                    borders.Color = ValisEnvironmentContent.getFARBE(punktLineEnt.Color).getAsCadColor
                    ' Entities on layer 0 inside a block take on the layer of the inserting
                    ' reference.
                    borders.Layer = "0"
                  Else
                    TORTERIOMessaging.MessageAdd2("Error finding color = '" & (punktLineEnt.Color).ToString & "' (code = '" & pCode.ToLower & "), default color is used.", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                  End If
                  blkTabRec.AppendEntity(borders)
                  TrAct.AddNewlyCreatedDBObject(borders, True)


              End Select

              ' For every non-wipeout line, including the unsupported types, the line definition
              ' for this line type and scale is asked to build entities along the polyline on the
              ' database's current layer; the returned ids are not used here.
              Dim LineDef As EnvSettingsFileItem_LINIENTAB.Item = getLINIENDEF((punktLineEnt.Linetype).ToString(), ScaleCodeStr)
              If Not LineDef Is Nothing Then
                Dim newEntIds As AcadDb.ObjectIdCollection = LineDef.createCadEnt(AcadDocDB, TrAct, CType(borders, AcadDb.Curve), 0, AcadDocDB.Clayer)
              Else

              End If
            Else
              ' The hatch boundary needs one bulge value per vertex; every bulge is 0, so the loop
              ' has straight edges matching the outline.
              Dim Vertex As New AcadGeo.Point2dCollection
              Dim BoldValue As New AcadGeo.DoubleCollection
              For Each Point2D As Double() In punktLineEnt.Vertices
                Vertex.Add(New AcadGeo.Point2d(Point2D(0), Point2D(1)))
                BoldValue.Add(0.0)
              Next
              Dim wipeout As New AcadDb.Hatch
              ' A single outermost polyline loop, filled with the predefined SOLID pattern.
              wipeout.AppendLoop(AcadDb.HatchLoopTypes.Outermost Or AcadDb.HatchLoopTypes.Polyline, Vertex, BoldValue)
              wipeout.SetHatchPattern(AcadDb.HatchPatternType.PreDefined, "SOLID")
              wipeout.Color = Teigha.Colors.Color.FromRgb(254, 254, 254)
              wipeout.Layer = "0"
              blkTabRec.AppendEntity(wipeout)
              TrAct.AddNewlyCreatedDBObject(wipeout, True)
              ' Moving the mask to the bottom of the block's draw order makes the symbol's other
              ' entities draw on top of it.
              Dim ordertab As AcadDb.DrawOrderTable = TrAct.GetObject(blkTabRec.DrawOrderTableId, AcadDb.OpenMode.ForWrite)
              Dim ids = New AcadDb.ObjectIdCollection({wipeout.ObjectId})
              ordertab.MoveToBottom(ids)
            End If
            ' A polyline that was never appended (unsupported type or wipeout path) still has a
            ' null ObjectId and is disposed here; appended polylines belong to the database.
            If borders.ObjectId.IsNull Then borders.Dispose()


          Next

        End If
        Return retObjId
      End Function

      ''' <summary>
      ''' Prefixes the key with "VALIS_" and passes the result through convertToValidName, so keys
      ''' with characters not allowed in names still yield a usable block name.
      ''' </summary>
      Friend Function getBlockName() As String
        Return convertToValidName("VALIS_" & Me.KeyAsStr & "")
      End Function


#End Region

    End Class

#End Region

  End Class
#End Region


#Region "Nested class EnvSettingsFileItem_PUNKTTYPENTAB"

  ''' <summary>
  ''' Reads point-type table files, recognised by matchesFiletype through the .PKT extension, into
  ''' Items keyed by point code.
  ''' </summary>
  Public Class EnvSettingsFileItem_PUNKTTYPENTAB
    Inherits EnvSettingFileItem

    ''' <summary>
    ''' Returned by FileType and handed to each Item, which uses it in its error messages.
    ''' </summary>
    Private pFileType As String = "PUNKTTYPENTABELLE"

    Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
      MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
    End Sub

    Public Overrides ReadOnly Property FileType As String
      Get
        Return pFileType
      End Get
    End Property

    ''' <summary>
    ''' Parses only when refresh is set or nothing is loaded yet, and returns True when at least one
    ''' item exists. A file without a VALIS header clears isValid, so later calls return False
    ''' without reading the file.
    ''' </summary>
    Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
      Dim retVal As Boolean = False
      If isValid Then
        If refresh OrElse pContentItems Is Nothing Then
          pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
          ' Removing CR and splitting on LF handles both CRLF and LF files. Blank lines vanish
          ' because of RemoveEmptyEntries, so indices count non-empty lines only.
          Dim TextLines() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
          Dim LineIndex As Integer = 0
          ' Only '#' lines before the header are skipped here; '#' lines further down become
          ' invalid items and are skipped one at a time.
          Do While LineIndex < TextLines.Count AndAlso TextLines(LineIndex).StartsWith("#")
            LineIndex += 1
          Loop
          If LineIndex < TextLines.Count AndAlso TextLines(LineIndex).StartsWith("VALIS") Then
            ' The trimmed header, e.g. "VALIS4.4.1", becomes the version that Item compares
            ' case-insensitively.
            pValisVersion = TextLines(LineIndex).Trim
            LineIndex += 1
            While LineIndex < TextLines.Count
              Try
                ' Each Item parses from LineIndex onward and reports in pLinesRead how many lines
                ' it consumed.
                Dim newItem As Item = New Item(TextLines, LineIndex, pValisVersion, pFileType)
                If Not newItem Is Nothing AndAlso newItem.IsValid Then
                  ' For a duplicate code the first item is kept and the later one is only
                  ' reported, though its lines are still skipped.
                  If pContentItems.ContainsKey(newItem.KeyAsStr) Then
                    TORTERIOMessaging.MessageAdd2("Doppelter Punkttyp (Punktcode) '" & newItem.KeyAsStr & "' in Datei: " & FileNameRelative, Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                  Else
                    pContentItems.Add(newItem.KeyAsStr, newItem)
                  End If
                  LineIndex += newItem.pLinesRead
                Else
                  ' Invalid entries advance by one line. Continuation lines left behind start with
                  ' a tab, so each of them is rejected as an item in turn.
                  LineIndex += 1
                End If
              Catch ex As Exception
                ' Any exception stops reading the rest of the file; items already added are kept.
                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute & ".", ex, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                Exit While
              End Try
            End While
          Else
            TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute, Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
            isValid = False
          End If
        End If
        retVal = Not pContentItems Is Nothing AndAlso pContentItems.Count > 0
      End If
      Return retVal
    End Function


#Region "Nested class EnvSettingsFileItem_PUNKTTYPENTAB.Item"

    Public Class Item
      Inherits EnvSettingsFileItem_SubItem

      Private pName As String = ""
      Private pPnrFlag As Integer = 0
      Private pHoeheFlag As Integer = 0
      Private pModus As Integer = 0

      Private pPnr_Code As String = ""
      Private pPnr_dX As Double = 0.0
      Private pPnr_dY As Double = 0.0
      Private pPnr_Rotation As Double = 0.0
      Private pPnr_CharCount As Integer = 0
      Private pPnr_SplitChar As String = ""
      Private pPnr_Prefix As String = ""
      Private pPnr_Suffix As String = ""
      Private pHoehe_Code As String = ""
      Private pHoehe_dX As Double = 0.0
      Private pHoehe_dY As Double = 0.0
      Private pHoehe_Rotation As Double = 0.0
      Private pHoehe_Vorkomma As Integer = 0
      Private pHoehe_Nachkomma As Integer = 0
      Private pHoehe_Prefix As String = ""
      Private pHoehe_Suffix As String = ""

      ''' <summary>
      ''' Only the "VALIS4.4.1" format is parsed. The main line carries at least five tab-separated
      ''' fields: key, name, point-number flag, height flag and mode. A flag of 1 expects one
      ''' tab-indented continuation line after it, so one entry spans one to three lines. Example:
      ''' "101&lt;TAB&gt;"A"&lt;TAB&gt;1&lt;TAB&gt;0&lt;TAB&gt;0" gives key 101, name A and one
      ''' extra line.
      ''' </summary>
      Friend Sub New(ByRef TextLines() As String, StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
        MyBase.New(ValisVersion, CallingTypeStr)
        Dim ValisLinesRead As Integer = 0

        Try
          Select Case ValisVersion.ToUpper
            Case "VALIS4.4.1"
              ' Validity starts out True and is cleared by each failing check. A main line that is
              ' rejected leaves the key empty, and the check after the Select then clears
              ' validity.
              pIsValid = True
              Dim FirstLineStr As String = TextLines(StartIndex)
              ' Main lines must not start with a tab, which marks continuation lines.
              If Not String.IsNullOrWhiteSpace(FirstLineStr) AndAlso Not FirstLineStr.StartsWith("#") AndAlso Not FirstLineStr.StartsWith(vbTab) Then
                ' Val reads a leading number, so a line starting with text or with 0 is rejected
                ' without consuming any line.
                If Val(FirstLineStr) > 0 Then
                  Dim LinesAreValid As Boolean = True

                  If LinesAreValid Then
                    ' 3) Analysis of "Hauptlinie"
                    '
                    Dim ItemsStr() As String = FirstLineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' Fewer than five fields is rejected. Because empty entries are removed,
                    ' consecutive tabs do not create empty fields, so a missing field shifts the
                    ' later ones.
                    If Not (ItemsStr.GetUpperBound(0) < 4) Then
                      Me.Key = ItemsStr(0).Trim   ' primary key
                      pName = ItemsStr(1).Trim.Replace("""", "")
                      pPnrFlag = Val(ItemsStr(2))
                      pHoeheFlag = Val(ItemsStr(3))
                      pModus = Val(ItemsStr(4))
                      DataStringLines.Add(FirstLineStr)
                    Else
                      LinesAreValid = False
                      pIsValid = False
                    End If
                    ' The main line counts as read even when it has too few fields.
                    ValisLinesRead += 1
                  End If

                  ' Only the value 1 expects a point-number line; any other flag value reads
                  ' nothing more.
                  If LinesAreValid AndAlso pPnrFlag = 1 Then
                    ' 4) Analysis of "Linie Punktnummer"
                    '
                    Dim secondLineStr As String = TextLines(StartIndex + ValisLinesRead)
                    If Not String.IsNullOrWhiteSpace(secondLineStr) AndAlso Not secondLineStr.StartsWith("#") AndAlso secondLineStr.StartsWith(vbTab) Then
                      Dim ItemsStr() As String = secondLineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                      ' The point-number line needs at least eight fields.
                      If Not (ItemsStr.GetUpperBound(0) < 7) Then
                        pPnr_Code = ItemsStr(0).Replace("""", "")
                        ' Val accepts only a period as decimal separator, so commas are converted
                        ' first: "1,5" becomes 1.5.
                        pPnr_dX = Val(ItemsStr(1).Replace(",", "."))
                        pPnr_dY = Val(ItemsStr(2).Replace(",", "."))
                        pPnr_Rotation = Val(ItemsStr(3).Replace(",", "."))
                        pPnr_CharCount = Val(ItemsStr(4))
                        pPnr_SplitChar = ItemsStr(5).Replace("""", "")
                        pPnr_Prefix = ItemsStr(6).Replace("""", "")
                        pPnr_Suffix = ItemsStr(7).Replace("""", "")
                        DataStringLines.Add(secondLineStr)
                      Else
                        LinesAreValid = False
                        pIsValid = False
                      End If
                    Else
                      LinesAreValid = False
                      pIsValid = False
                    End If
                    ' The line counts as read even when it was rejected, so the caller skips over
                    ' it.
                    ValisLinesRead += 1
                  End If

                  ' The height line follows the point-number line when both flags are 1, or
                  ' follows the main line directly.
                  If LinesAreValid AndAlso pHoeheFlag = 1 Then
                    ' 5) Analysis of "Linie Hoehe"
                    '
                    Dim thirdLineStr As String = TextLines(StartIndex + ValisLinesRead)
                    If Not String.IsNullOrWhiteSpace(thirdLineStr) AndAlso Not thirdLineStr.StartsWith("#") AndAlso thirdLineStr.StartsWith(vbTab) Then
                      Dim ItemsStr() As String = thirdLineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                      ' Same layout and field count as the point-number line, with two integer
                      ' fields in places 4 and 5.
                      If Not (ItemsStr.GetUpperBound(0) < 7) Then
                        pHoehe_Code = ItemsStr(0).Replace("""", "")
                        pHoehe_dX = Val(ItemsStr(1).Replace(",", "."))
                        pHoehe_dY = Val(ItemsStr(2).Replace(",", "."))
                        pHoehe_Rotation = Val(ItemsStr(3).Replace(",", "."))
                        pHoehe_Vorkomma = Val(ItemsStr(4))
                        pHoehe_Nachkomma = Val(ItemsStr(5))
                        pHoehe_Prefix = ItemsStr(6).Replace("""", "")
                        pHoehe_Suffix = ItemsStr(7).Replace("""", "")
                        DataStringLines.Add(thirdLineStr)
                      Else
                        LinesAreValid = False
                        pIsValid = False
                      End If
                    Else
                      LinesAreValid = False
                      pIsValid = False
                    End If
                    ValisLinesRead += 1
                  End If
                End If
              End If
              '
              pIsValid = pIsValid AndAlso Not String.IsNullOrWhiteSpace(Me.KeyAsStr)
              '' end of Valis4.4.1
            Case Else
              ' Not supported by now
              TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
          End Select
        Catch ex As Exception
          ' After an exception, the lines counted so far are still stored, but the item is
          ' invalid, so the caller advances by one line only.
          MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString, Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
          pIsValid = False
        End Try

        ' getContentFromFile reads this count to advance to the next entry.
        pLinesRead = ValisLinesRead
      End Sub

      ''' <summary>
      ''' Exposes the key as the point code; the Category attribute groups these read-only values in
      ''' a property grid.
      ''' </summary>
      <Category("EnvSettingItem")>
      Public ReadOnly Property Code As String
        Get
          Return KeyAsStr
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Name As String
        Get
          Return pName
        End Get
      End Property

      ''' <summary>
      ''' Only the value 1 makes the file contain a point-number line for this type.
      ''' </summary>
      <Category("EnvSettingItem")>
      Public ReadOnly Property PnrFlag As Integer
        Get
          Return pPnrFlag
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property HoeheFlag As Integer
        Get
          Return pHoeheFlag
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Modus As Integer
        Get
          Return pModus
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Pnr_Code As String
        Get
          Return pPnr_Code
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Pnr_dX As Double
        Get
          Return pPnr_dX
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Pnr_dY As Double
        Get
          Return pPnr_dY
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Pnr_Rotation As Double
        Get
          Return pPnr_Rotation
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Pnr_CharCount As Integer
        Get
          Return pPnr_CharCount
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Pnr_SplitChar As String
        Get
          Return pPnr_SplitChar
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Pnr_Prefix As String
        Get
          Return pPnr_Prefix
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Pnr_Suffix As String
        Get
          Return pPnr_Suffix
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Hoehe_Code As String
        Get
          Return pHoehe_Code
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Hoehe_dX As Double
        Get
          Return pHoehe_dX
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Hoehe_dY As Double
        Get
          Return pHoehe_dY
        End Get
      End Property


      <Category("EnvSettingItem")>
      Public ReadOnly Property Hoehe_Rotation As Double
        Get
          Return pHoehe_Rotation
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Hoehe_Vorkomma As Integer
        Get
          Return pHoehe_Vorkomma
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Hoehe_Nachkomma As Integer
        Get
          Return pHoehe_Nachkomma
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Hoehe_Prefix As String
        Get
          Return pHoehe_Prefix
        End Get
      End Property

      <Category("EnvSettingItem")>
      Public ReadOnly Property Hoehe_Suffix As String
        Get
          Return pHoehe_Suffix
        End Get
      End Property

#Region "use to create cad ent"
      ''' <summary>
      ''' The collection is created empty and then disposed, so this always returns Nothing and
      ''' creates no entities.
      ''' </summary>
      Public Function createCadEnt(ByRef AcadDocDB As Acad.DatabaseServices.Database,
                                   ByRef TrAct As Acad.DatabaseServices.Transaction,
                                   ByRef ModSp As Acad.DatabaseServices.BlockTableRecord,
                                   ByRef GisGeomItem As DwgConnect.vGisPoint) As AcadDb.ObjectIdCollection

        Dim newCadEntIDColl As New AcadDb.ObjectIdCollection

        If Not newCadEntIDColl Is Nothing AndAlso newCadEntIDColl.Count = 0 Then
          newCadEntIDColl.Dispose()
          newCadEntIDColl = Nothing
        End If
        Return newCadEntIDColl

      End Function

#End Region

    End Class

#End Region

    ''' <summary>
    ''' The extension test is case-insensitive and runs first, so files with other extensions are
    ''' rejected without touching the disk.
    ''' </summary>
    Public Shared Function matchesFiletype(ByVal FullFileName As String) As Boolean
      Dim retVal As Boolean = False
      If FullFileName.ToUpper.EndsWith(".PKT") Then
        If My.Computer.FileSystem.FileExists(FullFileName) Then
          retVal = True
        End If
      End If
      Return retVal
    End Function

    ''' <summary>
    ''' Offers an exclusive drop-down of point types: the stored values are integers and the
    ''' displayed texts are names. Both come from one SortedList and are cached for the lifetime of
    ''' the converter.
    ''' </summary>
    Public Class PunktTypenStrListConverter
      Inherits StringConverter

      Private pValues As SortedList(Of String, Integer)
      Private pValuesToUse() As Integer
      Private pValuesToShow() As String
      Private pValuesToUseValid As Boolean = False
      Private pValuesToShowValid As Boolean = False

      Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
      End Function

      Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
      End Function

      Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
        Return New TypeConverter.StandardValuesCollection(getValuesToUse)
      End Function

      ''' <summary>
      ''' Finds the displayed name and returns the integer at the same index; an unknown name
      ''' returns 1. Example: with names ["A","B"] mapped to [5,7], "B" gives 7 and "C" gives 1.
      ''' </summary>
      Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object

        Dim retVal As Integer = 1
        Dim retBool As Boolean = False
        Dim iValsToShow() As String = getValuesToShow()
        For i = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0)
          If iValsToShow(i) = CStr(value) Then
            retVal = getValuesToUse()(i)
            retBool = True
            Exit For
          End If
        Next
        Return retVal
      End Function

      ''' <summary>
      ''' Reverse lookup from integer to name; an unknown value returns an empty string, and
      ''' destinationType is not checked.
      ''' </summary>
      Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
        Dim retVal As String = ""
        Dim retBool As Boolean = False
        For i = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0)
          If getValuesToUse()(i) = Convert.ToInt32(value) Then
            retVal = getValuesToShow()(i)
            retBool = True
            Exit For
          End If
        Next
        Return retVal
      End Function

      ''' <summary>
      ''' Loaded once from getPunkttypNames and kept for all later calls.
      ''' </summary>
      Private Function getValues() As SortedList(Of String, Integer)
        If pValues Is Nothing Then
          pValues = getPunkttypNames()
        End If
        Return pValues
      End Function

      Private Function getValuesToUse() As Integer()
        If Not pValuesToUseValid Then
          ' Keys and Values of a SortedList enumerate in the same key order, so index i in both
          ' arrays refers to the same entry.
          pValuesToUse = getValues.Values.ToArray
          pValuesToUseValid = True
        End If
        Return pValuesToUse
      End Function

      Private Function getValuesToShow() As String()
        If Not pValuesToShowValid Then
          pValuesToShow = getValues.Keys.ToArray
          pValuesToShowValid = True
        End If
        Return pValuesToShow
      End Function


    End Class

  End Class

#End Region


#Region "Nested class EnvSettingsFileItem_TEXTTAB"

  Partial Public Class EnvSettingsFileItem_TEXTTAB
    Inherits EnvSettingFileItem


    ''' <summary>
    ''' Like the point-type table, this class provides only its file type name and the base
    ''' constructor.
    ''' </summary>
    Private pFileType As String = "TEXTTABELLE"

    Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
      MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
    End Sub

    Public Overrides ReadOnly Property FileType As String
      Get
        Return pFileType
      End Get
    End Property


  End Class

#End Region

End Class
