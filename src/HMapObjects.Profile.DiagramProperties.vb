' Holds the settings of a profile diagram object and exposes them to a PropertyGrid. The
' constructor seeds the starting values. The properties carry ComponentModel attributes
' (Browsable, DisplayName, Description, Category, DefaultValue) that decide which settings the
' grid shows and how they are grouped. Setters keep the stored values in range: scales must be
' positive, text scales are clamped to zero, and block and layer names are trimmed and must not be
' blank. Most rejected input shows a message box and keeps the old value. myFinalizes releases the
' station list and the slave object ID collection before calling the base cleanup.
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports System.ComponentModel


''' <summary>
''' Diese Klasse soll ein allgemeines Diagramm Profil enthalten
''' </summary>
''' <remarks></remarks>
Partial Public Class HMapObjects

    '19-09-27 stehen lassen
    Partial Public Class HMapProfile
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' Hands out the stored SortedList itself, so callers share the same instance and any
        ''' change they make affects this profile. The list is kept in ascending order of its Double
        ''' keys, and it is Nothing after myFinalizes has run.
        ''' </summary>
        Friend ReadOnly Property Stations As System.Collections.Generic.SortedList(Of Double, HMapProfilePoint)
            Get
                Stations = pStations
            End Get
        End Property

        ''' <summary>
        ''' Passes the type on to the base constructor, then fills in the fields this class relies
        ''' on before any property is read. Boolean switches, text scales and tick intervals are not
        ''' assigned here.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
            ' Both the current base height and its "Prev" counterpart start at -999, which matches
            ' the DefaultValue attribute on BaseHeight, so a fresh object shows that value as
            ' unchanged in the grid.
            pBaseHeight = -999
            ' All three scale factors start at 1.0, so they are positive from the start; the
            ' MassstabX and MassstabY getters divide by the X and Y factors.
            pScaleAll = 1.0
            pScaleX = 1.0
            pScaleY = 1.0
            pStationBaseOffset = 0.0
            pBlRefTEXT1 = ""
            pBlRefTEXT2 = ""
            pBandOffset = 0.0
            pBandBaseBlockName = ""
            pBandPntBlockNameDGM = ""
            pBandPntBlockNameLTG = ""
            pBandPntBlockNameINTERVAL = ""
            pProfileIndex = 0
            pProfileLayer = ""
            pQuerProfilHandles = ""
            ' The "Prev" fields start with the same values as their current counterparts, so a
            ' comparison between current and previous settings on a fresh object finds no
            ' difference.
            pBaseHeightPrev = -999
            pScaleAllPrev = 1.0
            pScaleXPrev = 1.0
            pScaleYPrev = 1.0
            ' Band label type 1 matches the DefaultValue(1) declared on BandLabelType.
            pBandLabelType = 1
            pSectionPoint_AddDistY = 0.0
            pSectionPoint_BlockName = ""
            pSectionPoint_BlockPosition = 0
            pSectionPoint_SourceCurveLayer = ""
        End Sub

        ''' <summary>
        ''' Cleanup must run in this order: first the collections this class owns are released, then
        ''' the base class cleanup in myFinalize runs.
        ''' </summary>
        Public Sub myFinalizes()
            ' In a single-line If, every statement joined by a colon belongs to the condition, so
            ' each field is disposed or cleared and then set to Nothing only when it exists.
            ' Calling this twice is therefore harmless.
            If pSlaveObjectIDs IsNot Nothing Then pSlaveObjectIDs.Dispose() : pSlaveObjectIDs = Nothing
            If pStations IsNot Nothing Then pStations.Clear() : pStations = Nothing
            myFinalize()
        End Sub

#Region "Property-Werte als PROPERTYGRID FIELDS"
        '*** PropertyGrid Felder nur Basis-Parameter anzeigen

        <Browsable(False)>
        Public Overridable Property InsPnt As Point3d
            Get
                Return pInsPnt
            End Get
            Set(value As Point3d)
                pInsPnt = value
            End Set
        End Property
        ''' <summary>
        ''' The PropertyGrid uses DefaultValue to show changed values in bold and to restore a value
        ''' on Reset. It does not set the field; only the constructor does that.
        ''' </summary>
        <Browsable(True)>
        <DefaultValue(-999)>
        <DisplayName("Basishöhe")>
        <Description("Höhenangabe, welche Höhe im Diagramm-Y = 0 gelten soll")>
        <Category("HMapProfil-allgemein")>
        Public Overridable Property BaseHeight As Double
            Get
                Return pBaseHeight
            End Get
            Set(value As Double)
                ' Takes any value, including negative ones. There is no range check on the height
                ' that maps to diagram Y = 0.
                pBaseHeight = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(1.0)>
        <DisplayName("Skalierung gesamt")>
        <Description("Skalierfaktor des Diagramms im Modellbereich")>
        <Category("HMapProfil-Maßstab")>
        Public Overridable Property ScaleAll As Double
            Get
                Return pScaleAll
            End Get
            Set(value As Double)
                ' A zero or negative factor is ignored without any message, unlike MassstabX and
                ' MassstabY, which warn the user.
                If value > 0.0 Then pScaleAll = value
            End Set
        End Property
        ''' <summary>
        ''' Hidden from the grid; the user edits this factor through MassstabX, which converts
        ''' between the scale denominator and the factor.
        ''' </summary>
        <Browsable(False)>
        Public Overridable Property ScaleX As Double
            Get
                Return pScaleX
            End Get
            Set(value As Double)
                ' Non-positive values are dropped without a message. Together with the
                ' constructor, this keeps pScaleX positive on the paths shown here.
                If value > 0.0 Then pScaleX = value
            End Set
        End Property
        <Browsable(False)>
        Public Overridable Property ScaleY As Double
            Get
                Return pScaleY
            End Get
            Set(value As Double)
                If value > 0.0 Then pScaleY = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(100.0)>
        <DisplayName("Maßstab Länge")>
        <Description("Längenmaßstab 1:xxx")>
        <Category("HMapProfil-Maßstab")>
        Public Overridable Property MassstabX As Double
            Get
                ' Turns the stored factor into a scale denominator: a factor of 10 reads as 1000 /
                ' 10 = 100, i.e. 1:100, and the initial factor 1.0 reads as 1000.
                Return 1000 / pScaleX
            End Get
            Set(value As Double)
                If value > 0 Then
                    ' Reverses the getter: entering 500 stores 1000 / 500 = 2.0, which reads back
                    ' as 500.
                    pScaleX = 1000.0 / value
                Else
                    ' Rejected input leaves pScaleX unchanged, so the grid snaps back to the
                    ' previous scale.
                    MsgBox("Ungültiger Wert, muß > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                End If
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(100.0)>
        <DisplayName("Maßstab Höhe")>
        <Description("Höhenmaßstab 1:xxx")>
        <Category("HMapProfil-Maßstab")>
        Public Overridable Property MassstabY As Double
            Get
                ' Same conversion as MassstabX for the height axis: a factor of 2 reads as 1:500.
                Return 1000 / pScaleY
            End Get
            Set(value As Double)
                If value > 0 Then
                    ' Entering 250 stores 1000 / 250 = 4.0 as the height factor.
                    pScaleY = 1000.0 / value
                Else
                    MsgBox("Ungültiger Wert, muß > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                End If
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue(0)>
        <DisplayName("Stationierung 0")>
        <Description("Stationierungswert, welcher am Startpunkt der Achse gültig sein soll")>
        <Category("HMapProfil-allgemein")>
        Public Overridable Property StationBaseOffset As Double
            Get
                Return pStationBaseOffset
            End Get
            Set(value As Double)
                ' Any value is accepted, so the station value at the start of the axis may be
                ' negative or fractional.
                pStationBaseOffset = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Achsen anzeigen")>
        <Description("gibt an, ob Diagrammachsen erstellt werden sollen")>
        <Category("HMapProfil-Linien")>
        Public Overridable Property AxisLineShow As Boolean
            Get
                Return pAxisLinesShow
            End Get
            Set(value As Boolean)
                ' This property is named AxisLineShow, but its backing field is pAxisLinesShow.
                pAxisLinesShow = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(1.0)>
        <DisplayName("TextSkalierung X-Achse")>
        <Description("bestimmt die Skalierung der X-Achsen-bezogenen Beschriftung, wenn <= 0.0, dann erfolgt keine Beschriftung an der X-Achse")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property AxisTextXScale As Double
            Get
                Return pAxisTextXScale
            End Get
            Set(value As Double)
                ' Negative input is clamped rather than rejected: -2 is stored as 0.0, which per
                ' the description turns off the X axis labels.
                If value < 0.0 Then value = 0.0
                pAxisTextXScale = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(1.0)>
        <DisplayName("TextSkalierung Y-Achse")>
        <Description("bestimmt die Skalierung der Y-Achsen-bezogenen Beschriftung, wenn  <= 0.0, dann erfolgt keine Beschriftung an der Y-Achse")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property AxisTextYScale As Double
            Get
                Return pAxisTextYScale
            End Get
            Set(value As Double)
                ' Same clamping as the X axis: any negative entry becomes 0.0.
                If value < 0.0 Then value = 0.0
                pAxisTextYScale = value
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Hilfslinie Punkt-Stationierung")>
        <Description("Hilfslinien von Punkt auf Profillinie zu X-Achse/Stationierung anzeigen")>
        <Category("HMapProfil-Linien")>
        Public Overridable Property PntLineXShow As Boolean
            Get
                Return pPntLineXShow
            End Get
            Set(value As Boolean)
                pPntLineXShow = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Hilfslinie Punkt-Höhe")>
        <Description("Hilfslinien von Punkt auf Profillinie zu Y-Achse/Höhe anzeigen")>
        <Category("HMapProfil-Linien")>
        Public Overridable Property PntLineYShow As Boolean
            Get
                Return pPntLineYShow
            End Get
            Set(value As Boolean)
                pPntLineYShow = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(False)>
        <DisplayName("Hilfslinie Raster-X")>
        <Description("Hilfslinien an Raster von DiagrammBasis zu DGM (1)")>
        <Category("HMapProfil-Linien")>
        Public Overridable Property PntLineRasterXShow As Boolean
            Get
                Return pPntLineRasterXShow
            End Get
            Set(value As Boolean)
                pPntLineRasterXShow = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(False)>
        <DisplayName("Hilfslinie Raster-Y")>
        <Description("Hilfslinien an Raster von DiagrammSeite/Höhe")>
        <Category("HMapProfil-Linien")>
        Public Overridable Property PntLineRasterYShow As Boolean
            Get
                Return pPntLineRasterYShow
            End Get
            Set(value As Boolean)
                pPntLineRasterYShow = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(1)>
        <DisplayName("Hilfslinie Raster-X bis ...")>
        <Description("Hilfslinien an Raster von DiagrammBasis bis zu DGM oder höchstem Objekt oder Diagramm Max-Y")>
        <Category("HMapProfil-Linien")>
        Public Overridable Property PntLineRasterXCUT As Short
            Get
                Return pPntLineRasterXCUT
            End Get
            Set(value As Short)
                ' Stored unchecked as a Short; nothing here limits it to the three cut-off targets
                ' named in the description.
                pPntLineRasterXCUT = value
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue(1.0)>
        <DisplayName("TextSkalierung Punktbeschriftung DGM")>
        <Description("bestimmt die Skalierung der Punkt-bezogenen Beschriftung an Profillinie, wenn  <= 0.0, dann erfolgt keine Beschriftung")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property PntTextScale As Double
            Get
                Return pPntTextScaleDGM
            End Get
            Set(value As Double)
                ' Negative entries become 0.0, the value that disables point labels on the terrain
                ' profile line.
                If value < 0.0 Then value = 0.0
                pPntTextScaleDGM = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(1.0)>
        <DisplayName("TextSkalierung Punktbeschriftung LTG")>
        <Description("bestimmt die Skalierung der Punkt-bezogenen Beschriftung an leitungslinie, wenn  <= 0.0, dann erfolgt keine Beschriftung")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property PntTextScaleLTG As Double
            Get
                Return pPntTextScaleLTG
            End Get
            Set(value As Double)
                ' Same clamping for labels on the conduit line: -0.5 is stored as 0.0.
                If value < 0.0 Then value = 0.0
                pPntTextScaleLTG = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Skala X Interval")>
        <Description("gibt an, in welchen Abständen eine Skalabeschriftung für Stationierung erstellt werden soll")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property TicsXInterval As Double
            Get
                Return pTicsXInterval
            End Get
            Set(value As Double)
                ' Zero or negative spacing would give no usable tick step, so it is rejected with
                ' a message and the previous interval stays.
                If value > 0 Then
                    pTicsXInterval = value
                Else
                    MsgBox("Ungültiger Wert, muß > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                End If
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Skala X anzeigen")>
        <Description("gibt an, ob eine Skalabeschriftung für Stationierung erstellt werden soll")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property TicsXShow As Boolean
            Get
                Return pTicsXShow
            End Get
            Set(value As Boolean)
                pTicsXShow = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Skala Y Interval")>
        <Description("gibt an, in welchen Abständen eine Skalabeschriftung für Höhen erstellt werden soll")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property TicsYInterval As Double
            Get
                Return pTicsYInterval
            End Get
            Set(value As Double)
                ' Same rule as TicsXInterval, applied to the height tick spacing.
                If value > 0 Then
                    pTicsYInterval = value
                Else
                    MsgBox("Ungültiger Wert, muß > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                End If
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Skala Y anzeigen")>
        <Description("gibt an, ob eine Skalabeschriftung für Höhen erstellt werden soll")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property TicsYShow As Boolean
            Get
                Return pTicsYShow
            End Get
            Set(value As Boolean)
                pTicsYShow = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(True)>
        <DisplayName("Basisblock anzeigen")>
        <Description("Basisbeschrigtungsblock anzeigen")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property BlRefShow As Boolean
            Get
                Return pBlRefShow
            End Get
            Set(value As Boolean)
                pBlRefShow = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Beschriftung A")>
        <Description("Beschriftungstext A")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property BlRefTEXT1 As String
            Get
                Return pBlRefTEXT1
            End Get
            Set(value As String)
                ' Label texts are stored exactly as entered, without trimming and without a length
                ' check, unlike the block names below.
                pBlRefTEXT1 = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Beschriftung B")>
        <Description("Beschriftungstext B")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property BlRefTEXT2 As String
            Get
                Return pBlRefTEXT2
            End Get
            Set(value As String)
                pBlRefTEXT2 = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(0.0)>
        <DisplayName("Versatz Beschriftungsband")>
        <Description("Versatz des Beschriftungsbandes (positiver Wert ==> nach unten, negativer Wert nach oben)")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property BandOffset As Double
            Get
                Return pBandOffset
            End Get
            Set(value As Double)
                ' The sign sets the direction: a positive offset moves the band down and a
                ' negative offset moves it up.
                pBandOffset = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Blockname Basisblock")>
        <Description("Blockname, der für das Beschriftungsband verwendet werden soll (Blockdefinition muß existieren)")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property BandBaseBlockName As String
            Get
                Return pBandBaseBlockName
            End Get
            Set(value As String)
                ' The name is trimmed before it is stored, so "  Band1 " becomes "Band1". A name
                ' that is blank after trimming shows a message and keeps the previous name.
                If value.Trim.Length > 0 Then
                    pBandBaseBlockName = value.Trim
                Else
                    MsgBox("Blockname muß zumindest ein Zeichen lang sein", vbOKOnly, "HMap-Hinweis")
                End If
            End Set
        End Property

        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Blockname Punktbeschriftung DGM")>
        <Description("Blockname, der für das Beschriftungsband als Punktbeschriftung für DGM verwendet werden soll (Blockdefinition muß existieren)")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property BandPntBlockNameDGM As String
            Get
                Return pBandPntBlockNameDGM
            End Get
            Set(value As String)
                ' Same trimming and non-blank rule as the base block name.
                If value.Trim.Length > 0 Then
                    pBandPntBlockNameDGM = value.Trim
                Else
                    MsgBox("Blockname muß zumindest ein Zeichen lang sein", vbOKOnly, "HMap-Hinweis")
                End If
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Blockname Punktbeschriftung LTG")>
        <Description("Blockname, der für das Beschriftungsband als Punktbeschriftung für LEITUNG verwendet werden soll (Blockdefinition muß existieren)")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property BandPntBlockNameLTG As String
            Get
                Return pBandPntBlockNameLTG
            End Get
            Set(value As String)
                ' Same trimming and non-blank rule, applied to the conduit point label block.
                If value.Trim.Length > 0 Then
                    pBandPntBlockNameLTG = value.Trim
                Else
                    MsgBox("Blockname muß zumindest ein Zeichen lang sein", vbOKOnly, "HMap-Hinweis")
                End If
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue("")>
        <DisplayName("Blockname Punktbeschriftung an Intervall")>
        <Description("Blockname, der für das Beschriftungsband als Punktbeschriftung für INTERVALL verwendet werden soll (Blockdefinition muß existieren)")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property BandPntBlockNameINTERVAL As String
            Get
                Return pBandPntBlockNameINTERVAL
            End Get
            Set(value As String)
                ' Same trimming and non-blank rule, applied to the interval label block.
                If value.Trim.Length > 0 Then
                    pBandPntBlockNameINTERVAL = value.Trim
                Else
                    MsgBox("Blockname muß zumindest ein Zeichen lang sein", vbOKOnly, "HMap-Hinweis")
                End If
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(1)>
        <DisplayName("Bandbeschriftung Typ")>
        <Description("Definition, welche Punkte im Band beschriftet werden (DGM-Kanten,Leitungspunkte,an Interval oder Kombinationen daraus")>
        <Category("HMapProfil-Beschriftung")>
        Public Overridable Property BandLabelType As Short
            Get
                Return pBandLabelType
            End Get
            Set(value As Short)
                ' Any Short value is accepted; nothing here checks which label combinations the
                ' number selects.
                pBandLabelType = value
            End Set
        End Property
        <Browsable(True)>
        <DefaultValue(False)>
        <DisplayName("Profil-PunktSymbol aus Vermessungspunkt auswerten")>
        <Description("aus den Vermessungspunktattributen soll Blockname eines einzusetzenden Symbols ausgewertete werden (z.B. Mast auf Profillinie anzeigen)")>
        <Category("HMapProfil-PunktSymbol")>
        Public Overridable Property PntSymbDraw As Boolean
            Get
                Return pPntSymbDraw
            End Get
            Set(value As Boolean)
                pPntSymbDraw = value
            End Set
        End Property

#End Region
        '*** Nicht-Basis Daten
        <Browsable(False)>
        Public Overridable Property Index As Short
            Get
                ' A non-browsable profile number that the grid does not show.
                Return pProfileIndex
            End Get
            Set(value As Short)
                ' Zero is allowed and negative numbers are refused with a message, so the index
                ' stays at 0 or above through this setter.
                If value >= 0 Then
                    pProfileIndex = value
                Else
                    MsgBox("Ungültiger Wert, muß >= 0 sein", vbOKOnly, "HMap-Hinweis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other properties, this one is not Overridable, and it has no DefaultValue
        ''' attribute, so the grid never shows it as unchanged.
        ''' </summary>
        <Browsable(True)>
        <DisplayName("Layer")>
        <Description("Layername der Profillinie")>
        <Category("CAD-Eigenschaften")>
        Public Property ProfileLayerName As String
            Get
                Return pProfileLayer
            End Get
            Set(value As String)
                ' The layer name is trimmed, so " Profil " is stored as "Profil"; a blank entry
                ' triggers a message and keeps the previous layer.
                If value.Trim.Length > 0 Then
                    pProfileLayer = value.Trim
                Else
                    MsgBox("Layername muß zumindest ein Zeichen lang sein", vbOKOnly, "HMap-Hinweis")
                End If
            End Set
        End Property

        <Browsable(False)>
        ReadOnly Property AchseObjID As ObjectId
            Get
                ' Read-only here, so the axis object ID cannot be set through a property of this
                ' class.
                Return pAchseObjID
            End Get
        End Property
    End Class

End Class
