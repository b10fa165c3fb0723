' Wraps terrain models and traffic objects of a drawing as property-grid objects inside
' HMapObjects. HMapDGM stores its display and contour settings in My.Settings and reads them back
' as defaults. HMapBCDGM and HMapRasterDGM keep their values in private fields and copy them to
' and from the drawing with getCacheData and saveCacheData. HMapBCDGM does this through
' HMapDGMDisplay, and HMapRasterDGM through a TORTERIODgmRaster opened on ObjID. HMapVerkBase
' first finds the entities tagged in their XData with Key, then reads type and parking data from
' the HMapSig XData of the first fill line, so getCacheData depends on getAllGeom having filled
' pDispLines. The found IDs stay cached between calls unless ReInit forces a new scan.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports TORTERIO.Oracle
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports HMapVerkDB

Partial Public Class HMapObjects

    Partial Public Class HMapDGM : Inherits HMapObjectBase

#Region "static/shared functions"

        ''' <summary>
        ''' Copies the display and contour settings of the given terrain model into My.Settings and
        ''' persists them, so that getDefaults can later load them into new instances. Any exception
        ''' from an assignment or from Save makes the result False. Values assigned before the
        ''' failure then remain only in the in-memory settings object. The argument is only read,
        ''' never reassigned.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults(ByRef DgmObj As HMapObjects.HMapDGM) As Boolean
            Dim hResult As Boolean = True
            Try

                My.Settings.HMapDGM_ShowBorders = DgmObj.BoundaryShow
                My.Settings.HMapDGM_ShowTriangles = DgmObj.FaceShow
                My.Settings.HMapDGM_ShowContours = DgmObj.ContourShow

                My.Settings.HMapDGM_ContDistA = DgmObj.ContourADist
                My.Settings.HMapDGM_ContDistB = DgmObj.ContourBDist
                My.Settings.HMapDGM_ContColA = DgmObj.pContourColA
                My.Settings.HMapDGM_ContColB = DgmObj.pContourColB
                My.Settings.HMapDGM_ContSmooth = DgmObj.ContourSmooth

                ' Save writes the assigned values to the user settings store; without it they
                ' would last only until the application ends.
                My.Settings.Save()

            Catch ex As System.Exception
                hResult = False
            End Try

            Return hResult
        End Function

#End Region

        ''' <summary>
        ''' Fills the contour and display fields from the values that savePropertiesAsDefaults
        ''' stores. Label prefix and suffix start empty and decimal places are fixed at 2, because
        ''' those three are not part of the stored settings. No exception is caught here, and a
        ''' normal run always returns True.
        ''' </summary>
        Public Overloads Function getDefaults() As Boolean

            pContourLabelPrefix = ""
            pContourLabelSuffix = ""
            pContourDezPlaces = 2
            pContourADist = My.Settings.HMapDGM_ContDistA
            pContourBDist = My.Settings.HMapDGM_ContDistB

            pBoundaryShow = My.Settings.HMapDGM_ShowBorders
            pFaceShow = My.Settings.HMapDGM_ShowTriangles
            pContourShow = My.Settings.HMapDGM_ShowContours
            pContourSmooth = My.Settings.HMapDGM_ContSmooth
            pContourADist = My.Settings.HMapDGM_ContDistA
            pContourBDist = My.Settings.HMapDGM_ContDistB
            pContourColA = My.Settings.HMapDGM_ContColA
            pContourColB = My.Settings.HMapDGM_ContColB


            Return True

        End Function

    End Class

    ''' <summary>
    ''' Property-grid wrapper for terrain model display settings. The values are read and written
    ''' through the shared functions of Global.TORTERIO.HMap.HMapDGM.
    ''' </summary>
    Partial Public Class HMapBCDGM : Inherits HMapObjectBase


