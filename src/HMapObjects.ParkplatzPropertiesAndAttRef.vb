' Extends several partial classes with property-grid properties and helpers for parking-area
' objects, block symbols and block attributes. The parking-area class exposes marking type IDs,
' show flags, segmentation distances, vehicle-symbol, numbering and parking-info values, and
' several numeric setters reject bad input while keeping the old value. getFzgList turns the
' comma- or semicolon-separated symbol names into matching drawing files and caches the result in
' pFzgStrPrev, pFzgBeschraenkungPrevious and pFzgCollPrev. Nested TypeConverter classes supply the
' grid with layer names, coordinates rounded to set decimals, and the block names of a symbol
' group. TORTERIOAttRef stores a copy of an AttributeReference with its config entry, and
' getPropValue_PREV reads one placeholder's value out of the tag or text by matching it against
' the config template.
Imports System
Imports System.ComponentModel
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor

Imports TORTERIO.TORTERIOAcadConn

Imports Teigha.Runtime
Imports Teigha.Geometry
Imports Teigha.DatabaseServices

Partial Public Class HMapObjects

#Region "Temporär: Objekttyp Verkehr"
    Partial Public Class HMapVerkParkplatzFlaeche
        Inherits HMapVerkBase


        ''' <summary>
        ''' The setter clears pVerkTypeDef and calls getTypeDef with the new ID. The ID is stored
        ''' only if pVerkTypeDef is not Nothing afterwards, so an ID without a type definition
        ''' leaves the previous value in place. pVerkTypeDef then keeps whatever that lookup
        ''' produced.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(0)), _
        DisplayName("Markierungstyp 1"), _
        Description("Typ der Bodenmarkierung"), _
        Category("HMapSig-Verkehr")> _
        Public Property Type1() As Integer
            Get
                Return Me.pVerkTypeID
            End Get
            Set(ByVal value As Integer)
                ' Cleared first so that a definition left over from an earlier lookup cannot let
                ' an unknown ID pass the check below.
                Me.pVerkTypeDef = Nothing
                getTypeDef(value)
                If Me.pVerkTypeDef Is Nothing = False Then Me.pVerkTypeID = value
            End Set
        End Property

        ''' <summary>
        ''' Same lookup check as Type1, but the accepted ID goes to pTypeID2. The shared
        ''' pVerkTypeDef is overwritten by this lookup, so it reflects whichever of Type1 to Type5
        ''' was set last.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(0)), _
        DisplayName("Markierungstyp 2"), _
        Description("Typ der Bodenmarkierung"), _
        Category("HMapSig-Verkehr")> _
        Public Property Type2() As Integer
            Get
                Return Me.pTypeID2
            End Get
            Set(ByVal value As Integer)
                Me.pVerkTypeDef = Nothing
                getTypeDef(value)
                If Me.pVerkTypeDef Is Nothing = False Then Me.pTypeID2 = value
            End Set
        End Property

        ''' <summary>
        ''' Same check as Type1; an accepted ID is stored in pTypeID3.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(0)), _
        DisplayName("Markierungstyp 3"), _
        Description("Typ der Bodenmarkierung"), _
        Category("HMapSig-Verkehr")> _
        Public Property Type3() As Integer
            Get
                Return Me.pTypeID3
            End Get
            Set(ByVal value As Integer)
                Me.pVerkTypeDef = Nothing
                getTypeDef(value)
                If Me.pVerkTypeDef Is Nothing = False Then Me.pTypeID3 = value
            End Set
        End Property

        ''' <summary>
        ''' Same check as Type1; an accepted ID is stored in pTypeID4.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(0)), _
        DisplayName("Markierungstyp 4"), _
        Description("Typ der Bodenmarkierung"), _
        Category("HMapSig-Verkehr")> _
        Public Property Type4() As Integer
            Get
                Return Me.pTypeID4
            End Get
            Set(ByVal value As Integer)
                Me.pVerkTypeDef = Nothing
                getTypeDef(value)
                If Me.pVerkTypeDef Is Nothing = False Then Me.pTypeID4 = value
            End Set
        End Property

        ''' <summary>
        ''' Same check as Type1; an accepted ID is stored in pTypeID5.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(0)), _
        DisplayName("Markierungstyp 5"), _
        Description("Typ der Bodenmarkierung zwischen Einzelparkplätzen innerhalb der Gesamtfläche"), _
        Category("HMapSig-Verkehr Einzelflächen")> _
        Public Property Type5() As Integer
            Get
                Return Me.pTypeID5
            End Get
            Set(ByVal value As Integer)
                Me.pVerkTypeDef = Nothing
                getTypeDef(value)
                If Me.pVerkTypeDef Is Nothing = False Then Me.pTypeID5 = value
            End Set
        End Property

        ''' <summary>
        ''' Type1Show to Type4Show carry no grid attributes and store the flag without checks.
        ''' Type5Show below is the only show flag with display name, category and default.
        ''' </summary>
        Public Property Type1Show() As Boolean
            Get
                Return Me.pTypeShow1
            End Get
            Set(ByVal value As Boolean)
                Me.pTypeShow1 = value
            End Set
        End Property
        Public Property Type2Show() As Boolean
            Get
                Return Me.pTypeShow2
            End Get
            Set(ByVal value As Boolean)
                Me.pTypeShow2 = value
            End Set
        End Property
        Public Property Type3Show() As Boolean
            Get
                Return Me.pTypeShow3
            End Get
            Set(ByVal value As Boolean)
                Me.pTypeShow3 = value
            End Set
        End Property
        Public Property Type4Show() As Boolean
            Get
                Return Me.pTypeShow4
            End Get
            Set(ByVal value As Boolean)
                Me.pTypeShow4 = value
            End Set
        End Property
        <Browsable(True), _
        DefaultValue(CBool(True)), _
        DisplayName("Segmentlinien zeigen"), _
        Description("Linien zwischen Einzelparkplätzen innerhalb der Gesamtfläche anzeigen"), _
        Category("HMapSig-Verkehr Einzelflächen")> _
        Public Property Type5Show() As Boolean
            Get
                Return Me.pTypeShow5
            End Get
            Set(ByVal value As Boolean)
                Me.pTypeShow5 = value
            End Set
        End Property

        ''' <summary>
        ''' Negative values are rejected with a message box and the stored distance stays unchanged;
        ''' 0.0 is accepted. For example, setting -1.0 keeps whatever distance was there before.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CDbl(5.0)), _
        DisplayName("Abstand 1 (Segmentierung)"), _
        Description("Segmentierungsabstand zwischen Einzelparkplatzgrenzen"), _
        Category("HMapSig-Verkehr Einzelflächen")> _
        Public Property TypeGeomDist1() As Double
            Get
                Return Me.pTypeGeomDist1
            End Get
            Set(ByVal value As Double)
                If value >= 0.0 Then Me.pTypeGeomDist1 = value Else _
                    MsgBox("Wert muß >= 0.0 sein")
            End Set
        End Property

        ''' <summary>
        ''' Same rule as TypeGeomDist1: 0.0 or more is stored, and anything negative only raises a
        ''' message.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CDbl(5.0)), _
        DisplayName("Abstand 2"), _
        Description("Länge bzw. Breite der des Parkplatzes, nur gültig wenn keine 'Markierung 2' definiert ist"), _
        Category("HMapSig-Verkehr Einzelflächen")> _
        Public Property TypeGeomDist2() As Double
            Get
                Return Me.pTypeGeomDist2
            End Get
            Set(ByVal value As Double)
                If value >= 0.0 Then Me.pTypeGeomDist2 = value Else _
                    MsgBox("Wert muß >= 0.0 sein")
            End Set
        End Property

        ''' <summary>
        ''' Accepts 0 and positive counts. A negative count is refused with a message and the stored
        ''' count is kept.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(0)), _
        DisplayName("Fzg-Symbol Anzahl"), _
        Description("Angabe für jeder wievielte Parkplatz mit einem Fzg-Symbol bestückt werden soll. Bei Angabe 0 wird kein Fzg-Block eingesetzt und auch kein Gesamt-Anzahl-Block gesetzt"), _
        Category("HMapSig-Verkehr Einzelflächen")> _
        Public Property TypeGeomCount() As Integer
            Get
                Return pTypeGeomCount
            End Get
            Set(ByVal value As Integer)
                If value >= 0 Then Me.pTypeGeomCount = value Else _
                    MsgBox("Wert muß >= 0 sein")
            End Set
        End Property

        ''' <summary>
        ''' The scale must be strictly positive, so 0.0 is refused here, unlike the distances above.
        ''' The getter and setter work directly on pTypePlatzAnzahlBlockScale.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(1)), _
        DisplayName("Fzg-Symbol Anzahl Skalierung"), _
        Description("Skalierung des Beschriftungsblocks für Parkplatzanzahl"), _
        Category("HMapSig-Verkehr Einzelflächen")> _
        Public Property TypePlatzAnzahlBlockScaleA() As Double
            Get
                Return pTypePlatzAnzahlBlockScale
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then pTypePlatzAnzahlBlockScale = value Else _
                    MsgBox("Fzg-Symbol Anzahl Skalierung: Wert muss > 0.0 sein")
            End Set
        End Property

        ''' <summary>
        ''' Names are stored trimmed. getFzgList later splits them on commas and semicolons and uses
        ''' each part as a file search pattern. Trim on a Nothing value would throw, so the setter
        ''' needs a string.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Fzg-Symbol Namen"), _
        Description("Namen der Symbole (Blöcke) für anzuzeigende Fahrzeuge " & _
                    "(Mehrfachangaben mit Beistrich getrennt, WildChar erlaubt)" & vbCrLf & _
                    "Verzeichnis der Fzg-Symbole in HMap-Eigenschaften einzustellen."), _
        Category("HMapSig-Verkehr Einzelflächen")> _
        Public Property TypeGeomSymbol() As String
            Get
                Return pTypeGeomSymbol
            End Get
            Set(ByVal value As String)
                pTypeGeomSymbol = value.Trim
            End Set
        End Property

        ''' <summary>
        ''' Stored trimmed, like TypeGeomSymbol.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CStr("FzgAnzahl.dwg")), _
        DisplayName("Fzg-Symbol Stellplatzanzahl"), _
        Description("Namen des Blocks für Anzeige der Stellplatzanzahl." & _
                    ""), _
        Category("HMapSig-Verkehr Einzelflächen")> _
        Public Property TypeGeomSymbol2() As String
            Get
                Return pTypeGeomSymbol2
            End Get
            Set(ByVal value As String)
                pTypeGeomSymbol2 = value.Trim
            End Set
        End Property

        ''' <summary>
        ''' Stored trimmed, like the vehicle symbol names.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CStr("FzgPlatzNummer.dwg")), _
        DisplayName("Platzbeschriftung Blockname"), _
        Description("Namen des Blocks für Anzeige der Stellplatznummer."), _
        Category("HMapSig-Verkehr Einzelflächen Numerierung")> _
        Public Property TypePlatzNummerBlock() As String
            Get
                Return pTypePlatzNummerBlock
            End Get
            Set(ByVal value As String)
                pTypePlatzNummerBlock = value.Trim
            End Set
        End Property
        ''' <summary>
        ''' No range check: any integer is stored, including negatives.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(0)), _
        DisplayName("Platzbeschriftung Startnummer"), _
        Description("Startnummer des ersten Platzes. Wenn 0, dann keine Numerierung."), _
        Category("HMapSig-Verkehr Einzelflächen Numerierung")> _
        Public Property TypePlatzNummerStart() As Integer
            Get
                Return pTypePlatzNummerStart
            End Get
            Set(ByVal value As Integer)
                pTypePlatzNummerStart = value
            End Set
        End Property
        ''' <summary>
        ''' Any integer is accepted, including 0 and negative steps such as -1 for counting down
        ''' from the start number.
        ''' </summary>
        <Browsable(True), _
         DefaultValue(CInt(1)), _
         DisplayName("Platzbeschriftung Intervall"), _
         Description("Intervall der Numerierung, wie von Startnummer fortgezählt wird (damit kann Startnummer zur Endnummer gemacht werden und hier -1 eingegeben werden)."), _
         Category("HMapSig-Verkehr Einzelflächen Numerierung")> _
        Public Property TypePlatzNummerIntervall() As Integer
            Get
                Return pTypePlatzNummerIntervall
            End Get
            Set(ByVal value As Integer)
                pTypePlatzNummerIntervall = value
            End Set
        End Property

        ''' <summary>
        ''' Stored without range checks or normalisation, so negative angles or angles beyond a full
        ''' turn are kept as entered.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(0)), _
        DisplayName("Platzbeschriftung Drehung"), _
        Description("Winkel, der zu Vorgabedrehung (Drehung wie Fahrzegug) hinzugezählt wird." & vbCrLf & _
                    "...basierend auf 90° für rechten Winkel"), _
        Category("HMapSig-Verkehr Einzelflächen Numerierung")> _
        Public Property TypePlatzNummerInsAngleRelative() As Double
            Get
                Return pTypePlatzNummerInsAngleRelative
            End Get
            Set(ByVal value As Double)
                pTypePlatzNummerInsAngleRelative = value
            End Set
        End Property

        ''' <summary>
        ''' Like the count-block scale, only values above 0.0 are stored. Anything else raises a
        ''' message and keeps the old scale.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(1)), _
        DisplayName("Platzbeschriftung Skalierung"), _
        Description("Skalierung des Beschriftungsblocks für Numerierung"), _
        Category("HMapSig-Verkehr Einzelflächen Numerierung")> _
         Public Property TypePlatzNummerBlockScale() As Double
            Get
                Return pTypePlatzNummerBlockScale
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then pTypePlatzNummerBlockScale = value Else _
                    MsgBox("Platzbeschriftung Skalierung: Wert muss > 0.0 sein")
            End Set
        End Property

        ''' <summary>
        ''' Stored as entered. The X and Y offsets both have no range checks.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CInt(0)), _
        DisplayName("Platzbeschriftung Verschiebung X"), _
        Description("Verschiebung des Beschriftungsblocks für Numerierung, die X-Richtung bezieht sich auf die Einfügeausrichtung des Blocks"), _
        Category("HMapSig-Verkehr Einzelflächen Numerierung")> _
         Public Property TypePlatzNummerBlockMoveX() As Double
            Get
                Return pTypePlatzNummerBlockMoveX
            End Get
            Set(ByVal value As Double)
                pTypePlatzNummerBlockMoveX = value
            End Set
        End Property
        <Browsable(True), _
       DefaultValue(CInt(0)), _
       DisplayName("Platzbeschriftung Verschiebung Y"), _
       Description("Verschiebung des Beschriftungsblocks für Numerierung, die Y-Richtung bezieht sich auf die Einfügeausrichtung des Blocks"), _
       Category("HMapSig-Verkehr Einzelflächen Numerierung")> _
         Public Property TypePlatzNummerBlockMoveY() As Double
            Get
                Return pTypePlatzNummerBlockMoveY
            End Get
            Set(ByVal value As Double)
                pTypePlatzNummerBlockMoveY = value
            End Set
        End Property

        ' TypePlatz... Hmap XDaten für TypMarkierung=Verkehr
        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Kategorie"), _
        Description("Kategorie für die Unterscheidung der Farbe der Darstellung"), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzKAT() As String
            Get
                Return Me.pTypePlatzKAT
            End Get
            Set(ByVal value As String)
                ' Stored untrimmed and unchecked, as are all parking-info strings down to the
                ' address fields, unlike the trimmed block names above.
                Me.pTypePlatzKAT = value
            End Set
        End Property

        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Beschränkung Typ"), _
        Description("Beschränkung des Parkplatzes, z.B. Behindertenparkplatz oder Ladetätigkeit, ..."), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzBESCHRAENKUNG() As String
            Get
                Return Me.pTypePlatzBESCHRAENKUNG
            End Get
            Set(ByVal value As String)
                ' getFzgList tests this text for 'BEHINDERT' to choose the vehicle directory and
                ' compares it with the cached value. Changing it therefore makes the next
                ' getFzgList call search again.
                Me.pTypePlatzBESCHRAENKUNG = value
            End Set
        End Property

        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Beschränkung Tag/Zeit Zeile 1"), _
        Description("Beschränkungsgültigkeit Tag/Zeit Zeile 1 (z.B. Mo.-Fr. 09:00-18:00)"), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzBESCHRAENKUNG_ZEITEN1() As String
            Get
                Return Me.pTypePlatzBESCHRAENKUNG_ZEITEN1
            End Get
            Set(ByVal value As String)
                Me.pTypePlatzBESCHRAENKUNG_ZEITEN1 = value
            End Set
        End Property

        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Beschränkung Tag/Zeit Zeile 2"), _
        Description("Beschränkungsgültigkeit Tag/Zeit Zeile 2 (z.B. Sa. 09:00-12:00)"), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzBESCHRAENKUNG_ZEITEN2() As String
            Get
                Return Me.pTypePlatzBESCHRAENKUNG_ZEITEN2
            End Get
            Set(ByVal value As String)
                Me.pTypePlatzBESCHRAENKUNG_ZEITEN2 = value
            End Set
        End Property

        ''' <summary>
        ''' Any string is stored; nothing limits it to JA or NEIN.
        ''' </summary>
        <Browsable(True), _
        DefaultValue(CStr("NEIN")), _
        DisplayName("Gebührenpflicht"), _
        Description("Gebührenpflicht existiert (JA/NEIN)"), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzGEBUEHRENPFLICHT() As String
            Get
                Return Me.pTypePlatzGEBUEHRENPFLICHT
            End Get
            Set(ByVal value As String)
                Me.pTypePlatzGEBUEHRENPFLICHT = value
            End Set
        End Property

        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Handyzonen"), _
        Description("Angaben zu Handbetreiber, z.B. 1,4,5)"), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzHANDYZONEN() As String
            Get
                Return Me.pTypePlatzHANDYZONEN
            End Get
            Set(ByVal value As String)
                Me.pTypePlatzHANDYZONEN = value
            End Set
        End Property

        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Zusatzinfo Div."), _
        Description("Zusatzinformationen / diverses"), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzZUSATZINFO() As String
            Get
                Return Me.pTypePlatzZUSATZINFO
            End Get
            Set(ByVal value As String)
                Me.pTypePlatzZUSATZINFO = value
            End Set
        End Property

        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Zuweisung Adresse: PLZ"), _
        Description("Bei zugewiesenen Plätzen die Adresse: PLZ"), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzZUWEISUNG_PLZ() As String
            Get
                Return Me.pTypePlatzZUWEISUNG_PLZ
            End Get
            Set(ByVal value As String)
                Me.pTypePlatzZUWEISUNG_PLZ = value
            End Set
        End Property
        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Zuweisung Adresse: ORT"), _
        Description("Bei zugewiesenen Plätzen die Adresse: ORT"), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzZUWEISUNG_ORT() As String
            Get
                Return Me.pTypePlatzZUWEISUNG_ORT
            End Get
            Set(ByVal value As String)
                Me.pTypePlatzZUWEISUNG_ORT = value
            End Set
        End Property
        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Zuweisung Adresse: STRASSE"), _
        Description("Bei zugewiesenen Plätzen die Adresse: STRASSE"), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzZUWEISUNG_STR() As String
            Get
                Return Me.pTypePlatzZUWEISUNG_STR
            End Get
            Set(ByVal value As String)
                Me.pTypePlatzZUWEISUNG_STR = value
            End Set
        End Property
        <Browsable(True), _
        DefaultValue(CStr("")), _
        DisplayName("Zuweisung Adresse: HNR"), _
        Description("Bei zugewiesenen Plätzen die Adresse: HAUSNUMMER"), _
        Category("HMapSig-Verkehr Parkplatzinfos")> _
        Public Property TypePlatzZUWEISUNG_HNR() As String
            Get
                Return Me.pTypePlatzZUWEISUNG_HNR
            End Get
            Set(ByVal value As String)
                Me.pTypePlatzZUWEISUNG_HNR = value
            End Set
        End Property

