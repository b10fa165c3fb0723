' Holds the settings of a terrain model (DGM) object as they appear in a property grid: visibility
' switches for boundary, contour lines, triangulation, grid and slope arrows, plus contour
' spacing, label formatting, arrow size and a minimum element height. Each validating setter
' either stores the value or shows a message box and keeps the previous value, so a caller can
' only detect a rejection by reading the property back. The constructor initialises only the label
' and colour fields. savePropertiesAsDefaults passes a subset of the current values to the shared
' savePropertiesAsDefaults_BC, which writes them to My.Settings and can also be called without an
' instance.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Public Class HMapObjects


    Partial Public Class HMapDGM
        Inherits HMapObjectBase

#Region "Public-Properties"

        ''' <summary>Determiniert, ob Grenzlinien gezeichnet werden sollen</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(True)> _
        <ComponentModel.DisplayName("Grenzen anzeigen")> _
        <ComponentModel.Description("DGM-Begrenzung als Polylinie anzeigen")> _
        <ComponentModel.Category("HMapDgm-Grenze")> _
        Public Property BoundaryShow() As Boolean
            Get
                ' This getter, like every other getter here, just returns its backing field; the
                ' DefaultValue attribute above only tells the property grid which value counts as
                ' default and does not initialise pBoundaryShow.
                BoundaryShow = pBoundaryShow
            End Get
            Set(ByVal value As Boolean)
                pBoundaryShow = value
            End Set
        End Property

        ''' <summary>Determiniert, ob Hoehenschichtlinien gezeichnet werden sollen</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(True)> _
        <ComponentModel.DisplayName("Schichtlinien anzeigen")> _
        <ComponentModel.Description("Höhenschichtlinien anzeigen")> _
        <ComponentModel.Category("HMapDgm-Höhenschichten")> _
        Public Property ContourShow() As Boolean
            Get
                ContourShow = pContourShow
            End Get
            Set(ByVal value As Boolean)
                pContourShow = value
            End Set
        End Property

        ''' <summary>Abstand der Hoehenschichtlinien - Hauptlinien</summary>
        <ComponentModel.Browsable(False)> _
        <ComponentModel.DefaultValue(10.0)> _
        <ComponentModel.DisplayName("Schichtlinien Abstand A")> _
        <ComponentModel.Description("Abstand Hauptschichtlinien")> _
        <ComponentModel.Category("HMapDgm-Höhenschichten")> _
        Public Property ContourADist() As Double
            Get
                ContourADist = pContourADist
            End Get
            Set(ByVal value As Double)
                ' The comparison with the minor spacing comes before the positivity check, so a
                ' value that fails both gets the first message; with ContourBDist at 1.0, an input
                ' of 0.5 is rejected here and the stored major spacing stays unchanged.
                If value <= pContourBDist Then
                    MsgBox("Wert muss > Abstand Nebenschichtlinien sein", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "HMap - Hinweis")
                ElseIf value > 0 Then
                    ' Stored only when the value is strictly greater than the minor spacing and
                    ' greater than zero; with ContourBDist at 1.0, an input of 5.0 is kept and 1.0
                    ' is rejected because equality also fails.
                    pContourADist = value
                Else
                    MsgBox("Wert muss > 0.0 sein", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>Abstand der Hoehenschichtlinien</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(1.0)> _
        <ComponentModel.DisplayName("Schichtlinien Abstand")> _
        <ComponentModel.Description("Abstand der Schichtlinien")> _
        <ComponentModel.Category("HMapDgm-Höhenschichten")> _
        Public Property ContourBDist() As Double
            Get
                ContourBDist = pContourBDist
            End Get
            Set(ByVal value As Double)
                ' Only positivity is checked here; the rule that the major spacing must exceed
                ' this one is checked only when ContourADist is set.
                If value > 0 Then
                    pContourBDist = value
                Else
                    MsgBox("Wert muss > 0.0 sein", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>Groesse der Schichtlinienbeschriftung (Höhe in mm am Plot - bezogen auf die zeichnungsbezogene Massstabsbasis)</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(1.8)> _
        <ComponentModel.DisplayName("Textgröße")> _
        <ComponentModel.Description("Textgrösse für Schichtlinienbeschriftung (mm am Plot), zeichnungsbezogene Einstellung gültig für alle Dgm's")> _
        <ComponentModel.Category("DWG: HMapDgm-Höhenschichten-Beschriftung")> _
        Public Property ContourTextSize() As Double
            Get
                ContourTextSize = pContourTextSize
            End Get
            Set(ByVal value As Double)
                ' Zero and negative sizes are rejected with a message, and the previous size stays
                ' in effect.
                If value <= 0 Then
                    MsgBox("Wert muss > 0.0 sein", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "HMap - Hinweis")
                Else
                    pContourTextSize = value
                End If
            End Set
        End Property

        ''' <summary>Anzahl der anzuzeigenden Dezimalstellen</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(2)> _
        <ComponentModel.DisplayName("Anzahl Dezimalstellen")> _
        <ComponentModel.Description("Anzahl der angezeigten Dezimalstellen")> _
        <ComponentModel.Category("DWG: HMapDgm-Höhenschichten-Beschriftung")> _
        Public Property ContourDezPlaces() As Integer
            Get
                ContourDezPlaces = pContourDezPlaces
            End Get
            Set(ByVal value As Integer)
                ' Zero is accepted and means a label without decimals; only negative counts are
                ' refused.
                If value < 0 Then
                    MsgBox("Wert muss >= 0 sein", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "HMap - Hinweis")
                Else
                    pContourDezPlaces = value
                End If
            End Set
        End Property

        ''' <summary>Text, der der Höhenlinienbeschriftung vorangestellt wird</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue("")> _
        <ComponentModel.DisplayName("Prefix")> _
        <ComponentModel.Description("Text, der der Höhenlinienbeschriftung vorangestellt wird")> _
        <ComponentModel.Category("DWG: HMapDgm-Höhenschichten-Beschriftung")> _
        Public Property ContourLabelPrefix() As String
            Get
                ContourLabelPrefix = pContourLabelPrefix
            End Get
            Set(ByVal value As String)
                pContourLabelPrefix = value
            End Set
        End Property

        ''' <summary>Text, der der Höhenlinienbeschriftung hintenangestellt wird</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue("")> _
        <ComponentModel.DisplayName("Suffix")> _
        <ComponentModel.Description("Text, der der Höhenlinienbeschriftung hintenangestellt wird")> _
        <ComponentModel.Category("DWG: HMapDgm-Höhenschichten-Beschriftung")> _
        Public Property ContourLabelSuffix() As String
            Get
                ContourLabelSuffix = pContourLabelSuffix
            End Get
            Set(ByVal value As String)
                pContourLabelSuffix = value
            End Set
        End Property

        ''' <summary>Bestimmt, ob Hoehenschichtlinien geglaettet gezeichnet werden</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(True)> _
        <ComponentModel.DisplayName("Schichtlinien glätten")> _
        <ComponentModel.Description("Höhenschichtlinien glätten")> _
        <ComponentModel.Category("HMapDgm-Höhenschichten")> _
        Public Property ContourSmooth() As Boolean
            Get
                ContourSmooth = pContourSmooth
            End Get
            Set(ByVal value As Boolean)
                pContourSmooth = value
            End Set
        End Property

        ''' <summary>Bestimmt, ob Hoehenschichtlinien unter Beruecksichtigung Dgm-Model-Breaklines und Galerie-Elementen berechnet werden sollen</summary>
        <ComponentModel.Browsable(False)> _
        <ComponentModel.DefaultValue(False)> _
        <ComponentModel.DisplayName("Schichtlinien knicken")> _
        <ComponentModel.Description("Höhenschichtlinien mit Knickung rechnen")> _
        <ComponentModel.Category("HMapDgm-Höhenschichten")> _
        Public Property ContourBreaklineCalc() As Boolean
            Get
                ContourBreaklineCalc = pContourBreaklineCalc
            End Get
            Set(ByVal value As Boolean)
                pContourBreaklineCalc = value
            End Set
        End Property

        ''' <summary>Determiniert, ob die Triangulierungslinien anzuzeigen sind, oder nicht</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(True)> _
        <ComponentModel.DisplayName("Vermaschung anzeigen")> _
        <ComponentModel.Description("Dreiecksvermaschung anzeigen")> _
        <ComponentModel.Category("HMapDgm-Vermaschung")> _
        Public Property FaceShow() As Boolean
            Get
                FaceShow = pFaceShow
            End Get
            Set(ByVal value As Boolean)
                pFaceShow = value
            End Set
        End Property

        ''' <summary>Determiniert, ob das Raster angezeigt werden soll</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(True)> _
        <ComponentModel.DisplayName("Raster anzeigen")> _
        <ComponentModel.Description("Raster/Grid anzeigen")> _
        <ComponentModel.Category("HMapDgm-Raster")> _
        Public Property GridShow() As Boolean
            Get
                GridShow = pGridShow
            End Get
            Set(ByVal value As Boolean)
                pGridShow = value
            End Set
        End Property

        ''' <summary>Raster Abstand X</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(1.0)> _
        <ComponentModel.DisplayName("Raster Abstand")> _
        <ComponentModel.Description("Raster/Grid Abstand")> _
        <ComponentModel.Category("HMapDgm-Raster")> _
        Public Property GridADist() As Double
            Get
                GridADist = pGridADist
            End Get
            Set(ByVal value As Double)
                ' One input sets both grid spacings, so the grid shown in the property grid is
                ' always square; for example, entering 2.5 stores 2.5 as both the X and the Y
                ' spacing.
                If value > 0 Then
                    pGridADist = value
                    pGridBDist = value
                Else
                    MsgBox("Wert muss > 0.0 sein", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>Raster Abstand Y</summary>
        <ComponentModel.Browsable(False)> _
        Public Property GridBDist() As Double
            Get
                GridBDist = pGridBDist
            End Get
            Set(ByVal value As Double)
                ' GridBDist is hidden from the property grid, so only code can give Y a spacing
                ' different from X, and it has to do so after any GridADist assignment, because
                ' that assignment overwrites Y again.
                If value > 0 Then
                    pGridBDist = value
                Else
                    MsgBox("Wert muss > 0.0 sein", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>Bestimmt, ob die Neigungssymbole anzuzeigen sind</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(True)> _
        <ComponentModel.DisplayName("Neigungssymbole anzeigen")> _
        <ComponentModel.Description("Neigungssymbole (Pfeile) anzeigen")> _
        <ComponentModel.Category("HMapDgm-Neigungen")> _
        Public Property SlopeShow() As Boolean
            Get
                SlopeShow = pSlopeShow
            End Get
            Set(ByVal value As Boolean)
                pSlopeShow = value
            End Set
        End Property

        ''' <summary>Bestimmt die Groesse der Pfeile (nur Pfeilspitze !)</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(3.0)> _
        <ComponentModel.DisplayName("Neigungssymbole Skalierung")> _
        <ComponentModel.Description("Neigungssymbole Skalierfaktor")> _
        <ComponentModel.Category("HMapDgm-Neigungen")> _
        Public Property SlopeArrowSize() As Double
            Get
                SlopeArrowSize = pSlopeArrowSize
            End Get
            Set(ByVal value As Double)
                ' The arrow size must be positive; a rejected input leaves the old scale factor in
                ' place.
                If value > 0 Then
                    pSlopeArrowSize = value
                Else
                    MsgBox("Wert muss > 0.0 sein", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>Bestimmt die Mindesthöhe von Elementen, die bei der Berechnung des DGM's berücksichtigt werden.</summary>
        <ComponentModel.Browsable(True)> _
        <ComponentModel.DefaultValue(-999)> _
        <ComponentModel.DisplayName("Mindesthöhe von Elementen")> _
        <ComponentModel.Description("DGM-Definitionen unterhalb angegebener Höhe werden von der Berechnung ausgenommen")> _
        <ComponentModel.Category("HMapDgm-Berechnung")> _
        Public Property MinHeight() As Double
            Get
                MinHeight = pMinHeight
            End Get
            Set(ByVal value As Double)
                ' No range check: any height, including negative ones, is accepted as the lower
                ' limit for elements in the DGM calculation.
                pMinHeight = value
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Passes the parent type on to HMapObjectBase; apart from that it sets only the label
        ''' prefix and suffix, two decimal places and the contour colours, and leaves every other
        ''' field untouched.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)

            pContourLabelPrefix = "" : pContourLabelSuffix = "" : pContourDezPlaces = 2
            ' The two contour colours have no public property in this file; their values reach the
            ' saved defaults through savePropertiesAsDefaults.
            pContourColA = 1 : pContourColB = 2
        End Sub

        ''' <summary>
        ''' Public entry point that only forwards to myFinalize.
        ''' </summary>
        Public Sub myFinalizes()
            myFinalize()
        End Sub

#End Region

        Public Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            getCacheData = False

            getCacheData = False
        End Function

        Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            saveCacheData = False

        End Function

        ''' <summary>
        ''' Starts as False so that the result reflects only what savePropertiesAsDefaults_BC
        ''' reports.
        ''' </summary>
        Public Function savePropertiesAsDefaults() As Boolean
            savePropertiesAsDefaults = False

            ' Only boundary, contour visibility, both contour spacings, both contour colours,
            ' smoothing and the triangulation flag are saved; text size, decimal places, prefix,
            ' suffix, grid, slope and minimum height are not part of the defaults.
            savePropertiesAsDefaults = savePropertiesAsDefaults_BC(pBoundaryShow, pContourShow, pContourADist, pContourBDist, pContourColA, _
                                                                   pContourColB, pContourSmooth, pFaceShow)
        End Function

        ''' <summary>
        ''' Shared, so defaults can be saved from plain values without a DGM instance; the
        ''' TriangleShow argument is the value that FaceShow holds on an instance.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults_BC(BoundaryShow As Boolean, ContourShow As Boolean, ContourDistA As Double, ContourDistB As Double, _
                                                            ContColA As Integer, ContColB As Integer, ContourSmooth As Boolean, TriangleShow As Boolean) As Boolean
            ' Assumes success; any exception from an assignment or from Save switches the result
            ' to False, and values assigned before the failure stay in the in-memory settings
            ' without being saved.
            savePropertiesAsDefaults_BC = True
            Try
                My.Settings.HMapDGM_ShowBorders = BoundaryShow
                My.Settings.HMapDGM_ShowTriangles = TriangleShow
                My.Settings.HMapDGM_ShowContours = ContourShow
                My.Settings.HMapDGM_ContDistA = ContourDistA
                My.Settings.HMapDGM_ContDistB = ContourDistB
                My.Settings.HMapDGM_ContColA = ContColA
                My.Settings.HMapDGM_ContColB = ContColB
                My.Settings.HMapDGM_ContSmooth = ContourSmooth
                ' Without this call the new values would last only for the current session.
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults_BC = False
            End Try
        End Function

    End Class

End Class
