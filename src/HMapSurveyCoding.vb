' Turns survey point codes into drawing changes in a BricsCAD database, driven by a
' semicolon-separated code list. readConfigFile parses each row into a CodeDefItem and keeps the
' result in shared fields, along with the set of CodeOrder groups. getNextCode then peels the
' leading code off a point's code string by searching those shared tables, not the list passed to
' the drawing functions. doPointDraw walks the points in key order and lets each matched item
' rename, re-layer, scale or rotate the point's block, possibly consuming and erasing following
' points. doLineDraw walks the same points, strings them into polylines keyed by code and index,
' and appends them to model space as one new group; both passes need the config to have been read
' first.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports System.ComponentModel
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn

Public Class HMapSurveyCoding
    ''' <summary>
    ''' Relative folder holding the selectable code lists; getConfigDirName joins it onto the
    ''' TORTERIOAcadAppsPath setting.
    ''' </summary>
    Private Const pConfigDirName As String = "HMapNET\HMapCodeLists"
    ''' <summary>
    ''' Only files matching this pattern in the top level of that folder are offered by
    ''' getConfigFiles.
    ''' </summary>
    Private Const pConfigFileExtensionFilter As String = "*.csv"

    Friend Const HMapSurveyCodingEnabled As Boolean = True

    ''' <summary>
    ''' One parsed row of the code list. Shared members hold the cache of all rows from the last
    ''' file read and the list of CodeOrder groups that sets the search order for codes. The single
    ''' constructor takes a text row, and the fields are not changed after construction.
    ''' </summary>
    Public Class CodeDefItem
        'ConfigFileName:             TORTERIOStandard.ini: "TORTERIO > ACAD-Apps > HMAP > CodeDefCSVFile"

        'CodeOrder + TORTERIOKey_ + Code: The sortlist key...
        '       TORTERIOKey_             work with the filters
        'CodeOrder...                one char, 0-9 or a-y, the order for that filters appliance (Description see below)
        '       0, 1, 2             The main Codes (first chars in Code-String), Config File result is: CodeOrder"0"TORTERIOKey_14

        'All the point coding handling will be in the code behinde program... The Config file can only handle the defined form,
        'no layers or point-code-replacement are possible! Except for the layers...
        '
        '    LineLayer, SymbLayer ARE used, but for further use, no coding
        'The Point-Codes behind are also cutted for the line process, the line process gives no Result-back when not activated...
        'Normally the poin-attribusion will be changed as required... 
        '
        '
        'Example:
        '-------- in TORTERIOStanard.ini file --------------------------------------------------------------------------------------------------
        '   TORTERIO
        '   ACAD-Apps
        '   HMAP
        '       CodeDefCSVFile                  "C:\DropBox\ServiceYWNT3\HMap\Config\HMap_TestPDS_CodeDefCSVFile.csv"
        '----------------------------------------------------------------------------------------------------------------------------------
        '
        '-------- CodeDefCSVFile Example 1 ------------------------------------------------------------------------------------------------
        Private Const FieldsSep As String = ";"
        ' ;line CodeOrder  ;SymbCommand ;SymbCommandParameter;SymbName                 ;SymbHoldOrig, NOT alldays in header ! ;SymbLayer ;SymbScale;SymbScaleFunction ;SymbRot;SymbRotFunction ;LineCommand ;LineCommandParameter ;LineLayer ;PolygonCommand ;PolygonParameter  ;PolygonLayer ;PolygonFillType ;PolygonFillScale;PolygonFillScaleFunction;PolygonFillRot;PolygonFillRotFunction;Description
        ' ;line 0         ;SYMBPLACE  ;13                ;geoProd1:Arbobjekt_BA    ;1                                      ;BaumArt   ;5.0      ;PNext           ;aliaaly  ;PNext           ;PLINESTART  ;15                 ;Leitungsweg_BA ;Leitungsweg_BA ;Leitungsweg_BA;hatch       ;0.2             ;PNext2         ;0        ;pnext2       ;Bauart=13 BA Mittelspannung
        '----------------------------------------------------------------------------------------------------------------------------------
        '
        '-------- Line CodeOrder Example 1 ------------------------------------------------------------------------------------------------
        'LINECOMMAND         = LineCommand
        'LINECOMMANDPARAMETER= LineCommandparameter
        'LINELAYER           = lineLayer           
        'SYMBCOMMAND         = SymbCommand
        'SYMBCOMMANDPARAMETER= SymbCommandparameter
        'SYMBNAME            = SymbName
        'SYMBHOLDORIG        = SymbHoldOrig         ' Kopie verwenden die alet Punktkodierung (1) löschen
        'SYMBLAYER           = SymbLayer
        'SYMBSCALE           = SymbScale
        'SYMBSCALEFUNCTION   = SymbScaleFunction
        'SYMBROT             = SymbRot
        'SYMBROTFUNCTION     = SymbRotFunction
        'POLYGONCOMMAND      = PolygonCommand
        'POLYGONCOMMANDPARAMETER = PolygonCommandparameter
        'POLYGONLAYER        = PolygonLayer
        'POLYGONPARAMETER    = Polygonparameter
        'POLYGONFILLSCALE    = PolygonFillScale       ' Skale für HatchScale
        'POLYGONFILLSCALEFUNCTION = PolygonFillScaleFunction
        'POLYGONFILLROT      = PolygonFillRot
        'POLYGONFILLROTFUNCTION  = PolygonFillRotFunction
        'POLYGONFILLTYPE     = PolygonFillType
        'DESCRIPTION         = all the rest from here, until the next field char
        '----------------------------------------------------------------------------------------------------------------------------------
        '

        '-------- LineCommand Example 1 ---------------------------------------------------------------------------------------------------
        ' Create a line (PLINE) with the given points...
        ' The line gets the given LineCommand as attribute and the given SymbolCode as XDATA "hidden" Symbol 
        ' to the end of the line. The start XDATA is optional for specific drawing. The additional coding moves to an XDATA entry:
        ' XDATA - CODES:
        '   TORTERIOKey_14                       For the NameCode and the LayerName on the last PLINEVERTEX
        '   TORTERIOSymbol_14                    The symbol name (HoldOrig)
        '   TORTERIOSymbolParent_14              Optional, the main deviceName in line process. (Normaly not used, the code is added after the draw process.. )
        ' The Symbol XDATA not necessary. The LineCommand gives the Symbolvaribles:
        '   TORTERIOKey_14   ;LineCommand  ;LineCommandParam ;LineCommandLayer 
        ' 
        '0  ;14          ;PLine        ;<String> blank   ;<Layer of the Line>

        ' Create a Polygon (PLINE) with the given points...
        ' The Polygon gets the given PolygonCommand as attribute and the given SymbolCode as XDATA "hidden" Symbol 
        ' to the end of the Polygon. The start XDATA is optional for specific drawing. The additional coding moves to an XDATA entry:
        ' XDATA - CODES:
        '   TORTERIOKey_29                       For the hatch type name
        '   TORTERIOSymbol_14                    The symbol name (HoldOrig)
        '   TORTERIOSymbolParent_14              Optional, the main deviceName in line process. (Normaly not used, the code is added after the draw process.. )
        ' The Symbol XDATA not necessary. The PolygonCommand gives the Symbolvariables:
        '   TORTERIOKey_29   ;LineCommand  ;LineCommandParam ;LineCommandLayer 
        ' 
        '0   ;29         ;PLinePoly    ;<String> blank   ;<Layer of the Line>   ;<HatchTyp 'S', '---'> ;<HatchLayer>
        '----------------------------------------------------------------------------------------------------------------------------------
        '

        '-------- File-Field-Structure ----------------------------------------------------------------------------------------------------
        ' The File has no header... Are skiped fields included (now says 22)
        ' Code	CodeOrder	SymbCommand	SymbCommandParameter	SymbName	SymbLayer	SymbScale	SymbScaleFunction	SymbRot	SymbRotFunction	LineCommand	LineCommandParameter	LineLayer	PolygonCommand	PolygonParameter	PolygonLayer	PolygonFillType	PolygonFillScale	PolygonFillScaleFunction	PolygonFillRot	PolygonFillRotFunction	Description
        Private Const FieldsCount As Integer = 22
        '----------------------------------------------------------------------------------------------------------------------------------

        Private Const LineIgnoreChar As String = "#"

        ''' <summary>
        ''' Parses one row. Field 0 is skipped because rows begin with the separator, so Code is
        ''' field 1 and, without a SymbHoldOrig column, Description is field 22. A blank or Nothing
        ''' row leaves every field at its default, so Code stays empty and isValid rejects the item.
        ''' Any failure while reading fields is rethrown with the column index reached.
        ''' </summary>
        Public Sub New(ByVal InputLine As String)
            Dim doInit As Boolean = True
            Dim tArray() As String = {}

            If doInit Then
                If IsNothing(InputLine) OrElse InputLine.Trim.Length = 0 Then doInit = False
            End If

            If doInit Then
                tArray = Split(InputLine, FieldsSep)
                ' The row must split into at least 23 parts. A row with 22 separators has upper
                ' bound 22 and passes; one with 21 separators is rejected before any field is
                ' read.
                If tArray.GetUpperBound(0) < CodeDefItem.FieldsCount Then Throw New System.Exception("Zeile aus ConfigFile unvollständig")
            End If

            If doInit Then
                ' i is advanced after each field, so in the Catch it names the column being read
                ' when reading failed. A SymbHoldOrig column shifts every later field one place
                ' right and needs one more part.
                Dim i As Integer = 1
                Try
                    'Datei wird mit den Feldsep. ; gesplited, d.h. i = 0 darf nicht verwendet werden
                    pCode = tArray(i).Trim : i += 1
                    ' CodeOrder is upper-cased, so order 'a' and 'A' fall into the same group key.
                    pCodeOrder = tArray(i).Trim.ToUpper : i += 1

                    pSymbCommand = tArray(i).Trim : i += 1
                    pSymbCommandParameter = tArray(i).Trim : i += 1

                    pSymbName = tArray(i).Trim : i += 1

                    ' pSymbHoldOrigExists is shared and is set by readConfigFile from the whole
                    ' file text before any row is parsed, so every row of one file is read with
                    ' the same column layout.
                    If pSymbHoldOrigExists Then
                        ' Val yields 0 for empty or non-numeric text, so only a positive number
                        ' such as '1' turns the flag on.
                        pSymbHoldOrig = (Val(tArray(i).Trim) > 0) : i += 1
                    End If

                    pSymbLayer = tArray(i).Trim : i += 1
                    If tArray(i).Trim.Length > 0 Then
                        ' Val skips blanks, so ' 5,0 ' still reads as 5.0. An empty cell is
                        ' skipped and keeps the default 1.0, which doPointHandling treats as 'no
                        ' scale'.
                        pSymbScale = Val(tArray(i).Replace(",", ".")) ' convert German decimal comma to English decimal point
                    End If
                    i += 1
                    pSymbScaleFunction = tArray(i).Trim : i += 1

                    If tArray(i).Trim.Length > 0 Then
                        pSymbRot = Val(tArray(i).Replace(",", ".")) ' convert German decimal comma to English decimal point
                    End If
                    i += 1
                    pSymbRotFunction = tArray(i).Trim : i += 1

                    pLineCommand = tArray(i).Trim : i += 1
                    pLineCommandParameter = tArray(i).Trim : i += 1
                    pLineLayer = tArray(i).Trim : i += 1

                    pPolygonCommand = tArray(i).Trim : i += 1
                    pPolygonParameter = tArray(i).Trim : i += 1
                    pPolygonLayer = tArray(i).Trim : i += 1
                    pPolygonFillType = tArray(i).Trim : i += 1

                    If tArray(i).Trim.Length > 0 Then
                        pPolygonFillScale = Val(tArray(i).Replace(",", ".")) ' convert German decimal comma to English decimal point
                    End If
                    i += 1

                    pPolygonFillScaleFunction = tArray(i).Trim : i += 1
                    If tArray(i).Trim.Length > 0 Then
                        pPolygonFillRot = Val(tArray(i).Replace(",", ".")) ' convert German decimal comma to English decimal point
                    End If
                    i += 1

                    pPolygonFillRotFunction = tArray(i).Trim : i += 1

                    ' Description is read from this one part only; text after a further separator
                    ' is not read.
                    pDescription = tArray(i).Trim : i += 1

                    ' Each parsed row registers its CodeOrder group in the shared sort list, even
                    ' rows that are later dropped as invalid or duplicate. The value equals the
                    ' key, and getNextCode walks the values in sorted order as search priority.
                    ' The list is shared across files, and only myFinalize empties it.
                    If pCodeDefSortItems Is Nothing Then pCodeDefSortItems = New SortedList(Of String, String)
                    If Not pCodeDefSortItems.ContainsKey("TORTERIOKey_" & pCodeOrder) Then
                        pCodeDefSortItems.Add("TORTERIOKey_" & pCodeOrder, "TORTERIOKey_" & pCodeOrder)
                    End If

                Catch ex As System.Exception
                    ' The original exception is discarded. readConfigFile catches this per row,
                    ' logs it with the row number and skips the row.
                    Throw New System.Exception("Zeile aus ConfigFile fehlerhaft, Spalte " & i.ToString)
                End Try
            End If
        End Sub

            'Code	CodeOrder	SymbCommand	SymbCommandParameter	SymbName	SymbLayer	SymbScale	SymbScaleFunction	SymbRot	SymbRotFunction	LineCommand	LineCommandParameter   LineLayer	PolygonCommand	PolygonParameter	PolygonLayer	PolygonFillType	PolygonFillScale	PolygonFillScaleFunction	PolygonFillRot	PolygonFillRotFunction	Description

            ';Code;CodeOrder;SymbCommand;SymbCommandParameter;SymbName;SymbLayer;SymbScale;SymbScaleFunction;SymbRot;SymbRotFunction;LineCommand;LineCommandParameter;LineLayer;PolygonCommand; PolygonParameter ; PolygonLayer  ; PolygonFillType ; PolygonFillScale;PolygonFillScaleFunction;  PolygonFillRot;  PolygonFillRotFunction;  Description
            ' ;pCode   ;pCodeOrder   ;pSymbCommand;pSymbCommandParameter;pSymbName;pSymbLayer;pSymbScale;pSymbScaleFunction;pSymbRot;pSymbRotFunction;pLineCommand;pLineCommandParameter;pLineLayer;pPolygonCommand;pPolygonParameter; pPolygonLayer ; pPolygonFillType; pPolygonFillScale;pPolygonFillScaleFunction; pPolygonFillRot; pPolygonFillRotFunction; pDescription

        Private pCode As String = "" '1
        ''' <summary>
        ''' Upper-cased group id. It is combined into Key and into the shared sort list, so it
        ''' decides which codes getNextCode tries first.
        ''' </summary>
        Private pCodeOrder As String = "" '2
        Private pSymbCommand As String = "" '3
        Private pSymbCommandParameter As String = "" '4
        Private pSymbName As String = "" '5
        ''' <summary>
        ''' Shared, not per row: True when the current file has a SYMBHOLDORIG column, which
        ''' switches the constructor to the layout with one extra field.
        ''' </summary>
        Private Shared pSymbHoldOrigExists As Boolean = False
        Private pSymbHoldOrig As Boolean = False '6
        Private pSymbLayer As String = "" '7
        ''' <summary>
        ''' 1.0 means unchanged; doPointHandling only rescales when this value differs from 1.
        ''' </summary>
        Private pSymbScale As Double = 1.0 '8
        ''' <summary>
        ''' doPointHandling handles only PNEXT, PNEXT2 and PNEXT2A here; any other non-empty text is
        ''' reported as unknown.
        ''' </summary>
        Private pSymbScaleFunction As String = ""   'COMPAREDIST PNEXT PNEXT2 PNEXT2A PNEXT3 ...
        Private pSymbRot As Double = 0
        ''' <summary>
        ''' doPointHandling handles only PNEXT here; any other non-empty text is reported as
        ''' unknown.
        ''' </summary>
        Private pSymbRotFunction As String = "" 'COMPAREDIST PNEXT PNEXT2 PNEXT2A PNEXT3 ...
        ''' <summary>
        ''' doLineDraw compares this upper-cased against PLINESTART, PLINESTARTCONTINUE, PLINEEND,
        ''' PLINETOPNT1, PLINEINDEX and ECHOMSG.
        ''' </summary>
        Private pLineCommand As String = "" '9
        ''' <summary>
        ''' For a PLINEINDEX row this is the index text appended to the line key; for ECHOMSG it is
        ''' the message text.
        ''' </summary>
        Private pLineCommandParameter As String = "" '10
        Private pLineLayer As String = "" '11
        Private pPolygonCommand As String = "" '12
        Private pPolygonParameter As String = "" '13
        Private pPolygonLayer As String = "" '14
        Private pPolygonFillType As String = "" '15
        Private pPolygonFillScale As Double = 1 '16
        Private pPolygonFillScaleFunction As String = ""  'COMPAREDIST PNEXT PNEXT2 PNEXT2A PNEXT3 ...
        Private pPolygonFillRot As Double = 0 '17
        Private pPolygonFillRotFunction As String = ""
        Private pDescription As String = "" '18 ...

        Public ReadOnly Property Code As String
            Get
                Return pCode
            End Get
        End Property

        Public ReadOnly Property SymbHoldOrig As Boolean
            Get
                Return pSymbHoldOrig
            End Get
        End Property

        Public ReadOnly Property Key As String
            Get
                ' Holds both the order and the upper-cased code: order '0' and code '14' give
                ' 'TORTERIOKey_0TORTERIOKey_14'. The SortedList therefore keeps the rows grouped
                ' by CodeOrder.
                Return getKey("TORTERIOKey_" & pCodeOrder, pCode)
            End Get
        End Property

        ''' <summary>
        ''' Only a non-empty Code is required; every other field may be empty.
        ''' </summary>
        Public ReadOnly Property isValid As Boolean
            Get
                Dim mReturn As Boolean = True

                mReturn = mReturn AndAlso pCode.Trim.Length > 0

                Return mReturn
            End Get
        End Property

        Public ReadOnly Property LineCommand As String
            Get
                ' Upper-cased so that config text matches the command names in doLineDraw
                ' regardless of case.
                Return pLineCommand.ToUpper
            End Get
        End Property

        Public ReadOnly Property LineCommandIsForIndex As Boolean
            Get
                ' A PLINEINDEX row draws nothing itself. doLineDraw uses it as a suffix after
                ' another code and appends its LineCommandParameter to that code's line key.
                Return (pLineCommand.ToUpper = "PLINEINDEX")
            End Get
        End Property

        Public ReadOnly Property LineCommandIsForEnd As Boolean
            Get
                ' Both end commands finish the open line at this point; doLineDraw also closes a
                ' PLINETOPNT1 line back to its first vertex.
                Return (pLineCommand.ToUpper = "PLINETOPNT1" OrElse pLineCommand.ToUpper = "PLINEEND")
            End Get
        End Property

        Public ReadOnly Property LineCommandParameter As String
            Get
                Return pLineCommandParameter
            End Get
        End Property

        Public ReadOnly Property LineLayer As String
            Get
                Return pLineLayer
            End Get
        End Property

        ''' <summary>
        ''' Applies this row's symbol settings to one point block. It loads the cache data, changes
        ''' name, layer and scale as configured, and runs scale and rotation functions that need
        ''' following points from HMapPnts. It also stores the height range of the points used and
        ''' saves the cache only if something changed. Returns True on any change; nextPntsUsed
        ''' reports how many following points were consumed (0, 1 or 2).
        ''' </summary>
        Public Function doPointHandling(ByRef TrAct As Transaction, ByRef HMapPnt As HMapObjects.HMapBlock, ByRef HMapPnts As SortedList(Of String, HMapObjects.HMapBlock), ByRef nextPntsUsed As Integer) As Boolean
            Dim mReturn As Boolean = False
            Dim isWriteCacheData As Boolean = False

            ' Reset first, so each call reports only its own consumption. When a point carries
            ' several codes, doPointDraw sees the value from the last code handled.
            nextPntsUsed = 0

            ' Every change below works on HMapPnt's cached values or on direct edits of its block
            ' reference. Without cache data the point is left as is and False is returned.
            If HMapPnt.getCacheData(TrAct) Then
                Dim PointHandle As ObjectId = ObjectId.Null
                ' Min and max start at the point's own height and widen with each following point
                ' a function uses.
                Dim tMin As Double = HMapPnt.PntZ
                Dim tMax As Double = HMapPnt.PntZ

                ' The name comparison ignores case; an empty SymbName leaves the name alone.
                If pSymbName <> "" AndAlso pSymbName.ToUpper <> HMapPnt.Name.ToUpper Then
                    ' With SymbHoldOrig, a clone of the current block reference is appended to
                    ' model space in this transaction before the name is changed on HMapPnt. Both
                    ' branches then set the new name.
                    If pSymbHoldOrig Then
                        'Copy BlockRef
                        Dim eId As ObjectId = HMapPnt.ObjID
                        Dim tBlockRef As BlockReference = getObjectByObjectID(TrAct, eId, OpenMode.ForRead)
                        Dim tBlockRefToClone As BlockReference = tBlockRef.Clone
                        Dim tBlockTable As BlockTableRecord = getModelSpace(TrAct, tBlockRef.Database, OpenMode.ForWrite)
                        tBlockTable.AppendEntity(tBlockRefToClone)
                        TrAct.AddNewlyCreatedDBObject(tBlockRefToClone, True)
                        HMapPnt.Name = pSymbName
                    Else
                        HMapPnt.Name = pSymbName
                    End If
                    mReturn = True
                End If
                ' The layer change also ignores case and is skipped for an empty SymbLayer.
                If pSymbLayer <> "" AndAlso pSymbLayer.ToUpper <> HMapPnt.LayerName.ToUpper Then
                    HMapPnt.LayerName = pSymbLayer
                    mReturn = True
                End If

                ' A scale of 1 counts as 'not set'. With ScaleToPlanscale non-zero, SymbScale 5
                ' and HMapDWGMassstab 500 give 5 * 500 / 1000 = 2.5; with ScaleToPlanscale 0 the
                ' block gets 5 directly. The value is written only when it differs from the
                ' current PntSymbScale.
                If pSymbScale <> 1 Then 'default value as Skaleparameter
                    Dim pSymbScale_alt As Double = HMapPnt.PntSymbScale
                    If HMapPnt.pBlock.ScaleToPlanscale = 0 Then 'Blockinfo.isScaleToPlanA
                        If pSymbScale <> pSymbScale_alt Then
                            HMapPnt.PntSymbScale = pSymbScale
                            mReturn = True
                        End If
                    Else
                        If pSymbScale * (HMapDWGMassstab / 1000) <> pSymbScale_alt Then
                            HMapPnt.PntSymbScale = pSymbScale * (HMapDWGMassstab / 1000)
                            mReturn = True
                        End If
                    End If
                End If

                ' Function names match upper-cased. When not enough following points exist, as for
                ' the last points in the list, the function does nothing and reports nothing.
                If pSymbScaleFunction <> "" Then
                    If pSymbScaleFunction.ToUpper = "PNEXT" Then
                        Try
                            ' 'Next' means the following key in sort order, not the nearest point
                            ' in the plan.
                            Dim curPos As Integer = HMapPnts.IndexOfValue(HMapPnt)
                            If HMapPnts.Count > curPos + 1 Then 'a following point is available
                                Dim tHMapPnts() As HMapObjects.HMapBlock = {}
                                ReDim tHMapPnts(HMapPnts.Count - 1)
                                ' The values are copied to an array only so they can be addressed
                                ' by position.
                                HMapPnts.Values.CopyTo(tHMapPnts, 0)
                                Dim nHMapPnt As HMapObjects.HMapBlock = tHMapPnts(curPos + 1)
                                Dim Pnt As Point2d = New Point2d(HMapPnt.PntX, HMapPnt.PntY)
                                Dim nPnt As Point2d = New Point2d(nHMapPnt.PntX, nHMapPnt.PntY)
                                ' The factor is the plan distance to the next point, with heights
                                ' ignored; for example (0,0) and next (3,4) give 5.
                                Dim tScaleFactor As Double = Pnt.GetVectorTo(nPnt).Length
                                Dim tblRef As BlockReference = getEntityByObjectID(TrAct, HMapPnt.ObjID, OpenMode.ForWrite)
                                If tMin > nHMapPnt.PntZ Then tMin = nHMapPnt.PntZ
                                If tMax < nHMapPnt.PntZ Then tMax = nHMapPnt.PntZ

                                PointHandle = tblRef.ObjectId
                                BlockRefScale(TrAct, tblRef, tScaleFactor)
                                mReturn = True
                                isWriteCacheData = True
                                ' The next point is marked consumed, so doPointDraw does not code
                                ' it and may erase it.
                                nextPntsUsed = 1
                            Else
                                'Last Blockpoint
                            End If
                        Catch ex As Exception
                            TORTERIOMessaging.MessageAdd("Unbekannter Fehler: die SYMBSCALEFUNCTION: '" & pSymbScaleFunction & "' konnte nicht auf Punkt '" & HMapPnt.PNrFull & "' angewendet werden", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", ex, MsgTypes.MsgErr, False, Nothing)
                        End Try
                    ElseIf pSymbScaleFunction.ToUpper = "PNEXT2" Then
                        Try
                            Dim curPos As Integer = HMapPnts.IndexOfValue(HMapPnt)
                            ' Two following points are needed: the first sets the block's X
                            ' direction and length, the second its Y extent and side.
                            If HMapPnts.Count > curPos + 2 Then 'two following points are available
                                Dim tHMapPnts() As HMapObjects.HMapBlock = {}
                                ReDim tHMapPnts(HMapPnts.Count - 1)
                                HMapPnts.Values.CopyTo(tHMapPnts, 0)
                                Dim nHMapPnt As HMapObjects.HMapBlock = tHMapPnts(curPos + 1)
                                Dim n2HMapPnt As HMapObjects.HMapBlock = tHMapPnts(curPos + 2)
                                Dim mPnt As New Point3d(HMapPnt.PntX, HMapPnt.PntY, 0)
                                Dim mPnt1 As New Point3d(nHMapPnt.PntX, nHMapPnt.PntY, 0)
                                Dim mPnt2 As New Point3d(n2HMapPnt.PntX, n2HMapPnt.PntY, 0)
                                ' The X factor is the plan distance to the first following point.
                                Dim tScaleFactorX As Double = mPnt.GetVectorTo(mPnt1).Length
                                Dim xAxis As New Line(mPnt, mPnt1)
                                ' The Y factor is the perpendicular distance from the second
                                ' following point to the line through the first two, extended
                                ' beyond its ends.
                                Dim tScaleFactorY As Double = xAxis.GetClosestPointTo(New Point3d(mPnt2.X, mPnt2.Y, 0), True).DistanceTo(New Point3d(mPnt2.X, mPnt2.Y, 0))
                                Dim ThetaBlockBase As Double = mPnt.GetVectorTo(mPnt1).AngleOnPlane(New Plane)
                                ' Both angles are measured in the XY plane from the X axis, so
                                ' they can be compared.
                                Dim ThetaPlus As Double = mPnt.GetVectorTo(mPnt2).AngleOnPlane(New Plane)

                                ' Both angles are brought to zero or above, then ThetaPlus is
                                ' lifted above ThetaBlockBase. CtrlTheta is then the
                                ' counter-clockwise turn from the base direction to the third
                                ' point.
                                Do While ThetaBlockBase < 0
                                    ThetaBlockBase += 2 * Math.PI
                                Loop
                                Do While ThetaPlus < 0
                                    ThetaPlus += 2 * Math.PI
                                Loop
                                Do While ThetaPlus < ThetaBlockBase
                                    ThetaPlus += 2 * Math.PI
                                Loop

                                Dim CtrlTheta As Double = ThetaPlus - ThetaBlockBase
                                Do While CtrlTheta > 2 * Math.PI
                                    CtrlTheta -= 2 * Math.PI
                                Loop
                                ' A turn of more than pi puts the third point right of the base
                                ' direction, so the block is mirrored by a negative Y factor.
                                ' Example: point (0,0), next (4,0), third (1,-2) give X 4 and Y 2;
                                ' ThetaPlus is about 5.18, so the factors become (4, -2, 1).
                                If CtrlTheta > Math.PI Then tScaleFactorY = -tScaleFactorY
                                Dim tblRef As BlockReference = getEntityByObjectID(TrAct, HMapPnt.ObjID, OpenMode.ForWrite)
                                ' The factors are set directly on the reference here, not through
                                ' BlockRefScale as in PNEXT.
                                tblRef.ScaleFactors = New Scale3d(tScaleFactorX, tScaleFactorY, 1)
                                ' The Line was only a helper for the closest-point test and was
                                ' never added to the database.
                                xAxis.Dispose()

                                If nHMapPnt IsNot Nothing Then
                                    If tMin > nHMapPnt.PntZ Then tMin = nHMapPnt.PntZ
                                    If tMax < nHMapPnt.PntZ Then tMax = nHMapPnt.PntZ
                                End If
                                If n2HMapPnt IsNot Nothing Then
                                    If tMin > n2HMapPnt.PntZ Then tMin = n2HMapPnt.PntZ
                                    If tMax < n2HMapPnt.PntZ Then tMax = n2HMapPnt.PntZ
                                End If
                                PointHandle = tblRef.ObjectId
                                mReturn = True
                                isWriteCacheData = True
                                ' Both following points are consumed.
                                nextPntsUsed = 2
                            Else
                                'Last Blockpoint
                            End If
                        Catch ex As Exception
                            TORTERIOMessaging.MessageAdd("Unbekannter Fehler: die SYMBSCALEFUNCTION: '" & pSymbScaleFunction & "' konnte nicht auf Punkt '" & HMapPnt.PNrFull & "' angewendet werden", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", ex, MsgTypes.MsgErr, False, Nothing)
                        End Try
                    ElseIf pSymbScaleFunction.ToUpper = "PNEXT2A" Then
                        ' PNEXT2A takes the same measurements as PNEXT2, then uses the X length
                        ' for Y as well and keeps only the mirror sign, so the block keeps its
                        ' proportions.
                        Try
                            Dim curPos As Integer = HMapPnts.IndexOfValue(HMapPnt)
                            If HMapPnts.Count > curPos + 2 Then 'two following points are available
                                Dim tHMapPnts() As HMapObjects.HMapBlock = {}
                                ReDim tHMapPnts(HMapPnts.Count - 1)
                                HMapPnts.Values.CopyTo(tHMapPnts, 0)
                                Dim nHMapPnt As HMapObjects.HMapBlock = tHMapPnts(curPos + 1)
                                Dim n2HMapPnt As HMapObjects.HMapBlock = tHMapPnts(curPos + 2)
                                Dim mPnt As New Point3d(HMapPnt.PntX, HMapPnt.PntY, 0)
                                Dim mPnt1 As New Point3d(nHMapPnt.PntX, nHMapPnt.PntY, 0)
                                Dim mPnt2 As New Point3d(n2HMapPnt.PntX, n2HMapPnt.PntY, 0)
                                Dim tScaleFactorX As Double = mPnt.GetVectorTo(mPnt1).Length
                                Dim xAxis As New Line(mPnt, mPnt1)
                                Dim tScaleFactorY As Double = xAxis.GetClosestPointTo(New Point3d(mPnt2.X, mPnt2.Y, 0), True).DistanceTo(New Point3d(mPnt2.X, mPnt2.Y, 0))
                                Dim ThetaBlockBase As Double = mPnt.GetVectorTo(mPnt1).AngleOnPlane(New Plane)
                                Dim ThetaPlus As Double = mPnt.GetVectorTo(mPnt2).AngleOnPlane(New Plane)

                                Do While ThetaBlockBase < 0
                                    ThetaBlockBase += 2 * Math.PI
                                Loop
                                Do While ThetaPlus < 0
                                    ThetaPlus += 2 * Math.PI
                                Loop
                                Do While ThetaPlus < ThetaBlockBase
                                    ThetaPlus += 2 * Math.PI
                                Loop

                                Dim CtrlTheta As Double = ThetaPlus - ThetaBlockBase
                                Do While CtrlTheta > 2 * Math.PI
                                    CtrlTheta -= 2 * Math.PI
                                Loop
                                If CtrlTheta > Math.PI Then tScaleFactorY = -tScaleFactorY
                                Dim tblRef As BlockReference = getEntityByObjectID(TrAct, HMapPnt.ObjID, OpenMode.ForWrite)

                                '\\ ACP - Blockzeichnung
                                'It was not working for blocks where the basic point is not at start
                                If tScaleFactorY < 0 Then
                                    ' With the PNEXT2 example points the factors become (4, -4,
                                    ' 1).
                                    tScaleFactorY = -tScaleFactorX
                                Else
                                    tScaleFactorY = tScaleFactorX
                                End If
                                tblRef.ScaleFactors = New Scale3d(tScaleFactorX, tScaleFactorY, 1)
                                xAxis.Dispose()

                                If nHMapPnt IsNot Nothing Then
                                    If tMin > nHMapPnt.PntZ Then tMin = nHMapPnt.PntZ
                                    If tMax < nHMapPnt.PntZ Then tMax = nHMapPnt.PntZ
                                End If
                                If n2HMapPnt IsNot Nothing Then
                                    If tMin > n2HMapPnt.PntZ Then tMin = n2HMapPnt.PntZ
                                    If tMax < n2HMapPnt.PntZ Then tMax = n2HMapPnt.PntZ
                                End If

                                PointHandle = tblRef.ObjectId
                                mReturn = True
                                isWriteCacheData = True
                                nextPntsUsed = 2
                            Else
                                'Last Blockpoint
                            End If
                        Catch ex As Exception
                            TORTERIOMessaging.MessageAdd("Unbekannter Fehler: die SYMBSCALEFUNCTION: '" & pSymbScaleFunction & "' konnte nicht auf Punkt '" & HMapPnt.PNrFull & "' angewendet werden", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", ex, MsgTypes.MsgErr, False, Nothing)
                        End Try
                    Else
                        TORTERIOMessaging.MessageAdd("Unbekannte SYMBSCALEFUNCTION: '" & pSymbScaleFunction & "'", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", Nothing, MsgTypes.MsgErr, False, Nothing)
                    End If
                End If

                If pSymbRot <> 0 Then
                End If
                If pSymbRotFunction <> "" Then
                    If pSymbRotFunction.ToUpper = "PNEXT" Then
                        Try
                            Dim curPos As Integer = HMapPnts.IndexOfValue(HMapPnt)
                            If HMapPnts.Count > curPos + 1 Then 'a following point is available
                                Dim tHMapPnts() As HMapObjects.HMapBlock = {}
                                ReDim tHMapPnts(HMapPnts.Count - 1)
                                HMapPnts.Values.CopyTo(tHMapPnts, 0)
                                Dim nHMapPnt As HMapObjects.HMapBlock = tHMapPnts(curPos + 1)
                                Dim Pnt As New Point2d(HMapPnt.PntX, HMapPnt.PntY)
                                Dim nPnt As New Point2d(nHMapPnt.PntX, nHMapPnt.PntY)
                                ' The angle of the vector to the next point is taken
                                ' counter-clockwise from the X axis, in 0 to 2 pi; a next point
                                ' straight north gives pi/2.
                                Dim tRotationAngle As Double = Pnt.GetVectorTo(nPnt).Angle
                                Dim tblRef As BlockReference = getEntityByObjectID(TrAct, HMapPnt.ObjID, OpenMode.ForWrite)

                                BlockRefRotation(TrAct, tblRef, tRotationAngle)

                                If tMin > nHMapPnt.PntZ Then tMin = nHMapPnt.PntZ
                                If tMax < nHMapPnt.PntZ Then tMax = nHMapPnt.PntZ

                                PointHandle = tblRef.ObjectId
                                mReturn = True
                                ' Only raised from 0 to 1, so a PNEXT2 scale that already consumed
                                ' two points keeps 2. Rotation does not set isWriteCacheData.
                                If nextPntsUsed = 0 Then nextPntsUsed = 1
                            Else
                                'Last Blockpoint
                            End If
                        Catch ex As Exception
                            TORTERIOMessaging.MessageAdd("Unbekannter Fehler: die SYMBROTFUNCTION: '" & pSymbRotFunction & "' konnte nicht auf Punkt '" & HMapPnt.PNrFull & "' angewendet werden", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", ex, MsgTypes.MsgErr, False, Nothing)
                        End Try
                    Else
                        TORTERIOMessaging.MessageAdd("Unbekannte SYMBROTFUNCTION: '" & pSymbRotFunction & "'", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", Nothing, MsgTypes.MsgErr, False, Nothing)
                    End If
                End If
                If pSymbCommand <> "" Then
                End If
                If pSymbCommandParameter <> "" Then
                End If
                ' Heights are stored only when a function used following points, the heights
                ' differ and the block has both height attributes. For example, own Z 10.2 and
                ' next Z 11.0 store 10.2 and 11.0.
                If PointHandle.IsValid AndAlso tMin <> tMax AndAlso HMapPnt.includes_HoeheMin AndAlso HMapPnt.includes_HoeheMax Then
                    HMapPnt.Item("HOEHE_MIN") = tMin
                    HMapPnt.Item("HOEHE_MAX") = tMax
                End If

                If mReturn Then
                    ' Cache data is written back only after a change; isWriteCacheData is True
                    ' only after a scale function ran.
                    If Not HMapPnt.saveCacheData(TrAct, isWriteCacheData) Then
                        TORTERIOMessaging.MessageAdd("Cachedaten von Punkt (Handle: &h" & Hex(HMapPnt.ObjID.Handle.Value) & ") konnten nicht geschrieben werden.", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", Nothing, MsgTypes.MsgErr, False, Nothing)
                    End If
                End If
            Else
                TORTERIOMessaging.MessageAdd("Cachedaten von Punkt (Handle: &h" & Hex(HMapPnt.ObjID.Handle.Value) & ") konnten nicht eingelesen werden.", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.doPointHandling", Nothing, MsgTypes.MsgErr, False, Nothing)
            End If

            Return mReturn
        End Function

        ''' <summary>
        ''' Appends the marker and the trimmed, upper-cased code to SortOrder, so code lookups
        ''' ignore case and surrounding blanks; ' ab ' ends in 'AB'.
        ''' </summary>
        Public Shared Function getKey(ByVal SortOrder As String, ByVal Code As String) As String
            Return (SortOrder & "TORTERIOKey_" & (Code.Trim.ToUpper))
        End Function


        '*** STATIC ***

        Private Shared pCodeDefItems As SortedList(Of String, CodeDefItem) = Nothing
        ''' <summary>
        ''' The file the cached items came from, kept as it was passed in.
        ''' </summary>
        Private Shared pCodeDefItemsFileName As String = ""
        Private Shared pCodeDefSortItems As SortedList(Of String, String) = Nothing
        ''' <summary>
        ''' Returns the shared cache list itself, so all callers work on the same instance.
        ''' </summary>
        Public Shared ReadOnly Property CodeDefItems As SortedList(Of String, CodeDefItem)
            Get
                Return pCodeDefItems
            End Get
        End Property
        Public Shared ReadOnly Property CodeDefItemsFile As String
            Get
                Return pCodeDefItemsFileName
            End Get
        End Property
        ''' <summary>
        ''' CodeOrder groups seen so far, each value equal to its key, such as 'TORTERIOKey_0'.
        ''' </summary>
        Public Shared ReadOnly Property CodeDefSortItems As SortedList(Of String, String)
            Get
                Return pCodeDefSortItems
            End Get
        End Property

        ''' <summary>
        ''' Although an instance method, it clears the shared cache, file name and sort list, so the
        ''' next readConfigFile call parses again. Errors while clearing are ignored.
        ''' </summary>
        Public Sub myFinalize()
            On Error Resume Next
            If pCodeDefItems IsNot Nothing Then
                pCodeDefItems.Clear()
                pCodeDefItems = Nothing
            End If
            pCodeDefItemsFileName = ""
            If pCodeDefSortItems IsNot Nothing Then
                pCodeDefSortItems.Clear()
                pCodeDefSortItems = Nothing
            End If
            On Error GoTo 0
        End Sub 'myFinalize

        ''' <summary>
        ''' Returns the parsed items keyed by Key, from the cache or from the file. Returns Nothing
        ''' when the file is missing, empty, unreadable or yields no valid rows. Rows starting with
        ''' # are skipped, bad rows are logged and skipped, and for duplicate keys the first row
        ''' wins.
        ''' </summary>
        Public Shared Function readConfigFile(ByVal FullFileName As String, ByVal ShowErrMsgDialog As Boolean, ByVal ReRead As Boolean) As SortedList(Of String, CodeDefItem)
            Dim mReturn As New SortedList(Of String, CodeDefItem)
            ' Marks the message log, so that with ShowErrMsgDialog only messages from this read
            ' are shown.
            Dim ErrorIDTimeStamp As Long = TORTERIOMessaging.MessagesLastID(MsgTypes.MsgInfo)
            ' The cache is reused only when ReRead is False, the cache holds items and the
            ' upper-cased file name equals the stored name. Anything else parses the file again.
            If Not (Not ReRead AndAlso Not pCodeDefItems Is Nothing AndAlso pCodeDefItems.Count <> 0) OrElse FullFileName.ToUpper <> pCodeDefItemsFileName Then
                If Not My.Computer.FileSystem.FileExists(FullFileName) Then
                    TORTERIOMessaging.MessageAdd("ConfigFile '" & FullFileName & "' nicht gefunden", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", Nothing, MsgTypes.MsgErr, False, Nothing)
                Else
                    Try
                        Dim tFileContent As String = My.Computer.FileSystem.ReadAllText(FullFileName)
                        ' A file made only of line breaks counts as empty.
                        If tFileContent.Replace(vbCr, "").Replace(vbLf, "").Length <= 0 Then
                            TORTERIOMessaging.MessageAdd("ConfigFile '" & FullFileName & "' leer", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", Nothing, MsgTypes.MsgErr, False, Nothing)
                        Else
                            ' CRLF and LF are turned into CR and rows are split on CR. CRLF,
                            ' CR-only and LF-only files therefore all split into rows.
                            Dim tLines() As String = tFileContent.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr)
                            If tLines.Length <= 0 Then
                                TORTERIOMessaging.MessageAdd("ConfigFile '" & FullFileName & "' leer", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", Nothing, MsgTypes.MsgErr, False, Nothing)
                            Else
                                ' The column layout for the whole file is decided here, before any
                                ' row is built. It checks for the separator-wrapped column name
                                ' anywhere in the upper-cased text, for example in a header row.
                                pSymbHoldOrigExists = tFileContent.ToUpper.Contains(FieldsSep & "SYMBHOLDORIG" & FieldsSep)
                                ' i counts every row, skipped ones included, so messages name the
                                ' file row; j counts the added items.
                                Dim i As Integer = 1
                                Dim j As Integer = 0
                                For Each tLine As String In tLines
                                    Try
                                        ' A row is skipped only when # is its very first
                                        ' character; leading blanks make it a normal row.
                                        If Not tLine.StartsWith(LineIgnoreChar) Then
                                            Dim tItem As New CodeDefItem(tLine)
                                            ' Blank rows and rows with an empty Code give invalid
                                            ' items and are dropped without a message.
                                            If tItem.isValid Then
                                                If Not mReturn.ContainsKey(tItem.Key) Then
                                                    ' Key combines CodeOrder and Code, so the same code
                                                    ' may appear once in each group.
                                                    mReturn.Add(tItem.Key, tItem)
                                                    j += 1
                                                Else
                                                    TORTERIOMessaging.MessageAdd("Zeile " & i.ToString & " enthält einen Code, der mehrfach vergeben ist (wird ignoriert)", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", Nothing, MsgTypes.MsgInfo, False, Nothing)
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ' A row that throws is logged as info with its row number
                                        ' and skipped, and reading continues.
                                        TORTERIOMessaging.MessageAdd(ex.Message & vbCrLf & "Zeile: " & i.ToString & " (wird ignoriert)", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", ex, MsgTypes.MsgInfo, False, Nothing)
                                    Finally
                                        i += 1
                                    End Try
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Einlesen von ConfigFile '" & FullFileName & "'", "TORTERIO.HMap.HMapSurveyCoding.CodeDefItem.readConfigFile", ex, MsgTypes.MsgErr, False, Nothing)
                        ' Any other failure discards everything read so far.
                        mReturn = Nothing
                    End Try
                End If
                If ShowErrMsgDialog AndAlso TORTERIOMessaging.MessagesLastID(MsgTypes.MsgErr) > ErrorIDTimeStamp Then
                    TORTERIOMessaging.MessagesShow(ErrorIDTimeStamp, MsgTypes.MsgErr, Nothing, False, False)
                End If
                ' An empty result is returned as Nothing and leaves the earlier cache and file
                ' name in place.
                If mReturn Is Nothing OrElse mReturn.Count = 0 Then
                    mReturn = Nothing
                Else
                    ' The new list replaces the cache, and the name is stored as passed in.
                    pCodeDefItems = mReturn
                    pCodeDefItemsFileName = FullFileName
                End If
            Else
                mReturn = pCodeDefItems
            End If

            Return mReturn
        End Function 'readConfigFile

        ''' <summary>
        ''' Finds the definition matching the start of CodeStr. Groups are tried in sorted order,
        ''' and within a group prefixes from one character up to the whole string. The first hit
        ''' wins, so the shortest defined prefix in the highest-priority group is chosen. With '1'
        ''' and '14' both in group 0, '143' matches '1'; with '14' in group 0 and '1' in group 1 it
        ''' matches '14'.
        ''' </summary>
        Friend Shared Function getNextCode(ByVal CodeStr As String) As CodeDefItem
            Dim mReturn As CodeDefItem = Nothing
            If CodeStr.Trim.Length > 0 Then
                ' Both shared tables must already be filled by readConfigFile; with either still
                ' Nothing this throws.
                For Each SortOrder As String In CodeDefSortItems.Values
                    ' Mid(CodeStr, 1, i) yields the prefixes in turn, for example '1', '14',
                    ' '143'.
                    For i As Integer = 1 To CodeStr.Length
                        Dim tKey As String = getKey(SortOrder, Mid(CodeStr, 1, i))
                        If pCodeDefItems.ContainsKey(tKey) Then
                            mReturn = pCodeDefItems(tKey)
                            Exit For
                        End If
                    Next
                    If mReturn IsNot Nothing Then
                        Exit For
                    End If
                Next
            End If

            Return mReturn
        End Function

    End Class 'CodeDefItem

    ''' <summary>
    ''' Lists the bare names, without folder, of the code-list files in the config folder as a
    ''' 1-based VB Collection. Returns Nothing when the folder is missing or holds no matching file.
    ''' </summary>
    Friend Shared Function getConfigFiles() As Collection
        Dim mReturn As New Collection
        Dim ConfigDirName As String = getConfigDirName()
        If My.Computer.FileSystem.DirectoryExists(ConfigDirName) Then
            Dim ConfigFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(ConfigDirName, FileIO.SearchOption.SearchTopLevelOnly, pConfigFileExtensionFilter)
            If ConfigFiles IsNot Nothing AndAlso ConfigFiles.Count > 0 Then
                Dim ConfigFileName As String
                For Each ConfigFileName In ConfigFiles
                    Dim tConfigFile As System.IO.FileSystemInfo = My.Computer.FileSystem.GetFileInfo(ConfigFileName)
                    mReturn.Add(tConfigFile.Name)
                Next
            End If
        End If
        If mReturn Is Nothing OrElse mReturn.Count = 0 Then mReturn = Nothing
        Return mReturn
    End Function

    Friend Shared Function getConfigDirName() As String
        Return My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, pConfigDirName)
    End Function

    ''' <summary>
    ''' ConfigName is taken relative to the config folder.
    ''' </summary>
    Friend Shared Function getConfigFullFileName(ByVal ConfigName As String) As String
        Return My.Computer.FileSystem.CombinePath(getConfigDirName(), ConfigName)
    End Function

    ''' <summary>
    ''' Reads the named code list through readConfigFile. A missing file gives Nothing without a
    ''' message, unlike readConfigFile itself.
    ''' </summary>
    Friend Shared Function getConfigItems(ByVal ConfigName As String, ByVal ShowErrMsgDialog As Boolean, ByVal ReRead As Boolean) As SortedList(Of String, CodeDefItem)
        Dim mReturn As SortedList(Of String, CodeDefItem) = Nothing
        Dim FullFileName As String = getConfigFullFileName(ConfigName)
        If My.Computer.FileSystem.FileExists(FullFileName) Then
            mReturn = CodeDefItem.readConfigFile(FullFileName, ShowErrMsgDialog, ReRead)
        End If
        Return mReturn
    End Function

    ''' <summary>
    ''' First pass of the coding: validates the inputs, then codes each point's block. Lookups use
    ''' the shared tables loaded by readConfigFile, and ConfigItems is only checked for being
    ''' non-empty. Returns True if at least one code handling finished without an exception.
    ''' </summary>
    Friend Shared Function doPointDraw(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef ConfigItems As SortedList(Of String, CodeDefItem), ByRef HMapPnts As SortedList(Of String, HMapObjects.HMapBlock)) As Boolean
        Dim mReturn As Boolean = False
        ' The first failing check is reported and False is returned without touching any point.
        If AcadDocDB Is Nothing Then
            TORTERIOMessaging.MessageAdd("AcadDocDB is Nothing", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
        ElseIf TrAct Is Nothing Then
            TORTERIOMessaging.MessageAdd("Acad-TransAction is Nothing", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
        ElseIf ConfigItems Is Nothing OrElse ConfigItems.Count = 0 Then
            TORTERIOMessaging.MessageAdd("No CodeDefItems", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
        ElseIf HMapPnts Is Nothing OrElse HMapPnts.Count = 0 Then
            TORTERIOMessaging.MessageAdd("No HMap-Points", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
        Else
            Dim ProcCount As Integer = 0
            Dim nextPntsUsed As Integer = 0
            Dim doBlankMsg As Boolean = True

            ' Points are visited in the key order of HMapPnts, the same order doPointHandling uses
            ' for following points.
            For Each HMapPnt As KeyValuePair(Of String, HMapObjects.HMapBlock) In HMapPnts
                Dim bHMapPnt As HMapObjects.HMapBlock = HMapPnt.Value

                ' A point consumed by an earlier point's function is not coded itself.
                If nextPntsUsed <= 0 Then
                    'Points will be used by codes preceeding in multicoded points....
                    Dim tCode As String = bHMapPnt.LCodeInternal.Trim
                    ' When the selected code-list name contains this marker text, the full
                    ' CodeInternal is decoded instead of LCodeInternal.
                    If HMapLoad.HMapMainUI.COMB_SurveyCodingFileName.Text.ToUpper().Contains("SAMPLECLIENT") Then
                        tCode = bHMapPnt.CodeInternal.Trim
                    End If
                    Dim pntChanged As Boolean = False
                    ' Codes are peeled from the front: each match is handled, then cut off. With
                    ' '14' and '3' defined and no '1', '143' runs '14' and then '3'. An unmatched
                    ' remainder is reported and ends the loop.
                    Do While tCode.Length > 0
                        Dim ConfigItem As CodeDefItem = CodeDefItem.getNextCode(tCode)
                        If ConfigItem IsNot Nothing Then
                            Try
                                ' nextPntsUsed is passed by reference, so this call's consumption
                                ' count drives the skipping of the following points.
                                If ConfigItem.doPointHandling(TrAct, bHMapPnt, HMapPnts, nextPntsUsed) Then
                                    pntChanged = True
                                    ' Consumed points are erased later only if this handling used
                                    ' them and did not keep the original; a handling without
                                    ' change clears the flag.
                                    doBlankMsg = (nextPntsUsed > 0) AndAlso Not ConfigItem.SymbHoldOrig
                                Else
                                    doBlankMsg = False
                                End If
                                mReturn = True
                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd("Fehler bei Code'" & ConfigItem.Code & "' und AutoCAD-Element (Handle: &h'" & Hex(bHMapPnt.ObjID.Handle.Value) & "')", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", ex, MsgTypes.MsgErr, False, Nothing)
                            End Try
                            ' Cuts the matched code by its length, so '143' minus '14' leaves '3'.
                            tCode = Mid(tCode, ConfigItem.Code.Length + 1)
                        Else
                            TORTERIOMessaging.MessageAdd("für Code '" & tCode & "' keine Zeile in ConfigFile enthalten/gefunden", "TORTERIO.HMap.HMapSurveyCoding.doPointDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
                            tCode = ""
                        End If
                    Loop
                    ' ProcCount counts the points where any code changed something.
                    If pntChanged Then ProcCount += 1
                Else
                    ' doBlankMsg holds the value from the last code handled on the consuming
                    ' point; when True, each consumed point's entity is erased.
                    If doBlankMsg Then
                        TrAct.GetObject(bHMapPnt.ObjID, OpenMode.ForWrite).Erase()
                    End If
                    ' Counts down, so the next nextPntsUsed points are skipped in turn.
                    nextPntsUsed -= 1
                End If
            Next
            AcSendMessage(vbCrLf & ProcCount.ToString & " Punkte geprüft/bearbeitet", True, True, True)
        End If
        Return mReturn
    End Function

    ''' <summary>
    ''' Second pass: builds polylines from the point codes. Open lines are held in tLeitungen under
    ''' 'TORTERIOKey_' plus the line key, which is the code plus an index parameter when a
    ''' PLINEINDEX code follows. Finished lines collect in tAllPpline, and lines still open after
    ''' the last point are added too. All are then appended to model space in one new group; the
    ''' result is True whenever the inputs were valid.
    ''' </summary>
    Friend Shared Function doLineDraw(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef ConfigItems As SortedList(Of String, CodeDefItem), ByRef HMapPnts As SortedList(Of String, HMapObjects.HMapBlock)) As Boolean
        Dim mReturn As Boolean = False
        If AcadDocDB Is Nothing Then
            TORTERIOMessaging.MessageAdd("AcadDocDB is Nothing", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
        ElseIf TrAct Is Nothing Then
            TORTERIOMessaging.MessageAdd("Acad-TransAction is Nothing", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
        ElseIf ConfigItems Is Nothing OrElse ConfigItems.Count = 0 Then
            TORTERIOMessaging.MessageAdd("No CodeDefItems", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
        ElseIf HMapPnts Is Nothing OrElse HMapPnts.Count = 0 Then
            TORTERIOMessaging.MessageAdd("No HMap-Points", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
        Else
            mReturn = True
            Dim ProcCount As Integer = 0
            Dim HMapPntsIter As IEnumerator = HMapPnts.GetEnumerator
            ' Open polylines by line key; VB Collection keys compare without case, and Add throws
            ' on a key already present.
            Dim tLeitungen As New Collection
            ' Finished polylines, not yet in the database.
            Dim tAllPpline As New DBObjectCollection
            Dim PListCod As String = ""
            Do While HMapPntsIter.MoveNext
                ' PListCod is cleared for each point, so a line end can only find a key set on
                ' this same point.
                PListCod = ""
                Dim CurrHMapPnt As KeyValuePair(Of String, HMapObjects.HMapBlock) = CType(HMapPntsIter.Current, KeyValuePair(Of String, HMapObjects.HMapBlock))
                Dim CurrBlock As HMapObjects.HMapBlock = CurrHMapPnt.Value
                ' Unlike doPointDraw, LCodeInternal is always used here.
                Dim tCode As String = CurrBlock.LCodeInternal.Trim
                If tCode.Length > 0 Then
                    'Points will be used by codes preceeding in multicoded points....
                    ' or used in line coding handling. Rest should be deleted
                    Do While tCode.Length > 0
                        Dim ConfigItem As CodeDefItem = CodeDefItem.getNextCode(tCode)
                        If ConfigItem IsNot Nothing Then
                            tCode = Mid(tCode, ConfigItem.Code.Length + 1)
                            ' Look-ahead: the following code decides whether it acts as an index
                            ' suffix for this one.
                            Dim ConfigItemNext As CodeDefItem = CodeDefItem.getNextCode(tCode)
                            Dim PointLineKey As String = ConfigItem.Code
                            ' Assume no shorter code matches, '14' is PLINESTART and '9' is
                            ' PLINEINDEX with parameter 'A'. Then '149' gives line key '14A' and
                            ' consumes both codes, so runs coded '149' and '14' form different
                            ' lines.
                            If ConfigItemNext IsNot Nothing AndAlso ConfigItemNext.LineCommandIsForIndex Then
                                'Next code definition gives the point-line end-dependancy-key. This Point becomes a dependant line point.
                                ' The Index only exists, if such a right code is in the jign string. Otherwise it is a new Line-Start
                                ' -----
                                ' The Cut-Lines can be constructed in the followig items, ignored here...
                                ' TORTERIOKey_"CODENUMBER"TORTERIOKey_"KEYINDEX"
                                '      OR in the polygon system:
                                ' TORTERIOKey_PL"CODENUMBER"TORTERIOKey_"KEYINDEX"

                                'the index is for the line | polygon number or, if not given, the code itselfs starts in the code-string...
                                PointLineKey &= ConfigItemNext.LineCommandParameter.ToUpper
                                'Index only exists if the code-number is in the code-string before (backward pairing)
                                tCode = Mid(tCode, ConfigItemNext.Code.Length + 1)
                                PListCod = PointLineKey
                            End If

                            ' Holds the open line found for this code, or Nothing.
                            Dim tPline As Polyline = Nothing
                            ' End commands look the line up under PListCod. At this point that is
                            ' this code's indexed key, a key left by an earlier code on this
                            ' point, or empty. With no open line under it, PListCod is cleared and
                            ' nothing is drawn.
                            If ConfigItem.LineCommandIsForEnd Then
                                'It is a stop-point for the started Line
                                If tLeitungen.Contains("TORTERIOKey_" & PListCod) Then
                                    tPline = tLeitungen.Item("TORTERIOKey_" & PListCod)
                                Else
                                    'ERROR: Line is not now, Linestart is not given...
                                    PListCod = ""
                                End If
                            Else
                                ' Every other command looks up its own key.
                                If tLeitungen.Contains("TORTERIOKey_" & PointLineKey) Then
                                    'The line is existing
                                    tPline = tLeitungen.Item("TORTERIOKey_" & PointLineKey)
                                    PListCod = PointLineKey
                                Else
                                    'The line is not existing, must be only started or ignored...
                                    PListCod = ""
                                End If
                            End If

                            ' ECHOMSG logs its parameter as an error message and adds this point
                            ' as a vertex if a line is open under the key.
                            If ConfigItem.LineCommand = "ECHOMSG" Then
                                If ConfigItem.LineCommandParameter.Length > 0 Then
                                    TORTERIOMessaging.MessageAdd("Msg von CodeDefFile: " & ConfigItem.LineCommandParameter, "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
                                End If
                                If tPline IsNot Nothing Then
                                    addVertexToPoly(tPline, CurrBlock.PntX, CurrBlock.PntY)
                                End If
                            ElseIf tPline IsNot Nothing AndAlso ConfigItem.LineCommandIsForEnd() Then

                                'add final vertex
                                addVertexToPoly(tPline, CurrBlock.PntX, CurrBlock.PntY)
                                If ConfigItem.LineCommand = "PLINETOPNT1" Then
                                    'Close polyline to start
                                    tPline.Closed = True
                                End If

                                'remove from collection
                                tLeitungen.Remove("TORTERIOKey_" & PListCod)

                                'add to collection of all plines
                                tAllPpline.Add(tPline)

                                ' The finished line has left tLeitungen, so a later start with the
                                ' same key begins a new polyline.
                                tPline = Nothing

                            ElseIf tPline IsNot Nothing AndAlso ConfigItem.LineCommand = "PLINESTART" Then
                                'add final vertex
                                addVertexToPoly(tPline, CurrBlock.PntX, CurrBlock.PntY)
                                'remove from collection
                                tLeitungen.Remove("TORTERIOKey_" & PointLineKey)

                                'add to collection of all plines
                                tAllPpline.Add(tPline)

                                ' A PLINESTART on an open line ends it here and starts a new one
                                ' at this point under the same key. Three points coded only with
                                ' that code give P1-P2, P2-P3 and a single-vertex line at P3,
                                ' which is added at the end.
                                tPline = Nothing

                                '\\-------------------------------------------------------\\
                                'Continue with new polyline and add first Vertex at Startpoint

                                tPline = New Polyline

                                If ConfigItem.LineLayer.Length > 0 Then
                                    ' The returned layer id is applied only if it is valid and not
                                    ' erased; otherwise no layer is set on the polyline here.
                                    Dim LineLayerID As ObjectId = createLayer(TrAct, AcadDocDB, ConfigItem.LineLayer, 7, -1, 0, "", True, True, 0)
                                    If LineLayerID.IsValid AndAlso Not LineLayerID.IsErased Then
                                        tPline.LayerId = LineLayerID
                                    End If
                                End If
                                'add first vertex
                                addVertexToPoly(tPline, CurrBlock.PntX, CurrBlock.PntY)
                                ' The old line was just removed under this key, so the key is free
                                ' for the new one.
                                tLeitungen.Add(tPline, "TORTERIOKey_" & PointLineKey)

                            ElseIf tPline IsNot Nothing AndAlso ConfigItem.LineLayer.Length > 0 AndAlso ConfigItem.LineLayer <> tPline.Layer AndAlso ConfigItem.LineCommand = "PLINESTARTCONTINUE" Then
                                'add final vertex
                                addVertexToPoly(tPline, CurrBlock.PntX, CurrBlock.PntY)
                                'remove polyline from collection
                                tLeitungen.Remove("TORTERIOKey_" & PointLineKey)

                                'add to collection of all plines
                                tAllPpline.Add(tPline)

                                ' PLINESTARTCONTINUE with a LineLayer different from the open
                                ' line's layer ends the line here and starts a new one on the
                                ' configured layer at the same point.
                                tPline = Nothing

                                'Continue with new polyline and add first Vertex at Startpoint

                                tPline = New Polyline

                                If ConfigItem.LineLayer.Length > 0 Then
                                    Dim LineLayerID As ObjectId = createLayer(TrAct, AcadDocDB, ConfigItem.LineLayer, 7, -1, 0, "", True, True, 0)
                                    If LineLayerID.IsValid AndAlso Not LineLayerID.IsErased Then
                                        tPline.LayerId = LineLayerID
                                    End If
                                End If
                                'add first vertex
                                addVertexToPoly(tPline, CurrBlock.PntX, CurrBlock.PntY)
                                tLeitungen.Add(tPline, "TORTERIOKey_" & PointLineKey)

                            ElseIf tPline IsNot Nothing AndAlso ConfigItem.LineLayer.Length > 0 AndAlso ConfigItem.LineLayer = tPline.Layer AndAlso ConfigItem.LineCommand = "PLINESTARTCONTINUE" Then
                                'Following line segments
                                addVertexToPoly(tPline, CurrBlock.PntX, CurrBlock.PntY)
                            Else
                                'Start new polyline
                                'add first vertex
                                If tPline Is Nothing AndAlso (ConfigItem.LineCommand = "PLINESTART" OrElse ConfigItem.LineCommand = "PLINESTARTCONTINUE") AndAlso (ConfigItemNext Is Nothing OrElse ConfigItemNext.LineCommand <> "PLINEEND") Then
                                    ' A new line starts only when none is open under the key, the
                                    ' command is a start command and the next code is not
                                    ' PLINEEND.
                                    tPline = New Polyline

                                    If ConfigItem.LineLayer.Length > 0 Then
                                        Dim LineLayerID As ObjectId = createLayer(TrAct, AcadDocDB, ConfigItem.LineLayer, 7, -1, 0, "", True, True, 0)
                                        If LineLayerID.IsValid AndAlso Not LineLayerID.IsErased Then
                                            tPline.LayerId = LineLayerID
                                        End If
                                    End If
                                    'add first vertex
                                    addVertexToPoly(tPline, CurrBlock.PntX, CurrBlock.PntY)
                                    tLeitungen.Add(tPline, "TORTERIOKey_" & PointLineKey)
                                Else
                                    ' Codes that fit none of these cases give a message only when
                                    ' they carry a parameter.
                                    If ConfigItem.LineCommandParameter.Trim.Length > 0 Then
                                        TORTERIOMessaging.MessageAdd("Für Kodierung '" & CurrBlock.LCodeInternal & "' keine Zeichnungsfunktion gefunden (tPoly war " & (tPline IsNot Nothing).ToString & ")", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
                                    End If
                                End If
                            End If

                        Else

                            If ConfigItem IsNot Nothing AndAlso ConfigItem.LineCommand.ToUpper() = "PLINESTARTINDEXED" Then
                                'Simple Indexed Line...individual coding
                                tCode = Mid(tCode, ConfigItem.Code.Length + 1)
                            Else
                                ' The remaining code text is reported and dropped, which ends the
                                ' loop for this point.
                                TORTERIOMessaging.MessageAdd("Für Code '" & tCode & "' keine Zeile in ConfigFile enthalten/gefunden", "TORTERIO.HMap.HMapSurveyCoding.doLineDraw", Nothing, MsgTypes.MsgErr, False, Nothing)
                                tCode = ""
                            End If

                        End If
                    Loop
                Else
                    'Points without coding are deleted in the first run, no need to delete here...
                End If
            Loop

            'Kontrolle..., ab hier brauch man keinen Index mehr, jetzt in allPline collecten
            If tLeitungen IsNot Nothing AndAlso tLeitungen.Count > 0 Then
                ' Lines still open after the last point are kept as they are, even with a single
                ' vertex.
                For Each apline As Polyline In tLeitungen

                    tAllPpline.Add(apline)

                Next
            End If

            If tAllPpline IsNot Nothing AndAlso tAllPpline.Count > 0 Then

                '\\---创建组----\\
                Dim tbl As BlockTableRecord = getModelSpace(TrAct, AcadDocDB, OpenMode.ForWrite)
                'tgroups enthalten die verbundenen Punkte 
                Dim tGroup As New Group("Kodierte Aufnahme HMap " & Format(Now, "yyyy-MM-dd"), True)

                'Create a new group object
                '           object is added to the group dictionary 
                Dim pGroupDictionary As DBDictionary = getObjectByObjectID(TrAct, AcadDocDB.GroupDictionaryId, OpenMode.ForWrite)
                ' The group is registered in the group dictionary and the transaction before
                ' polylines are appended, so it is already in the database. The dictionary key is
                ' the current time to ten-thousandths of a second.
                Dim GroupId As ObjectId = pGroupDictionary.SetAt(Format(Now, "yyyyMMddHHmmssffff"), tGroup)


                '          added to the database: 

                TrAct.AddNewlyCreatedDBObject(tGroup, True)

                'Add polylines to the group:

                Dim lIsIds As ObjectIdCollection = New ObjectIdCollection()
                For Each eParaMes As Polyline In tAllPpline

                    'append Polylines to ModelSpace  
                    tbl.AppendEntity(eParaMes)
                    ' A polyline gets its ObjectId only once it is appended, so ids are collected
                    ' after this.
                    TrAct.AddNewlyCreatedDBObject(eParaMes, True)
                    lIsIds.Add(eParaMes.ObjectId)
                Next

                '          Add the new group to the database: 

                If lIsIds.Count > 0 Then tGroup.Append(lIsIds)

            End If
        End If
        Return mReturn
    End Function

    ''' <summary>
    ''' Appends a straight, zero-width vertex at the end. A point within 0.0001 of the last vertex
    ''' is dropped, for example (10.00005, 10) after (10, 10), so repeated points add no zero-length
    ''' segments.
    ''' </summary>
    Private Shared Sub addVertexToPoly(ByRef Poly As Polyline, ByVal X As Double, ByVal Y As Double)
        Dim ptmp As Point2d = New Point2d(X, Y)
        If Poly.NumberOfVertices = 0 Then
            Poly.AddVertexAt(0, ptmp, 0.0, 0.0, 0.0)
        Else
            If Poly.GetPoint2dAt(Poly.NumberOfVertices - 1).GetDistanceTo(ptmp) > 0.0001 Then
                Poly.AddVertexAt(Poly.NumberOfVertices, ptmp, 0.0, 0.0, 0.0)
            End If
        End If
    End Sub

End Class 'HMapSurveyCoding
