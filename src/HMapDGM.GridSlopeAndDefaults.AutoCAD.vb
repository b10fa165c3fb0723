' Holds the grid, slope-arrow and minimum-height settings of a terrain-model (DGM) object, plus
' cache and default-settings handling for all of its display fields. Cache reads and writes pass
' every field, including contour, boundary and face values, to Global.TORTERIO.HMap.HMapDGM; the
' read gets neither the transaction nor the document. Defaults go through My.Settings. The two
' shared savers write eight display settings and call Save, and getDefaults reads those eight back
' and resets the label prefix, suffix and decimal places. Grid, slope and minimum height are not
' part of that round trip.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Partial Public Class HMapObjects


    Partial Public Class HMapDGM
        Inherits HMapObjects.HMapObjectBase

#Region "DGM - Raster"
        'pGridADist, pGridBDist wird auch ueber IOM uebertragen - nur DefPoints getrackt!
        '
        <System.ComponentModel.Browsable(True), _
        System.ComponentModel.DefaultValue(1.0), _
        System.ComponentModel.DisplayName("Raster Abstand"), _
        System.ComponentModel.Description("Raster/Grid Abstand"), _
        System.ComponentModel.Category("HMapDgm-Raster")> _
        Public Property GridADist() As Double 'GridADist
            Get
                ' DefaultValue(1.0) only tells the property grid which value counts as default for
                ' reset and bold display; it does not set pGridADist.
                Return pGridADist
            End Get
            Set(ByVal value As Double)
                ' Setting the visible A spacing also overwrites the B spacing, so entering 5.0
                ' makes both 5.0. A value of 0.0 or less is refused with the hint, and this setter
                ' never sets isChanged.
                If value > 0.0 Then
                    pGridADist = value
                    pGridBDist = value
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        'pGridADist, pGridBDist wird auch ueber IOM uebertragen - nur DefPoints getrackt!
        '
        <System.ComponentModel.Browsable(False)> _
        Public Property GridBDist() As Double 'GridBDist-GridADist
            Get
                ' Hidden from the grid, but code can still set it after GridADist: setting A to
                ' 5.0 and then B to 2.5 leaves A at 5.0 and B at 2.5.
                Return pGridBDist
            End Get
            Set(ByVal value As Double)
                ' Only positive values are kept; anything else leaves the B spacing as it was and
                ' shows the hint.
                If value > 0.0 Then
                    pGridBDist = value
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        'pSlopeShow wird auch ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
        System.ComponentModel.DefaultValue(True), _
        System.ComponentModel.DisplayName("Neigungssymbole anzeigen"), _
        System.ComponentModel.Description("Neigungssymbole (Pfeile) anzeigen"), _
        System.ComponentModel.Category("HMapDgm-Neigungen")> _
        Public Property SlopeShow() As Boolean
            Get
                Return pSlopeShow
            End Get
            Set(ByVal value As Boolean)
                ' No check and no isChanged; the flag goes straight into the field.
                pSlopeShow = value
            End Set
        End Property
        'pSlopeArrowSize wird auch ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
        System.ComponentModel.DefaultValue(3.0), _
        System.ComponentModel.DisplayName("Neigungssymbole Skalierung"), _
        System.ComponentModel.Description("Neigungssymbole Skalierfaktor"), _
        System.ComponentModel.Category("HMapDgm-Neigungen")> _
     Public Property SlopeArrowSize() As Double
            Get
                Return pSlopeArrowSize
            End Get
            Set(ByVal value As Double)
                ' The arrow scale must be above 0.0. The 3.0 in the attribute is again only the
                ' grid's default hint, not an initial value.
                If value > 0.0 Then
                    pSlopeArrowSize = value
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        'pMinHeight wird auch ueber IOM uebertragen - nur DefPoints getrackt!
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DefaultValue(-999), _
     System.ComponentModel.DisplayName("Mindesthöhe von Elementen"), _
     System.ComponentModel.Description("DGM-Definitionen unterhalb angegebener Höhe werden von der Berechnung ausgenommen"), _
     System.ComponentModel.Category("HMapDgm-Berechnung")> _
    Public Property MinHeight() As Double 'MinHeight
            Get
                Return pMinHeight
            End Get
            Set(ByVal value As Double)
                ' Any value is stored without a check, negatives included, and isChanged is not
                ' set.
                pMinHeight = value
            End Set
        End Property
#End Region

#Region "Cache-DB"

        Public Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' TrAct and AcadDoc are not forwarded, so the read depends on ObjID alone, and
            ' CacheValuesOK is not touched here.
            Dim lData As Boolean = False
            ' The same seventeen fields appear in the same order in the cache read, the cache
            ' write and the defaults call, so a field added to one list has to be added at the
            ' same position in the others.
            lData = Global.TORTERIO.HMap.HMapDGM.getCacheData(ObjID, pBoundaryShow, pContourShow, pContourADist, pContourBDist, _
                                 pContourSmooth, pFaceShow, _
                                 pGridShow, pGridADist, pGridBDist, pSlopeShow, pSlopeArrowSize, pContourTextSize, _
                                 pMinHeight, pContourBreaklineCalc, pContourLabelPrefix, pContourLabelSuffix, pContourDezPlaces)
            Return lData
        End Function

        Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean

            ' Write counterpart: the transaction and document go along with ObjID and the
            ' seventeen fields, and the helper's Boolean is returned unchanged.
            Return Global.TORTERIO.HMap.HMapDGM.saveCacheData(TrAct, AcadDoc, ObjID, pBoundaryShow, pContourShow, pContourADist, pContourBDist, _
                                 pContourSmooth, pFaceShow, _
                                 pGridShow, pGridADist, pGridBDist, pSlopeShow, pSlopeArrowSize, pContourTextSize, _
                                 pMinHeight, pContourBreaklineCalc, pContourLabelPrefix, pContourLabelSuffix, pContourDezPlaces)
        End Function


