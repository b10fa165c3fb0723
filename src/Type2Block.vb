''' <summary>
''' Reads a block's CFG text file into a Type2Block and later matches its configured attributes
''' against the block definition in a drawing database. Point_ReadCfgFile is the only way shown to
''' build an instance. It reads key:value lines, turns each ATT line into a Type2BlockAttributes
''' entry, and turns every &lt;...&gt; placeholder in that entry into a Type2BlockProperties entry,
''' both keyed by name in collections. While parsing it also sets the Includes flags. evalAttIndex
''' is called afterwards with an open transaction and replaces each attribute's file-order index
''' with its position among the drawing's attribute definitions, then caches that result.
''' </summary>
Public Class Type2Block
    Public BlockName As String
    Public GroupName As String
    ''' <summary>
    ''' Default "0" makes IncludesWIPEOUT false until a WIPEOUT line supplies another non-empty
    ''' value.
    ''' </summary>
    Public WipeOut As String = "0"
    Public Description As String
    Public Attributes As New Microsoft.VisualBasic.Collection
    Public Properties As New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Becomes True only after evalAttIndex matches at least one attribute definition; from then on
    ''' evalAttIndex does no more work and returns True.
    ''' </summary>
    Private pAttIndexEvaluated As Boolean = False
    Public BlockFullName As String
    Public ScaleToPlanscale As Integer
    Public OutputToAscii As Integer
    Public AttPosHold As Integer
    Public IsLabel As Integer

    ''' <summary>
    ''' AutoRotation  0 = Keine AutoRotation; 1 = Nordlinie 0°; 4 = Um-Nordlinie 90° nach links (auch für FL-BezeichnungsText)
    ''' </summary>
    Private pAutoRotate As Integer = 0
    ''' <summary>
    ''' AutoRotation in Radian: Positiver Wert dreht den Text von 0° aus (Nordlinie) nach links.
    ''' </summary>
    Private pAutoRotateAngleRad As Double
    ''' <summary>
    ''' Enthält der Block das Attribut HAUPTPUNKTNUMMER, dann True
    ''' </summary>
    Private pIncludes_PNR As Boolean = False
    ''' <summary>
    ''' Enthält der Block das Attribut HOEHE, dann True
    ''' </summary>
    Private pIncludes_HOEHE As Boolean = False
    ''' <summary>
    ''' Enthält der Block das Attribut HOEHE_MIN, dann True
    ''' </summary>
    Private pIncludes_HoeheMin As Boolean = False
    ''' <summary>
    ''' Enthält der Block das Attribut HOEHE_MAX, dann True
    ''' </summary>
    Private pIncludes_HoeheMax As Boolean = False
    ''' <summary>
    ''' Enthält der Block das Attribut GRUNDRISS_NUMMER, dann True
    ''' </summary>
    Private pIncludes_GNR As Boolean = False
    ''' <summary>
    ''' Enthält der Block das Attribut GRUNDRISS_UND_SCHNITTPUNKT_NUMMER, dann True
    ''' </summary>
    Private pIncludes_GNRUNR As Boolean = False
    ''' <summary>
    ''' Enthält der Block das Attribut DATUM, dann True
    ''' </summary>
    Private pIncludes_DATUM As Boolean = False

    ''' <summary>
    ''' Being private, this constructor can be called only inside the class, so outside code gets
    ''' instances through Point_ReadCfgFile. The collections created by the field initializers are
    ''' replaced here with fresh empty ones.
    ''' </summary>
    Private Sub New()
        ScaleToPlanscale = 1
        OutputToAscii = 1
        AttPosHold = 0
        AutoRotate = 0
        AutoRotateAngleRad = 0
        IsLabel = 0
        Attributes = New Microsoft.VisualBasic.Collection
        Properties = New Microsoft.VisualBasic.Collection
    End Sub

#Region "Properties"

    Public ReadOnly Property IncludesPNR As Boolean
        Get
            Return pIncludes_PNR
        End Get
    End Property
    Public ReadOnly Property IncludesHOEHE As Boolean
        Get
            Return pIncludes_HOEHE
        End Get
    End Property
    Public ReadOnly Property IncludesHoeheMin As Boolean
        Get
            Return pIncludes_HoeheMin
        End Get
    End Property
    Public ReadOnly Property IncludesHoeheMax As Boolean
        Get
            Return pIncludes_HoeheMax
        End Get
    End Property
    Public ReadOnly Property IncludesWIPEOUT As Boolean
        Get
            ' An empty WipeOut or "0" means no wipeout, so "1" or "ABC" gives True.
            Return (WipeOut.Length > 0 AndAlso WipeOut <> "0")
        End Get
    End Property
    Public ReadOnly Property IncludesASCIIOUT As Boolean
        Get
            Return (OutputToAscii <> 0)
        End Get
    End Property
    Public ReadOnly Property IncludesAUTOSCALE As Boolean
        Get
            Return (ScaleToPlanscale <> 0)
        End Get
    End Property
    Public ReadOnly Property IncludesGNR As Boolean
        Get
            Return pIncludes_GNR
        End Get
    End Property
    Public ReadOnly Property IncludesGNRUNR As Boolean
        Get
            Return pIncludes_GNRUNR
        End Get
    End Property
    Public ReadOnly Property IncludesDATUM As Boolean
        Get
            Return pIncludes_DATUM
        End Get
    End Property

    ''' <summary>
    ''' AutoRotation  0 = Keine AutoRotation; 1 = Nordlinie 0°; 4 = Um-Nordlinie 90° nach links (auch für FL-BezeichnungsText)
    ''' </summary>
    Public Property AutoRotate As Integer
        Get
            Return pAutoRotate
        End Get
        Set(value As Integer)
            pAutoRotate = value
        End Set
    End Property

    ''' <summary>
    ''' AutoRotation in Radian: Positiver Wert dreht den Text von 0° aus (Nordlinie) nach links.
    ''' </summary>
    Public Property AutoRotateAngleRad As Double
        Get
            Return pAutoRotateAngleRad
        End Get
        Set(value As Double)
            pAutoRotateAngleRad = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Liest das CFG-File des Blocks ein.
    ''' </summary>
    ''' <param name="FileName">CFG-File.</param>
    ''' <returns>Type2Block.</returns>
    Public Shared Function Point_ReadCfgFile(ByVal FileName As String) As Type2Block
        ' intAttIndex numbers ATT lines in file order (0, 1, 2…) and is the starting AttIndex of
        ' each attribute until evalAttIndex overwrites it.
        Dim ReadType2Block As New Type2Block
        Dim intAttIndex As Integer = 0
        Try
            Dim strFileContent As String = My.Computer.FileSystem.ReadAllText(FileName)
            ' Lines are split only on CR LF, so a file using bare LF line ends is read as one
            ' line, and only its first key can match.
            Dim strCfgLines() As String = Split(strFileContent, vbNewLine)
            Dim IsFound_WIPEOUT As Boolean = False
            Dim IsFound_SCALETOPLANSCALE As Boolean = False
            For i As Integer = strCfgLines.GetLowerBound(0) To strCfgLines.GetUpperBound(0)
                ' A value containing a further ":" is cut at it, because only element 1 is used. A
                ' matched key with no ":" has no element 1, and the resulting exception rejects
                ' the whole file.
                Dim strKeyvalPair() As String = Split(strCfgLines(i), ":")
                ' The key is upper-cased but not trimmed, so "group:" matches while a key with
                ' leading spaces is ignored along with any other unknown line.
                Select Case UCase(strKeyvalPair(0))
                    Case "GROUP"
                        ReadType2Block.GroupName = Trim(strKeyvalPair(1))
                    Case "WIPEOUT"
                        ReadType2Block.WipeOut = Trim(strKeyvalPair(1))
                    Case "SCALETOPLANSCALE"
                        ' Val reads only a leading number, so "2x" gives 2 and "abc" gives 0
                        ' without throwing. The same holds for the other integer keys below.
                        ReadType2Block.ScaleToPlanscale = CInt(Val(strKeyvalPair(1).Trim))
                    Case "OUTPUTTOASCII"
                        ReadType2Block.OutputToAscii = CInt(Val(strKeyvalPair(1).Trim))
                    Case "ATTPOSHOLD"
                        ReadType2Block.AttPosHold = CInt(Val(strKeyvalPair(1).Trim))
                    Case "AUTOROTATE"
                        ReadType2Block.AutoRotate = CInt(Val(strKeyvalPair(1).Trim))
                    Case "AUTOROTATEANGLE"
                        ' The angle is given in degrees and stored in radians, so 90 becomes about
                        ' 1.5708. A comma is swapped for a dot and the value is parsed with the
                        ' invariant culture, so "45.5" and "45,5" are both read as 45.5.
                        ReadType2Block.AutoRotateAngleRad = Double.Parse(Replace(Trim(strKeyvalPair(1)), ",", "."), System.Globalization.CultureInfo.InvariantCulture) * Math.PI / 180
                    ' Unlike the Val-based keys, a malformed AUTOROTATEANGLE value makes
                    ' Double.Parse throw, which discards the whole block.
                    Case "ISLABEL"
                        ReadType2Block.IsLabel = CInt(Val(strKeyvalPair(1).Trim))
                    Case "ATT"
                        ' The text after "ATT:" goes to the Type2BlockAttributes constructor,
                        ' which splits it into a name, a tag part and a text part.
                        Dim Att As New Type2BlockAttributes(strKeyvalPair(1).Trim, intAttIndex)
                        ' A second ATT with the same name makes Collection.Add raise an error for
                        ' the duplicate key, so the catch below rejects the file.
                        ReadType2Block.Attributes.Add(Att, "TORTERIOKey_" & Att.AttName, Nothing, Nothing)
                        ' Names taken from the tag part are added only once; a repeated name keeps
                        ' the first entry. The text part below also reports repeats.
                        For j As Integer = 0 To TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_CharCount(Att.TagString, "<") - 1
                            Dim Prop As New Type2BlockProperties(Trim(TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart2(Att.TagString, j, "<", ">", False)))
                            If Len(Prop.PropName) > 0 AndAlso Not ReadType2Block.Properties.Contains("TORTERIOKey_" & Prop.PropName) Then ReadType2Block.Properties.Add(Prop, "TORTERIOKey_" & Prop.PropName, Nothing, Nothing)
                            ' These flags are set whether or not the name was newly added, so a
                            ' repeated name still counts. Any type suffix such as "|I" has already
                            ' been removed from PropName by the constructor.
                            If Prop.PropName.ToUpper = "PNR" Then ReadType2Block.pIncludes_PNR = True
                            If Prop.PropName.ToUpper = "HOEHE" Then ReadType2Block.pIncludes_HOEHE = True
                            If Prop.PropName.ToUpper = "GNR" Then ReadType2Block.pIncludes_GNR = True
                            If Prop.PropName.ToUpper = "GNRUNR" Then ReadType2Block.pIncludes_GNRUNR = True
                            If Prop.PropName.ToUpper = "HOEHE_MIN" Then ReadType2Block.pIncludes_HoeheMin = True
                            If Prop.PropName.ToUpper = "HOEHE_MAX" Then ReadType2Block.pIncludes_HoeheMax = True
                            If Prop.PropName.ToUpper = "DATUM" Then ReadType2Block.pIncludes_DATUM = True
                            Prop = Nothing
                        Next
                        For j As Integer = 0 To TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_CharCount(Att.TextString, "<") - 1
                            Dim Prop As New Type2BlockProperties(Trim(TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart2(Att.TextString, j, "<", ">", False)))
                            If Len(Prop.PropName) > 0 Then
                                If ReadType2Block.Properties.Contains("TORTERIOKey_" & Prop.PropName) Then
                                    ' A name that appears in both the tag part and the text part
                                    ' of one ATT also triggers this message, because the tag loop
                                    ' has already added it. The message is logged and parsing
                                    ' continues with the first entry kept.
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Block-CFG: '" & FileName & "' / Attribute: '" & Prop.PropName & "' ... kommt mehr als einmal in der Blockdefinition vor!", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.ALL, False, Nothing)
                                Else
                                    ReadType2Block.Properties.Add(Prop, "TORTERIOKey_" & Prop.PropName, Nothing, Nothing)
                                End If
                            End If
                            If Prop.PropName.ToUpper = "PNR" Then ReadType2Block.pIncludes_PNR = True
                            If Prop.PropName.ToUpper = "HOEHE" Then ReadType2Block.pIncludes_HOEHE = True
                            If Prop.PropName.ToUpper = "GNR" Then ReadType2Block.pIncludes_GNR = True
                            If Prop.PropName.ToUpper = "GNRUNR" Then ReadType2Block.pIncludes_GNRUNR = True
                            If Prop.PropName.ToUpper = "HOEHE_MIN" Then ReadType2Block.pIncludes_HoeheMin = True
                            If Prop.PropName.ToUpper = "HOEHE_MAX" Then ReadType2Block.pIncludes_HoeheMax = True
                            If Prop.PropName.ToUpper = "DATUM" Then ReadType2Block.pIncludes_DATUM = True
                            Prop = Nothing
                        Next
                        'Lies 'Att.AttVisibleEnable' aus der ersten Zeile in der CFG-Datei (z.B.:   {ATT1}{41<Text>}{V})
                        Att.AttVisibleEnable = (TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart2(strCfgLines(i), 0, "{", "}", False) = "V")
                        Att = Nothing
                        intAttIndex += 1
                End Select
            Next
            ' GNRUNR, HOEHE_MIN and HOEHE_MAX alone do not trigger this; only PNR, HOEHE or GNR
            ' do.
            If Not ReadType2Block.pIncludes_DATUM AndAlso (ReadType2Block.IncludesPNR OrElse ReadType2Block.pIncludes_HOEHE OrElse ReadType2Block.pIncludes_GNR) Then
                'Wenn es nicht DATUM gibt, aber ein Label mit PNR oder HOEHE oder GNR, dann lege im Hintergrund ein Property 'DATUM' an, 
                '  damit der Wert in das DB-Attribut 'DATUM' geschrieben werden kann.
                Dim Prop As New Type2BlockProperties("DATUM") : Prop.PropType = Type2BlockProperties.PropTypeEnum.DateStr
                ReadType2Block.Properties.Add(Prop, "TORTERIOKey_" & Prop.PropName, Nothing, Nothing)
                ReadType2Block.pIncludes_DATUM = True
            End If
            ' The path is upper-cased before ".CFG" is swapped, so "C:\Blocks\Pt.cfg" becomes
            ' "C:\BLOCKS\PT.DWG".
            ReadType2Block.BlockFullName = Replace(UCase(FileName), ".CFG", ".DWG")
            ' This drops the last four characters, so "C:\Blocks\Pt.cfg" becomes "C:\Blocks\Pt"
            ' before the next line takes its last "\"-separated part. This assumes a three-letter
            ' extension.
            ReadType2Block.BlockName = Left(FileName, Len(FileName) - 4)
            ReadType2Block.BlockName = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(ReadType2Block.BlockName, -1, "\")
            ReadType2Block.Description = FileName
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Block-CFG: '" & FileName & "'", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.ALL, False, Nothing)
            ReadType2Block = Nothing
        End Try
        ' After any error above the file is reported and Nothing is returned, so the caller skips it.
        Return ReadType2Block
    End Function

    ''' <summary>
    ''' The method walks the entities of the named block definition in stored order and numbers only
    ''' those attribute definitions whose tag appears in the CFG. For definitions A, B, C with CFG
    ''' names C and A, A gets 0 and C gets 1, while B is skipped. Attributes with no matching
    ''' definition keep their earlier index.
    ''' </summary>
    Public Function evalAttIndex(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef AcadDocDB As Teigha.DatabaseServices.Database) As Boolean
        ' It is skipped once evaluated, and also when no attributes were configured, which then
        ' returns False.
        If pAttIndexEvaluated = False AndAlso Not IsNothing(Me.Attributes) AndAlso Me.Attributes.Count > 0 Then
            Dim BT As Teigha.DatabaseServices.BlockTable = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, AcadDocDB.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead)
            ' If the drawing has no block of this name, nothing is marked evaluated, so a later
            ' call can try again.
            If BT.Has(Me.BlockName) Then
                Try
                    ' Gehe die Attributedef der Blockdefinition durch und vergleiche sie mit den Attributen in der CFG
                    ' Steht ein Attributedefinitionsname in der CFG-Datei, ermittle seine Einfügereihenfolge (Index)
                    Dim intAttIndex As Integer = 0
                    Dim btrThisBT As Teigha.DatabaseServices.BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, BT(Me.BlockName), Teigha.DatabaseServices.OpenMode.ForRead)
                    If btrThisBT.HasAttributeDefinitions Then
                        For Each ObjID As Teigha.DatabaseServices.ObjectId In btrThisBT
                            Dim obj As Teigha.DatabaseServices.DBObject = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, ObjID, Teigha.DatabaseServices.OpenMode.ForRead)
                            If TypeOf obj Is Teigha.DatabaseServices.AttributeDefinition Then
                                Dim ThisAttDef As Teigha.DatabaseServices.AttributeDefinition = obj
                                ' The tag is upper-cased before lookup;
                                ' Microsoft.VisualBasic.Collection keys compare without case, so
                                ' CFG names match in any case.
                                If Me.Attributes.Contains("TORTERIOKey_" & ThisAttDef.Tag.ToUpper) Then
                                    Dim ThisAttribute As TORTERIO.HMap.Type2BlockAttributes = Me.Attributes.Item("TORTERIOKey_" & ThisAttDef.Tag.ToUpper)
                                    ThisAttribute.AttIndex = intAttIndex
                                    intAttIndex += 1
                                    ThisAttribute = Nothing
                                    ' Success is recorded on the first match, so a single matched
                                    ' definition is enough to stop later re-evaluation.
                                    pAttIndexEvaluated = True
                                End If
                            End If
                            obj = Nothing
                        Next
                    End If
                    btrThisBT = Nothing
                Catch ex As System.Exception
                End Try
            End If
        End If
        Return pAttIndexEvaluated
    End Function