#Region "... Entity Editiermethoden Overrides"
        ''' <summary>
        ''' Returns full paths of drawing files in the vehicle top-view directory that match the
        ''' given names. A blank name string yields an empty Collection and leaves the cache
        ''' untouched. Each name part becomes a search pattern, so a wildcard such as 'PKW*' returns
        ''' every matching file. A repeat call with the same name string and the same restriction
        ''' text returns the cached Collection instead of searching.
        ''' </summary>
        Private Function getFzgList _
           (ByVal FzgBlockNames As String _
           ) As Collection

            Dim rFzgList As New Collection
            Dim sPath As String
            'Prüfen ob FzgBlockNames mehrere Fzg durch Komma/Strichpunkt getrennt aufweisen

            If FzgBlockNames.Trim.Length > 0 Then

                ' A cache hit needs both values unchanged, because the name string decides the
                ' patterns and the restriction decides which directory is searched.
                If FzgBlockNames = Me.pFzgStrPrev AndAlso pFzgBeschraenkungPrevious = pTypePlatzBESCHRAENKUNG Then
                    ' The cached Collection instance itself is returned, so changes a caller makes
                    ' to the list also change the cache.
                    rFzgList = pFzgCollPrev
                Else
                    ' The directory setting may contain the placeholder
                    ' "<TORTERIOAcadAppsPath>", which is replaced by the configured
                    ' application path.
                    sPath = Replace(My.Settings.HMapVerkVerkehrFzgTopView_Directory, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
                    ' A restriction containing 'BEHINDERT' in any letter case switches to the
                    ' directory for disabled-parking vehicles, replacing the default path chosen
                    ' above.
                    If pTypePlatzBESCHRAENKUNG.ToUpper.Contains("BEHINDERT") Then
                        sPath = Replace(My.Settings.HMapVerkVerkehrFzgTopViewBehindertenFzg_Directory, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
                    End If
                    ' When the directory is missing, only a message is added and the cache stays
                    ' as it was, so the next call searches again.
                    If My.Computer.FileSystem.DirectoryExists(sPath) _
                    Then
                        Dim aFzgs() As String
                        ' Commas are turned into semicolons so both work as separators. For
                        ' example, 'Pkw*,Bus' gives the parts 'Pkw*' and 'Bus'.
                        aFzgs = FzgBlockNames.Replace(",", ";").Split(";")

                        For Each FileName As String In aFzgs
                            ' Uppercased and given '.DWG' when it lacks that ending. For example,
                            ' 'Pkw*' becomes the pattern 'PKW*.DWG', while 'bus.dwg' only becomes
                            ' 'BUS.DWG'.
                            Dim File As String = FileName.ToUpper
                            If File.EndsWith(".DWG") = False Then File &= ".DWG"
                            Dim coll2 As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                            ' Only the top level of the directory is searched. Every match is
                            ' added, so a file matched by two patterns appears twice in the list.
                            coll2 = My.Computer.FileSystem.GetFiles(sPath, _
                                                                     Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, _
                                                                     File)
                            If Not coll2 Is Nothing AndAlso coll2.Count > 0 Then
                                For Each obj As String In coll2
                                    rFzgList.Add(obj)
                                Next
                            End If
                        Next

                        ' The message is added only when no pattern matched. The empty list is
                        ' still cached below, so unchanged input neither repeats the search nor
                        ' the message.
                        If rFzgList.Count = 0 Then _
                            TORTERIOMessaging.MessageAdd _
                            ("Keine Fahrzeugblöcke mit Namen '" & FzgBlockNames & "' gefunden", _
                            "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.getFzgList", _
                            Nothing, 255, False, Nothing)

                        ' The cache is updated only after a search in an existing directory.
                        pFzgCollPrev = rFzgList
                        pFzgStrPrev = FzgBlockNames
                        pFzgBeschraenkungPrevious = pTypePlatzBESCHRAENKUNG
                    Else
                        TORTERIOMessaging.MessageAdd _
                        ("HMap-Verzeichnis für Fzg-TopViews existiert nicht", _
                        "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.getFzgList", _
                        Nothing, 255, False, Nothing)
                    End If
                End If
            End If
            getFzgList = rFzgList
        End Function

#End Region
    End Class
#End Region

    Partial Public Class HMapObjectBase
        Inherits TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc
        ''' <summary>
        ''' Offers the layer names of the current drawing database as a drop-down list.
        ''' GetStandardValuesExclusive returns False, so the grid still accepts a typed name that is
        ''' not in the list. The list is fetched again on every GetStandardValues call, so layers
        ''' created in the meantime show up.
        ''' </summary>
        Friend Class LayerNameConverter
            Inherits StringConverter

            Public Sub New()
            End Sub

            Public Overrides Function GetStandardValuesExclusive( _
                                        ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                                        As Boolean
                Return False
            End Function

            Public Overrides Function GetStandardValuesSupported( _
                                        ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                                        As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues( _
                                        ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                                        As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rColl As Collection = TORTERIOAcTools.getLayerNameList(Nothing, TORTERIOAcConn.AcadDocDatabase_Current)
                Return New StandardValuesCollection(rColl)
            End Function

        End Class

    End Class

    Partial Public Class HMapBlock
        Inherits HMapObjectBase

        ''' <summary>
        ''' Für Double-Werte aus der Config/DB: X/Y-Koordinatenwerte mit individuellen Dezimalstelle aufbereiten
        ''' </summary>
        ''' <remarks></remarks>
        Private Class TypeConv_DoubleDecPlacesXY
            Inherits System.ComponentModel.DoubleConverter
            ''' <summary>
            ''' Rounds the value to the number of decimals in HMapPnt_XYDecPlaces_PropGrid before
            ''' the normal DoubleConverter conversion; a negative setting keeps the default
            ''' conversion. Only ConvertTo is overridden, so typed input is still parsed by the base
            ''' converter.
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                If My.Settings.HMapPnt_XYDecPlaces_PropGrid < 0 Then _
                    Return MyBase.ConvertTo(context, culture, value, destinationType)
                ' With a setting of 3 the format is '0.000', and 1234.56789 is displayed as
                ' 1234.568.
                Dim sFormat As String = "0." & StrDup(My.Settings.HMapPnt_XYDecPlaces_PropGrid, "0")
                Return MyBase.ConvertTo(context, culture, Format(value, sFormat), destinationType)
            End Function
        End Class

        Private Class TypeConv_DoubleDecPlacesZ
            Inherits System.ComponentModel.DoubleConverter
            ''' <summary>
            ''' Same scheme as the XY converter but driven by HMapPnt_ZDecPlaces_PropGrid, so
            ''' heights can use their own number of decimals.
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                If My.Settings.HMapPnt_ZDecPlaces_PropGrid < 0 Then _
                    Return MyBase.ConvertTo(context, culture, value, destinationType)
                Dim sFormat As String = "0." & StrDup(My.Settings.HMapPnt_ZDecPlaces_PropGrid, "0")
                Return MyBase.ConvertTo(context, culture, Format(value, sFormat), destinationType)
            End Function
        End Class

        ''' <summary>
        ''' Für String-Werte SymbolNamen: Liste aufbereiten
        ''' </summary>
        ''' <remarks></remarks>
        Private Class TypeConv_SymbNameList
            Inherits StringConverter

            ''' <summary>
            ''' True restricts the grid to names from the list; free text is not accepted.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValuesSupported(context As ComponentModel.ITypeDescriptorContext) As Boolean
                '' "True" damit die Werteliste (desg.) angezeigt wird.
                Return True
            End Function

            ''' <summary>
            ''' Returns the BlockNameList of the selected block's pGroup. With several blocks
            ''' selected, context.Instance is an object array, and a list is offered only if every
            ''' block has the first block's SymbolGroupName. For example, groups A, A, B set
            ''' bGroupOK at i = 2, so the result stays Nothing. Any exception, such as an instance
            ''' that is not an HMapBlock, is swallowed and also yields Nothing.
            ''' </summary>
            Public Overrides Function GetStandardValues(context As ComponentModel.ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
                Dim oResult As TypeConverter.StandardValuesCollection = Nothing

                Try
                    'Instance: 0 for one instance, non 0 for multiple instances
                    If IsArray(context.Instance) Then
                        Dim bGroupOK As Boolean = False
                        For i As Integer = 0 To DirectCast(context.Instance, Object()).GetLength(0) - 1
                            If DirectCast(DirectCast(context.Instance, Object())(0), HMapBlock).SymbolGroupName <> _
                                DirectCast(DirectCast(context.Instance, Object())(i), HMapBlock).SymbolGroupName Then
                                bGroupOK = True
                                Exit For
                            End If
                        Next
                        If bGroupOK = False Then
                            oResult = New TypeConverter.StandardValuesCollection(DirectCast(DirectCast(context.Instance, Object())(0), HMapBlock).pGroup.BlockNameList)
                        End If

                    Else
                        oResult = New TypeConverter.StandardValuesCollection(DirectCast(context.Instance, HMapBlock).pGroup.BlockNameList)
                    End If
                Catch ex As System.Exception
                    'nichts
                End Try
                Return oResult
            End Function
        End Class
        Partial Public Class TORTERIOAttRef
            ''' <summary>
            ''' Copies the attribute's owner id, object id, visibility, constant flag, text and tag
            ''' into fields at construction. The Acad… properties therefore report these stored
            ''' values, not the live attribute. HMapAtt is the config entry for the attribute; both
            ''' ByRef parameters are only read.
            ''' </summary>
            Public Sub New _
                (ByRef AttRef As AttributeReference _
                , ByRef HMapAtt As Type2BlockAttributes _
                )
                pBlRefObjID = AttRef.OwnerId
                pAttObjID = AttRef.ObjectId
                pAttVisible = AttRef.Visible
                pAttConst = AttRef.IsConstant
                pAttValue = AttRef.TextString
                pAttTag = AttRef.Tag
                pHMapAtt = HMapAtt
            End Sub

            ReadOnly Property Key() As String
                Get
                    ' Uppercased, so keys compare without regard to case. Unlike CfgLine there is
                    ' no Nothing check, so a config entry must have been passed to the
                    ' constructor.
                    Return pHMapAtt.AttName.ToUpper
                End Get
            End Property
            Public ReadOnly Property CfgLine() As String
                Get
                    Return If(pHMapAtt Is Nothing = False, pHMapAtt.CfgLineStr, "")
                End Get
            End Property
            Public ReadOnly Property HMapAtt() As Type2BlockAttributes
                Get
                    Return pHMapAtt
                End Get
            End Property
            Public ReadOnly Property AcadTagString() As String
                Get
                    Return pAttTag
                End Get
            End Property
            Public ReadOnly Property AcadTextString() As String
                Get
                    Return pAttValue
                End Get
            End Property
            Public ReadOnly Property AcadAttVisible() As Boolean
                Get
                    Return pAttVisible
                End Get
            End Property


            ''' <summary>
            ''' Liefert Attributwert in Abhängigkeit vom Attributtag
            ''' </summary>
            ''' <param name="PropName"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function getPropValue_PREV(ByVal PropName As String) As String
                ' Returns the value of placeholder '<PropName>' for this attribute. The config
                ' template is either the tag or the text template, and the value is the matching
                ' actual string. A template that is exactly the placeholder yields the whole
                ' value. Otherwise the template is split at '>' and the value is cut field by
                ' field, each field ended by a delimiter taken from the next template piece.
                ' Templates are uppercased, but the value keeps its case.
                Dim sReturn As String = ""
                ' Searched with angle brackets, so 'KG' matches '<KG>' but not a longer name such
                ' as '<KGNR>'.
                Dim sPropName As String = ("<" & PropName.ToUpper & ">").ToUpper
                Dim sPropValue As String = ""
                Dim sPropString As String = ""

                'Aus Kompatibilitätsgründen wird auch nach den <..> - Bezeichnungen abgefragt,
                'falls es noch alte Configs im Datenbestand gibt.
                'Falls die Suchbezeichnung (ohne <..>) am Beginn des Tagstrings, dann ist 
                'der Parameterwert der Textstring des Attributs. Wenn nicht, dann der Tagstring.
                If pHMapAtt.TagString.ToUpper.IndexOf(sPropName) >= 0 Then
                    'Parameterwert ist im Tagstring geführt und muss aus Textstring entnommen werden.
                    sPropValue = AcadTagString
                    ' Value and template here are the actual tag and the uppercased config tag
                    ' template.
                    sPropString = pHMapAtt.TagString.ToUpper
                Else
                    'Parameterwert ist im Textstring geführt und ist der String selbst.
                    sPropValue = AcadTextString
                    ' Value and template here are the actual text and the uppercased config text
                    ' template.
                    sPropString = pHMapAtt.TextString.ToUpper
                End If
                ' The whole template is the placeholder, so the complete tag or text is the value
                ' and no slicing is needed.
                If sPropString = sPropName Then
                    sReturn = sPropValue
                Else
                    ' Splitting '<A>-<B>' at '>' gives '<A', '-<B' and an empty last piece. Piece
                    ' i holds placeholder i, and TORTERIO_StringPart with '<' on piece i+1
                    ' supplies the delimiter that ends field i.
                    Dim arrPropStr() As String = sPropString.Split(">")
                    For i As Integer = 0 To arrPropStr.GetUpperBound(0)
                        ' Adding back the '>' removed by Split restores the placeholder end, so
                        ' piece '-<B' matches '<B>'.
                        If (arrPropStr(i) & ">").EndsWith(sPropName) Then
                            'Parameter ist im Array an Position i
                            'sucht Feldinhalte bis i
                            Dim j As Integer = 0
                            ' Walks fields 0 to i from the front of the value. Each earlier field
                            ' and its delimiter are removed from sPropValue, so field i ends up at
                            ' the start. For example, a cut field of length 2 with delimiter '-'
                            ' drops 2 + 1 = 3 leading characters.
                            Do While j <= i
                                Dim otxtDlmStr As String = ""
                                ' The last piece has no following template piece, so the delimiter
                                ' stays empty and the field takes all remaining text.
                                If j < arrPropStr.GetUpperBound(0) Then otxtDlmStr = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(arrPropStr(j + 1), 0, "<")
                                Dim Value As String
                                If otxtDlmStr.Length > 0 Then
                                    Value = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(sPropValue, 0, otxtDlmStr)
                                Else
                                    Value = sPropValue
                                End If
                                If j = i Then
                                    sReturn = Value
                                    Exit Do
                                Else
                                    ' Guards Substring: if field plus delimiter is longer than
                                    ' what is left, the value counts as used up instead of
                                    ' throwing. For example, 5 remaining characters with 4 + 2 = 6
                                    ' to remove gives an empty value.
                                    If (Value.Length + otxtDlmStr.Length) > sPropValue.Length Then
                                        sPropValue = ""
                                    Else
                                        sPropValue = sPropValue.Substring(Value.Length + otxtDlmStr.Length)
                                    End If
                                    ' The value ran out before field i, so the result below
                                    ' becomes empty.
                                    If sPropValue.Length = 0 Then Exit Do
                                End If
                                j += 1
                            Loop
                            ' Text is left only when the loop stopped at j = i. If another
                            ' template piece follows, the field is cut again with the same
                            ' delimiter, which gives the same result as in the loop. Otherwise the
                            ' remaining text, or an empty string after a run-out, is returned.
                            If sPropValue.Length > 0 AndAlso arrPropStr.GetUpperBound(0) > i Then
                                Dim otxtDlmStr As String = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(arrPropStr(j + 1), 0, "<")
                                If otxtDlmStr.Length > 0 Then
                                    sReturn = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(sPropValue, 0, otxtDlmStr)
                                Else
                                    sReturn = sPropValue
                                End If
                            Else
                                sReturn = sPropValue
                            End If
                            ' Achtung! H-Map-Dwgs von 1999 oder älter. Um Fehlschreibung eines MTexten zu vermeiden
                            If sReturn = "KGNR" OrElse sReturn = "PNUM" Then
                                sReturn = ""
                            End If
                        End If
                    Next

                End If

                Return sReturn
            End Function

        End Class
    End Class

End Class