#Region "Properties"

        ''' <summary>
        ''' Border, point, triangle and contour flags are plain switches without checks in their
        ''' setters; both cache functions pass them unchanged to HMapDGMDisplay.
        ''' </summary>
        <CategoryAttribute("HMapDgm-Anzeige"), _
        DescriptionAttribute("DGM Umgrenzung anzeigen"), _
         DefaultValueAttribute(True), _
         DisplayNameAttribute("Umgrenzung anzeigen"), _
         BrowsableAttribute(True)> _
        Public Property BorderShow() As Boolean
            Get
                Return pBorderShow
            End Get

            Set(ByVal Value As Boolean)
                pBorderShow = Value
            End Set
        End Property

        <CategoryAttribute("HMapDgm-Anzeige"), _
        DescriptionAttribute("DGM Punkte anzeigen"), _
         DefaultValueAttribute(True), _
         DisplayNameAttribute("Punkte anzeigen"), _
         BrowsableAttribute(True)> _
        Public Property PointShow() As Boolean
            Get
                Return pPointsShow
            End Get

            Set(ByVal Value As Boolean)
                pPointsShow = Value
            End Set
        End Property

        <CategoryAttribute("HMapDgm-Anzeige"), _
        DescriptionAttribute("DGM Dreiecke anzeigen"), _
         DefaultValueAttribute(True), _
         DisplayNameAttribute("Dreiecke anzeigen"), _
         BrowsableAttribute(True)> _
        Public Property TriangleShow() As Boolean
            Get
                Return pTriangleShow
            End Get

            Set(ByVal Value As Boolean)
                pTriangleShow = Value
            End Set
        End Property

        <CategoryAttribute("HMapDgm-Anzeige"), _
        DescriptionAttribute("Höhenschichtlinien anzeigen"), _
         DefaultValueAttribute(True), _
         DisplayNameAttribute("Schichtlinien anzeigen"), _
         BrowsableAttribute(True)> _
        Public Property ContourShow() As Boolean
            Get
                Return pContourShow
            End Get

            Set(ByVal Value As Boolean)
                pContourShow = Value
            End Set
        End Property

        ''' <summary>
        ''' A rejected value shows a message box and leaves the field unchanged. The comparison with
        ''' the minor interval comes first, so any value not above pContourBDist gets the
        ''' minor-interval message. The "&gt; 0" message appears only when pContourBDist is negative
        ''' and the value lies between it and zero. Example: with a minor interval of 1.0, both 0.5
        ''' and -2 get the first message, while 5.0 is stored.
        ''' </summary>
        <CategoryAttribute("HMapDgm-Höhenschichten"), _
        DescriptionAttribute("Abstand Hauptschichtlinien"), _
         DefaultValueAttribute(10.0), _
         DisplayNameAttribute("Schichtlinien-Haupt Abstand"), _
         BrowsableAttribute(True)> _
        Public Property ContourADist() As Double
            Get
                Return pContourADist
            End Get

            Set(ByVal Value As Double)
                If Value <= pContourBDist Then
                    MsgBox("Wert muss > Abstand Nebenschichtlinien sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                ElseIf Value > 0.0 Then
                    pContourADist = Value
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only positivity is checked here. The minor interval is not compared with the major one,
        ''' so the rule that the major lies above the minor is enforced only when ContourADist is
        ''' set.
        ''' </summary>
        <CategoryAttribute("HMapDgm-Höhenschichten"), _
        DescriptionAttribute("Abstand der Nebenschichtlinien"), _
         DefaultValueAttribute(1.0), _
         DisplayNameAttribute("Schichtlinien-Neben Abstand"), _
         BrowsableAttribute(True)> _
        Public Property ContourBDist() As Double
            Get
                Return pContourBDist
            End Get

            Set(ByVal Value As Double)
                If Value > 0.0 Then
                    pContourBDist = Value
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Colors are held as strings for the property grid. saveCacheData turns them into Teigha
        ''' colors with ColorStrToColor, and getCacheData fills them with ColorToColorStr.
        ''' </summary>
        <CategoryAttribute("HMapDgm-Höhenschichten"), _
        DescriptionAttribute("Farbe Hauptschichtlinien"), _
         DisplayNameAttribute("Schichtlinien-Haupt Farbe"), _
        Editor(GetType(AcColorToStringConverter), GetType(System.Drawing.Design.UITypeEditor)), _
         BrowsableAttribute(True)> _
        Public Property ContourAColor() As String
            Get
                Return pContourAColor
            End Get

            Set(ByVal Value As String)
                pContourAColor = Value
            End Set
        End Property

        <CategoryAttribute("HMapDgm-Höhenschichten"), _
        DescriptionAttribute("Farbe Nebenschichtlinien"), _
         DisplayNameAttribute("Schichtlinien-Neben Farbe"), _
         Editor(GetType(AcColorToStringConverter), GetType(System.Drawing.Design.UITypeEditor)), _
         BrowsableAttribute(True)> _
        Public Property ContourBColor() As String
            Get
                Return pContourBColor
            End Get

            Set(ByVal Value As String)
                pContourBColor = Value
            End Set
        End Property

#End Region

