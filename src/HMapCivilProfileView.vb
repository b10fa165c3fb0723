' Wraps a Civil profile view (height diagram) for the property grid. The name, the vertical scale
' and the four grid intervals have setters that keep only valid values and set isChanged on
' success. The lowest and highest elevation can only be read. The three style names and the
' drawing direction are stored without checks. getCacheData runs the base one-argument read, then
' passes every field and the three style-name lists to AcadVersionSpecific and keeps its Boolean
' in CacheValuesOK. saveCacheData writes the same fields in the same order, with names only, after
' the base save.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Partial Public Class HMapObjects

    Partial Public Class HMapCivilProfileView
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' Forwards to the inherited myFinalize.
        ''' </summary>
        Public Sub myFinalizes()
            myFinalize()
        End Sub

#Region "HMapCivilProfileView - Property"
        'pLayerName wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True)> _
    Public Overloads Property LayerName() As String
            Get
                ' Accessors only forward to MyBase; the redeclaration exists to carry
                ' Browsable(True) so the grid shows the layer.
                Return MyBase.LayerName
            End Get
            Set(ByVal value As String)
                MyBase.LayerName = value
            End Set
        End Property
        'pName wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Name"), _
     System.ComponentModel.Description("Name"), _
     System.ComponentModel.Category("allgemein")> _
    Public Property Name() As String
            Get
                Return pName
            End Get
            Set(ByVal Value As String)
                ' Trims first: a blank or whitespace-only name brings up the hint and keeps the
                ' old pName, and anything else is stored trimmed with isChanged set.
                If Value.Trim.Length > 0 Then
                    pName = Value.Trim
                    isChanged = True
                Else
                    MsgBox("Wert muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        'pElevMin wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Höhe MIN"), _
     System.ComponentModel.Description("Basishöhe des Diagramms"), _
     System.ComponentModel.Category("allgemein")> _
    Public ReadOnly Property ElevMin() As Double 'ElevMin
            Get
                ' Without a setter the grid shows this value but cannot edit it. In this class the
                ' field is only passed to the two cache calls, right before pElevMax.
                Return pElevMin
            End Get
        End Property
        'pElevMax wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Höhe MAX"), _
     System.ComponentModel.Description("Maximalhöhe des Diagramms"), _
     System.ComponentModel.Category("allgemein")> _
    Public ReadOnly Property ElevMax() As Double 'ElevMax
            Get
                ' Read-only counterpart of ElevMin. It follows ElevMin in both cache calls, and
                ' neither property checks that min stays below max.
                Return pElevMax
            End Get
        End Property
        'pVertScale wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Ueberhoehungsfaktor"), _
     System.ComponentModel.Description("Überhöhung des Diagramms (vertikaler Skalierfaktor)"), _
     System.ComponentModel.Category("allgemein")> _
    Public Property VertScale() As Double 'VertScale
            Get
                Return pVertScale
            End Get
            Set(ByVal Value As Double)
                ' The factor must be strictly positive: 0.0 or -2.0 show the hint and keep the old
                ' factor, while 5.0 is stored and sets isChanged.
                If Value > 0.0 Then
                    pVertScale = Value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        'pLeftAxisIntervalMain wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
 System.ComponentModel.DisplayName("Rasterinterval: Höhe Hauptlinien"), _
 System.ComponentModel.Description("Rasterabstand für Höhe - Hauptrasterlinien" & vbCrLf & "VORSICHT: Stilbezogen, ändert alle Höhenpläne mit diesem Stil"), _
 System.ComponentModel.Category("STIL-Eigenschaften")> _
Public Property LeftAxisIntervalMain() As Double 'LeftAxisIntervalMain
        Get
            Return pLeftAxisIntervalMain
        End Get
        Set(ByVal Value As Double)
            ' All four grid intervals share this rule: only values above 0.0 are stored, and
            ' anything else shows the hint and keeps the previous interval.
            If Value > 0.0 Then
                pLeftAxisIntervalMain = Value
                isChanged = True
            Else
                MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
            End If
        End Set
    End Property
        'pLeftAxisIntervalSub wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Rasterinterval: Höhe Nebenlinien"), _
     System.ComponentModel.Description("Rasterabstand für Höhe - Nebenrasterlinien" & vbCrLf & "VORSICHT: Stilbezogen, ändert alle Höhenpläne mit diesem Stil"), _
     System.ComponentModel.Category("STIL-Eigenschaften")> _
    Public Property LeftAxisIntervalSub() As Double 'LeftAxisIntervalSub
            Get
                Return pLeftAxisIntervalSub
            End Get
            Set(ByVal Value As Double)
                ' Checked on its own; nothing here ties the sub interval to the main one, so a sub
                ' value of 10.0 next to a main value of 5.0 is accepted.
                If Value > 0.0 Then
                    pLeftAxisIntervalSub = Value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        'pBottomAxisIntervalMain wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Rasterinterval: Stationierung Hauptlinien"), _
     System.ComponentModel.Description("Rasterabstand für Stationierung - Hauptrasterlinien" & vbCrLf & "VORSICHT: Stilbezogen, ändert alle Höhenpläne mit diesem Stil"), _
     System.ComponentModel.Category("STIL-Eigenschaften")> _
    Public Property BottomAxisIntervalMain() As Double 'BottomAxisIntervalMain
            Get
                Return pBottomAxisIntervalMain
            End Get
            Set(ByVal Value As Double)
                ' Station-axis interval with the same positive-only rule as the elevation
                ' intervals.
                If Value > 0.0 Then
                    pBottomAxisIntervalMain = Value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        'pBottomAxisIntervalSub wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Rasterinterval: Stationierung Nebenlinien"), _
     System.ComponentModel.Description("Rasterabstand für Stationierung - Nebenrasterlinien" & vbCrLf & "VORSICHT: Stilbezogen, ändert alle Höhenpläne mit diesem Stil"), _
     System.ComponentModel.Category("STIL-Eigenschaften")> _
    Public Property BottomAxisIntervalSub() As Double 'BottomAxisIntervalSub
            Get
                Return pBottomAxisIntervalSub
            End Get
            Set(ByVal Value As Double)
                ' Last of the four interval setters; a value of 0.0 is refused exactly as above.
                If Value > 0.0 Then
                    pBottomAxisIntervalSub = Value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        'pStyleName wird auch ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DisplayName("Stil"), _
    System.ComponentModel.Description("Darstellungsstil fuer Hoehenplan/ProfileView"), _
    System.ComponentModel.Category("STIL")> _
    Public Overloads Property StyleName() As String '
            Get
                Return pStyleName
            End Get
            Set(ByVal value As String)
                ' Style names are taken as they are, with no trimming and no isChanged; the same
                ' holds for the two band styles below.
                pStyleName = value
            End Set
        End Property
        'pDataBandStyleName wird auch ueber IOM uebertragen
 '
        <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DisplayName("Stil DatenBand"), _
    System.ComponentModel.Description("DatenBandStil fuer Hoehenplan/ProfileView"), _
    System.ComponentModel.Category("STIL")> _
    Public Overloads Property DataBandStyleName() As String '
            Get
                Return pDataBandStyleName
            End Get
            Set(ByVal value As String)
                ' Passed to both cache calls right after pStyleName, and on the read side together
                ' with pDataBandStyleNameList.
                pDataBandStyleName = value
            End Set
        End Property
        'pSectionBandStyleName wird auch ueber IOM uebertragen
 '
        <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DisplayName("Stil QuerprofilBand"), _
    System.ComponentModel.Description("QuerprofilBandStil fuer Hoehenplan/ProfileView"), _
    System.ComponentModel.Category("STIL")> _
    Public Overloads Property SectionBandStyleName() As String '
            Get
                Return pSectionBandStyleName
            End Get
            Set(ByVal value As String)
                ' Third style name; on the read side it travels with pSectionBandStyleNameList,
                ' just before pLeftToRight.
                pSectionBandStyleName = value
            End Set
        End Property
        'pLeftToRight wird nicht ueber IOM uebertragen
 '
        <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DisplayName("Zeichnungsrichtung links_nach_rechts"), _
    System.ComponentModel.Description("Darstellungsrichtung fuer ProfilView"), _
    System.ComponentModel.Category("STIL-Eigenschaften")> _
    Public Property LeftToRight() As Boolean
            Get
                Return pLeftToRight
            End Get
            Set(ByVal value As Boolean)
                ' Plain Boolean with no isChanged update. It is the last argument of both cache
                ' calls.
                pLeftToRight = value
            End Set
        End Property
#End Region

#Region "Cache-DB"

        Public Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' The base one-argument read runs first and its result is dropped; AcadDoc is not used
            ' on this path.
            getCacheData(TrAct)
            ' Three name-and-list pairs are handed over, one for each style, followed by
            ' pLeftToRight. The helper's Boolean becomes CacheValuesOK and the return value.
            CacheValuesOK = AcadVersionSpecific.getHMapObjCacheData_HMapProfileView(ObjID, pName, pElevMin, pElevMax, pVertScale, pLeftAxisIntervalMain, pLeftAxisIntervalSub, _
                                          pBottomAxisIntervalMain, pBottomAxisIntervalSub, pStyleName, pStyleNameList, _
                                          pDataBandStyleName, pDataBandStyleNameList, pSectionBandStyleName, pSectionBandStyleNameList, _
                                         pLeftToRight)
            Return CacheValuesOK
        End Function

        ''' <summary>
        ''' Writes the same fields in the same order as the read, including the read-only
        ''' elevations, but without the three lists.
        ''' </summary>
        Public Overloads Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            '
            saveCacheData(TrAct)
            'pElevMin, pElevMax, pVertScale, pLeftAxisIntervalMain, pLeftAxisIntervalSub, _
            ' pBottomAxisIntervalMain, pBottomAxisIntervalSub wird nicht ueber IOM uebertragen
            CacheValuesOK = AcadVersionSpecific.saveHMapObjCacheData_HMapProfileView(TrAct, AcadDoc, ObjID, pName, pElevMin, pElevMax, pVertScale, pLeftAxisIntervalMain, pLeftAxisIntervalSub, _
                                          pBottomAxisIntervalMain, pBottomAxisIntervalSub, pStyleName, pDataBandStyleName, pSectionBandStyleName, _
                                         pLeftToRight)
            Return CacheValuesOK
        End Function

#End Region

    End Class
End Class