#End Region

#Region "SETTINGS"

        Public Function savePropertiesAsDefaults() As Boolean
            Dim lData As Boolean = False
            ' Sends the current field values, without ObjID, to the shared settings routine; the
            ' contour colours are not among them.
            lData = Global.TORTERIO.HMap.HMapDGM.savePropertiesAsDefaults(pBoundaryShow, pContourShow, pContourADist, pContourBDist, _
                                             pContourSmooth, pFaceShow, _
                                             pGridShow, pGridADist, pGridBDist, pSlopeShow, pSlopeArrowSize, pContourTextSize, _
                                             pMinHeight, pContourBreaklineCalc, pContourLabelPrefix, pContourLabelSuffix, pContourDezPlaces)
            Return lData
        End Function
        '
        Public Shared Function savePropertiesAsDefaults_BC(ByVal BoundaryShow As Boolean, _
                                                           ByVal ContourShow As Boolean, ByVal ContourDistA As Double, ByVal ContourDistB As Double, _
                                                           ByVal ContColA As Integer, ByVal ContColB As Integer, ByVal ContourSmooth As Boolean, _
                                                           ByVal TriangleShow As Boolean) As Boolean
            '
            'pGridADist, pGridBDist wird auch ueber IOM uebertragen - nur DefPoints getrackt!
            savePropertiesAsDefaults_BC = True
            ' The result starts as True and becomes False on any exception. Assignments made
            ' before a failing one stay in My.Settings in memory, and Save is reached only after
            ' all eight assignments succeed.
            Try
                My.Settings.HMapDGM_ShowBorders = BoundaryShow
                ' TriangleShow feeds the triangles setting, which getDefaults later reads back
                ' into pFaceShow.
                My.Settings.HMapDGM_ShowTriangles = TriangleShow
                My.Settings.HMapDGM_ShowContours = ContourShow
                My.Settings.HMapDGM_ContDistA = ContourDistA
                My.Settings.HMapDGM_ContDistB = ContourDistB
                My.Settings.HMapDGM_ContColA = ContColA
                My.Settings.HMapDGM_ContColB = ContColB

                My.Settings.HMapDGM_ContSmooth = ContourSmooth
                ' Persists the user settings so they outlast the running session; an exception
                ' here also ends in the False result.
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults_BC = False
            End Try
        End Function
        '
        Public Shared Function savePropertiesAsDefaults(ByRef DgmObj As HMapObjects.HMapDGM) As Boolean
            savePropertiesAsDefaults = True
            ' Writes the same eight settings, but takes them from an existing object. The colours
            ' come straight from its fields pContourColA and pContourColB, which code inside the
            ' class can reach. A Nothing DgmObj ends in the Catch and returns False.
            Try
                My.Settings.HMapDGM_ShowBorders = DgmObj.BoundaryShow
                My.Settings.HMapDGM_ShowTriangles = DgmObj.FaceShow
                My.Settings.HMapDGM_ShowContours = DgmObj.ContourShow
                My.Settings.HMapDGM_ContDistA = DgmObj.ContourADist
                My.Settings.HMapDGM_ContDistB = DgmObj.ContourBDist
                My.Settings.HMapDGM_ContColA = DgmObj.pContourColA
                My.Settings.HMapDGM_ContColB = DgmObj.pContourColB

                My.Settings.HMapDGM_ContSmooth = DgmObj.ContourSmooth
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try
        End Function
        '
        Public Function getDefaults() As Boolean
            'nicht getrackte Parameter
            pContourLabelPrefix = ""
            ' Label prefix, suffix and decimal places are not kept in My.Settings, so every call
            ' resets them to empty, empty and 2.
            pContourLabelSuffix = ""
            pContourDezPlaces = 2

            'pGridADist, pGridBDist wird auch ueber IOM uebertragen - nur DefPoints getrackt!
            pContourADist = My.Settings.HMapDGM_ContDistA
            pContourBDist = My.Settings.HMapDGM_ContDistB
            ' Only the settings written by the two shared savers are read back. Grid spacing,
            ' slope arrows, minimum height, contour text size and the breakline flag keep whatever
            ' values they already had.
            pBoundaryShow = My.Settings.HMapDGM_ShowBorders
            pFaceShow = My.Settings.HMapDGM_ShowTriangles
            pContourShow = My.Settings.HMapDGM_ShowContours
            pContourSmooth = My.Settings.HMapDGM_ContSmooth
            pContourADist = My.Settings.HMapDGM_ContDistA
            pContourBDist = My.Settings.HMapDGM_ContDistB
            ' The colour settings written by the shared savers land here, so a save followed by
            ' getDefaults on another object carries the colours over.
            pContourColA = My.Settings.HMapDGM_ContColA
            pContourColB = My.Settings.HMapDGM_ContColB
            ' Every path that reaches the end returns True; no step in this method sets False.
            Return True
        End Function

#End Region

    End Class
End Class