#Region "cache data function"

        ''' <summary>
        ''' Reads the stored display settings of ObjID through HMapDGMDisplay.getCacheData, which
        ''' receives the backing fields directly. Colors come back as Teigha colors in hClrA and
        ''' hClrB. Only when the call returns True are they turned into strings, so after a failure
        ''' the color strings keep their previous values.
        ''' </summary>
        Public Overrides Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean

            Dim hResult As Boolean = False
            Dim hClrA As Teigha.Colors.Color = Nothing
            Dim hClrB As Teigha.Colors.Color = Nothing

            hResult = HMapDGMDisplay.getCacheData(ObjID, _
                                           pContourShow, _
                                           pContourADist, pContourBDist, _
                                           hClrA, hClrB, _
                                           pBorderShow, pPointsShow, pTriangleShow)
            If hResult Then
                pContourAColor = ColorToColorStr(hClrA)
                pContourBColor = ColorToColorStr(hClrB)
            End If

            Return hResult
        End Function

        ''' <summary>
        ''' Inverse of getCacheData: the two color strings are converted back to Teigha colors
        ''' first. All fields and the active transaction then go to HMapDGMDisplay.saveCacheData,
        ''' whose result is returned unchanged.
        ''' </summary>
        Public Overrides Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean

            Dim hClrA As Teigha.Colors.Color = ColorStrToColor(pContourAColor)
            Dim hClrB As Teigha.Colors.Color = ColorStrToColor(pContourBColor)
            Dim hResult As Boolean = HMapDGMDisplay.saveCacheData(TrAct, ObjID, _
                                                           pContourShow, _
                                                           pContourADist, pContourBDist, _
                                                           hClrA, hClrB, _
                                                           pBorderShow, pPointsShow, pTriangleShow)

            Return hResult
        End Function

#End Region

#Region "save properties as default values"

        Public Overloads Function savePropertiesAsDefaults() As Boolean

            Dim hResult As Boolean = False

            TORTERIOTools.TORTERIOMessaging.MessageAdd2("SaveAsDefaults not implemented yet", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

            Return hResult

        End Function

#End Region

        Public Sub myFinalizes()
            MyBase.myFinalize()
        End Sub
    End Class

    ''' <summary>
    ''' Property-grid wrapper for a raster terrain model. Its values are copied from and to a
    ''' TORTERIODgmRaster opened on ObjID.
    ''' </summary>
    Partial Public Class HMapRasterDGM : Inherits HMapObjectBase

#Region "Properties"

        ''' <summary>
        ''' Zero and negative spacing are rejected with a message, and the previous value is kept.
        ''' </summary>
        <CategoryAttribute("HMapRasterDgm-Anzeige"), _
        DescriptionAttribute("Rasterweite / Abstand (Achtung, je kleiner dieser Abstand, umso mehr Speicher und Performance wird benötigt." & vbNewLine & _
                             "Beginnen mit einem größeren Wert und erst am Ende auf feiner stellen ist empfohlen."), _
         DisplayNameAttribute("Rasterweite"), _
         BrowsableAttribute(True)> _
        Public Property RasterDist() As Double
            Get
                Return pRasterDist
            End Get

            Set(ByVal Value As Double)
                If Value <= 0.0 Then
                    MsgBox("Wert für 'Rasterweite' muss > 0.0 sein")
                Else
                    pRasterDist = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored without a range check; saveCacheData passes the value as-is to AngDegree of the
        ''' raster.
        ''' </summary>
        <CategoryAttribute("HMapRasterDgm-Anzeige"), _
        DescriptionAttribute("Winkel des Rasters (basierend auf 90° für rechter Winkel)"), _
         DisplayNameAttribute("Rasterwinkel"), _
         BrowsableAttribute(True)> _
        Public Property GridAng360() As Double
            Get
                Return pRasterAng360
            End Get

            Set(ByVal Value As Double)
                pRasterAng360 = Value
            End Set
        End Property

        ''' <summary>
        ''' The triangle and contour flags map one-to-one to ShowTriang and ShowContour of the
        ''' raster in both cache functions.
        ''' </summary>
        <CategoryAttribute("HMapRasterDgm-Anzeige"), _
        DescriptionAttribute("DGM Dreiecke anzeigen"), _
         DisplayNameAttribute("Dreiecke anzeigen"), _
         BrowsableAttribute(True)> _
        Public Property TriangleShow() As Boolean
            Get
                Return pTriangleShow
            End Get

            Set(ByVal Value As Boolean)
                pTriangleShow = Value
            End Set
        End Property

        <CategoryAttribute("HMapRasterDgm-Anzeige"), _
         DescriptionAttribute("DGM Höhenlinien anzeigen"), _
         DisplayNameAttribute("Höhenlinien anzeigen"), _
         BrowsableAttribute(True)> _
        Public Property ContourShow() As Boolean
            Get
                Return pContourShow
            End Get

            Set(ByVal Value As Boolean)
                pContourShow = Value
            End Set
        End Property

        ''' <summary>
        ''' Setting the major interval may also change the minor one, so that the major stays a
        ''' whole multiple of it as tested by contIntervalValid. The ratio of the old values is
        ''' taken before the new value is stored and is reused to derive the new minor. If that
        ''' ratio is 1 or less, a fifth of the major is used instead. Example: old values 10 and 2.5
        ''' give ratio 4; a new major of 9 is not a multiple of 2.5, so the minor becomes 9 / 4 =
        ''' 2.25.
        ''' </summary>
        <CategoryAttribute("HMapRasterDgm-Anzeige"), _
         DescriptionAttribute("DGM Höhenlinien Hauptintervall"), _
         DisplayNameAttribute("Höhenlinien Hauptintervall"), _
         BrowsableAttribute(True)> _
        Public Property ContourDistMjr() As Double
            Get
                Return pContourDistMjr
            End Get

            Set(ByVal Value As Double)
                If Value <= 0.0 Then
                    MsgBox("Wert für 'Höhenlinien Hauptintervall' muss > 0.0 sein")
                Else
                    ' An unchanged value skips the whole adjustment, so re-entering the same major
                    ' never alters the minor.
                    If Value <> pContourDistMjr Then

                        ' CInt rounds the old ratio to a whole number, e.g. 10 / 3 gives 3, so the
                        ' derived minor divides the new major evenly.
                        Dim CoeffMjr As Double = CInt(Math.Round(pContourDistMjr / pContourDistMnr, 8))

                        pContourDistMjr = Value

                        If Not contIntervalValid(pContourDistMjr, pContourDistMnr) Then
                            If CoeffMjr > 1 Then
                                ' Assigning through the ContourDistMnr property rather than the
                                ' field routes the value through its positivity check.
                                ContourDistMnr = Math.Round(pContourDistMjr / CoeffMjr, 8)
                            Else
                                ContourDistMnr = Math.Round(pContourDistMjr / 5.0, 8)
                            End If
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only positivity is checked. Unlike the major setter, this setter makes no divisibility
        ''' adjustment, so a minor that does not divide the major is kept as entered.
        ''' </summary>
        <CategoryAttribute("HMapRasterDgm-Anzeige"), _
         DescriptionAttribute("DGM Höhenlinien Nebenintervall"), _
         DisplayNameAttribute("Höhenlinien Nebenintervall"), _
         BrowsableAttribute(True)> _
        Public Property ContourDistMnr() As Double
            Get
                Return pContourDistMnr
            End Get

            Set(ByVal Value As Double)
                If Value <= 0.0 Then
                    MsgBox("Wert für 'Höhenlinien Nebenintervall' muss > 0.0 sein")
                Else
                    pContourDistMnr = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Maps to DGMSmoothing of the raster in both cache functions.
        ''' </summary>
        <CategoryAttribute("HMapRasterDgm-Anzeige"), _
        DescriptionAttribute("Raster glätten (vermeidet harte Kanten, weicht damit etwas von Quelldaten ab)"), _
         DisplayNameAttribute("Raster glätten"), _
         BrowsableAttribute(True)> _
        Public Property Smoothing() As Boolean
            Get
                Return pSmoothing
            End Get

            Set(ByVal Value As Boolean)
                pSmoothing = Value
            End Set
        End Property

        ''' <summary>
        ''' Maps to ShowColors and switches the Z gradient between Color1 and Color2.
        ''' </summary>
        <CategoryAttribute("HMapRasterDgm-Anzeige"), _
        DescriptionAttribute("Farbverlauf Z-Werte"), _
         DisplayNameAttribute("Farbverlauf"), _
         BrowsableAttribute(True)> _
        Public Property ColorShow() As Boolean
            Get
                Return pColorShow
            End Get

            Set(ByVal Value As Boolean)
                pColorShow = Value
            End Set
        End Property

        ''' <summary>
        ''' Color1 and Color2 are the low and high ends of the gradient, written to GridColorMin and
        ''' GridColorMax.
        ''' </summary>
        <CategoryAttribute("HMapRasterDgm-Anzeige"), _
         DescriptionAttribute("Farbverlauf Farbe 1 (unten)"), _
         DisplayNameAttribute("Farbverlauf Farbe 1"), _
         BrowsableAttribute(True)> _
        Public Property Color1() As System.Drawing.Color
            Get
                Return pColor1
            End Get

            Set(ByVal Value As System.Drawing.Color)
                pColor1 = Value
            End Set
        End Property

        <CategoryAttribute("HMapRasterDgm-Anzeige"), _
         DescriptionAttribute("Farbverlauf Farbe 2 (oben)"), _
         DisplayNameAttribute("Farbverlauf Farbe 2"), _
         BrowsableAttribute(True)> _
        Public Property Color2() As System.Drawing.Color
            Get
                Return pColor2
            End Get

            Set(ByVal Value As System.Drawing.Color)
                pColor2 = Value
            End Set
        End Property

