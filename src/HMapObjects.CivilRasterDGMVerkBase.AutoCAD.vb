' Adds AutoCAD-side members to four nested classes of HMapObjects: a section line, a section view,
' a raster terrain model and the abstract base for traffic elements. The property setters check
' their input, report rejected values in a message box and keep the old value. The getCacheData
' methods load the private fields from the drawing, and the saveCacheData methods write them back.
' Section line and section view do this through AcadVersionSpecific helpers, and the raster model
' does it through a TORTERIODgmRaster object. A traffic element first collects its entity IDs
' through getAllGeom. It then reads its type values from extended entity data at fixed offsets
' after an "HMapSig" marker.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIOAcxxConn = TORTERIO.TORTERIOAcadConn
Imports Acxx = Autodesk.AutoCAD.Interop
Imports AcCommon = Autodesk.AutoCAD.Interop.Common
Imports Acx = Autodesk.AutoCAD.DatabaseServices

Partial Public Class HMapObjects

    ''' <summary>
    ''' Querprofil-Plan im Hmap
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class HMapCivilSectionLine
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' Saves the base-class data in the active transaction first, then passes only the name and
        ''' the two style names to the version-specific helper. The helper's Boolean result is
        ''' stored in CacheValuesOK and also returned, so callers can check either one.
        ''' </summary>
        Public Overloads Function saveCacheData(ByRef TrAct As Acx.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            MyBase.saveCacheData(TrAct)
            CacheValuesOK = AcadVersionSpecific.saveHMapObjCacheData_HMapSectionLine(TrAct, AcadDoc, ObjID, pName, pSectionLineStyleName, pSectionLineLabelStyleName)
            Return CacheValuesOK
        End Function

    End Class


    ''' <summary>
    ''' Querprofil-Plan im Hmap, enthält Grundinformationen das jeweilige Diagramm betreffend
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class HMapCivilSectionView
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' Only hands finalisation on to the base class's myFinalize.
        ''' </summary>
        Public Overloads Sub myFinalizes()
            MyBase.myFinalize()
        End Sub

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Name")>
        <System.ComponentModel.Description("Name")>
        <System.ComponentModel.Category("allgemein")>
        Public Property Name() As String
            Get
                Return pName
            End Get

            Set(ByVal value As String)
                ' The value is trimmed before it is checked and stored, so "  A  " becomes "A".
                ' Whitespace alone gives length zero and is refused with a message.
                If value.Trim.Length > 0 Then
                    pName = value.Trim
                    ' isChanged is raised only when a value is accepted; a refused input leaves
                    ' both pName and the flag as they were.
                    isChanged = True
                Else
                    MsgBox("Wert muss zumindest ein Zeichen lang sein", MsgBoxStyle.Information, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shows the inherited layer name in the property grid by marking it Browsable. Get and Set
        ''' pass straight through to the base property without any checks of their own.
        ''' </summary>
        <System.ComponentModel.Browsable(True)>
        Public Overloads Property LayerName() As String
            Get
                Return MyBase.LayerName
            End Get

            Set(ByVal value As String)
                MyBase.LayerName = value
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Ueberhoehungsfaktor")>
        <System.ComponentModel.Description("Überhöhung des Diagramms (vertikaler Skalierfaktor)")>
        <System.ComponentModel.Category("allgemein")>
        Public Property VertScale() As Double
            Get
                Return pVertScale
            End Get

            Set(ByVal value As Double)
                ' Zero and negative factors are refused. For example, 10 is stored, while 0 or -1
                ' only shows the hint and keeps the previous factor.
                If value > 0 Then
                    pVertScale = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.Information, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The four grid-interval properties all follow the same rule: a value must be strictly
        ''' greater than zero, and an accepted value raises isChanged. They are saved together with
        ''' pStyleName, which is why their descriptions warn that the change applies to the whole
        ''' style.
        ''' </summary>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Rasterinterval: Höhe Hauptlinien")>
        <System.ComponentModel.Description("Rasterabstand für Höhe - Hauptrasterlinien" & vbCrLf &
                                                "VORSICHT: Stilbezogen, ändert alle Querprofilpläne mit diesem Stil")>
        <System.ComponentModel.Category("STIL-Eigenschaften")>
        Public Property LeftAxisIntervalMain() As Double
            Get
                Return pLeftAxisIntervalMain
            End Get

            Set(ByVal value As Double)
                If value > 0 Then
                    pLeftAxisIntervalMain = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.Information, "HMap - Hinweis")
                End If
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Rasterinterval: Höhe Nebenlinien")>
        <System.ComponentModel.Description("Rasterabstand für Höhe - Nebenrasterlinien" & vbCrLf &
                                                "VORSICHT: Stilbezogen, ändert alle Querprofilpläne mit diesem Stil")>
        <System.ComponentModel.Category("STIL-Eigenschaften")>
        Public Property LeftAxisIntervalSub() As Double
            Get
                Return pLeftAxisIntervalSub
            End Get

            Set(ByVal value As Double)
                If value > 0 Then
                    pLeftAxisIntervalSub = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.Information, "HMap - Hinweis")
                End If
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Rasterinterval: Stationierung Hauptlinien")>
        <System.ComponentModel.Description("Rasterabstand für Stationierung - Hauptrasterlinien" & vbCrLf &
                                                "VORSICHT: Stilbezogen, ändert alle Querprofilpläne mit diesem Stil")>
        <System.ComponentModel.Category("STIL-Eigenschaften")>
        Public Property BottomAxisIntervalMain() As Double
            Get
                Return pBottomAxisIntervalMain
            End Get

            Set(ByVal value As Double)
                If value > 0 Then
                    pBottomAxisIntervalMain = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.Information, "HMap - Hinweis")
                End If
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Rasterinterval: Stationierung Nebenlinien")>
        <System.ComponentModel.Description("Rasterabstand für Stationierung - Nebenrasterlinien" & vbCrLf &
                                                "VORSICHT: Stilbezogen, ändert alle Querprofilpläne mit diesem Stil")>
        <System.ComponentModel.Category("STIL-Eigenschaften")>
        Public Property BottomAxisIntervalSub() As Double
            Get
                Return pBottomAxisIntervalSub
            End Get

            Set(ByVal value As Double)
                If value > 0 Then
                    pBottomAxisIntervalSub = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.Information, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Accepts any string without checks. The list of available styles is loaded into
        ''' pStyleNameList by getCacheData and is not consulted here.
        ''' </summary>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Stil")>
        <System.ComponentModel.Description("Darstellungsstil fuer Profil")>
        <System.ComponentModel.Category("STIL")>
        Public Property StyleName() As String
            Get
                Return pStyleName
            End Get

            Set(ByVal value As String)
                pStyleName = value
            End Set
        End Property

        ''' <summary>
        ''' Lets the base class load its data first, then gives ObjID and all display fields, plus
        ''' pStyleNameList, to the version-specific reader. Only the helper's result decides
        ''' CacheValuesOK. The transaction and document are not passed on to that reader.
        ''' </summary>
        Public Overloads Function getCacheData(ByRef TrAct As Acx.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            MyBase.getCacheData(TrAct)
            CacheValuesOK = AcadVersionSpecific.getHMapObjCacheData_HMapSectionView(ObjID, pName, pVertScale, pLeftAxisIntervalMain, pLeftAxisIntervalSub, pBottomAxisIntervalMain, pBottomAxisIntervalSub, pStyleName, pStyleNameList)
            Return CacheValuesOK
        End Function

        ''' <summary>
        ''' Writes the same set of fields that getCacheData reads, except the style list, after the
        ''' base data has been saved in the same transaction.
        ''' </summary>
        Public Overloads Function saveCacheData(ByRef TrAct As Acx.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            MyBase.saveCacheData(TrAct)
            CacheValuesOK = AcadVersionSpecific.saveHMapObjCacheData_HMapSectionView(TrAct, AcadDoc, ObjID, pName, pVertScale, pLeftAxisIntervalMain, pLeftAxisIntervalSub, pBottomAxisIntervalMain, pBottomAxisIntervalSub, pStyleName)
            Return CacheValuesOK
        End Function

    End Class
    ''' <summary>
    ''' Raster-Dgm im Hmap, enthält Grundinformationen für die Darstellung der einzelnen Objekte, welche auf der Kopie von Daten aus dem TORTERIOAcadConn-Projekt basiert
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class HMapRasterDGM
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' Hands finalisation on to the base class only.
        ''' </summary>
        Public Overloads Sub myFinalizes()
            MyBase.myFinalize()
        End Sub
