' Reads and writes an HMap profile's persistent settings as extended entity data (XData) on its
' AutoCAD profile polyline, and tags the axis, slave and station objects with the profile key.
' getCacheData first loads slave and base geometry. It then finds the profile's header record in
' the line's XData and reads values at fixed offsets, plus the optional Add01/Add02/Add03 groups,
' using My.Settings values when a group is absent. saveCacheData rebuilds the slave objects and
' then calls saveCacheData2, which writes owner tags on the dependent entities and the 53-entry
' detail record on the profile line. Both methods share one layout, so a value moved in
' saveCacheData2 must move to the same offset in getCacheData.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports System.ComponentModel
Imports Autodesk.AutoCAD.Interop.Common
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools.TORTERIOStrTools
Imports TORTERIO.TORTERIOTools.TORTERIOGisConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor



Partial Public Class HMapObjects

	Partial Public Class HMapProfile
		Inherits HMapObjectBase


		''' <summary>
		''' Persisted as the first value of the Add01 group. A negative value is refused with a
		''' message box, and the stored index stays unchanged.
		''' </summary>
		<Browsable(False)>
		Public Overridable Property Index As Short
			Get
				Return pProfileIndex
			End Get
			Set(ByVal value As Short)
				If value >= 0 Then
					pProfileIndex = value
				Else
					MsgBox("Ungültiger Wert, muß >= 0 sein", MsgBoxStyle.Information, HMapTitel)
				End If
			End Set
		End Property


		''' <summary>
		''' The setter trims the name. A name that is empty after trimming is refused, and the
		''' previous layer is kept. saveCacheData2 moves the profile line onto this layer when the
		''' line's current layer differs.
		''' </summary>
		<Browsable(True),
		 DisplayName("Layer"),
		 Description("Layername der Profillinie"),
		 Category("CAD-Eigenschaften")>
		Public Property ProfileLayerName() As String
			Get
				Return pProfileLayer
			End Get
			Set(ByVal value As String)
				If value.Trim.Length > 0 Then
					pProfileLayer = value.Trim
				Else
					MsgBox("Layername muß zumindest ein Zeichen lang sein", MsgBoxStyle.Information, HMapTitel)
				End If
			End Set
		End Property


		''' <summary>
		''' saveCacheData does no work unless this ID is valid. Its handle is written as hex text
		''' into slot 1 of the detail record.
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property AchseObjID() As ObjectId
			Get
				Return pAchseObjID
			End Get
		End Property


		''' <summary>
		''' This polyline carries the detail XData that getCacheData reads and saveCacheData2
		''' writes.
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property ProfilLineObjID() As ObjectId
			Get
				Return pProfileLineObjID
			End Get
		End Property


		<Browsable(True),
		 DefaultValue(""),
		 DisplayName("SectionPoints - Layerfilter"),
		 Description("Filter für Layername(n) von Objekten/Linienzügen, deren Schnittpunkte mit der Achse ausgewertet werden sollen. Wenn kein Layer angegeben, werden keine Punkte gerechnet. Wildchar und ';' für Mehrfachangaben zulässig."),
		 Category("Schnittpunkte aus Lageplan")>
		Public Property HMapPro_SectionPoint_SourceCurveLayer() As String
			Get
				Return pSectionPoint_SourceCurveLayer
			End Get
			Set(ByVal value As String)
				' Null or whitespace becomes an empty string, which the description says disables
				' section points. Other values are trimmed, so ' A*;B ' is stored as 'A*;B'.
				If String.IsNullOrWhiteSpace(value) Then
					pSectionPoint_SourceCurveLayer = ""
				Else
					pSectionPoint_SourceCurveLayer = value.Trim
				End If
			End Set
		End Property
		Private pSectionPoint_SourceCurveLayer As String


		<Browsable(True),
		 DefaultValue(""),
		 DisplayName("SectionPoints - Blockname"),
		 Description("Blockname des im Profil einzusetzenden Blocks. Wenn kein Name angegeben, werden keine Punkte ausgewertet."),
		 Category("Schnittpunkte aus Lageplan")>
		Public Property HMapPro_SectionPoint_BlockName() As String
			Get
				Return pSectionPoint_BlockName
			End Get
			Set(ByVal value As String)
				' Unlike the layer filter, a block name that is not blank is stored untrimmed.
				If String.IsNullOrWhiteSpace(value) Then
					pSectionPoint_BlockName = ""
				Else
					pSectionPoint_BlockName = value
				End If
			End Set
		End Property
		Private pSectionPoint_BlockName As String


		<Browsable(True),
		 DefaultValue(0.0),
		 DisplayName("SectionPoints - Blockposition"),
		 Description("Grundposition für die Schnittpunktdarstellung (über/unter dem Diagramm, auf der Linie von DGM oder LTG."),
		 Category("Schnittpunkte aus Lageplan")>
		Public Overridable Property HMapPro_SectionPoint_BlockPosition() As Integer
			Get
				Return pSectionPoint_BlockPosition
			End Get
			Set(ByVal value As Integer)
				' Stored as Integer but written to XData as a 1070 Short. A value outside
				' -32768..32767 makes that conversion throw, and saveCacheData2 catches it and
				' reports a failed write.
				pSectionPoint_BlockPosition = value
			End Set
		End Property
		Private pSectionPoint_BlockPosition As Integer


		<Browsable(True),
		 DefaultValue(0.0),
		 DisplayName("SectionPoints - Blockverschiebung Y"),
		 Description("dieser Wert bestimmt, ob bzw. um wieviele CAD-Einheiten der Block in Y-Richtung verschoben werden soll."),
		 Category("Schnittpunkte aus Lageplan")>
		Public Overridable Property HMapPro_SectionPoint_AddDistY() As Double
			Get
				Return pSectionPoint_AddDistY
			End Get
			Set(ByVal value As Double)
				' No range check is made, so negative offsets are accepted; the value is persisted
				' as the first entry of Add03.
				pSectionPoint_AddDistY = value
			End Set
		End Property
		Private pSectionPoint_AddDistY As Double


		''' <summary>
		''' Returns True only when slave and base geometry load and a matching header record parses
		''' completely. Otherwise it returns False, and the cached fields may be partly filled.
		''' ReInit is passed on to both geometry loaders.
		''' </summary>
		Public Overridable Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
			Getcachedata = False

			' alle Slave-Geometrien instanzieren
			If getAllSlaveGeom(TrAct, AcadDoc, ReInit, True) Then
				If getAllBaseGeom(TrAct, AcadDoc, ReInit) Then

					' AutoCAD-Dbobj instanzieren
					Dim TmpDbObj As DBObject = getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForRead)

					' Detailinfos einlesen
					If Not TmpDbObj Is Nothing AndAlso Not TmpDbObj.XData Is Nothing Then
						Dim TypVal() As TypedValue = TmpDbObj.XData.AsArray
						For ele As Integer = 0 To TypVal.GetUpperBound(0)
							' For the exact HMapProfile type, the 1001 app name 'HMapProf' is
							' accepted. Any type also accepts its own ObjectName2, so subclasses
							' depend on ObjectName2 matching the header they wrote.
							If TypVal(ele).TypeCode = 1001 AndAlso
								(((TypVal(ele).Value.ToString = "HMapProf" AndAlso Me.GetType.Equals(GetType(HMapProfile))) OrElse
								 (TypVal(ele).Value.ToString = Me.ObjectName2))) Then
								' raus zu den Daten
								Dim ElementOffset As Integer = ele
								' Offsets are relative to the header and follow the DxfData0
								' layout in saveCacheData2. Slots +1, +13, +17, +22 and +23 are
								' written but not read back. An index past the array end or a
								' failed conversion throws into the Catch.
								Try
									pInsPnt = New Point3d(TypVal(ElementOffset + 2).Value, TypVal(ElementOffset + 3).Value, TypVal(ElementOffset + 4).Value)
									pBaseHeight = TypVal(ElementOffset + 6).Value
									pScaleAll = TypVal(ElementOffset + 5).Value
									pScaleX = TypVal(ElementOffset + 8).Value
									pScaleY = TypVal(ElementOffset + 9).Value
									pStationBaseOffset = TypVal(ElementOffset + 7).Value
									' Flags are stored as 1070 shorts, and any value of 1 or more
									' counts as on.
									pAxisLinesShow = (CShort(TypVal(ElementOffset + 12).Value) >= 1)
									pAxisTextXScale = TypVal(ElementOffset + 14).Value
									pAxisTextYScale = TypVal(ElementOffset + 15).Value
									pTicsXInterval = TypVal(ElementOffset + 10).Value
									pTicsYInterval = TypVal(ElementOffset + 11).Value
									pPntLineXShow = (CShort(TypVal(ElementOffset + 18).Value) >= 1)
									pPntLineYShow = (CShort(TypVal(ElementOffset + 19).Value) >= 1)
									' This flag is stored as text and compared case-insensitively
									' with 'TRUE'.
									pPntSymbDraw = (TypVal(ElementOffset + 20).Value.ToString.ToUpper = "TRUE")
									pPntTextScaleDGM = TypVal(ElementOffset + 16).Value
									pBlRefShow = (CShort(TypVal(ElementOffset + 21).Value) >= 1)
									pBlRefTEXT1 = TypVal(ElementOffset + 24).Value
									pBlRefTEXT2 = TypVal(ElementOffset + 25).Value
									' An interval of 0 or less means the tics were switched off.
									' The interval falls back to the setting so it stays usable,
									' and the show flag is cleared. Example: stored 0 with a
									' setting of 10 gives interval 10 and TicsXShow False.
									If pTicsXInterval <= 0 Then
										pTicsXInterval = My.Settings.HMapPro_AxisTicsXInterval
										pTicsXShow = False
									Else
										pTicsXShow = True
									End If
									If pTicsYInterval <= 0 Then
										pTicsYInterval = My.Settings.HMapPro_AxisTicsYInterval
										pTicsYShow = False
									Else
										pTicsYShow = True
									End If

									' ------------- Beginn TypeSpecific -------------------------------------------------------
									' für Profilbänder geben (v. a.) von BaseBlockName und PointBlockNameDGM ab, Datengruppe "Add01" suchen
									Dim DataGroupStartIndex1 As Integer = -1
									' The search starts at header+27, the 'DefaultEnd' slot, so
									' values of the fixed block are not scanned as group markers.
									' A record without the group leaves the index at -1.
									For ele1 As Integer = ElementOffset + 27 To TypVal.GetUpperBound(0)
										If TypVal(ele1).TypeCode = 1000 AndAlso TypVal(ele1).Value.ToString Like "Add01 {" Then
											DataGroupStartIndex1 = ele1
											Exit For
										End If
									Next
									' A found index is at least header+27, so this test only tells
									' a found group from -1.
									If DataGroupStartIndex1 > 0 Then
										pProfileIndex = TypVal(DataGroupStartIndex1 + 1).Value
										pBandOffset = TypVal(DataGroupStartIndex1 + 2).Value
										pBandBaseBlockName = TypVal(DataGroupStartIndex1 + 3).Value
										pBandPntBlockNameDGM = TypVal(DataGroupStartIndex1 + 4).Value
										' pPntTextScaleLTG gets the setting in both branches and
										' is overwritten later only when Add02 exists, so Add01
										' must be handled first.
										pPntTextScaleLTG = My.Settings.HMapPro_PntTextScaleLTG
									Else
										pProfileIndex = 0
										pBandOffset = 0
										pBandBaseBlockName = My.Settings.HMapPro_BaseBlockName
										pBandPntBlockNameDGM = My.Settings.HMapPro_AxisPntXBlockName
										pPntTextScaleLTG = My.Settings.HMapPro_PntTextScaleLTG
									End If

									' The layer comes from the entity itself, not from XData. A
									' line that is not an Entity makes the cast throw into the
									' Catch.
									pProfileLayer = CType(TmpDbObj, Entity).Layer

									' ------------- Ende TypeSpecific -------------------------------------------------------

									' Slave-Info übernehmen
									pInsPntPrev = pInsPnt
									' Right after a load, each Prev field equals its current
									' value.
									pBaseHeightPrev = pBaseHeight
									pScaleAllPrev = pScaleAll
									pScaleXPrev = pScaleX
									pScaleYPrev = pScaleY

									' weitere Datengruppen lesen
									' Datengruppe "Add02" suchen
									Dim DataGroupStartIndex2 As Integer = -1
									For ele2 As Integer = ElementOffset + 27 To TypVal.GetUpperBound(0)
										If TypVal(ele2).TypeCode = 1000 AndAlso TypVal(ele2).Value.ToString Like "Add02 {" Then
											DataGroupStartIndex2 = ele2
											Exit For
										End If
									Next
									If DataGroupStartIndex2 > 0 Then
										' hier: Verlängerung der Bandbeschriftungsachse, Labeltype (nur 2 und 4 erlaubt)
										pPntLineRasterXShow = CShort(TypVal(DataGroupStartIndex2 + 1).Value) = 1
										' The raster flags count only exactly 1 as on, unlike the
										' >= 1 test in the fixed block.
										pPntLineRasterYShow = CShort(TypVal(DataGroupStartIndex2 + 2).Value) = 1
										pBandLabelType = TypVal(DataGroupStartIndex2 + 3).Value
										PntLineRasterXCUT = TypVal(DataGroupStartIndex2 + 4).Value
										pBandPntBlockNameLTG = TypVal(DataGroupStartIndex2 + 5).Value.ToString
										pBandPntBlockNameINTERVAL = TypVal(DataGroupStartIndex2 + 6).Value.ToString
										pPntTextScaleLTG = TypVal(DataGroupStartIndex2 + 7).Value
									Else
										pPntLineRasterXShow = My.Settings.HMapPro_PntLineRasterXShow
										pPntLineRasterYShow = My.Settings.HMapPro_PntLineRasterYShow
										pBandLabelType = My.Settings.HMapPro_BandLabelType
										PntLineRasterXCUT = My.Settings.HMapPro_PntLineRasterX_CUT
										pBandPntBlockNameLTG = My.Settings.HMapPro_AxisPntXBlockName2
										pBandPntBlockNameINTERVAL = My.Settings.HMapPro_AxisPntXBlockNameINTERVAL
									End If

									' Datengruppe "Add03" suchen
									Dim DataGroupStartIndex3 As Integer = -1
									For ele3 As Integer = ElementOffset + 27 To TypVal.GetUpperBound(0)
										If TypVal(ele3).TypeCode = 1000 AndAlso TypVal(ele3).Value.ToString Like "Add03 {" Then
											DataGroupStartIndex3 = ele3
											Exit For
										End If
									Next
									' Without Add03, the section point settings come from
									' My.Settings. An empty block name or layer filter there means
									' no section points are evaluated.
									If DataGroupStartIndex3 > 0 Then
										' Schnittpunkte aus DGM/LageP
										pSectionPoint_AddDistY = TypVal(DataGroupStartIndex3 + 1).Value
										pSectionPoint_BlockName = TypVal(DataGroupStartIndex3 + 2).Value.ToString
										pSectionPoint_BlockPosition = TypVal(DataGroupStartIndex3 + 3).Value
										pSectionPoint_SourceCurveLayer = TypVal(DataGroupStartIndex3 + 4).Value.ToString
									Else
										pSectionPoint_AddDistY = My.Settings.HMapPro_SectionPoint_AddDistY
										pSectionPoint_BlockName = My.Settings.HMapPro_SectionPoint_BlockName
										pSectionPoint_BlockPosition = My.Settings.HMapPro_SectionPoint_BlockPosition
										pSectionPoint_SourceCurveLayer = My.Settings.HMapPro_SectionPoint_SourceCurveLayer
									End If
									' ------------- Ende TypeSpecific -------------------------------------------------------

									CacheValuesOK = True
									Getcachedata = True

									' The loop stops at the first header that parses completely.
									Exit For
								Catch exI As Exception
									' The failure is only reported. The loop goes on through the
									' later XData entries, and the result stays False unless a
									' later matching header parses.
									MessageAdd("Daten der Profillinie nicht konsistent, Detailinformation-Abrufen wurde abgebrochen " &
											   "(ProfilID: '" & Key & "', Element-Handle: '" & Hex(pProfileLineObjID.Handle.Value) & "')",
											   "TORTERIO.HMap.HMapObjects.HMapProfile.getCacheData", exI)
								End Try
							End If
						Next
					End If
				End If
			End If

		End Function

		''' <summary>
		''' Returns True without writing anything when DoUpdateGeom is False. Otherwise it needs a
		''' valid axis and base geometry, replaces the slave objects and writes the XData. Each
		''' failure adds a message and returns False.
		''' </summary>
		Public Overridable Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean, ByVal DoUpdateGeom As Boolean) As Boolean
			saveCacheData = True

			If DoUpdateGeom Then
				If pAchseObjID.IsValid Then
					If getAllBaseGeom(TrAct, AcadDoc, ReInit) Then ' nötig ?
						' -999 marks an automatic base height. It is resolved here, before
						' getProfileExtents is called.
						If BaseHeight = -999 Then
							BaseHeight = getBaseHeightAuto()
						End If
						Dim ProfExtends() As Double = getProfileExtents()

						' *** echo: bei Daten von .SetXdata überschreiben ! ohne dies mehrfache XData-Einträge nach jeder Achsveränderung !
						' alle bestehenden Slavekinder erstmal löschen
						deleteSlaveObjects(TrAct, AcadDoc)
						' saveCacheData2 runs only after the new slaves exist, so it tags the new
						' objects. If the profile line ID is invalid, AndAlso skips the write and
						' the save fails.
						If createSlaveObjects(TrAct, AcadDoc, ProfExtends) Then
							' try to store master data
							If pProfileLineObjID.IsValid AndAlso saveCacheData2(TrAct, AcadDoc) Then
								' alles klar
							Else
								MessageAdd("Es konnten keine Profilelemente generiert werden", "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData")
								saveCacheData = False
							End If
						Else
							MessageAdd("Es konnten keine Profilelemente generiert werden", "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData")
							saveCacheData = False
						End If
					Else
						MessageAdd("Es konnten keine Höheninformationen errechnet werden", "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData")
						saveCacheData = False
					End If
				Else
					MessageAdd("Achselement nicht vorhanden", "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData")
					saveCacheData = False
				End If
			End If
		End Function

		''' <summary>
		''' Writes XData in two forms. Dependent entities get a 3-entry owner tag: 1001 app name
		''' equal to Key, 1071 entity kind, and 1070 role 1 or 2. The profile line gets the 53-entry
		''' detail record. Returns False if any write throws, and entities tagged before the
		''' exception keep their tags.
		''' </summary>
		Friend Function saveCacheData2(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
			saveCacheData2 = True

			Try
				Dim RegAppIDNames(2) As Short ' Arraygröße = Anzahl der Daten-Records (immer Länge "Dim-1")
				Dim DxfData(2) As Object
				Dim SlaveOwnerKeyStr As String = Key

				' Slave-Objekte ausgeben
				If Not pSlaveObjectIDs Is Nothing AndAlso pSlaveObjectIDs.Count > 0 Then
					' Slave geometry gets role 2, the same as the profile line.
					RegAppIDNames(0) = 1001
					DxfData(0) = SlaveOwnerKeyStr
					RegAppIDNames(1) = 1071
					DxfData(1) = ProfEntityType.SubEnt
					RegAppIDNames(2) = 1070
					DxfData(2) = 2

					For Each SlaveObjID As ObjectId In pSlaveObjectIDs
						CType(getObjectByObjectID(TrAct, SlaveObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(RegAppIDNames, DxfData)
					Next
				End If

				' Punkt-Symbole ausgeben
				If Not pStations Is Nothing AndAlso pStations.Count > 0 Then
					RegAppIDNames(0) = 1001
					DxfData(0) = SlaveOwnerKeyStr
					RegAppIDNames(1) = 1071
					DxfData(1) = ProfEntityType.Punkt
					RegAppIDNames(2) = 1070
					DxfData(2) = 2
					' Keyed by 'TORTERIOKey_' plus the handle, so a DGM object shared by several
					' stations is tagged only once.
					Dim PntList As New Collection

					' Punkt-Symbole ausgeben
					For Each StPnt As HMapProfilePoint In pStations.Values
						Select Case StPnt.PntType
							' wegen Linientypen und altern DGM-Objekten kann 1 ProfPnt 2 Objekte / -linien enthalten, die ausgegeben werden wollen
							Case ProfEntityType.Dgm
								If StPnt.DgmHandleStr.Length > 0 AndAlso Not PntList.Contains("TORTERIOKey_" & StPnt.DgmHandleStr) AndAlso StPnt.DgmObjID.IsValid Then
									' Each case sets slots 1 and 2 again because an earlier
									' station may have changed them. For example, a Dgm station
									' after a Punkt station would otherwise keep role 1 instead of
									' 2.
									RegAppIDNames(1) = 1071
									DxfData(1) = ProfEntityType.Dgm
									RegAppIDNames(2) = 1070
									DxfData(2) = 2

									CType(getObjectByObjectID(TrAct, StPnt.DgmObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(RegAppIDNames, DxfData)
									PntList.Add("TORTERIOKey_" & StPnt.DgmHandleStr, "TORTERIOKey_" & StPnt.DgmHandleStr)
								End If
							Case ProfEntityType.Punkt
								If StPnt.BlockObjID.IsValid Then
									RegAppIDNames(1) = 1071
									DxfData(1) = ProfEntityType.Punkt
									RegAppIDNames(2) = 1070
									' Station blocks and cutting curves get role 1.
									DxfData(2) = 1
									CType(getObjectByObjectID(TrAct, StPnt.BlockObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(RegAppIDNames, DxfData)
								End If
							Case ProfEntityType.CuttingCurve
								If StPnt.CurveID.IsValid Then
									RegAppIDNames(1) = 1071
									DxfData(1) = ProfEntityType.CuttingCurve
									RegAppIDNames(2) = 1070
									DxfData(2) = 1
									CType(getObjectByObjectID(TrAct, StPnt.CurveID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(RegAppIDNames, DxfData)
								End If
						End Select
					Next
				End If

				' Achs-Polyline ausgeben
				RegAppIDNames(0) = 1001
				' The axis is tagged under the same profile key with role 1.
				DxfData(0) = SlaveOwnerKeyStr
				RegAppIDNames(1) = 1071
				DxfData(1) = ProfEntityType.Achse
				RegAppIDNames(2) = 1070
				DxfData(2) = 1
				CType(getObjectByObjectID(TrAct, pAchseObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(RegAppIDNames, DxfData)

				' Profil-Linie ausgeben
				RegAppIDNames(0) = 1001
				DxfData(0) = SlaveOwnerKeyStr
				RegAppIDNames(1) = 1071
				DxfData(1) = ProfEntityType.ProfilLine
				RegAppIDNames(2) = 1070
				DxfData(2) = 2  ' Profillinien als Slave-Geo-Objekte... 2 = vollwertiges Obj , 1 = nur Pursuit-Marker
				CType(getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(RegAppIDNames, DxfData)

				' Detail-Profildaten ausgeben
				Dim RegAppIDNames0(52) As Short
				Dim DxfData0(52) As Object
				' Subclasses write the header 'HMapProS'. For types other than HMapProfile,
				' getCacheData matches headers through ObjectName2 instead.
				If Me.GetType.Equals(GetType(HMapProfile)) Then
					RegAppIDNames0(0) = 1001
					DxfData0(0) = "HMapProf"
				Else
					RegAppIDNames0(0) = 1001
					DxfData0(0) = "HMapProS"
				End If
				RegAppIDNames0(1) = 1000
				DxfData0(1) = Hex(pAchseObjID.Handle.Value) ' wenn Objekt geändert wird, das zugrundeliegende (quasi als "Lineage") speichern um später Abhängigkeiten erkennen zu können
				RegAppIDNames0(2) = 1040
				DxfData0(2) = InsPnt.X
				RegAppIDNames0(3) = 1040
				DxfData0(3) = InsPnt.Y
				RegAppIDNames0(4) = 1040
				DxfData0(4) = InsPnt.Z
				RegAppIDNames0(5) = 1040
				DxfData0(5) = ScaleAll
				RegAppIDNames0(6) = 1040
				DxfData0(6) = BaseHeight
				RegAppIDNames0(7) = 1040
				DxfData0(7) = StationBaseOffset
				RegAppIDNames0(8) = 1040
				DxfData0(8) = ScaleX
				RegAppIDNames0(9) = 1040
				DxfData0(9) = ScaleY
				RegAppIDNames0(10) = 1040
				DxfData0(10) = TicsXInterval
				RegAppIDNames0(11) = 1040
				DxfData0(11) = TicsYInterval
				' Slots 12 and 13 both hold AxisLineShow, and slot 17 repeats AxisTextXScale.
				' getCacheData reads slots 12, 14 and 15 for these values.
				RegAppIDNames0(12) = 1070
				DxfData0(12) = CShort(IIf(AxisLineShow, 1, 0))
				RegAppIDNames0(13) = 1070
				DxfData0(13) = CShort(IIf(AxisLineShow, 1, 0))
				RegAppIDNames0(14) = 1040
				DxfData0(14) = AxisTextXScale
				RegAppIDNames0(15) = 1040
				DxfData0(15) = AxisTextYScale
				RegAppIDNames0(16) = 1040
				DxfData0(16) = PntTextScale
				RegAppIDNames0(17) = 1040
				DxfData0(17) = AxisTextXScale
				RegAppIDNames0(18) = 1070
				DxfData0(18) = CShort(IIf(PntLineXShow, 1, 0))
				RegAppIDNames0(19) = 1070
				DxfData0(19) = CShort(IIf(PntLineYShow, 1, 0))
				RegAppIDNames0(20) = 1000
				DxfData0(20) = IIf(PntSymbDraw, "TRUE", "FALSE").ToString
				RegAppIDNames0(21) = 1070
				DxfData0(21) = CShort(IIf(BlRefShow, 1, 0))
				RegAppIDNames0(22) = 1000
				DxfData0(22) = "" 'BlRefLAY
				RegAppIDNames0(23) = 1000
				DxfData0(23) = "" 'BlRefBLN
				RegAppIDNames0(24) = 1000
				DxfData0(24) = BlRefTEXT1
				RegAppIDNames0(25) = 1000
				DxfData0(25) = BlRefTEXT2

				' addOn
				RegAppIDNames0(26) = 1070
				' Slot 26 (-1) and 'DefaultEnd' close the fixed block, and getCacheData starts its
				' Add-group search at the 'DefaultEnd' slot.
				DxfData0(26) = -1
				RegAppIDNames0(27) = 1000
				DxfData0(27) = "DefaultEnd"

				RegAppIDNames0(28) = 1000
				' Empty VP and MP brace pairs are written as placeholders; getCacheData does not
				' read them.
				DxfData0(28) = "VP {"
				RegAppIDNames0(29) = 1000
				DxfData0(29) = "} VP"
				RegAppIDNames0(30) = 1000
				DxfData0(30) = "MP {"
				RegAppIDNames0(31) = 1000
				DxfData0(31) = "} MP"
				' nötig, damit beim Einlesen die Überlebensfrage nicht "Verloren" wird
				If Not TicsXShow Then DxfData0(10) = 0
				If Not TicsYShow Then DxfData0(11) = 0

				' einen neuen eigenen Abschnitt starten um nicht in die lngst vorhandenen unbekannten Abschnitte reinzukommen. Diese werden wg. Kategoriewechsel nicht eingelesen.
				' sicherer wäre es, sich nur auf Variablentypen vorhandener Daten zu beziehen (int, double, string, keine openen Objektabhängigkeiten...).

				' Add01: Profilbänder
				RegAppIDNames0(32) = 1000
				' Each group has an opening '<name> {' marker, values at fixed offsets after it,
				' and a closing '} <name>' marker. getCacheData locates only the opening marker
				' and reads values by offset from it.
				DxfData0(32) = "Add01 {"
				RegAppIDNames0(33) = 1070
				DxfData0(33) = pProfileIndex ' ProfileID / Index als 1. Parameter der Bandeigenschaften

				RegAppIDNames0(34) = 1040
				DxfData0(34) = pBandOffset
				RegAppIDNames0(35) = 1000
				DxfData0(35) = pBandBaseBlockName
				RegAppIDNames0(36) = 1000
				DxfData0(36) = pBandPntBlockNameDGM
				RegAppIDNames0(37) = 1000
				DxfData0(37) = "} Add01"

				' Add02: Profilbänder + Profile
				RegAppIDNames0(38) = 1000
				DxfData0(38) = "Add02 {"
				RegAppIDNames0(39) = 1070
				DxfData0(39) = CShort(IIf(pPntLineRasterXShow, 1, 0))
				RegAppIDNames0(40) = 1070
				DxfData0(40) = CShort(IIf(pPntLineRasterYShow, 1, 0))
				RegAppIDNames0(41) = 1070
				DxfData0(41) = pBandLabelType
				RegAppIDNames0(42) = 1040
				DxfData0(42) = pPntLineRasterXCUT
				RegAppIDNames0(43) = 1000
				DxfData0(43) = pBandPntBlockNameLTG
				RegAppIDNames0(44) = 1000
				DxfData0(44) = pBandPntBlockNameINTERVAL
				RegAppIDNames0(45) = 1040
				DxfData0(45) = pPntTextScaleLTG
				RegAppIDNames0(46) = 1000
				DxfData0(46) = "} Add02"

				' Add03: Profile: Schnittpunkte aus DGM/LageP
				RegAppIDNames0(47) = 1000
				DxfData0(47) = "Add03 {"
				RegAppIDNames0(48) = 1040
				DxfData0(48) = HMapPro_SectionPoint_AddDistY
				RegAppIDNames0(49) = 1000
				DxfData0(49) = HMapPro_SectionPoint_BlockName
				RegAppIDNames0(50) = 1070
				DxfData0(50) = CType(HMapPro_SectionPoint_BlockPosition, Short)
				RegAppIDNames0(51) = 1000
				DxfData0(51) = HMapPro_SectionPoint_SourceCurveLayer
				RegAppIDNames0(52) = 1000
				DxfData0(52) = "} Add03"

				' The line is opened for write again to set the layer and the detail XData. That
				' XData uses the 'HMapProf' or 'HMapProS' app name, separate from the owner tag
				' written under the profile key above.
				Dim ProfileLine As Entity = getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForWrite)

				' zugehörigen Layer der Polylinie setzen (Attributierung)
				If Not ProfileLine.Layer.ToUpper = pProfileLayer.ToUpper Then
					Dim NewLayerObjeID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, pProfileLayer)
					If NewLayerObjeID.IsValid Then
						ProfileLine.LayerId = NewLayerObjeID
					End If
				End If

				CType(ProfileLine.AcadObject, AcadEntity).SetXData(RegAppIDNames0, DxfData0)
			Catch ex As Exception
				MessageAdd("Schreiben der Profil-Detailinformation wurde abgebrochen (ProfilID: '" & Key & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData2", ex)
				saveCacheData2 = False
			End Try

		End Function


	End Class


End Class
