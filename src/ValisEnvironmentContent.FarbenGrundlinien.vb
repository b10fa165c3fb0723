' Reads tab-separated VALIS environment tables into keyed items: colour table rows, baseline
' tables (.GLIN) and symbol line tables (.SLIN). For the two file types, getContentFromFile reads
' the file, takes the version from the first line and builds an Item at each later line index.
' Each Item consumes its own header, comment, parameter and segment lines and reports how many
' through pLinesRead, so the loop can skip them. Valid items with unique keys are cached in
' pContentItems. A baseline Item can also draw itself into a CAD database through createCadEnt,
' which uses createLinetype to get or build a dashed linetype from its segments.
Option Explicit On

Imports TORTERIO.TORTERIOTools

Partial Public Class ValisEnvironmentContent


    ''' <summary>
    ''' FARBENTAB - Liste der Farben für die Darstellung
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class EnvSettingsFileItem_FARBENTAB
        Inherits EnvSettingFileItem

        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem
            'Inhalt einer Zeile der FARBENTAB 

            'Kompatibilität < 4.2
            Private pColorName As String = ""
            ''' <summary>
            ''' Components are kept as parsed doubles and only rounded to integers by the R, G and B
            ''' properties.
            ''' </summary>
            Private pR As Double = 0
            Private pG As Double = 0
            Private pB As Double = 0


            ''' <summary>
            ''' Parses the single colour row at StartIndex. A usable row is split on tabs into five
            ''' fields: numeric key, bracketed colour name, then R, G and B with comma decimals.
            ''' </summary>
            Friend Sub New(ByRef TextLines As String(), ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)

                ' The version is compared in upper case, so "valis4.1.1" also matches. Any other
                ' version parses nothing and only logs an error.
                Select Case ValisVersion.ToUpper
                    Case "VALIS4.1.1"

                        Dim tTextLine As String = TextLines(StartIndex)
                        ' A line starting with "#" is a comment; no fields are set and the item is
                        ' not marked valid.
                        If Not tTextLine.StartsWith("#") Then
                            'Standard-Farben

                            '<CDBRAUN>	"	52,78	",	"	31,76	",	"	6,27	",
                            Dim tLines As String() = tTextLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            ' Empty fields are dropped by the split, so a row needs exactly five
                            ' non-empty tab-separated fields and a positive leading number.
                            ' Example: "7<TAB><CDBRAUN><TAB>52,78<TAB>31,76<TAB>6,27" gives key 7.
                            If tLines.GetUpperBound(0) = 4 AndAlso Val(tLines(0)) > 0 Then
                                Key = CInt(Val(tLines(0)))
                                ' Strips the angle brackets, so "<CDBRAUN>" becomes "CDBRAUN".
                                pColorName = tLines(1).Trim.Replace("<", "").Replace(">", "")
                                ' Quote characters are removed and the comma becomes a period
                                ' because Val only reads a period as the decimal point. Val stops
                                ' at the first character it cannot parse, so "52,78" becomes
                                ' 52.78; unparsed text gives 0.
                                pR = Val(tLines(2).Trim.Replace(CChar("""") & "", "").Replace(",", "."))
                                pG = Val(tLines(3).Trim.Replace(CChar("""") & "", "").Replace(",", "."))
                                pB = Val(tLines(4).Trim.Replace(CChar("""") & "", "").Replace(",", "."))

                                DataStringLines.Add(tTextLine)
                                ' The row is valid only when its integer key is positive.
                                pIsValid = KeyAsInt > 0
                            End If
                        End If
                    Case Else
                        ' Unsupported versions are reported as errors and leave the item unparsed.
                        TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End Select
                Return

            End Sub

            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Code As Integer
                Get
                    ' The colour code is the integer key assigned in the constructor.
                    Return KeyAsInt
                End Get
            End Property

            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property ColorName As String
                Get
                    'System Color Name 
                    Return pColorName
                End Get
            End Property

            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property R As Integer
                Get
                    ' CInt rounds to the nearest integer and sends .5 to the even neighbour. For
                    ' example, 52.78 gives 53, 52.5 gives 52 and 53.5 gives 54.
                    Return CInt(pR)
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property G As Integer
                Get
                    Return CInt(pG)
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property B As Integer
                Get
                    Return CInt(pB)
                End Get
            End Property

            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Color As System.Drawing.Color
                Get
                    ' Builds an opaque colour from the rounded components. Color.FromArgb throws
                    ' ArgumentException if any component lies outside 0 to 255.
                    Color = System.Drawing.Color.FromArgb(R, G, B)
                End Get
            End Property
            Public Function getAsCadColor() As Teigha.Colors.Color

                ' Converts the display colour to a CAD colour, with one substitution applied
                ' below.
                getAsCadColor = Teigha.Colors.Color.FromColor(Color)
                ' Pure white (255,255,255) is returned as black; every other colour passes through
                ' unchanged.
                If getAsCadColor = Teigha.Colors.Color.FromRgb(255, 255, 255) Then
                    getAsCadColor = Teigha.Colors.Color.FromRgb(0, 0, 0)
                End If
            End Function


        End Class


    End Class

    ''' <summary>
    ''' GLIN - Grundlinientabelle
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EnvSettingsFileItem_GRUNDLINIENTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' This text is passed to every Item as CallingTypeStr and appears in error messages.
        ''' </summary>
        Private pFileType As String = "GRUNDLINIENTABELLE"

        Public Sub New(ByVal EnvSettingName As String, ByVal EnvFileNameRelative As String, ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub


        Public Overrides ReadOnly Property FileType() As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Loads the baseline table into pContentItems. It returns True only when at least one
        ''' valid item is cached; it returns False without reading anything when isValid is already
        ''' False.
        ''' </summary>
        Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            getContentFromFile = False
            If isValid Then


                ' Unless refresh is requested, a table that was already read is reused and the
                ' file is not read again.
                If refresh = True OrElse pContentItems Is Nothing Then

                    ' The dictionary is replaced before reading, so a refresh discards the old
                    ' items even if the new read fails.
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)

                    ' The file read sits outside the Try block, so file system exceptions go to
                    ' the caller.
                    Dim tText As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                    ' Removing CR turns CRLF endings into plain LF before the split.
                    tText = tText.Replace(vbCr, "")
                    ' RemoveEmptyEntries drops empty lines, so line indices count only non-empty
                    ' lines. A line holding only tabs or spaces is kept.
                    Dim tWerte As String() = tText.Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                    ' The first non-empty line must begin with "VALIS". Its trimmed text is the
                    ' version string that selects the parsing rules in Item.
                    If tWerte.Length > 0 AndAlso tWerte(0).StartsWith("VALIS") Then
                        'Version
                        pValisVersion = tWerte(0).Trim

                        ' Every index from 1 up is tried as the start of an entry. Lines that are
                        ' not entry headers produce invalid items and are passed over.
                        For i As Integer = 1 To tWerte.GetUpperBound(0)
                            Try
                                'einzelne Zeile verarbeiten
                                Dim tEnvSettingsFileItem_GRUNDLINIENTAB_Item As EnvSettingsFileItem_GRUNDLINIENTAB.Item = New EnvSettingsFileItem_GRUNDLINIENTAB.Item(tWerte, i, pValisVersion, pFileType)
                                ' An item that is not valid is ignored and the loop goes on with
                                ' the next line.
                                If Not tEnvSettingsFileItem_GRUNDLINIENTAB_Item Is Nothing AndAlso tEnvSettingsFileItem_GRUNDLINIENTAB_Item.IsValid Then
                                    ' On a duplicate key the first entry is kept and the later one
                                    ' is only reported.
                                    If pContentItems.ContainsKey(tEnvSettingsFileItem_GRUNDLINIENTAB_Item.KeyAsStr) Then
                                        'doppelte Einträge
                                        TORTERIOMessaging.MessageAdd2("Doppelter Linientyp '" & tEnvSettingsFileItem_GRUNDLINIENTAB_Item.KeyAsStr & "' in Datei: " & FileNameRelative, Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                    Else
                                        pContentItems.Add(tEnvSettingsFileItem_GRUNDLINIENTAB_Item.KeyAsStr, tEnvSettingsFileItem_GRUNDLINIENTAB_Item)
                                    End If

                                    'die restlichen Zeilen des Eintrags überspringen
                                    i += tEnvSettingsFileItem_GRUNDLINIENTAB_Item.pLinesRead
                                Else
                                    'falls falsches Ende, weitermachen
                                End If
                            Catch ex As Exception
                                ' The first exception ends reading. Items collected before it stay
                                ' in the dictionary and still count towards the result.
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute & ".", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                'falls falsches Ende, Einlesen beenden
                                Exit For
                            End Try

                        Next
                    Else
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute, Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                        ' Marking the setting invalid makes every later call return False without
                        ' reading the file.
                        isValid = False
                    End If

                End If

                ' An empty or missing dictionary gives False.
                getContentFromFile = (Not pContentItems Is Nothing AndAlso pContentItems.Count > 0)
            End If
        End Function

        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            matchesFiletype = False

            ' The extension test is case-insensitive through ToUpper, and the file must also
            ' exist.
            If FullFileName.ToUpper.EndsWith(".GLIN") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then matchesFiletype = True
            End If
        End Function


        Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            'get/set
            Private pCode As String = ""
            ''' <summary>
            ''' A value of -1 means no count line was read; the count &gt; 0 check then rejects the
            ''' entry.
            ''' </summary>
            Private pCount As Integer = -1
            Private pDistStart As Double = 0.0
            Private pDistEnd As Double = 0.0
            ''' <summary>
            ''' Segments are kept in file order, and that order becomes the dash order in
            ''' createLinetype.
            ''' </summary>
            Private pSegmentSubItems As New List(Of subItem)

            ''' <summary>
            ''' Parses one baseline entry starting at StartIndex: a header line holding only the
            ''' code, optional "#" lines, a tab-indented count line, then tab-indented segment lines
            ''' with optional "#" lines between them.
            ''' </summary>
            Friend Sub New(ByRef TextLines As String(), ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                ' Counts every line consumed from StartIndex, including the header, comments, the
                ' count line and the segments; this count ends up in pLinesRead.
                Dim tLinesRead As Integer = 0
                Try
                    Select Case ValisVersion.ToUpper
                        Case "VALIS4.1.1"

                            Dim tTextLine As String = TextLines(StartIndex)
                            ' A header must be non-blank, must not be a comment and must not begin
                            ' with a tab. Segment or comment lines reached by the caller's loop
                            ' are therefore rejected here.
                            If Not String.IsNullOrWhiteSpace(tTextLine) AndAlso Not tTextLine.StartsWith("#") AndAlso Not tTextLine.StartsWith(vbTab) Then

                                'Code<TAB>Text

                                'Werte übertragen und erste Zeile verarbeiten
                                'Code<TAB>(Anzahl)<TAB>
                                Dim tValid As Boolean = True
                                If tValid Then
                                    Dim tLines As String() = tTextLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    ' After dropping empty fields the header must hold exactly one
                                    ' field, the code. A header with a second tab-separated text
                                    ' is rejected.
                                    If tLines.GetUpperBound(0) = 0 Then
                                        pCode = tLines(0).Trim
                                        Key = pCode
                                        DataStringLines.Add(tTextLine)
                                    Else
                                        tValid = False
                                    End If
                                    ' The header line is counted even when it was rejected.
                                    tLinesRead += 1
                                End If

                                'Kommentarzeilen überspringen
                                If tValid Then
                                    ' AndAlso checks the upper bound first, so reading past the
                                    ' end of the array cannot happen here.
                                    Do While StartIndex + tLinesRead <= TextLines.GetUpperBound(0) _
                                        AndAlso TextLines(StartIndex + tLinesRead).StartsWith("#")
                                        tLinesRead += 1
                                    Loop
                                End If

                                'Untertabelle (Anzahl)
                                If tValid Then
                                    ' If the text ends right after the header, nothing more is
                                    ' read; pCount stays -1 and the entry fails the final validity
                                    ' check.
                                    If StartIndex + tLinesRead > TextLines.GetUpperBound(0) Then
                                        'falls falsches Ende, weitermachen
                                    Else
                                        Dim tTextLine2 As String = TextLines(StartIndex + tLinesRead)
                                        ' The count line has to begin with a tab. Any other line
                                        ' makes the entry invalid.
                                        If Not String.IsNullOrWhiteSpace(tTextLine2) AndAlso Not tTextLine2.StartsWith("#") AndAlso tTextLine2.StartsWith(vbTab) Then

                                            '<TAB>Anzahl<TAB>Lage_2<TAB>Lage_1
                                            'N<TAB>	100,0	<TAB>	0,0	<TAB>
                                            Dim tLines2 As String() = tTextLine2.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                            ' The count line needs exactly three fields in the
                                            ' order count, end distance, start distance. Example:
                                            ' "<TAB>5<TAB>100,0<TAB>0,0" gives count 5, DistEnd
                                            ' 100 and DistStart 0.
                                            If tLines2.GetUpperBound(0) = 2 Then
                                                pCount = CInt(Val(tLines2(0)))
                                                ' Comma decimals are changed to periods so Val can
                                                ' read them.
                                                pDistEnd = Val(tLines2(1).Replace(",", "."))
                                                pDistStart = Val(tLines2(2).Replace(",", "."))

                                                DataStringLines.Add(tTextLine2)
                                                tLinesRead += 1
                                            Else
                                                tValid = False
                                                'falls falsches Ende, weitermachen
                                            End If
                                        Else
                                            tValid = False
                                            'falls falsches Ende, weitermachen
                                        End If

                                    End If
                                End If

                                'Kommentarzeilen überspringen
                                If tValid Then
                                    Do While StartIndex + tLinesRead <= TextLines.GetUpperBound(0) _
                                        AndAlso TextLines(StartIndex + tLinesRead).StartsWith("#")
                                        tLinesRead += 1
                                    Loop
                                End If

                                'mehrere Zeilen je Einträgen
                                'evtl. Kommentare dazwischen
                                If tValid Then
                                    Do

                                        ' Reaching the end of the text ends the segment list.
                                        If TextLines.GetUpperBound(0) < StartIndex + tLinesRead Then
                                            Exit Do
                                        ElseIf TextLines(StartIndex + tLinesRead).StartsWith("#") Then
                                            tLinesRead += 1

                                        ElseIf Not TextLines(StartIndex + tLinesRead).StartsWith(vbTab) Then
                                            '<SPECIALBED>		*		*		*		*		1	<SPECIALBED>	0	0

                                            'falsches Zeilen-Ende
                                            tLinesRead -= 1
                                            Exit Do
                                        ElseIf TextLines(StartIndex + tLinesRead).StartsWith(vbTab) Then

                                            '<TAB>	0,0	<TAB>	100,0	
                                            '		5	100,0	0,0	
                                            Dim tTextLine1 As String = TextLines(StartIndex + tLinesRead)
                                            ' Each tab-indented line is handed to subItem, which
                                            ' reads the gap and dash length from it.
                                            Dim tEnvSettingsFileItem_GRUNDLINIENTAB_Item_subItem As EnvSettingsFileItem_GRUNDLINIENTAB.Item.subItem = New EnvSettingsFileItem_GRUNDLINIENTAB.Item.subItem(tTextLine1, ValisVersion)
                                            ' A segment line that fails to parse ends the list
                                            ' without being counted.
                                            If Not tEnvSettingsFileItem_GRUNDLINIENTAB_Item_subItem Is Nothing AndAlso tEnvSettingsFileItem_GRUNDLINIENTAB_Item_subItem.pIsValid Then

                                                pSegmentSubItems.Add(tEnvSettingsFileItem_GRUNDLINIENTAB_Item_subItem)

                                                DataStringLines.Add(tTextLine1)
                                                tLinesRead += 1
                                            Else
                                                'falls falsches Ende, Einlesen beenden
                                                Exit Do
                                            End If
                                        End If

                                    Loop

                                    If tValid Then
                                        ' The entry is valid only if the declared count is
                                        ' positive and matches the number of segments read. For
                                        ' example, a count of 5 with 4 segments leaves it invalid.
                                        pIsValid = pCount > 0 AndAlso pSegmentSubItems.Count = pCount AndAlso Not String.IsNullOrWhiteSpace(KeyAsStr)

                                        DataStringLines.Add(tTextLine)
                                    Else
                                        Debug.Print("Fehler bei Auswertung Linientabelle")
                                    End If
                                End If

                            End If

                        Case Else
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    End Select
                Catch ex As Exception
                    ' Exceptions are logged with the file type and start index. pLinesRead is
                    ' still set from the lines counted so far.
                    TORTERIOMessaging.MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString, Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End Try

                ' getContentFromFile uses this value to skip the lines this entry consumed.
                pLinesRead = tLinesRead
            End Sub


            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Code() As String
                Get
                    Return pCode
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property LinienAnzahl As Integer
                Get
                    ' This is the declared segment count from the file, or -1 when no count line
                    ' was read.
                    Return pCount
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property DistStart As Double
                Get
                    Return pDistStart
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property DistEnd As Double
                Get
                    Return pDistEnd
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property SegmentSubItems As List(Of subItem)
                Get
                    Return pSegmentSubItems
                End Get
            End Property

            ''' <summary>
            ''' Draws the entry along BaseGeom inside the given transaction. The result is a copy of
            ''' the whole curve when both offsets are 0; otherwise there is one shortened two-point
            ''' polyline per straight piece, all using the entry's linetype and the given layer.
            ''' </summary>
            Public Function createCadEnt(ByRef AcadDocDB As Teigha.DatabaseServices.Database, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef Space As Teigha.DatabaseServices.BlockTableRecord,
                                    ByRef BaseGeom As Teigha.DatabaseServices.Curve, ByVal LayID As Teigha.DatabaseServices.ObjectId) As Teigha.DatabaseServices.ObjectIdCollection

                createCadEnt = New Teigha.DatabaseServices.ObjectIdCollection


                'Linienkopie erzeugen, Line-Typ und Layer zuweisen

                Dim tLineTypID_New As Teigha.DatabaseServices.ObjectId = createLinetype(AcadDocDB, TrAct)

                ' If no usable linetype could be obtained, the database's current linetype
                ' (Celtype) is used instead.
                If Not tLineTypID_New.IsValid OrElse tLineTypID_New.IsErased Then tLineTypID_New = AcadDocDB.Celtype


                ' With both offsets at 0 the base curve is copied whole, with no trimming.
                If pDistStart = 0 AndAlso pDistEnd = 0 Then

                    ' Clone makes a copy that does not belong to any database yet, so it has to be
                    ' appended below.
                    Dim tNewLine As Teigha.DatabaseServices.Curve = DirectCast(BaseGeom.Clone, Teigha.DatabaseServices.Curve)

                    'Objekte schon in Transaction? "clone" nicht, Behandlung wie Neueinfügung
                    HMapValis2.HMapValis_GisObjBase.clearGisBaseEED(TrAct, DirectCast(tNewLine, Teigha.DatabaseServices.Entity))

                    tNewLine.LinetypeId = tLineTypID_New
                    ' An invalid layer id makes the entity fall back to layer "0".
                    If LayID.IsValid Then
                        tNewLine.LayerId = LayID
                    Else
                        tNewLine.Layer = "0"
                    End If

                    'Linie der Oberfläche anfügen
                    Dim nlayer As Teigha.DatabaseServices.ObjectId = Space.AppendEntity(tNewLine)
                    ' After AppendEntity, AddNewlyCreatedDBObject registers the new entity with
                    ' the transaction, so it is committed or aborted together with it.
                    TrAct.AddNewlyCreatedDBObject(tNewLine, True)
                    createCadEnt.Add(tNewLine.ObjectId)
                Else

                    Dim tStretchPoints As New Teigha.Geometry.Point3dCollection()
                    ' GetStretchPoints gives the curve's grip points. Each neighbouring pair is
                    ' treated as a straight chord, whatever the curve between them looks like.
                    BaseGeom.GetStretchPoints(tStretchPoints)
                    ' The loop stops at Count - 2 so that i + 1 is always in range; fewer than two
                    ' points produce nothing.
                    For i As Integer = 0 To tStretchPoints.Count - 2

                        Dim tPt1 As Teigha.Geometry.Point3d = tStretchPoints(i)
                        Dim tPt2 As Teigha.Geometry.Point3d = tStretchPoints(i + 1)
                        Dim tL As Double = tPt1.DistanceTo(tPt2)
                        ' A piece is drawn only if it is longer than both offsets together.
                        ' Example: length 10 with DistStart 1 and DistEnd 2 gives a line from 1 to
                        ' 8 along the piece; length 3 or less is skipped.
                        If tL > pDistStart + pDistEnd Then
                            'Zwischenübernahme der Geometrie nicht erforderlich
                            'wird zwar zweimal erzeugt, aber die einzelnen Linien können auch nach dem Erzeugen
                            ' mit Fangpunkten verknüpft sein
                            Dim tLineSeg As New Teigha.DatabaseServices.Line(tPt1, tPt2)
                            'Linie kürzen
                            If pDistStart > 0 Then
                                ' Moves the start point inward by DistStart along the temporary
                                ' line.
                                tPt1 = tLineSeg.GetPointAtDist(pDistStart)
                            End If
                            If pDistEnd > 0 Then
                                ' Moves the end point back from the far end by DistEnd.
                                tPt2 = tLineSeg.GetPointAtDist(tLineSeg.Length - pDistEnd)
                            End If

                            'erstes Liniensegment
                            Dim newPoli As New Teigha.DatabaseServices.Polyline(2)

                            ' Only X and Y are taken; the polyline keeps its default elevation, so
                            ' the Z values of the points are not carried over.
                            newPoli.AddVertexAt(0, New Teigha.Geometry.Point2d(tPt1.X, tPt1.Y), 0, 0, 0)
                            newPoli.AddVertexAt(1, New Teigha.Geometry.Point2d(tPt2.X, tPt2.Y), 0, 0, 0)

                            newPoli.LinetypeId = tLineTypID_New
                            If LayID.IsValid Then
                                newPoli.LayerId = LayID
                            Else
                                newPoli.Layer = "0"
                            End If

                            Dim newlineId As Teigha.DatabaseServices.ObjectId = Space.AppendEntity(newPoli)
                            TrAct.AddNewlyCreatedDBObject(newPoli, True)

                            ' The temporary line was never added to the database, so it is
                            ' disposed here.
                            tLineSeg.Dispose()
                            tLineSeg = Nothing
                        End If
                    Next
                End If


                ' An empty result is disposed and Nothing is returned, so callers must handle
                ' Nothing.
                If Not createCadEnt Is Nothing AndAlso createCadEnt.Count = 0 Then
                    createCadEnt.Dispose()
                    createCadEnt = Nothing
                End If

            End Function
            ''' <summary>
            ''' Returns the id of the linetype named after the code. It reuses an existing,
            ''' non-erased record or builds a new one from the segments and adds it to the
            ''' transaction.
            ''' </summary>
            Private Function createLinetype(ByRef AcadDocDB As Teigha.DatabaseServices.Database, ByRef TrAct As Teigha.DatabaseServices.Transaction) As Teigha.DatabaseServices.ObjectId
                createLinetype = Teigha.DatabaseServices.ObjectId.Null

                Dim tLTName As String = getLinetypeName()

                Dim tLineTypId As Teigha.DatabaseServices.ObjectId = Teigha.DatabaseServices.ObjectId.Null

                ' The table is opened for reading first and only upgraded to write mode when a
                ' record has to be added.
                Dim tLinTypTable As Teigha.DatabaseServices.LinetypeTable = DirectCast(TrAct.GetObject(AcadDocDB.LinetypeTableId, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.LinetypeTable)
                If tLinTypTable.Has(tLTName) Then
                    tLineTypId = tLinTypTable(tLTName)
                End If

                ' A linetype that already exists under this name is reused as it is; it is not
                ' rebuilt from the current segments.
                If tLineTypId.IsValid AndAlso Not tLineTypId.IsErased Then
                    createLinetype = tLineTypId
                Else
                    Dim tLtr As New Teigha.DatabaseServices.LinetypeTableRecord()
                    tLtr.Name = tLTName
                    tLtr.AsciiDescription = tLTName


                    ' Each segment gives two dash entries: a drawn dash and the gap after it.
                    tLtr.NumDashes = pSegmentSubItems.Count * 2
                    Dim i As Integer = 0
                    For Each tSegmentSubItem As subItem In pSegmentSubItems
                        ' Positive lengths are drawn and negative lengths are gaps. Example:
                        ' segments (Dist 2, Len 5) and (Dist 1, Len 0.5) give 5, -2, 0.5, -1.
                        tLtr.SetDashLengthAt(i, tSegmentSubItem.Len)
                        tLtr.SetDashLengthAt(i + 1, -1.0 * tSegmentSubItem.Dist)
                        i += 2
                    Next


                    ' Write mode is only requested when the table is not already open for writing.
                    If Not tLinTypTable.IsWriteEnabled Then
                        tLinTypTable = DirectCast(TrAct.GetObject(AcadDocDB.LinetypeTableId, Teigha.DatabaseServices.OpenMode.ForWrite), Teigha.DatabaseServices.LinetypeTable)
                    End If
                    tLineTypId = tLinTypTable.Add(tLtr)
                    ' Registering the new record with the transaction makes it committed or rolled
                    ' back together with the entities that use it.
                    TrAct.AddNewlyCreatedDBObject(tLtr, True)
                    createLinetype = tLineTypId

                End If

            End Function

            Private Function getLinetypeName() As String
                ' Concatenating with "" turns a Nothing code into an empty string before the
                ' prefix is added and the name goes through AppConstants.convertToValidName.
                Return AppConstants.convertToValidName("VALIS_" & (pCode & ""))
            End Function

            ''' <summary>
            ''' One segment line of a baseline entry, made of the gap before a dash and the dash
            ''' length.
            ''' </summary>
            Public Class subItem
                Private pDist As Double = 0.0
                Private pLen As Double = 0.0
                Friend pIsValid As Boolean = False

                Public Sub New(ByVal LineStr As String, ByVal ValisVersion As String)

                    ' Only non-blank, non-comment lines that begin with a tab are parsed; any
                    ' other line leaves pIsValid False.
                    If Not String.IsNullOrWhiteSpace(LineStr) AndAlso Not LineStr.StartsWith("#") AndAlso LineStr.StartsWith(vbTab) Then

                        Dim tValid As Boolean = True


                        Dim tLines As String() = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        ' At least two non-empty fields are required; any further fields are
                        ' ignored.
                        If tLines.GetUpperBound(0) < 1 Then
                            tValid = False
                        Else
                            ' The first field is the gap (Dist) and the second is the dash length
                            ' (Len). Example: "<TAB>2<TAB>5" gives Dist 2 and Len 5.
                            pDist = Val(tLines(0).Replace(",", "."))
                            pLen = Val(tLines(1).Replace(",", "."))

                            ' Both values must be positive; text that Val cannot read becomes 0
                            ' and makes the segment invalid.
                            pIsValid = (tValid AndAlso pDist > 0 AndAlso pLen > 0)
                        End If

                    End If

                End Sub

                <System.ComponentModel.Category("ThenEnvSettingItemSub")>
                Public ReadOnly Property Dist As Double
                    Get
                        Return pDist
                    End Get
                End Property

                <System.ComponentModel.Category("EnvSettingItemSub")>
                <System.ComponentModel.DisplayName("Relativbreite")>
                Public ReadOnly Property Len As Double
                    Get
                        ' This value is shown as "Relativbreite" in a property grid and serves as
                        ' the dash length in createLinetype.
                        Return pLen
                    End Get
                End Property

            End Class
        End Class

    End Class

    ''' <summary>
    ''' SLIN - Symbolliniententabelle
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class EnvSettingsFileItem_SYMBLINIENTAB
        '<SPECIALBED>	SpezialFlss_1	0	0.0	0.0	3.5	1	4.5	0
        '-10	POST2
        '-11	POST2
        '-12	POST2
        '-13	POST2
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' This text is passed to every symbol line Item as CallingTypeStr and appears in error
        ''' messages.
        ''' </summary>
        Private pFileType As String = "SYMBOLLINIENTABELLE"

        Public Sub New(ByVal EnvSettingName As String, ByVal EnvFileNameRelative As String, ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType() As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Works like the baseline loader but builds symbol line items; it has the same caching,
        ''' header check, duplicate handling and stop on the first exception.
        ''' </summary>
        Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            getContentFromFile = False
            If isValid Then


                If refresh = True OrElse pContentItems Is Nothing Then

                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)

                    Dim tText As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                    tText = tText.Replace(vbCr, "")
                    Dim tWerte As String() = tText.Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                    If tWerte.Length > 0 AndAlso tWerte(0).StartsWith("VALIS") Then
                        'Version
                        pValisVersion = tWerte(0).Trim

                        ' Every index from 1 up is tried as the start of an entry.
                        For i As Integer = 1 To tWerte.GetUpperBound(0)
                            Try
                                'einzelne Zeile verarbeiten
                                Dim tEnvSettingsFileItem_SYMBLINIENTAB_Item As EnvSettingsFileItem_SYMBLINIENTAB.Item = New EnvSettingsFileItem_SYMBLINIENTAB.Item(tWerte, i, pValisVersion, pFileType)
                                ' Valid items move i forward by pLinesRead - 1, and Next adds one
                                ' more, so the next attempt starts at the first unconsumed line.
                                ' Example: an entry at i=3 that reads two lines gives i=4, then
                                ' Next makes it 5.
                                If Not tEnvSettingsFileItem_SYMBLINIENTAB_Item Is Nothing AndAlso tEnvSettingsFileItem_SYMBLINIENTAB_Item.IsValid Then
                                    If pContentItems.ContainsKey(tEnvSettingsFileItem_SYMBLINIENTAB_Item.KeyAsStr) Then
                                        'doppelte Einträge
                                        TORTERIOMessaging.MessageAdd2("Doppelter Linientyp '" & tEnvSettingsFileItem_SYMBLINIENTAB_Item.KeyAsStr & "' in Datei: " & FileNameRelative, Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                    Else
                                        pContentItems.Add(tEnvSettingsFileItem_SYMBLINIENTAB_Item.KeyAsStr, tEnvSettingsFileItem_SYMBLINIENTAB_Item)
                                    End If

                                    'die restlichen Zeilen des Eintrags überspringen
                                    i += tEnvSettingsFileItem_SYMBLINIENTAB_Item.pLinesRead - 1
                                Else
                                    'falls falsches Ende, weitermachen
                                End If

                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute & ".", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                'falls falsches Ende, Einlesen beenden
                                Exit For
                            End Try

                        Next
                    Else
                        ' A file without the "VALIS" header is reported, and the setting is marked
                        ' invalid for all later calls.
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute, Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                        isValid = False
                    End If

                End If

                getContentFromFile = (Not pContentItems Is Nothing AndAlso pContentItems.Count > 0)
            End If
        End Function

        ''' <summary>
        ''' The extension test is case-insensitive, and the file must also exist.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            matchesFiletype = False

            If FullFileName.ToUpper.EndsWith(".SLIN") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then matchesFiletype = True
            End If
        End Function

        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            '<SPECIALBED>	SpezialFlss_1	0	0.0	0.0	3.5	1	4.5	0
            'get/set
            Private pValisVersion As String = ""
            Private pCode As String = ""
            Private pMode As Integer = 0
            ''' <summary>
            ''' DistEnd is read before DistStart in the parameter line.
            ''' </summary>
            Private pDistStart As Double = 0.0
            Private pDistEnd As Double = 0.0
            Private pDist As Double = 0.0
            Private pDistMin As Double = 0.0
            Private pDistMid As Double = 0.0
            Private pSymbParam As Double = 0.0
            Private pSymbCode As String = ""


            ''' <summary>
            ''' Parses one symbol line entry: a header holding only the code, optional "#" lines,
            ''' then one tab-indented parameter line.
            ''' </summary>
            Friend Sub New(ByRef TextLines As String(), ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim tLinesRead As Integer = 0
                ' Keeps the version this item was parsed with.
                pValisVersion = ValisVersion
                Try
                    Select Case ValisVersion.ToUpper
                        ' This file type accepts both version strings; any other version is only
                        ' reported.
                        Case "VALIS4.1.1", "VALIS4.3.1"

                            Dim tTextLine As String = TextLines(StartIndex)
                            If Not String.IsNullOrWhiteSpace(tTextLine) AndAlso Not tTextLine.StartsWith("#") AndAlso Not tTextLine.StartsWith(vbTab) Then

                                'Code<TAB>Text

                                'Werte übertragen und erste Zeile verarbeiten
                                'Code<TAB>(Anzahl)<TAB>
                                Dim tValid As Boolean = True
                                If tValid Then
                                    Dim tLines As String() = tTextLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    ' The header must hold exactly one non-empty field, the code.
                                    If tLines.GetUpperBound(0) = 0 Then
                                        pCode = tLines(0).Trim
                                        Key = pCode
                                        DataStringLines.Add(tTextLine)
                                    Else
                                        tValid = False
                                    End If
                                    tLinesRead += 1
                                End If

                                'Kommentarzeilen überspringen
                                If tValid Then
                                    Do While StartIndex + tLinesRead <= TextLines.GetUpperBound(0) _
                                        AndAlso TextLines(StartIndex + tLinesRead).StartsWith("#")
                                        tLinesRead += 1
                                    Loop
                                End If

                                'Untertabelle (Anzahl)
                                If tValid Then
                                    ' If the text ends after the header, tValid stays True, so the
                                    ' item becomes valid with all parameters left at their
                                    ' defaults.
                                    If StartIndex + tLinesRead > TextLines.GetUpperBound(0) Then
                                        'falls falsches Ende, weitermachen
                                    Else
                                        Dim tTextLine2 As String = TextLines(StartIndex + tLinesRead)
                                        ' A next line that is not tab-indented makes the entry
                                        ' invalid.
                                        If Not String.IsNullOrWhiteSpace(tTextLine2) AndAlso Not tTextLine2.StartsWith("#") AndAlso tTextLine2.StartsWith(vbTab) Then

                                            '<TAB>Mode<TAB>Lage_2<TAB>Lage_1<TAB>Abstand - Vertriktal<TAB>Abstand - Minimum<TAB>Abstand - Zentral<TAB>Symbolparameter<TAB>Symbolcode
                                            '<SPECIALBED>		*		*		*		*		1	<SPECIALBED>	0	0
                                            Dim tLines2 As String() = tTextLine2.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                            ' Exactly eight fields are required: mode, DistEnd,
                                            ' DistStart, Dist, DistMin, DistMid, SymbParam and
                                            ' SymbCode. Example:
                                            ' "<TAB>1<TAB>0,5<TAB>0,5<TAB>10,0<TAB>2,0<TAB>5,0<TAB>1<TAB>POST2".
                                            If tLines2.GetUpperBound(0) = 7 Then
                                                ' Non-numeric fields such as "*" give 0 through Val.
                                                pMode = CInt(Val(tLines2(0)))
                                                pDistEnd = Val(tLines2(1).Replace(",", "."))
                                                pDistStart = Val(tLines2(2).Replace(",", "."))
                                                pDist = Val(tLines2(3).Replace(",", "."))
                                                pDistMin = Val(tLines2(4).Replace(",", "."))
                                                pDistMid = Val(tLines2(5).Replace(",", "."))
                                                pSymbParam = Val(tLines2(6).Replace(",", "."))
                                                ' The symbol code is kept as trimmed text, not
                                                ' parsed as a number.
                                                pSymbCode = tLines2(7).Trim

                                                DataStringLines.Add(tTextLine2)
                                                tLinesRead += 1
                                            Else
                                                tValid = False
                                                'falls falsches Ende, weitermachen
                                            End If
                                        Else
                                            tValid = False
                                            'falls falsches Ende, weitermachen
                                        End If

                                    End If
                                End If

                                If tValid Then
                                    ' Only a non-blank key is needed for validity; the parameter
                                    ' values themselves are not checked.
                                    pIsValid = Not String.IsNullOrWhiteSpace(KeyAsStr)

                                Else
                                    Debug.Print("Fehler bei Auswertung Symbollinientabelle")
                                End If
                            End If

                        Case Else
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    End Select
                Catch ex As Exception
                    ' Exceptions are logged with the file type and start index. pLinesRead below
                    ' still holds the lines counted so far.
                    TORTERIOMessaging.MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString, Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End Try

                ' The caller uses this count, minus one, to skip the lines of this entry.
                pLinesRead = tLinesRead
            End Sub

            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Code() As String
                Get
                    Return pCode
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Mode() As Integer
                Get
                    Return pMode
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property DistStart As Double
                Get
                    Return pDistStart
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property DistEnd As Double
                Get
                    Return pDistEnd
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Dist As Double
                Get
                    Return pDist
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property DistMin As Double
                Get
                    Return pDistMin
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property DistMid As Double
                Get
                    Return pDistMid
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property SymbParam As Double
                Get
                    Return pSymbParam
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property SymbCode() As String
                Get
                    Return pSymbCode
                End Get
            End Property


        End Class

    End Class

End Class