End Class

''' <summary>
''' Holds one ATT line split into a name and two brace-delimited parts, plus its position index and
''' visibility flag.
''' </summary>
Public Class Type2BlockAttributes
    Public AttName As String
    ''' <summary>
    ''' -1 marks an index not yet assigned; Point_ReadCfgFile always sets it from file order.
    ''' </summary>
    Public AttIndex As Integer = -1
    Public TagString As String
    Public TextString As String
    Public AttVisibleEnable As Boolean
    Private pCfgLineStr As String = ""

    Public Sub New(ByVal CfgLineString As String, ByVal AttIndex As Integer)
        pCfgLineStr = CfgLineString
        ' The name is the trimmed text before the first "{", and it forms the collection key in
        ' Point_ReadCfgFile.
        AttName = Trim(TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(CfgLineString, 0, "{"))
        ' Part 1 holds the placeholders scanned into properties first, whose repeats are silently
        ' skipped; part 2 is scanned second, and its repeats are reported.
        TagString = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart2(CfgLineString, 1, "{", "}", False)
        TextString = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart2(CfgLineString, 2, "{", "}", False)
    End Sub

    Public ReadOnly Property CfgLineStr As String
        Get
            Return pCfgLineStr
        End Get
    End Property
End Class

''' <summary>
''' Parses one "&lt;...&gt;" placeholder into a name, an optional type letter and an optional number
''' format.
''' </summary>
Public Class Type2BlockProperties
    Private Const PropNameSep As String = "|"

    Public PropName As String = ""
    Public Enum PropTypeEnum
        Str
        Int
        Dbl
        DateStr
        unknown = 99
    End Enum
    Private pPropType As PropTypeEnum = PropTypeEnum.unknown
    Private pPropNumberFormat As String = ""

    Public Sub New(ByVal PropName As String)
        If PropName.Contains(PropNameSep) Then
            'P r o p N a m e |S/I/D/T[|0000123]
            Dim strParts() As String = PropName.Split(PropNameSep.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            Me.PropName = strParts(0)
            ' Later segments override earlier ones: "HOEHE|D|0.00" gives Dbl with format "0.00",
            ' and "DATUM|T|0000" replaces the settings date format with "0000".
            For i As Integer = 1 To UBound(strParts, 1)
                Dim s As String = strParts(i).ToUpper.Trim
                If s.Length > 0 Then
                    If s = "S" Then pPropType = PropTypeEnum.Str
                    If s = "I" Then pPropType = PropTypeEnum.Int
                    If s = "D" Then pPropType = PropTypeEnum.Dbl
                    If s = "T" Then pPropType = PropTypeEnum.DateStr : pPropNumberFormat = My.Settings.HMap_DateFormat
                    ' Any segment containing a zero becomes the format, including a type letter
                    ' mixed with zeros.
                    If s.Contains("0") Then pPropNumberFormat = s
                End If
            Next
        Else
            ' Without "|" the whole string is the name and the type stays unknown with an empty
            ' format.
            Me.PropName = PropName
            pPropType = PropTypeEnum.unknown
        End If
    End Sub

    Public Property PropType As PropTypeEnum
        Get
            Return pPropType
        End Get
        Set(value As PropTypeEnum)
            pPropType = value
        End Set
    End Property

    Public ReadOnly Property PropNumberFormat As String
        Get
            Return pPropNumberFormat
        End Get
    End Property
End Class

''' <summary>
''' Pairs a group name with a collection of block names; no code shown fills it.
''' </summary>
Public Class Type2BlockGroups
    Public GroupName As String
    Public BlockNameList As New Microsoft.VisualBasic.Collection
End Class