#End Region

#Region "cache data function"

        ''' <summary>
        ''' Opens the raster for ObjID with the flag False and keeps the instance in pDgmRaster.
        ''' Each setting is then copied into its backing field, bypassing the property setters and
        ''' their checks. Any exception posts a message and returns False; fields assigned before it
        ''' keep their new values.
        ''' </summary>
        Public Overrides Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean

            Dim hResult As Boolean = False

            Try

                Dim newDgmRaster As TORTERIODgmRaster = New TORTERIODgmRaster(TrAct, ObjID, False)
                If Not newDgmRaster Is Nothing Then
                    pDgmRaster = newDgmRaster

                    pRasterDist = pDgmRaster.GridSize
                    pRasterAng360 = pDgmRaster.AngDegree
                    pTriangleShow = pDgmRaster.ShowTriang
                    pContourShow = pDgmRaster.ShowContour
                    pContourDistMnr = pDgmRaster.ContourDistMnr
                    pContourDistMjr = pDgmRaster.ContourDistMjr
                    pSmoothing = pDgmRaster.DGMSmoothing
                    pColorShow = pDgmRaster.ShowColors
                    pColor1 = pDgmRaster.GridColorMin
                    pColor2 = pDgmRaster.GridColorMax

                    hResult = True
                Else
                    pDgmRaster = Nothing
                    hResult = False
                End If
            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler bei der Abfrage der DGM-Daten", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                hResult = False
            End Try

            Return hResult

        End Function

        ''' <summary>
        ''' Exceptions from the TORTERIODgmRaster constructor or its setters are not caught here and
        ''' reach the caller.
        ''' </summary>
        Public Overrides Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean

            Dim hResult As Boolean = True

            ' Opened with the flag True, unlike getCacheData. Each property-grid field is then
            ' written into the raster object.
            Dim newDgmRaster As TORTERIODgmRaster = New TORTERIODgmRaster(TrAct, ObjID, True)
            If Not newDgmRaster Is Nothing Then

                newDgmRaster.GridSize = pRasterDist
                newDgmRaster.AngDegree = pRasterAng360
                newDgmRaster.ShowTriang = pTriangleShow
                newDgmRaster.ShowContour = pContourShow
                ' Both intervals go into one array, major first and minor second.
                newDgmRaster.ContourDistALL = New Double() {pContourDistMjr, pContourDistMnr}
                newDgmRaster.DGMSmoothing = pSmoothing
                newDgmRaster.ShowColors = pColorShow
                newDgmRaster.GridColorMin = pColor1
                newDgmRaster.GridColorMax = pColor2
                ' Multithreading is switched on with every save, independent of any field.
                newDgmRaster.Multithreading = True

                hResult = True

            End If

            Return hResult

        End Function