#Region "Eigenschaften in PropertyGrid, nicht weiter klassifiziert siehe TORTERIOAcadConn.TORTERIODgmRaster"

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Rasterweite")>
        <System.ComponentModel.Description("Rasterweite / Abstand (Achtung, je kleiner dieser Abstand, umso mehr Speicher und Performance wird benötigt." & vbCrLf &
                                                 "Beginnen mit einem größeren Wert und erst am Ende auf feiner stellen ist empfohlen.")>
        <System.ComponentModel.Category("HMapRasterDgm-Anzeige")>
        Public Shadows Property RasterDist As Double
            Get
                Return pRasterDist
            End Get
            Set(value As Double)
                ' Zero and negative grid widths are refused with a message and the old width is
                ' kept. Smaller positive widths are accepted without any lower limit.
                If value <= 0.0 Then
                    MsgBox("Wert für 'Rasterweite' muss > 0.0 sein")
                Else
                    pRasterDist = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The angle is stored without any range check, so values above 360 or below 0 pass through
        ''' unchanged to the raster object on save.
        ''' </summary>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Rasterwinkel")>
        <System.ComponentModel.Description("Winkel des Rasters (basierend auf 90° für rechter Winkel)")>
        <System.ComponentModel.Category("HMapRasterDgm-Anzeige")>
        Public Shadows Property GridAng360 As Double ' Raster-Winkel (zu aktueller Sicht)
            Get
                Return pRasterAng360
            End Get
            Set(value As Double)
                pRasterAng360 = value
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Dreiecke anzeigen")>
        <System.ComponentModel.Description("DGM Dreiecke anzeigen")>
        <System.ComponentModel.Category("HMapRasterDgm-Anzeige")>
        Public Shadows Property TriangleShow As Boolean
            Get
                Return pTriangleShow
            End Get
            Set(value As Boolean)
                pTriangleShow = value
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Höhenlinien anzeigen")>
        <System.ComponentModel.Description("DGM Höhenlinien anzeigen")>
        <System.ComponentModel.Category("HMapRasterDgm-Anzeige")>
        Public Shadows Property ContourShow As Boolean
            Get
                Return pContourShow
            End Get
            Set(value As Boolean)
                pContourShow = value
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Höhenlinien Hauptintervall")>
        <System.ComponentModel.Description("DGM Höhenlinien Hauptintervall")>
        <System.ComponentModel.Category("HMapRasterDgm-Anzeige")>
        Public Shadows Property ContourDistMjr As Double
            Get
                Return pContourDistMjr
            End Get
            Set(value As Double)
                ' Keeps the major contour interval a whole multiple of the minor one. Example:
                ' major 5, minor 1 gives an old ratio of 5. Setting major to 2.5 fails the
                ' multiple test (2500000 Mod 1000000 = 500000), so minor becomes 2.5 / 5 = 0.5.
                ' Setting major to 10 passes, and minor stays 1. Setting the current value again
                ' does nothing.
                If value <= 0.0 Then
                    MsgBox("Wert für 'Höhenlinien Hauptintervall' muss > 0.0 sein")
                Else
                    If value <> pContourDistMjr Then
                        ' The ratio must be taken before pContourDistMjr is overwritten, because
                        ' it describes the old pair. Math.Round uses banker's rounding by default,
                        ' so a ratio of 2.5 becomes 2.
                        Dim zahlproportionOld As Double = Math.Round(pContourDistMjr / pContourDistMnr)

                        pContourDistMjr = value
                        If Not contIntervalValid(pContourDistMjr, pContourDistMnr) Then
                            If zahlproportionOld > 1 Then ' können wir das berücksichtigen
                                ' Assigning through the ContourDistMnr property, not the field,
                                ' means the positivity check applies. Rounding to 8 decimals
                                ' matches the precision used by contIntervalValid.
                                ContourDistMnr = Math.Round(pContourDistMjr / zahlproportionOld, 8)
                            Else
                                ' If the old ratio was 1 or less, for example major equal to
                                ' minor, the minor interval falls back to a fifth of the new major
                                ' interval.
                                ContourDistMnr = Math.Round(pContourDistMjr / 5, 8)
                            End If
                        End If
                    End If
                End If
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Höhenlinien Nebenintervall")>
        <System.ComponentModel.Description("DGM Höhenlinien Nebenintervall")>
        <System.ComponentModel.Category("HMapRasterDgm-Anzeige")>
        Public Shadows Property ContourDistMnr As Double
            Get
                Return pContourDistMnr
            End Get
            Set(value As Double)
                ' The minor interval is only checked for being positive. The multiple rule is
                ' enforced only when the major interval changes, so setting the minor interval
                ' alone can leave a pair that fails contIntervalValid.
                If value <= 0.0 Then
                    MsgBox("Wert für 'Höhenlinien Nebenintervall' muss > 0.0 sein")
                Else
                    pContourDistMnr = value
                End If
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Raster glätten")>
        <System.ComponentModel.Description("Raster glätten (vermeidet harte Kanten, weicht damit etwas von Quelldaten ab)")>
        <System.ComponentModel.Category("HMapRasterDgm-Anzeige")>
        Public Shadows Property Smoothing As Boolean
            Get
                Return pSmoothing
            End Get
            Set(value As Boolean)
                pSmoothing = value
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Farbverlauf")>
        <System.ComponentModel.Description("Farbverlauf Z-Werte")>
        <System.ComponentModel.Category("HMapRasterDgm-Anzeige")>
        Public Shadows Property ColorShow As Boolean
            Get
                Return pColorShow
            End Get
            Set(value As Boolean)
                pColorShow = value
            End Set
        End Property

        ''' <summary>
        ''' Color1 is the low end of the gradient and maps to GridColorMin on load and save; Color2
        ''' maps to GridColorMax.
        ''' </summary>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Farbverlauf Farbe 1")>
        <System.ComponentModel.Description("Farbverlauf Farbe 1 (unten)")>
        <System.ComponentModel.Category("HMapRasterDgm-Anzeige")>
        Public Shadows Property Color1 As System.Drawing.Color
            Get
                Return pColor1
            End Get
            Set(value As System.Drawing.Color)
                pColor1 = value
            End Set
        End Property

        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DisplayName("Farbverlauf Farbe 2")>
        <System.ComponentModel.Description("Farbverlauf Farbe 2 (oben)")>
        <System.ComponentModel.Category("HMapRasterDgm-Anzeige")>
        Public Shadows Property Color2 As System.Drawing.Color
            Get
                Return pColor2
            End Get
            Set(value As System.Drawing.Color)
                pColor2 = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Opens the raster object for ObjID in the given transaction and copies its settings into
        ''' the fields. It returns True only when all the copies succeed. Unlike the other classes
        ''' here, it reads nothing through the base class, and the result is not stored in
        ''' CacheValuesOK.
        ''' </summary>
        Public Overloads Function getCacheData(ByRef TrAct As Acx.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            getCacheData = False

            Try
                ' Dom-Element
                Dim dgmRaster = New TORTERIOAcadConn.TORTERIODgmRaster(TrAct, ObjID)

                If Not dgmRaster Is Nothing Then
                    ' pDgmRaster keeps a reference to the raster object that the fields were read
                    ' from.
                    pDgmRaster = dgmRaster
                    ' Dom Werte
                    pRasterDist = pDgmRaster.GridSize()
                    pRasterAng360 = pDgmRaster.AngDegree

                    pTriangleShow = pDgmRaster.ShowTriang()
                    pContourShow = pDgmRaster.ShowContour()
                    ' The values go straight into the fields, bypassing the property setters. A
                    ' stored pair whose major interval is not a multiple of the minor one is
                    ' therefore loaded as it is, without adjustment.
                    pContourDistMnr = pDgmRaster.ContourDistMnr()
                    pContourDistMjr = pDgmRaster.ContourDistMjr()
                    pSmoothing = pDgmRaster.DGMSmoothing()

                    pColorShow = pDgmRaster.ShowColors()
                    pColor1 = pDgmRaster.GridColorMin()
                    pColor2 = pDgmRaster.GridColorMax()

                    getCacheData = True
                Else
                    pDgmRaster = Nothing
                    getCacheData = False
                End If

            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler bei der Abfrage der DGM-Daten")
                getCacheData = False
            End Try

        End Function

        ''' <summary>
        ''' Saves the base data first, then opens the raster object with an extra True argument and
        ''' writes every display field back to it. The result starts as True and is never set to
        ''' False, so callers cannot tell from it whether anything was written.
        ''' </summary>
        Public Overloads Function saveCacheData(ByRef TrAct As Acx.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            saveCacheData = True
            MyBase.saveCacheData(TrAct)
            Dim dgmRaster = New TORTERIOAcadConn.TORTERIODgmRaster(TrAct, ObjID, True)
            If Not dgmRaster Is Nothing Then
                dgmRaster.GridSize = pRasterDist
                dgmRaster.AngDegree = pRasterAng360

                dgmRaster.ShowTriang = pTriangleShow
                dgmRaster.ShowContour = pContourShow
                ' The two contour intervals are written together as one array, major at index 0
                ' and minor at index 1. On load they are read through separate getters.
                dgmRaster.ContourDistALL = New Double() {pContourDistMjr, pContourDistMnr}
                dgmRaster.DGMSmoothing = pSmoothing

                dgmRaster.ShowColors = pColorShow
                dgmRaster.GridColorMin = pColor1
                dgmRaster.GridColorMax = pColor2

                ' Multithreading is switched on at every save, whatever it was set to before.
                dgmRaster.Multithreading = True
                saveCacheData = True
            End If
        End Function

        Public Function savePropertiesAsDefaults() As Boolean
            savePropertiesAsDefaults = False
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("SaveAsDefaults not implemented yet")
        End Function

        ''' <summary>
        ''' Tests whether the major interval is a whole multiple of the minor one. Both values are
        ''' rounded to 8 decimals, then scaled by 1,000,000 so that values with up to six decimals
        ''' become whole numbers before the Double Mod. Example: 2.5 and 0.5 give 2500000 Mod 500000
        ''' = 0, so True; 1 and 0.3 leave 100000, so False. A minor value of 0 makes Mod return NaN,
        ''' so the test gives False.
        ''' </summary>
        Private Function contIntervalValid(ByVal MjrInterval As Double, ByVal MnrInterval As Double) As Boolean
            ' ist MjrInterval teilbar durch MnrInterval
            MjrInterval = Math.Round(MjrInterval, 8)
            MnrInterval = Math.Round(MnrInterval, 8)

            MjrInterval = MjrInterval * 1000000
            MnrInterval = MnrInterval * 1000000

            Return (MjrInterval Mod MnrInterval) = 0
        End Function

    End Class

    ''' <summary>
    ''' Basis-Klasse für alle Verkehrs-Elemente
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public MustInherit Class HMapVerkBase
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' Default type IDs. A record too short for the extended block in getCacheData leaves them
        ''' at these values.
        ''' </summary>
        Protected pTypeID2 As Int16 = 2001
        Protected pTypeID3 As Int16 = 2001
        Protected pTypeID4 As Int16 = 2001
        Protected pTypeID5 As Int16 = 2001

        ''' <summary>
        ''' Default geometry spacing and count. They are replaced only when the record holds at
        ''' least 20 entries after the marker.
        ''' </summary>
        Protected pTypeGeomDist1 As Double = 5.0
        Protected pTypeGeomCount As Int16 = 0

        ''' <summary>
        ''' Defaults for placing the number block: no extra rotation, scale 1 and no offset. They
        ''' are replaced only when the record reaches 28 entries after the marker.
        ''' </summary>
        Protected pTypePlatzNummerInsAngleRelative As Double = 0.0
        Protected pTypePlatzNummerBlockScale As Double = 1.0
        Protected pTypePlatzNummerBlockMoveX As Double = 0.0
        Protected pTypePlatzNummerBlockMoveY As Double = 0.0

        ''' <summary>
        ''' Scale for the count block. It is replaced only by a record of at least 40 entries after
        ''' the marker.
        ''' </summary>
        Protected pTypePlatzAnzahlBlockScale As Double = 1.0

        ''' <summary>
        ''' Passes the parent type, object ID and key straight to the base constructor. Key later
        ''' serves as the extended-data application name in getAllGeom.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type, ByRef ObjID As Acx.ObjectId, ByVal Key As String)
            MyBase.New(ParentClassType, ObjID, Key)
        End Sub

        Public Overloads Sub myFinalize()
            MyBase.myFinalize()
        End Sub

        ''' <summary>
        ''' Collects the drawing entities that belong to this element by selecting everything whose
        ''' extended data is registered under Key. Each entity is sorted by a code stored next to
        ''' its Key entry. An empty or missing Key returns False without touching the drawing.
        ''' Without ReInit, IDs that are already cached are reused.
        ''' </summary>
        Public Overloads Function getAllGeom(ByRef TrAct As Acx.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal ReInit As Boolean) As Boolean
            getAllGeom = False
            Dim selObjs As SelectionSet
            Dim actEditor As Editor
            If Not Key Is Nothing AndAlso Key.Length > 0 Then
                Try
                    ' The cache counts as complete only with a line ID, at least one display line,
                    ' and a valid block reference. The block reference is not needed when the
                    ' object is exactly HMapVerkLinie; the exact type match excludes subclasses.
                    If Not ReInit AndAlso Not pLineObjID.IsNull AndAlso Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 AndAlso (GetType(HMapObjects.HMapVerkLinie).Equals(Me.GetType) OrElse pBlRefObjID.IsValid) Then
                        getAllGeom = True
                    Else
                        ' Element-Auflistung
                        If Not pDispLines Is Nothing AndAlso Not pDispLines.IsDisposed Then pDispLines.Dispose()
                        pDispLines = New Acx.ObjectIdCollection
                        actEditor = AcadDoc.Editor
                        selObjs = TORTERIOAcxxConn.TORTERIOAcTools.getSelectionSet_ByEEDAppName(actEditor, Key)
                        If Not selObjs Is Nothing AndAlso selObjs.GetObjectIds.Length > 0 Then
                            For Each LnObj As SelectedObject In selObjs
                                ' An exception anywhere in the scan, for example an entity without
                                ' extended data, falls to the empty Catch. It ends the scan
                                ' silently and keeps the IDs gathered so far.
                                Dim xdata() As Acx.TypedValue = TORTERIOAcxxConn.TORTERIOAcTools.getObjectByObjectID(TrAct, LnObj.ObjectId).XData.AsArray
                                Dim count As Integer = xdata.GetUpperBound(0)
                                For i As Integer = 0 To count
                                    ' Group code 1001 marks a registered application name in
                                    ' AutoCAD extended data. The entry straight after the matching
                                    ' name holds the integer that decides the entity's role.
                                    If xdata(i).TypeCode = 1001 AndAlso xdata(i).Value.ToString = Key Then
                                        ' The line, curve and block-reference codes each fill a
                                        ' single ID, so a later entity with the same code
                                        ' overwrites an earlier one. Entities with 8193 are added
                                        ' to pDispLines. Code 8449 is recognised but changes no
                                        ' field.
                                        Select Case CInt(xdata(i + 1).Value)
                                            Case 8448
                                                pLineObjID = LnObj.ObjectId
                                            Case 8449
                                            Case 8450
                                                pCurveID2 = LnObj.ObjectId
                                            Case 8451
                                                pCurveID3 = LnObj.ObjectId
                                            Case 8452
                                                pCurveID4 = LnObj.ObjectId
                                            Case 8704
                                                pBlRefObjID = LnObj.ObjectId
                                            Case 8193
                                                pDispLines.Add(LnObj.ObjectId)
                                        End Select
                                    End If
                                Next
                            Next
                        End If
                    End If
                Catch ex As Exception
                End Try

                ' Success always needs a valid line ID and at least one display line, whichever
                ' branch ran. The single-ID fields are not cleared before a rescan, so an ID from
                ' an earlier call remains when no entity carries its code.
                If pLineObjID.IsValid AndAlso Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 Then
                    getAllGeom = True
                End If
            Else
                getAllGeom = False
            End If

        End Function

        ''' <summary>
        ''' Takes the element's settings from the extended data of the first display line. The data
        ''' is a flat list: after the "HMapSig" name entry, each setting sits at a fixed offset. The
        ''' length checks let shorter records fill only their leading groups. Example: with the
        ''' marker at index 0 and 28 entries, the blocks for 20, 21 and 28 entries load, and the
        ''' Platz strings and count scale keep their previous values.
        ''' </summary>
        Public Overloads Function getCacheData(ByRef TrAct As Acx.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal ReInit As Boolean) As Boolean
            getCacheData = False
            If getAllGeom(TrAct, AcadDoc, ReInit) Then
                Dim mainEntity As Acx.DBObject = TORTERIOAcxxConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pDispLines(0))
                If Not mainEntity Is Nothing AndAlso Not mainEntity.XData Is Nothing Then
                    Dim xdata() As Acx.TypedValue = mainEntity.XData.AsArray
                    Dim count As Integer = xdata.GetUpperBound(0)
                    For i As Integer = 0 To count
                        If xdata(i).TypeCode = 1001 AndAlso xdata(i).Value.ToString = "HMapSig" Then
                            Try
                                ' zuerst die Grundwerte einlesen
                                pVerkTypeID = CType(xdata(i + 3).Value, Int16)
                                ' GetLength(0) is the total number of entries, so "at least i +
                                ' 20" guarantees that index i + 19 exists. Each later check
                                ' likewise covers the highest offset read in its block.
                                If xdata.GetLength(0) >= i + 20 Then
                                    ' Geometrie-Zusatzwerte => nur wenn alle 20 vorhanden sind
                                    pTypeID2 = CType(xdata(i + 7).Value, Int16)
                                    pTypeID3 = CType(xdata(i + 8).Value, Int16)
                                    pTypeID4 = CType(xdata(i + 9).Value, Int16)
                                    pTypeID5 = CType(xdata(i + 10).Value, Int16)
                                    pTypeShow1 = CType(xdata(i + 11).Value, Boolean)
                                    pTypeShow2 = CType(xdata(i + 12).Value, Boolean)
                                    pTypeShow3 = CType(xdata(i + 13).Value, Boolean)
                                    pTypeShow4 = CType(xdata(i + 14).Value, Boolean)
                                    pTypeShow5 = CType(xdata(i + 15).Value, Boolean)
                                    pTypeGeomDist1 = CType(xdata(i + 16).Value, Double)
                                    pTypeGeomDist2 = CType(xdata(i + 17).Value, Double)
                                    pTypeGeomCount = CType(xdata(i + 18).Value, Int16)
                                    pTypeGeomSymbol = CType(xdata(i + 19).Value, String)
                                End If
                                If xdata.GetLength(0) >= i + 21 Then
                                    pTypeGeomSymbol2 = CType(xdata(i + 20).Value, String)
                                End If
                                If xdata.GetLength(0) >= i + 28 Then
                                    pTypePlatzNummerBlock = CType(xdata(i + 21).Value, String)
                                    pTypePlatzNummerStart = CType(xdata(i + 22).Value, Integer)
                                    pTypePlatzNummerIntervall = CType(xdata(i + 23).Value, Integer)
                                    pTypePlatzNummerInsAngleRelative = CType(xdata(i + 24).Value, Double)
                                    pTypePlatzNummerBlockScale = CType(xdata(i + 25).Value, Double)
                                    pTypePlatzNummerBlockMoveX = CType(xdata(i + 26).Value, Double)
                                    pTypePlatzNummerBlockMoveY = CType(xdata(i + 27).Value, Double)
                                End If

                                ' Offsets 28 to 38 hold eleven strings for a parking-place object.
                                If xdata.GetLength(0) >= i + 39 Then
                                    ' hier haengen wir die 11 Werte fuer ein Platz-Objekt hintendran
                                    pTypePlatzKAT = CType(xdata(i + 28).Value, String)
                                    pTypePlatzBESCHRAENKUNG = CType(xdata(i + 29).Value, String)
                                    pTypePlatzBESCHRAENKUNG_ZEITEN1 = CType(xdata(i + 30).Value, String)
                                    pTypePlatzBESCHRAENKUNG_ZEITEN2 = CType(xdata(i + 31).Value, String)
                                    pTypePlatzGEBUEHRENPFLICHT = CType(xdata(i + 32).Value, String)
                                    pTypePlatzHANDYZONEN = CType(xdata(i + 33).Value, String)
                                    pTypePlatzZUSATZINFO = CType(xdata(i + 34).Value, String)
                                    pTypePlatzZUWEISUNG_PLZ = CType(xdata(i + 35).Value, String)
                                    pTypePlatzZUWEISUNG_ORT = CType(xdata(i + 36).Value, String)
                                    pTypePlatzZUWEISUNG_STR = CType(xdata(i + 37).Value, String)
                                    pTypePlatzZUWEISUNG_HNR = CType(xdata(i + 38).Value, String)
                                End If
                                If xdata.GetLength(0) >= i + 40 Then
                                    pTypePlatzAnzahlBlockScale = CType(xdata(i + 39).Value, Double)
                                End If

                                getCacheData = True
                            Catch ex As Exception
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Daten des VerkehrsObjekts nicht konsistent, Detailinformation Abrufen wurde abgebrochen (VerkehrObjID: '" + Key +
                                                           "', Element-Handle: '" + Hex(pDispLines(0).Handle.Value) + "')",
                                                           "TORTERIO.HMap.HMapObjects.HMapVerkBase.getCacheData", ex)
                                Continue For
                            End Try
                            ' The first marker that is read without error ends the search, so any
                            ' later markers are ignored.
                            Exit For
                        End If
                    Next
                End If
            ElseIf pLineObjID.IsValid AndAlso Not pLineObjID.IsErased Then
                getCacheData = getDefaults()
            End If
        End Function

    End Class

End Class