#End Region

#Region "save properties as default values"

        Public Overloads Function savePropertiesAsDefaults() As Boolean

            Dim hResult As Boolean = False

            TORTERIOTools.TORTERIOMessaging.MessageAdd2("SaveAsDefaults not implemented yet", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

            Return hResult

        End Function

#End Region

#Region "functions"

        ''' <summary>
        ''' Tests whether the major interval is a whole multiple of the minor. Both values are
        ''' rounded to 8 decimals and scaled by 1,000,000, so intervals with up to six decimals
        ''' become whole numbers before the remainder test. Example: 10 and 2.5 give 10000000 Mod
        ''' 2500000 = 0, so the result is True. 9 and 2.5 leave a remainder of 1500000, so the
        ''' result is False.
        ''' </summary>
        Private Function contIntervalValid(ByVal MjrInterval As Double, ByVal MnrInterval As Double) As Boolean

            Dim iMjr = Math.Round(MjrInterval, 8) * 1000000
            Dim iMnr = Math.Round(MnrInterval, 8) * 1000000

            ' With a zero minor interval, Double Mod yields NaN and the comparison gives False.
            Return (iMjr Mod iMnr = 0)

        End Function


#End Region

        Public Sub myFinalizes()
            MyBase.myFinalize()
        End Sub
    End Class

    Partial Public MustInherit Class HMapVerkBase : Inherits HMapObjectBase

        ''' <summary>
        ''' Sets a default for every cached type and parking field. getCacheData overwrites only the
        ''' fields whose positions exist in the object's XData, so shorter records keep these
        ''' constructor values.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As System.Type, ByRef ObjID As ObjectId, ByVal Key As String)
            MyBase.New(ParentClassType, ObjID, Key)
            pTypeID2 = 2001
            pTypeID3 = 2001
            pTypeID4 = 2001
            pTypeID5 = 2001
            pTypeShow1 = False
            pTypeShow2 = True
            pTypeShow3 = True
            pTypeShow4 = True
            pTypeShow5 = True
            pTypeGeomDist1 = 5.0
            pTypeGeomDist2 = 2.5
            pTypeGeomCount = 0
            pTypeGeomSymbol = ""
            pTypeGeomSymbol2 = ""
            pTypePlatzNummerBlock = ""
            pTypePlatzNummerStart = 0
            pTypePlatzNummerIntervall = 1
            pTypePlatzNummerInsAngleRelative = 0.0
            pTypePlatzNummerBlockScale = 1.0
            pTypePlatzNummerBlockMoveX = 0.0
            pTypePlatzNummerBlockMoveY = 0.0
            pTypePlatzKAT = ""
            pTypePlatzBESCHRAENKUNG = ""
            pTypePlatzBESCHRAENKUNG_ZEITEN1 = ""
            pTypePlatzBESCHRAENKUNG_ZEITEN2 = ""
            pTypePlatzGEBUEHRENPFLICHT = ""
            pTypePlatzHANDYZONEN = ""
            pTypePlatzZUSATZINFO = ""
            pTypePlatzZUWEISUNG_PLZ = ""
            pTypePlatzZUWEISUNG_ORT = ""
            pTypePlatzZUWEISUNG_STR = ""
            pTypePlatzZUWEISUNG_HNR = ""
            pTypePlatzAnzahlBlockScale = 1.0
        End Sub

        Public Overloads Sub myFinalize()
            MyBase.myFinalize()
        End Sub

#Region "get cache data"

        '###############################################################################################################################################
        '###############################################################################################################################################
        '###############################################################################################################################################
        '#####################################################{{ functions() }}#########################################################################
        '###############################################################################################################################################
        '###############################################################################################################################################
        '###############################################################################################################################################
        Public Function getAllGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByVal ReInit As Boolean) As Boolean

            ' Finds the drawing entities that belong to the traffic object named by Key: the main
            ' line, up to three curves, a block reference and the fill lines. An empty or missing
            ' Key returns False without touching the cached IDs.
            Dim hResult As Boolean = False

            ' Verkehr hinzu
            If Not Key Is Nothing AndAlso Key.Length > 0 Then

                ' Any exception during the scan is swallowed here. The result is then decided
                ' below from whatever was found before the exception.
                Try
                    ' This is the fast path. When no reinitialisation is requested and the main
                    ' line and fill lines from an earlier scan are set, the drawing is not searched again.
                    ' HMapVerkLinie needs no block reference; every other type also needs a valid
                    ' pBlRefObjID.
                    If Not ReInit AndAlso _
                        Not pLineObjID.IsNull AndAlso _
                        Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 AndAlso _
                        (Me.GetType.Equals(GetType(HMapObjects.HMapVerkLinie)) OrElse pBlRefObjID.IsValid) Then

                        ' Geometriedaten oder Zeichnungserweiterungen
                        hResult = True

                    Else

                        ' FüllUMRANDUNG...
                        If Not pDispLines Is Nothing AndAlso Not pDispLines.IsDisposed Then pDispLines.Dispose()
                        ' Disposing and recreating the collection drops fill lines from an earlier
                        ' scan. The single IDs are not reset, so a role that is no longer found
                        ' keeps its ID from before.
                        pDispLines = New ObjectIdCollection()

                        ' Primärgeometrien als Linien direkt anzeigen ...
                        Dim selSet As Bricscad.EditorInput.SelectionSet = TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, Key, False, "")
                        ' An empty or missing selection leaves pDispLines empty, so the check at
                        ' the end returns False.
                        If selSet Is Nothing OrElse selSet.GetObjectIds.Length = 0 Then
                        Else

                            For Each selObj As Bricscad.EditorInput.SelectedObject In selSet
                                ' Each selected entity is opened read-only, and its XData is
                                ' scanned for the application entry named Key; the value right
                                ' after that entry is the role code.
                                Dim hData As TypedValue() = TORTERIOAcTools.getObjectByObjectID(TrAct, selObj.ObjectId, OpenMode.ForRead).XData.AsArray
                                For dataIDX As Integer = 0 To hData.GetUpperBound(0)
                                    If hData(dataIDX).TypeCode = 1001 AndAlso hData(dataIDX).Value.ToString = Key Then
                                        ' The role code decides where the entity goes: main line,
                                        ' curve 1 to 3, block reference, or fill line. For every
                                        ' code except 8193, a later entity with the same code
                                        ' replaces an earlier one, while fill lines accumulate.
                                        ' Code 8449 is matched but ignored. If the Key entry is
                                        ' the last item of the array, reading dataIDX + 1 throws,
                                        ' and the catch ends the whole scan.
                                        Select Case CInt(hData(dataIDX + 1).Value)

                                            Case 8448 ' Linieobjekte
                                                pLineObjID = selObj.ObjectId

                                            Case 8450 ' Kurvenobjekt 1
                                                pCurveID2 = selObj.ObjectId

                                            Case 8451 ' Kurvenobjekt 2
                                                pCurveID3 = selObj.ObjectId

                                            Case 8452 ' Kurvenobjekt 3
                                                pCurveID4 = selObj.ObjectId

                                            Case 8704 ' BlockReferenzId
                                                pBlRefObjID = selObj.ObjectId

                                            Case 8193 ' Linien für die Füllungen von Geometrieobjekten, das können Linien, Polylinien, oder Strecken sein...
                                                pDispLines.Add(selObj.ObjectId)

                                            Case 8449 ' beschreibungsname?

                                        End Select
                                    End If
                                Next
                            Next
                        End If
                    End If
                Catch ex As System.Exception
                    ' Fehler
                End Try

                ' Success needs a valid main line and at least one fill line; the block reference
                ' is checked only on the fast path. This check also runs after the fast path,
                ' where the main line was tested only with IsNull.
                If pLineObjID.IsValid AndAlso Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 Then
                    ' Alles i.O.
                    hResult = True
                End If

            Else
                hResult = False
            End If

            Return hResult

        End Function

        '###############################################################################################################################################
        '###############################################################################################################################################
        '###############################################################################################################################################
        '#####################################################{{ functions() }}#########################################################################
        '###############################################################################################################################################
        '###############################################################################################################################################
        '###############################################################################################################################################
        Public Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByVal ReInit As Boolean) As Boolean
            ' Loads the type and parking data of the traffic object. getAllGeom runs first and
            ' rescans only when ReInit is set or its fast-path test fails. The XData of the first
            ' fill line is then searched for the HMapSig entry, whose following values hold the
            ' data at fixed offsets.
            Dim hResult As Boolean = False

            ' Verkehr hinzu
            If getAllGeom(TrAct, AcadDoc, ReInit) Then

                ' FüllUMRANDUNG...
                Dim dbObjLine As DBObject = TORTERIOAcTools.getObjectByObjectID(TrAct, pDispLines(0), OpenMode.ForRead)

                ' Only the first fill line is read; the other fill lines are not consulted for
                ' data.
                If Not dbObjLine Is Nothing AndAlso Not dbObjLine.XData Is Nothing Then

                    Dim tvAll As TypedValue() = dbObjLine.XData.AsArray
                    For hDatIdx As Integer = 0 To tvAll.GetUpperBound(0)
                        If tvAll(hDatIdx).TypeCode = 1001 AndAlso tvAll(hDatIdx).Value.ToString = "HMapSig" Then

                            Try
                                ' The type ID at offset 3 is read without a length check, so a
                                ' record that is too short throws here and goes to the catch.
                                pVerkTypeID = CType(tvAll(hDatIdx + 3).Value, Int16)
                                ' Each block is read only when the array reaches its last offset:
                                ' a length of at least hDatIdx + 20 means index hDatIdx + 19
                                ' exists. The blocks end at offsets 19, 20, 27, 38 and 39, and
                                ' offsets 4 to 6 are not read. Example: HMapSig at index 0 in a
                                ' 28-item array yields offsets 3 to 27. The category, restriction
                                ' and assignment strings and the count block scale then keep their
                                ' constructor defaults.
                                If tvAll.GetLength(0) >= hDatIdx + 20 Then
                                    pTypeID2 = CType(tvAll(hDatIdx + 7).Value, Int16)
                                    pTypeID3 = CType(tvAll(hDatIdx + 8).Value, Int16)
                                    pTypeID4 = CType(tvAll(hDatIdx + 9).Value, Int16)
                                    pTypeID5 = CType(tvAll(hDatIdx + 10).Value, Int16)
                                    pTypeShow1 = CType(tvAll(hDatIdx + 11).Value, Boolean)
                                    pTypeShow2 = CType(tvAll(hDatIdx + 12).Value, Boolean)
                                    pTypeShow3 = CType(tvAll(hDatIdx + 13).Value, Boolean)
                                    pTypeShow4 = CType(tvAll(hDatIdx + 14).Value, Boolean)
                                    pTypeShow5 = CType(tvAll(hDatIdx + 15).Value, Boolean)
                                    pTypeGeomDist1 = CType(tvAll(hDatIdx + 16).Value, Double)
                                    pTypeGeomDist2 = CType(tvAll(hDatIdx + 17).Value, Double)
                                    pTypeGeomCount = CType(tvAll(hDatIdx + 18).Value, Int16)
                                    pTypeGeomSymbol = CType(tvAll(hDatIdx + 19).Value, String)
                                End If

                                ' The second symbol is guarded on its own, so a 21-item record
                                ' supplies it even without the place-number block.
                                If tvAll.GetLength(0) >= hDatIdx + 21 Then
                                    pTypeGeomSymbol2 = CType(tvAll(hDatIdx + 20).Value, String)
                                End If

                                If tvAll.GetLength(0) >= hDatIdx + 28 Then
                                    pTypePlatzNummerBlock = CType(tvAll(hDatIdx + 21).Value, String)
                                    pTypePlatzNummerStart = CType(tvAll(hDatIdx + 22).Value, Integer)
                                    pTypePlatzNummerIntervall = CType(tvAll(hDatIdx + 23).Value, Integer)
                                    pTypePlatzNummerInsAngleRelative = CType(tvAll(hDatIdx + 24).Value, Double)
                                    pTypePlatzNummerBlockScale = CType(tvAll(hDatIdx + 25).Value, Double)
                                    pTypePlatzNummerBlockMoveX = CType(tvAll(hDatIdx + 26).Value, Double)
                                    pTypePlatzNummerBlockMoveY = CType(tvAll(hDatIdx + 27).Value, Double)
                                End If

                                If tvAll.GetLength(0) >= hDatIdx + 39 Then
                                    pTypePlatzKAT = CType(tvAll(hDatIdx + 28).Value, String)
                                    pTypePlatzBESCHRAENKUNG = CType(tvAll(hDatIdx + 29).Value, String)
                                    pTypePlatzBESCHRAENKUNG_ZEITEN1 = CType(tvAll(hDatIdx + 30).Value, String)
                                    pTypePlatzBESCHRAENKUNG_ZEITEN2 = CType(tvAll(hDatIdx + 31).Value, String)
                                    pTypePlatzGEBUEHRENPFLICHT = CType(tvAll(hDatIdx + 32).Value, String)
                                    pTypePlatzHANDYZONEN = CType(tvAll(hDatIdx + 33).Value, String)
                                    pTypePlatzZUSATZINFO = CType(tvAll(hDatIdx + 34).Value, String)
                                    pTypePlatzZUWEISUNG_PLZ = CType(tvAll(hDatIdx + 35).Value, String)
                                    pTypePlatzZUWEISUNG_ORT = CType(tvAll(hDatIdx + 36).Value, String)
                                    pTypePlatzZUWEISUNG_STR = CType(tvAll(hDatIdx + 37).Value, String)
                                    pTypePlatzZUWEISUNG_HNR = CType(tvAll(hDatIdx + 38).Value, String)
                                End If

                                If tvAll.GetLength(0) >= hDatIdx + 40 Then
                                    pTypePlatzAnzahlBlockScale = CType(tvAll(hDatIdx + 39).Value, Double)
                                End If

                                hResult = True

                            Catch ex As System.Exception
                                ' A failed conversion is reported with Key and the fill line's
                                ' handle in hex, and fields assigned before the failure keep their
                                ' new values. Continue For moves on to the next HMapSig entry in
                                ' the same array, while a successful read leaves the loop through
                                ' Exit For.
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd( _
                                "Daten des VerkehrsObjekts nicht konsistent, " & _
                                "Detailinformation Abrufen wurde abgebrochen " & _
                                "(VerkehrObjID: '" & Key & "', Element-Handle: '" & Hex(pDispLines(0).Handle.Value) & "')", _
                                "TORTERIO.HMap.HMapObjects.HMapVerkBase.getCacheData", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

                                Continue For
                            End Try
                            Exit For
                        End If
                    Next
                End If
            Else
                ' When the geometry search fails but the main line from an earlier scan still
                ' exists and is not erased, getDefaults is called and its result returned.
                ' Otherwise the result stays False.
                If pLineObjID.IsValid AndAlso Not pLineObjID.IsErased Then
                    hResult = getDefaults()
                End If
            End If

            Return hResult
        End Function

#End Region

        '###############################################################################################################################################
        '###############################################################################################################################################
        '###############################################################################################################################################
        '#####################################################{{ functions() }}#########################################################################
        '###############################################################################################################################################
        '###############################################################################################################################################
        '###############################################################################################################################################
    End Class

End Class
