' Lets the user choose two land-register exports, one linking parcels to their Einlagezahl and one
' linking each Einlagezahl to its owners, parses them into GSTitem and EZitem lists and shows the
' join as a check-box tree. Load restores file names, block, layer and position settings from
' My.Settings. Every later change of a file name reruns updateTree, which rebuilds both lists and
' the tree from scratch. The nested item classes accept a fixed-width text layout, a quoted comma
' layout and a semicolon CSV layout, and record which one in pFileStructure; that flag decides how
' the join keys are built. After the dialog the caller reads closedWithOK, isOK, getItemsToLabel
' and the layer, block and position properties, and GSTitem turns its BA/NU code pairs into
' readable texts.
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports Microsoft.VisualBasic.FileIO

Public Class F_Eigentuemer

#Region "Member variables"
    ''' <summary>
    ''' True until Load has filled every control. The TextChanged and BANU-combo handlers return
    ''' early while it is set, so filling the boxes from settings does not start one tree rebuild
    ''' per box; Load calls updateTree once itself instead.
    ''' </summary>
    Private pIsInitializing As Boolean = True
    ''' <summary>
    ''' Set only by CMD_OK_Click and never reset, so it stays True for the life of the form once OK
    ''' was pressed.
    ''' </summary>
    Private pClosedWithOK As Boolean = False    'Dialog wurde mit OK beendet?
    ''' <summary>
    ''' Directory of the last file accepted in getFileName, used as the next initial directory;
    ''' getFileName empties it when the directory no longer exists.
    ''' </summary>
    Private pLastSelDir As String = ""
    ''' <summary>
    ''' Owner rows from the last read of the Einlagezahl&gt;Eigentümer file; Nothing until
    ''' updateTree gets past filesOK. Each rebuild assigns a new list. When filesOK later fails, the
    ''' tree is cleared but this list keeps its old rows; getItemsToLabel still returns Nothing then
    ''' because it walks the tree.
    ''' </summary>
    Private pEZitems As List(Of EZitem) = Nothing
    ''' <summary>
    ''' Parcel rows from the last read of the Grundstück&gt;Einlagezahl file. Several rows can share
    ''' one FullIDStr; only the first becomes a tree node and the later ones only add their BA/NU
    ''' codes to it.
    ''' </summary>
    Private pGSTitems As List(Of GSTitem) = Nothing

#End Region

#Region "Form handling"
    ''' <summary>
    ''' Copies the stored settings into the controls and sets up owner drawing of the tree.
    ''' pIsInitializing suppresses the change handlers while the controls are filled, and the tree
    ''' is then built once at the end.
    ''' </summary>
    Private Sub F_Eigentuemer_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        TXT_FileName_EzToEigentuemer.Text = My.Settings.HMap_GstBeschriftung_FileName_EzToEigentuemer
        TXT_FileName_GstToEZ.Text = My.Settings.HMap_GstBeschriftung_FileName_GstToEz
        TXT_BlockName.Text = My.Settings.HMap_GstBeschriftung_BlockName
        TXT_LayerName.Text = My.Settings.HMap_GstBeschriftung_LayerName
        CHK_ReplaceToManualPosition.Checked = My.Settings.HMap_GstBeschriftung_BlockPosReassign
        CHK_ReplaceOESTERREICH.Checked = My.Settings.HMap_GstBeschriftung_ReplaceOESTERREICH
        TXT_BlockPositionRelative.Text = My.Settings.HMap_GstBeschriftung_BlockPosRelative

        'BANU-Version (bis 2012)
        If My.Settings.HMap_BANUversion = 1 Then
            COMB_BANUVersion.SelectedIndex = 0
        Else
            COMB_BANUVersion.SelectedIndex = 1
        End If

        ' With OwnerDrawAll every node raises DrawNode, and drawNode then decides per tree level
        ' whether the system draws the node or the code does.
        TREE_GstEzEigentuemer.DrawMode = TreeViewDrawMode.OwnerDrawAll
        AddHandler TREE_GstEzEigentuemer.DrawNode, AddressOf drawNode

        ' The flag has to be cleared before updateTree, because updateTree does not check it and
        ' later edits to the file-name boxes must reach TXT_FileName_TextChanged.
        pIsInitializing = False
        Call updateTree()

    End Sub

    ''' <summary>
    ''' Shared by both file-name boxes. Each change, typed keystrokes included, rebuilds the whole
    ''' tree. A half-typed path fails filesOK and leaves the tree empty.
    ''' </summary>
    Private Sub TXT_FileName_TextChanged(sender As Object, e As EventArgs) Handles TXT_FileName_EzToEigentuemer.TextChanged, TXT_FileName_GstToEZ.TextChanged
        If pIsInitializing Then Exit Sub

        updateTree()

    End Sub

    Private Sub CMD_FileSelect_GstToEZ_Click(sender As Object, e As EventArgs) Handles CMD_FileSelect_GstToEZ.Click
        Dim mStr As String

        ' getFileName returns an empty string on cancel, so the old name is kept; assigning a new
        ' name fires TextChanged, which rebuilds the tree.
        mStr = getFileName(TXT_FileName_GstToEZ.Text, "GST-Verzeichnis Grundstücke (.csv)|*.csv|altes Format (.txt)|*.txt|Alle Dateien (*.*)|*.*", ".csv")
        If mStr.Length > 0 Then TXT_FileName_GstToEZ.Text = mStr

    End Sub

    Private Sub CMD_FileSelect_EzToEigentuemer_Click(sender As Object, e As EventArgs) Handles CMD_FileSelect_EzToEigentuemer.Click
        Dim mStr As String

        ' Same pattern as the parcel file. Both boxes must end in the same four characters for
        ' filesOK, so picking a .csv here and a .txt there leaves the tree empty.
        mStr = getFileName(TXT_FileName_EzToEigentuemer.Text, "GST->Verzeichnis Eigentümerdatei (.csv)|*.csv|altes Format (.txt)|*.txt|Alle Dateien (*.*)|*.*", ".csv")
        If mStr.Length > 0 Then TXT_FileName_EzToEigentuemer.Text = mStr

    End Sub

    ''' <summary>
    ''' Öffnet ein File Dialog und liefert den ausgewählten
    ''' Dateinamen zurück
    ''' </summary>
    ''' <param name="CurrentFileName">Aktueller Dateiname</param>
    ''' <returns>neuer Dateiname</returns>
    ''' <remarks></remarks>
    Public Function getFileName(ByVal CurrentFileName As String, ByVal Filter As String, ByVal DefaultExtension As String) As String
        ' Shows an open-file dialog and returns the chosen path, or an empty string when the user
        ' cancels or the file has vanished by the time the dialog closes.
        Dim fileB As System.Windows.Forms.OpenFileDialog
        Dim mFileName As String = ""
        Dim ok As Boolean = False

        ' CheckFileExists and CheckPathExists make the dialog itself refuse names that do not
        ' exist before OK can be pressed.
        fileB = New System.Windows.Forms.OpenFileDialog
        fileB.CheckFileExists = True
        fileB.CheckPathExists = True
        fileB.FileName = CurrentFileName
        ' A remembered directory is reused only while it still exists; otherwise the dialog starts
        ' at C:\ and the stale value is dropped so it is not tried again.
        If pLastSelDir.Trim.Length > 0 AndAlso My.Computer.FileSystem.DirectoryExists(pLastSelDir) Then
            fileB.InitialDirectory = pLastSelDir
        Else
            fileB.InitialDirectory = "C:\"
            pLastSelDir = ""
        End If
        fileB.DefaultExt = DefaultExtension
        fileB.Filter = Filter
        fileB.FilterIndex = 0
        fileB.Multiselect = False

        If fileB.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The file is checked again after the dialog closes, so the function never returns a
            ' path that is missing at this moment.
            If My.Computer.FileSystem.FileExists(fileB.FileName) Then
                mFileName = fileB.FileName
                ' Only the directory of an accepted file is remembered, so a cancelled dialog does
                ' not change where the next one opens.
                pLastSelDir = My.Computer.FileSystem.GetFileInfo(mFileName).DirectoryName
                ok = True
            End If
        End If

        If Not ok Then mFileName = ""

        Return mFileName
    End Function


#End Region

#Region "properties"

    ''' <summary>
    ''' The getter returns the box text unchecked. The setter ignores Nothing, blank text and paths
    ''' that do not exist, so a caller cannot clear the box through it; a successful set fires
    ''' TextChanged and rebuilds the tree once Load has finished.
    ''' </summary>
    Friend Property FileName_GstToEZ() As String
        Get
            Return TXT_FileName_GstToEZ.Text
        End Get
        Set(value As String)
            If value IsNot Nothing AndAlso value.Trim.Length > 0 AndAlso My.Computer.FileSystem.FileExists(value) Then
                TXT_FileName_GstToEZ.Text = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same rules as FileName_GstToEZ: only an existing file is accepted, and accepting it triggers
    ''' a tree rebuild through TextChanged.
    ''' </summary>
    Friend Property FileName_EzToEigentuemer() As String
        Get
            Return TXT_FileName_EzToEigentuemer.Text
        End Get
        Set(value As String)
            If value IsNot Nothing AndAlso value.Trim.Length > 0 AndAlso My.Computer.FileSystem.FileExists(value) Then
                TXT_FileName_EzToEigentuemer.Text = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the trimmed value and ignores blank input, so the box keeps its old layer
    ''' name rather than being emptied.
    ''' </summary>
    Friend Property LayerName() As String
        Get
            Return TXT_LayerName.Text
        End Get
        Set(value As String)
            If value IsNot Nothing AndAlso value.Trim.Length > 0 Then
                TXT_LayerName.Text = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same rule as LayerName: trimmed on set, and blank input is ignored.
    ''' </summary>
    Friend Property BlockName() As String
        Get
            Return TXT_BlockName.Text
        End Get
        Set(value As String)
            If value IsNot Nothing AndAlso value.Trim.Length > 0 Then
                TXT_BlockName.Text = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read live from the check box; CHK_ReplaceToManualPosition_CheckedChanged also writes every
    ''' change to My.Settings.
    ''' </summary>
    Friend ReadOnly Property BlockPosReassign() As Boolean
        Get
            Return CHK_ReplaceToManualPosition.Checked
        End Get
    End Property

    ''' <summary>
    ''' Muss eine String der Form '0,0' X,Y liefern
    ''' </summary>
    ''' <returns></returns>
    Friend ReadOnly Property BlockPosRelative() As Double()
        Get
            ' Parses the relative block position from the text box into a two-element array of X
            ' and Y.
            Dim mArray As String()
            Dim mDblArray(1) As Double
            ' Commas are turned into semicolons so either character separates X from Y, and Val
            ' always reads '.' as the decimal point. For example "1.5,2" gives {1.5, 2}, "1,5;2"
            ' splits into 1, 5 and 2 and gives {1, 5}, and an empty box gives {0, 0} because Split
            ' returns one empty element and Val of text without digits is 0.
            mArray = Split(TXT_BlockPositionRelative.Text.Replace(",", ";").ToString, ";")
            mDblArray(0) = Val(mArray(0).Trim)
            ' Without a second part Y keeps its default of 0, so "3" yields {3, 0}.
            If mArray.GetUpperBound(0) >= 1 Then mDblArray(1) = Val(mArray(1).Trim)
            Return mDblArray

        End Get
    End Property
    Friend ReadOnly Property BlockPosRelativeStr() As String
        Get
            ' Builds the position text for output: each number goes through ToString, any culture
            ' decimal comma becomes '.', and a comma joins X and Y. With a German culture {1.5, 2}
            ' gives "1,5" and "2", so the result is "1.5,2". The text box is parsed twice, once
            ' per coordinate.
            Return BlockPosRelative(0).ToString.Replace(",", ".") & "," & BlockPosRelative(1).ToString.Replace(",", ".")
        End Get
    End Property
    Friend ReadOnly Property isOK() As Boolean
        Get
            Dim mOK As Boolean = False

            ' The form is ready only when layer and block names are non-blank, at least one
            ' top-level tree node is checked, and both files pass filesOK.
            If LayerName.Trim.Length > 0 AndAlso
                BlockName.Trim.Length > 0 AndAlso
                Me.dataOK AndAlso
                Me.filesOK Then
                mOK = True
            End If

            Return mOK
        End Get
    End Property

    Friend ReadOnly Property filesOK As Boolean
        Get
            Dim mOK As Boolean = False
            ' Both names must be non-blank and existing files, and their last four characters must
            ' agree case-insensitively. "a.csv" and "B.CSV" pass, while "a.csv" and "b.txt" fail,
            ' so the two files are always read in the same family of formats.
            If Me.FileName_GstToEZ.Trim.Length > 0 AndAlso Me.FileName_EzToEigentuemer.Trim.Length > 0 AndAlso
            My.Computer.FileSystem.FileExists(Me.FileName_GstToEZ) AndAlso
            My.Computer.FileSystem.FileExists(Me.FileName_EzToEigentuemer) AndAlso
            Microsoft.VisualBasic.Right(Me.FileName_GstToEZ.Trim.ToUpper, 4) = Microsoft.VisualBasic.Right(Me.FileName_EzToEigentuemer.Trim.ToUpper, 4) Then
                mOK = True
            End If

            Return mOK
        End Get
    End Property

    Friend ReadOnly Property dataOK As Boolean
        Get
            Dim mOK As Boolean = False

            ' Only top-level parcel nodes are checked here. Their check boxes are the only ones
            ' drawn, because drawNode paints child levels itself without check boxes.
            If Me.TREE_GstEzEigentuemer.Nodes IsNot Nothing AndAlso Me.TREE_GstEzEigentuemer.Nodes.Count > 0 Then
                For Each mNode As TreeNode In Me.TREE_GstEzEigentuemer.Nodes
                    If mNode.Checked Then
                        mOK = True
                        Exit For
                    End If
                Next

            End If

            Return mOK
        End Get
    End Property

    Friend ReadOnly Property closedWithOK() As Boolean
        Get
            Return pClosedWithOK
        End Get
    End Property

#End Region

#Region "Tree handling"
    ''' <summary>
    ''' Rebuilds everything in three stages that each run only while mOK is still True: read the
    ''' owner file into pEZitems, read the parcel file into pGSTitems, then join them into the tree.
    ''' Errors are reported through TORTERIOMessaging rather than thrown.
    ''' </summary>
    Private Sub updateTree()

        ' The tree is cleared before anything else, so missing or unreadable files always leave an
        ' empty tree and dataOK and isOK turn False.
        Me.TREE_GstEzEigentuemer.Nodes.Clear()
        If Me.filesOK Then
            Dim mOK As Boolean = True

            'zuerst das Eigentümerfile einlesen (nur bei csv)
            Try

                If mOK Then
                    Dim mLine As String
                    Dim mStr() As String
                    Dim mFile As String
                    Dim mEZitem As EZitem

                    pEZitems = New List(Of EZitem)

                    mFile = Me.FileName_EzToEigentuemer
                    ' The whole file is read with the system default encoding, CR is dropped and
                    ' the text is split on LF. The lines themselves are used only by the .txt
                    ' branch; the CSV branch reads the file again through TextFieldParser.
                    mStr = My.Computer.FileSystem.ReadAllText(mFile, System.Text.Encoding.Default).Replace(vbCr, "").Split(vbLf)

                    If mStr.GetLength(0) > 0 Then
                        ' The file extension alone selects the parser: a name ending in .CSV gets
                        ' the semicolon CSV reader, anything else the old quoted or fixed-width
                        ' text rules.
                        If Me.FileName_EzToEigentuemer.Trim.ToUpper.EndsWith(".CSV") Then
                            Dim csvFile As TextFieldParser = Nothing
                            Dim fld() As String
                            Dim mLineNumber As Integer = 0

                            Try
                                ' Fields are split at ';', and with HasFieldsEnclosedInQuotes a
                                ' semicolon inside a quoted field stays part of the field.
                                csvFile = New TextFieldParser(Me.FileName_EzToEigentuemer)
                                csvFile.TextFieldType = FieldType.Delimited
                                csvFile.Delimiters = New String() {";"}
                                csvFile.HasFieldsEnclosedInQuotes = True

                                ' read field-by-field each line
                                While Not csvFile.EndOfData
                                    Try
                                        fld = csvFile.ReadFields()
                                        mLineNumber = CInt(csvFile.LineNumber)

                                        ' The header row is recognised only by an exact first
                                        ' field "KG-NR"; a header spelled differently would go
                                        ' into EZitem like a data row.
                                        If fld(0) = "KG-NR" Then
                                            'skip header line
                                        Else
                                            ' The CSV constructor reads fields 0 to 16. A shorter
                                            ' row throws a plain Exception rather than
                                            ' MalformedLineException, so it ends the whole loop
                                            ' through the outer Catch, and rows already added stay
                                            ' in the list.
                                            mEZitem = New EZitem(fld, True)
                                            pEZitems.Add(mEZitem)
                                        End If

                                    Catch ex As MalformedLineException
                                        TORTERIOMessaging.MessageAdd("Datei '" & Me.FileName_EzToEigentuemer & "' Fehler bei Datei einlesen, Zeile " & mLineNumber.ToString & " enthaelt Formatfehler.",
                                                                 "TORTERIO.HMap.F_Eigentuemer.updateTree",
                                                                 ex, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                    End Try

                                End While

                            Catch ex As Exception
                                ' Any other failure, such as an unopenable file or a row EZitem
                                ' rejects, stops reading this file. What was read so far is kept
                                ' and decides mOK below.
                                TORTERIOMessaging.MessageAdd("Datei '" & Me.FileName_EzToEigentuemer & "' Fehler bei Datei einlesen.",
                                                         "TORTERIO.HMap.F_Eigentuemer.updateTree",
                                                         ex, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                            Finally
                                ' Disposing in Finally releases the file handle on success and on
                                ' failure alike.
                                If csvFile IsNot Nothing Then
                                    csvFile.Dispose()
                                    csvFile = Nothing
                                End If
                            End Try
                        Else
                            'das alte Format von .txt
                            Dim x As Integer
                            ' The loop index is also moved forward inside the loop when an owner
                            ' spans several lines, so continuation lines are consumed and not
                            ' parsed again as rows of their own.
                            For x = 0 To mStr.GetUpperBound(0)
                                mLine = mStr(x)
                                Try
                                    If mLine.Trim.Length > 0 Then
                                        ' Quoted lines use the comma-quote layout. Split on the
                                        ' two-character sequence comma+quote turns
                                        ' "4501","12/3","17" into "4501 then 12/3" then 17", and
                                        ' EZitem strips the leftover quotes from each part.
                                        If mLine.StartsWith("""") Then
                                            ' Only the column header row contains POSTLEITZAHL, so
                                            ' it is the only quoted row dropped.
                                            If mLine.ToUpper.Contains("POSTLEITZAHL") Then
                                                'nur die Spaltenüberschriften -> überlesen
                                            Else
                                                mEZitem = New EZitem(Split(mLine, ","""))
                                                pEZitems.Add(mEZitem)
                                            End If
                                        Else
                                            'ev. besteht der Eigentümer aus mehreren Zeilen
                                            Do While TORTERIO_CharCount(Mid(mLine, 47), "_") < 5
                                                x = x + 1
                                                mLine = mLine & Mid(mStr(x), 47)
                                            Loop

                                            ' The fixed-width constructor takes the combined line
                                            ' and splits it at '_'.
                                            mEZitem = New EZitem(mLine)
                                            pEZitems.Add(mEZitem)
                                        End If
                                    End If
                                Catch ex As Exception
                                    TORTERIOMessaging.MessageAdd("Datei '" & My.Settings.HMap_GstBeschriftung_FileName_EzToEigentuemer & "' Fehler in Zeile: " & x.ToString & ".",
                                              "TORTERIO.HMap.F_Eigentuemer.updateTree",
                                              ex, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                End Try
                            Next

                        End If

                        ' The parcel stage runs only when at least one owner row was read, because
                        ' without owners the join could produce no owner leaves.
                        mOK = pEZitems.Count > 0

                    Else
                        TORTERIOMessaging.MessageAdd("Datei '" & My.Settings.HMap_GstBeschriftung_FileName_EzToEigentuemer & "' enthält keine Daten.",
                                                "TORTERIO.HMap.F_Eigentuemer.updateTree", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                        mOK = False
                    End If

                End If

                'nun das Grundstücksfile einlesen (nur bei csv)
                If mOK Then
                    Dim mLine As String
                    Dim mStr() As String
                    Dim x As Integer = 0
                    Dim mGSTitem As GSTitem

                    ' A fresh list per rebuild, so items from an earlier file never mix with the
                    ' current ones.
                    pGSTitems = New List(Of GSTitem)

                    If Me.FileName_GstToEZ.ToUpper.EndsWith(".CSV") Then
                        Dim csvFile As TextFieldParser = Nothing
                        Dim fld() As String
                        Dim mLineNumber As Integer = 0

                        Try
                            ' Same CSV settings as the owner file: semicolon-separated with quoted
                            ' fields.
                            csvFile = New TextFieldParser(Me.FileName_GstToEZ)
                            csvFile.TextFieldType = FieldType.Delimited
                            csvFile.Delimiters = New String() {";"}
                            csvFile.HasFieldsEnclosedInQuotes = True

                            ' read field-by-field each line
                            While Not csvFile.EndOfData
                                Try
                                    fld = csvFile.ReadFields()
                                    mLineNumber = CInt(csvFile.LineNumber)

                                    ' As with the owner file, only an exact first field "KG-NR"
                                    ' marks the header row.
                                    If fld(0) = "KG-NR" Then
                                        'skip header line
                                    Else
                                        ' The CSV constructor reads fields 0 to 12 and wraps any
                                        ' failure in its own Exception, which ends the loop
                                        ' through the outer Catch.
                                        mGSTitem = New GSTitem(fld, True)
                                        pGSTitems.Add(mGSTitem)
                                    End If

                                Catch ex As MalformedLineException
                                    TORTERIOMessaging.MessageAdd("Datei '" & Me.FileName_GstToEZ & "' Fehler bei Datei einlesen, Zeile " & mLineNumber.ToString & " enthaelt Formatfehler.",
                                                             "TORTERIO.HMap.F_Eigentuemer.updateTree",
                                                             ex, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                End Try

                            End While

                        Catch ex As Exception
                            ' In this CSV branch mOK is not changed, so it stays True even when no
                            ' parcel row was read; the join stage then simply adds no nodes.
                            TORTERIOMessaging.MessageAdd("Datei '" & Me.FileName_GstToEZ & "' Fehler bei Datei einlesen.",
                                                         "TORTERIO.HMap.F_Eigentuemer.updateTree",
                                                         ex, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                        Finally
                            If csvFile IsNot Nothing Then
                                csvFile.Dispose()
                                csvFile = Nothing
                            End If
                        End Try

                    Else
                        '.txt wird nicht mehr unterstützt, bestimmt seit ca. 2010 nicht mehr

                        mStr = My.Computer.FileSystem.ReadAllText(Me.FileName_GstToEZ, System.Text.Encoding.Default).Replace(vbCr, "").Split(vbLf)

                        If mStr.GetLength(0) > 0 Then
                            For Each mLine In mStr
                                Try
                                    ' x counts physical lines from 1 and is used only in the error
                                    ' message.
                                    x = x + 1
                                    If mLine.Trim.Length > 0 Then
                                        If mLine.StartsWith("""") Then
                                            ' The header row is recognised by the quoted column
                                            ' name "GSTNR" including its quotes.
                                            If mLine.ToUpper.Contains("""GSTNR""") Then 'erste Überschriftszeile
                                            Else
                                                ' Quoted parcel lines are split at comma+quote like
                                                ' the owner lines and handed to the quoted-field
                                                ' constructor.
                                                mGSTitem = New GSTitem(Split(mLine, ","""))
                                                pGSTitems.Add(mGSTitem)
                                            End If
                                        Else
                                            ' Unquoted lines go to the fixed-width constructor,
                                            ' which picks between its two column layouts by
                                            ' itself.
                                            mGSTitem = New GSTitem(mLine)
                                            pGSTitems.Add(mGSTitem)
                                        End If
                                    End If
                                Catch ex As Exception
                                    TORTERIOMessaging.MessageAdd("Datei '" & My.Settings.HMap_GstBeschriftung_FileName_GstToEz & "' Fehler in Zeile: " & x.ToString & ".",
                                              "TORTERIO.HMap.F_Eigentuemer.updateTree",
                                              ex, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                End Try
                            Next

                        End If

                        ' Only this .txt branch treats an empty parcel list as a failure and stops
                        ' before the join.
                        If pGSTitems.Count > 0 Then
                            mOK = True
                        Else
                            TORTERIOMessaging.MessageAdd("Datei '" & My.Settings.HMap_GstBeschriftung_FileName_GstToEz & "' enthält keine (gültigen) Daten.",
                                                    "TORTERIO.HMap.F_Eigentuemer.updateTree", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                            mOK = False
                        End If
                    End If
                End If


                'nun komplettieren
                If mOK Then
                    ' Joins parcels and owners. Each distinct FullIDStr becomes one top-level
                    ' node, each VHW text one child, and each owner one grandchild under it.
                    Dim mNodes As TreeNodeCollection
                    Dim mNode As TreeNode
                    Dim mGSTitem2 As GSTitem
                    mNodes = Me.TREE_GstEzEigentuemer.Nodes
                    For Each gtsItem As GSTitem In pGSTitems
                        mNode = Nothing
                        ' Node keys are FullIDStr, so a parcel listed several times, for example
                        ' once per BA/NU pair, produces one node. Its text is the NodeStr of the
                        ' first row with that key.
                        If Not mNodes.ContainsKey(gtsItem.FullIDStr) Then
                            mNode = mNodes.Add(gtsItem.FullIDStr, gtsItem.NodeStr)
                            mNode.Tag = gtsItem
                            ' New parcel nodes start checked, so dataOK becomes True as soon as
                            ' one node exists, and CMD_UncheckAll has to be used to exclude
                            ' parcels.
                            mNode.Checked = True
                        Else
                            ' A repeated parcel keeps the first item as the node's Tag and only
                            ' appends its BA/NU codes to that item, which is why getBaNuCode can
                            ' return several entries.
                            mNode = mNodes(gtsItem.FullIDStr)
                            mGSTitem2 = CType(mNode.Tag, GSTitem)
                            mGSTitem2.addBaNuInfo(gtsItem)
                        End If

                        'jetzt die EZitems hinzufügen sofern EZ passend
                        For Each mEZ As EZitem In pEZitems
                            ' Owners match on EZKGFULL, KG number plus "/" plus Einlagezahl, and
                            ' on GstNrFull_LINZ. That second key is filled only for the quoted
                            ' comma layout (pFileStructure 3) in both classes; for CSV and
                            ' fixed-width rows both sides return "", so those match on EZKGFULL
                            ' alone.
                            If gtsItem.EZKGFULL = mEZ.EZKGFULL AndAlso gtsItem.GstNrFull_LINZ = mEZ.GstNrFull_LINZ Then
                                Dim mNodeVHW As TreeNode = Nothing
                                'ggf. VHW Node erzeugen
                                If Not mNode.Nodes.ContainsKey(gtsItem.VHW) Then
                                    mNodeVHW = mNode.Nodes.Add(gtsItem.VHW, gtsItem.VHW)
                                    ' A second distinct VHW under one parcel marks it red and sets
                                    ' isUnique to False on both the current row and the Tag item,
                                    ' because the parcel can no longer be told apart by its VHW
                                    ' text alone.
                                    If mNode.Nodes.Count > 1 Then
                                        mNode.ForeColor = Drawing.Color.Red
                                        gtsItem.isUnique = False  'das ist schon eine Liegenschaft mit einem VHW-Text nicht eindeutiger Form und nur nach dem VHW-Text nicht identifizierbar
                                        CType(mNode.Tag, GSTitem).isUnique = False
                                    End If
                                Else
                                    mNodeVHW = mNode.Nodes(gtsItem.VHW)
                                End If

                                ' Owners are keyed by their NodeStr, so the same owner reached
                                ' through several parcel rows appears only once under a VHW node.
                                If Not mNodeVHW.Nodes.ContainsKey(mEZ.NodeStr) Then
                                    mNodeVHW.Nodes.Add(mEZ.NodeStr, mEZ.NodeStr)
                                    If Not mNodeVHW.IsExpanded Then mNodeVHW.Expand()
                                End If
                            End If
                        Next

                    Next
                End If

            Catch ex As Exception
                ' Catches anything the stage-level handlers did not, such as a failure while
                ' building nodes, and reports it without the exception object.
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten beim Einlesen der Grundstücks-/Eigentümerdaten.",
                                        "TORTERIO.HMap.F_Eigentuemer.updateTree", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' an diesen vollkommen fertigen Items darf nix mehr verändert werden
    ''' </summary>
    ''' <returns></returns>
    Friend ReadOnly Property getItemsToLabel() As List(Of GSTitem)
        Get
            ' Returns the parcels whose top-level node is checked and whose Einlagezahl appears
            ' among the owner rows, or Nothing when there are none.
            Dim mFinallst As List(Of GSTitem)

            mFinallst = New List(Of GSTitem)
            ' Both lists must exist, so before the first successful read the result is Nothing.
            If pGSTitems IsNot Nothing AndAlso pEZitems IsNot Nothing Then


                For Each mNode As TreeNode In Me.TREE_GstEzEigentuemer.Nodes
                    If mNode.Checked Then
                        Dim mInsLST As Boolean = False
                        For Each gtsItem As GSTitem In pGSTitems
                            ' Finds the item by comparing NodeStr with the node caption. The first
                            ' item with that text is normally the one that created the node and
                            ' holds the merged BA/NU codes.
                            If gtsItem.NodeStr = mNode.Text Then
                                'EZ selektiert??
                                For Each mEZ As EZitem In pEZitems
                                    ' The owner check compares only the Einlagezahl,
                                    ' case-insensitively, not the KG number; one matching owner
                                    ' row is enough.
                                    If gtsItem.EZ.ToUpper = mEZ.EZ.ToUpper Then
                                        mFinallst.Add(gtsItem)
                                        mInsLST = True
                                        Exit For
                                    End If
                                Next


                            End If

                            ' At most one item is added per checked node, even when several parcel
                            ' rows share its caption.
                            If mInsLST Then Exit For
                        Next

                    End If

                Next
            End If

            ' An empty result is returned as Nothing rather than as an empty list, so callers have
            ' to test for Nothing.
            If mFinallst.Count = 0 Then
                mFinallst = Nothing
            End If

            Return mFinallst
        End Get

    End Property

    ''' <summary>
    ''' Returns the list object itself, not a copy, so changes made by the caller are visible to
    ''' this form.
    ''' </summary>
    Friend ReadOnly Property GSTitems() As List(Of GSTitem)
        Get
            Return pGSTitems
        End Get
    End Property

    ''' <summary>
    ''' Also the live list: Nothing before the first read and replaced on each rebuild.
    ''' </summary>
    Friend ReadOnly Property EZitems() As List(Of EZitem)
        Get
            Return pEZitems
        End Get
    End Property

    ''' <summary>
    ''' Trims outer whitespace, then strips any number of quote characters from both ends. For
    ''' example '  ""12""  ' gives '12', while '" 12 "' gives ' 12 ' because spaces inside the
    ''' quotes are not trimmed. Nothing as input throws when Trim is called.
    ''' </summary>
    Private Shared Function removeQuotationMarks(ByVal Str As String) As String
        Dim mResult As String

        mResult = Str.Trim
        Do While mResult.StartsWith("""")
            mResult = Mid(mResult, 2)
        Loop

        Do While mResult.EndsWith("""")
            mResult = Microsoft.VisualBasic.Left(mResult, mResult.Length - 1)
        Loop

        Return mResult
    End Function

    Private Sub drawNode(ByVal sender As Object, ByVal e As DrawTreeNodeEventArgs)
        Dim foreColor As Color
        Dim backColor As Color

        ' Top-level parcel nodes (level 0) are left to the system, so they keep their check boxes
        ' and the red ForeColor set in updateTree. Deeper levels are painted by the code below.
        If Not e.Node Is Nothing AndAlso e.Node.Level >= 1 Then
            ' Selected wins over hot-tracked, and otherwise the node's own colours are used.
            If (e.State And TreeNodeStates.Selected) = TreeNodeStates.Selected Then
                backColor = SystemColors.Highlight
                foreColor = SystemColors.HighlightText
            ElseIf (e.State And TreeNodeStates.Hot) = TreeNodeStates.Hot Then
                backColor = SystemColors.HotTrack
                foreColor = SystemColors.HighlightText
            Else
                backColor = e.Node.BackColor
                foreColor = e.Node.ForeColor
            End If

            Dim b As SolidBrush
            b = New SolidBrush(backColor)
            ' Only the label bounds are filled and written, so VHW and owner nodes show no check
            ' box; their check state is never read anyway.
            e.Graphics.FillRectangle(b, e.Node.Bounds)
            b.Dispose()
            b = Nothing

            ' The tree's font is used so custom-drawn captions match the system-drawn top-level
            ' nodes.
            TextRenderer.DrawText(e.Graphics, e.Node.Text, e.Node.TreeView.Font, e.Node.Bounds, foreColor, backColor)

            If (e.State And TreeNodeStates.Focused) = TreeNodeStates.Focused Then
                ControlPaint.DrawFocusRectangle(e.Graphics, e.Node.Bounds, foreColor, backColor)
            End If

            ' Tells the tree that this node is fully painted, so the system draws nothing over it.
            e.DrawDefault = False

        Else

            e.DrawDefault = True

        End If

    End Sub

    ''' <summary>
    ''' Checks only top-level parcel nodes, the only check boxes shown and the only ones dataOK and
    ''' getItemsToLabel read.
    ''' </summary>
    Private Sub CMD_CheckAll_Click(sender As Object, e As EventArgs) Handles CMD_CheckAll.Click
        Dim mNode As TreeNode

        If TREE_GstEzEigentuemer.Nodes IsNot Nothing AndAlso TREE_GstEzEigentuemer.Nodes.Count > 0 Then
            For Each mNode In TREE_GstEzEigentuemer.Nodes
                mNode.Checked = True
            Next


        End If

    End Sub

    ''' <summary>
    ''' Clears only the top-level checks; with nothing checked, dataOK and isOK become False.
    ''' </summary>
    Private Sub CMD_UncheckAll_Click(sender As Object, e As EventArgs) Handles CMD_UncheckAll.Click
        Dim mNode As TreeNode

        If TREE_GstEzEigentuemer.Nodes IsNot Nothing AndAlso TREE_GstEzEigentuemer.Nodes.Count > 0 Then
            For Each mNode In TREE_GstEzEigentuemer.Nodes
                mNode.Checked = False
            Next


        End If
    End Sub

    ''' <summary>
    ''' Only records the OK press for closedWithOK; it does not test isOK.
    ''' </summary>
    Private Sub CMD_OK_Click(sender As Object, e As EventArgs) Handles CMD_OK.Click
        pClosedWithOK = True
    End Sub

#End Region

    Private Sub COMB_BANUVersion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_BANUVersion.SelectedIndexChanged
        ' Setting the combo in Load would otherwise save the setting that was just read.
        If pIsInitializing Then Exit Sub

        ' Index 0 stores 1 and index 1 stores 2, the reverse of the mapping in Load. The value is
        ' saved at once, so a later cancel does not undo it.
        Select Case COMB_BANUVersion.SelectedIndex
            Case 0
                My.Settings.HMap_BANUversion = 1
                My.Settings.Save()
            Case 1
                My.Settings.HMap_BANUversion = 2
                My.Settings.Save()
        End Select
    End Sub

    ''' <summary>
    ''' No pIsInitializing guard here, so assigning the box in Load can fire this handler and save
    ''' the value that was just read. ET_Plz reads the setting directly, so a change affects owner
    ''' texts built afterwards.
    ''' </summary>
    Private Sub CHK_ReplaceOESTERREICH_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ReplaceOESTERREICH.CheckedChanged
        My.Settings.HMap_GstBeschriftung_ReplaceOESTERREICH = Me.CHK_ReplaceOESTERREICH.Checked
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Also saved immediately and unguarded like CHK_ReplaceOESTERREICH; BlockPosReassign reads the
    ''' check box itself.
    ''' </summary>
    Private Sub CHK_ReplaceToManualPosition_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ReplaceToManualPosition.CheckedChanged
        My.Settings.HMap_GstBeschriftung_BlockPosReassign = Me.CHK_ReplaceToManualPosition.Checked
        My.Settings.Save()
    End Sub

#Region "subclasses"
    ''' <summary>
    ''' One owner share from the Einlagezahl&gt;Eigentümer file. Three constructors cover the
    ''' fixed-width, quoted comma and semicolon CSV layouts, and pFileStructure records which one
    ''' built the item (1, 3 or 4), which GstNrFull_LINZ depends on.
    ''' </summary>
    Friend Class EZitem

#Region "Member Variables"


        'EZ_Laenge	X	Zeichen / Anzahl der Zeichen des Werts aus dem Wert Eigentümerliste (textwerte)
        'KG_Nummer	X	Ziffern / Katastralgemeindenummer; entspricht der Abfrage beim Einschreiten im GVU
        'EZ	X	Ziffern / Einlagezahl der Liegenschaft
        'LaufendeNummerAnteil	    Ziffern / Lfd. Anteilsnummer auf Gst. bzw. An- teilsziffer bei Miteigentumsanteilen eintragungen
        'SatzeinrichtungsZahlAnteil	X	Ziffer / Satzeinrichtungszahl auf Gst. bzw. Satzeinrichtungszahl bei Miteigentums- anteilen eintragungen (Anteile mit Anteilszahl = 1 haben keine)
        'SatzGSTTEILZAEHLER	    Ziffern / Teilstücksnummerzähler auf Grund- stück
        'GSTTEILNENNER	X	Ziffern / Teilstücksnummernnenner auf Grund- stück
        'EigtuemerTitelVor	X	Zeichen / Titel des Eigentümers vor dem Namen
        'EigtuemerFamilienname	X	Zeichen / Familienname des Eigentümers
        'EigtuemerVorname	X	Zeichen / alle Vornamen des Eigentümers, wenn keine vorhanden, dann leer
        'EigtuemerTitelNach	X	Zeichen / Titel des Eigentümers nach dem Na- men
        'EigtuemerGebDatum	X	Zeichen / Geburtsdatum des Eigentümers
        'EigtuemerVertretung	X	Zeichen / Die im Textfeld des Eigentümers ange- führte Vertretungsstruktur
        'EigtuemerIstJuristPerson	X	Zeichen / JA/NEIN, ist der Eigentümer eine ju- ristische Person
        'EigtuemerWohnstrasse	X	Zeichen / Im Falle der natürlichen Person die Wohnstrasse (keine Hausnummer)
        'EigtuemerWohnortPLZ	X	Zeichen / Im Falle der natürlichen Person die Wohnadresse mit PLZ und Wohnort
        'JurPersonBezeichnung	X	Zeichen / Im Falle der juristischen Person die Be- zeichnung und alle zugeordneten Strukturen (Wohnadresse, Postadresse) als Textstring
        'JurPerson_GV-R-Art	X	Zeichen / Bei juristischen Personen Vereins- vertretung (V) oder Genossenschaftvertretung (G), sonst keine näheren Bestimmungen
        'JurPerson_GVR-Code	X	Ziffern / Vereinscode bzw, Genossenschaft- scode nach Vorgaben Vereins- bzw. Genossenschaftsregister, sonst keine Angaben

        Private pFileStructure As Integer = 0

        'altes Format
        Private pKG1 As String
        ''' <summary>
        ''' pKG1 feeds ET_KG and GstNrFull_LINZ, while pKG2 feeds EZKGFULL and so has to equal the
        ''' parcel's pKGEZ for the join in updateTree.
        ''' </summary>
        Private pKG2 As String
        Private pEZ As String
        Private pLfdNrAnteil As String
        Private pSatzNrAnteil As String
        Private pGstTeilZaehler As String
        Private pGstTeilNenner As String
        Private pGstEigentuemerTitelVor As String
        Private pGstEigentuemerFamname As String
        Private pGstEigentuemerVorname As String
        Private pGstEigentuemerTitelNach As String
        Private pGstEigentuemerGebdatum As String
        Private pGstEigentuemerVertretung As String
        Private pGstEigentuemerIstJuristisch As String
        Private pGstEigentuemerWohnstrasse As String
        Private pGstEigentuemerWohnortPlz As String
        Private pGstEigentuemerBezeichnung As String
        Private pGstEigentuemerRegisterArt As String
        Private pGstEigentuemerRegisterCode As String

        ''' <summary>
        ''' Parcel number and sub-number are set only by the quoted comma constructor; the other
        ''' layouts leave them empty, which keeps GstNrFull_LINZ empty.
        ''' </summary>
        Private pGst As String = ""
        Private pGstU As String = ""
#End Region

#Region "new"
        ''' <summary>
        ''' Fixed-width layout: after the continuation lines have been joined, '_' separates the
        ''' fixed columns plus family name from first name, birth date, street and post code.
        ''' </summary>
        Public Sub New(ByVal LineStr As String)
            'Daten inkl. fester Felder
            pFileStructure = 1
            Try
                Dim mStrArray() As String
                ' At least five '_'-separated parts are needed; fewer cause an index error, which
                ' is rethrown below as an exception carrying the line text.
                mStrArray = LineStr.Split("_"c)

                ' Mid returns "" or a shorter piece when a line is shorter than a column, so short
                ' lines give empty fields here rather than errors.
                pKG1 = Mid(mStrArray(0), 1, 5).Trim
                pKG2 = Mid(mStrArray(0), 6, 5).Trim
                pEZ = Mid(mStrArray(0), 11, 5).Trim
                pLfdNrAnteil = Mid(mStrArray(0), 16, 4).Trim
                pSatzNrAnteil = Mid(mStrArray(0), 10, 1).Trim
                pGstTeilZaehler = Mid(mStrArray(0), 21, 13).Trim
                pGstTeilNenner = Mid(mStrArray(0), 34, 13).Trim
                ' Everything from column 47 of the first part is the family name.
                pGstEigentuemerFamname = Mid(mStrArray(0), 47).Trim
                pGstEigentuemerVorname = mStrArray(1).Trim
                pGstEigentuemerGebdatum = mStrArray(2).Trim
                pGstEigentuemerWohnstrasse = mStrArray(3).Trim
                pGstEigentuemerWohnortPlz = mStrArray(4).Trim

            Catch ex As Exception
                ' The original exception is replaced by one that quotes the whole line, which
                ' updateTree logs for the .txt branch.
                Throw New Exception("Ungültige Zeile in Datei Einlagezahl>Eigentümer (" & LineStr & ")")
            End Try

        End Sub

        ''' <summary>
        ''' Quoted comma layout: 0 KG, 1 second KG, 2 parcel number with optional "/" sub-number, 3
        ''' Einlagezahl, 4 name, 5 street, 6 post code, 7 partial share with optional "/".
        ''' </summary>
        Public Sub New(ByVal FieldsStr() As String)
            'Daten abgequetscht durch ","
            pFileStructure = 3
            Try
                pKG1 = removeQuotationMarks(FieldsStr(0))
                pKG2 = removeQuotationMarks(FieldsStr(1))
                ' The parcel part and sub-number are the parts TORTERIO_StringPart returns for
                ' index 0 and -1 of the '/'-split text; without a '/' the sub-number is empty.
                pGst = removeQuotationMarks(TORTERIO_StringPart(FieldsStr(2), 0, "/"))
                ' IIf is an ordinary function, so both branches are evaluated and
                ' TORTERIO_StringPart runs even when field 2 has no slash. Only the result is
                ' chosen by the test.
                pGstU = removeQuotationMarks(IIf(FieldsStr(2).Contains("/"), TORTERIO_StringPart(FieldsStr(2), -1, "/"), "").ToString)
                pEZ = removeQuotationMarks(FieldsStr(3))
                pLfdNrAnteil = ""
                pSatzNrAnteil = ""
                ' Field 7 is split the same way into share numerator and denominator.
                pGstTeilZaehler = removeQuotationMarks(TORTERIO_StringPart(FieldsStr(7), 0, "/"))
                pGstTeilNenner = removeQuotationMarks(IIf(FieldsStr(7).Contains("/"), TORTERIO_StringPart(FieldsStr(7), -1, "/"), "").ToString)
                pGstEigentuemerFamname = removeQuotationMarks(FieldsStr(4))
                ' This layout has no first name or birth date, so they are set to "" and NodeStr
                ' shows an empty first name and "()".
                pGstEigentuemerVorname = ""
                pGstEigentuemerGebdatum = ""
                pGstEigentuemerWohnstrasse = removeQuotationMarks(FieldsStr(5))
                pGstEigentuemerWohnortPlz = removeQuotationMarks(FieldsStr(6))
            Catch ex As Exception
                ' Any failure, such as fewer than eight fields, is rethrown with the fields joined
                ' by commas so the message shows the row.
                Throw New Exception("Ungültige Zeile in Datei Einlagezahl>Eigentümer (" & Join(FieldsStr, ",") & ")")
            End Try
        End Sub

        ''' <summary>
        ''' Semicolon CSV layout, fields 0 to 16 in the order of the column list above this class;
        ''' the isCSV value itself is not read.
        ''' </summary>
        Public Sub New(ByVal FieldsStr() As String, ByVal isCSV As Boolean)
            'Daten abgequetscht durch ","
            pFileStructure = 4
            Try
                ' Values are taken as TextFieldParser delivered them, without
                ' removeQuotationMarks, because the parser has already removed the enclosing
                ' quotes.
                pKG1 = FieldsStr(0)
                pKG2 = FieldsStr(1)
                pEZ = FieldsStr(2)
                pLfdNrAnteil = FieldsStr(3)
                pGstTeilZaehler = FieldsStr(4)
                pGstTeilNenner = FieldsStr(5)
                pGstEigentuemerTitelVor = FieldsStr(6)
                pGstEigentuemerFamname = FieldsStr(7)
                pGstEigentuemerVorname = FieldsStr(8)
                pGstEigentuemerTitelNach = FieldsStr(9)
                pGstEigentuemerGebdatum = FieldsStr(10)
                pGstEigentuemerVertretung = FieldsStr(11)
                pGstEigentuemerIstJuristisch = FieldsStr(12)

                pGstEigentuemerBezeichnung = FieldsStr(13)
                pGstEigentuemerRegisterArt = FieldsStr(14)
                pGstEigentuemerRegisterCode = FieldsStr(15)
                ' Field 16 holds street and place together. The street is the part
                ' TORTERIO_StringPart returns for index 0 at ','.
                pGstEigentuemerWohnstrasse = TORTERIO_StringPart(FieldsStr(16), 0, ",")
                ' The PLZ part is field 16 from the character after the comma that ends the
                ' street part onward, not trimmed.
                pGstEigentuemerWohnortPlz = Mid(FieldsStr(16), pGstEigentuemerWohnstrasse.Length + 2)

            Catch ex As Exception
                Throw New Exception("Ungültige Zeile in Datei Einlagezahl>Eigentümer (" & Join(FieldsStr, ",") & ")")
            End Try

        End Sub
#End Region

#Region "properties readonly"
        ''' <summary>
        ''' Trimmed here because the CSV constructor stores the Einlagezahl untrimmed;
        ''' getItemsToLabel compares this value with GSTitem.EZ.
        ''' </summary>
        ReadOnly Property EZ() As String
            Get
                Return pEZ.Trim
            End Get
        End Property

        ''' <summary>
        ''' The title fields are assigned only by the CSV constructor and stay Nothing for the other
        ''' layouts, so the Nothing check returns "" instead of throwing.
        ''' </summary>
        ReadOnly Property ET_TitelVor() As String
            Get
                Dim mStr As String = ""
                If pGstEigentuemerTitelVor IsNot Nothing Then mStr = pGstEigentuemerTitelVor.Trim
                Return mStr
            End Get
        End Property

        ''' <summary>
        ''' Legal persons often have no family name; then the CSV description field is shown in its
        ''' place.
        ''' </summary>
        ReadOnly Property ET_FamName() As String
            Get
                Dim mStr As String

                mStr = pGstEigentuemerFamname.Trim
                ' The fallback applies only when the legal-person field reads JA after trim and
                ' upper-casing; that field is Nothing outside the CSV layout, hence the check
                ' before it.
                If mStr.Length <= 0 AndAlso pGstEigentuemerIstJuristisch IsNot Nothing AndAlso pGstEigentuemerIstJuristisch.Trim.ToUpper = "JA" Then mStr = pGstEigentuemerBezeichnung

                Return mStr
            End Get
        End Property
        ReadOnly Property ET_VorName() As String
            Get
                Return pGstEigentuemerVorname.Trim
            End Get
        End Property
        ReadOnly Property ET_TitelNach() As String
            Get
                Dim mStr As String = ""
                If pGstEigentuemerTitelNach IsNot Nothing Then mStr = pGstEigentuemerTitelNach.Trim
                Return mStr
            End Get
        End Property
        ReadOnly Property ET_GebDatum() As String
            Get
                Return pGstEigentuemerGebdatum.Trim
            End Get
        End Property
        ''' <summary>
        ''' Builds the post-code/place text with optional removal of the country word and tidied
        ''' spacing.
        ''' </summary>
        ReadOnly Property ET_Plz() As String
            Get
                Dim mStr As String

                mStr = pGstEigentuemerWohnortPlz
                ' Upper case is used only to detect the word; removal then replaces three fixed
                ' spellings, so other mixed spellings stay. The full word is tried before the
                ' abbreviation, and only one of the two branches runs.
                If mStr.ToUpper.Contains("ÖSTERREICH") AndAlso My.Settings.HMap_GstBeschriftung_ReplaceOESTERREICH Then
                    mStr = mStr.Replace("ÖSTERREICH", "")
                    mStr = mStr.Replace("Österreich", "")
                    mStr = mStr.Replace("österreich", "")
                ElseIf mStr.ToUpper.Contains("ÖSTERR.") AndAlso My.Settings.HMap_GstBeschriftung_ReplaceOESTERREICH Then
                    mStr = mStr.Replace("ÖSTERR.", "")
                    mStr = mStr.Replace("Österr.", "")
                    mStr = mStr.Replace("österr.", "")

                End If

                ' Repeated until no double spaces remain: "1234  Ort" becomes "1234 Ort".
                Do While mStr.Contains("  ")
                    mStr = mStr.Replace("  ", " ")
                Loop

                ' Removes spaces before commas left behind by the removal. For example "1234 Ort ,
                ' Österreich" gives "1234 Ort , ", and this loop then gives "1234 Ort, ".
                Do While mStr.Contains(" ,")
                    mStr = mStr.Replace(" ,", ",")
                Loop

                Return mStr
            End Get
        End Property
        ReadOnly Property ET_Strasse() As String
            Get
                Return pGstEigentuemerWohnstrasse.Trim
            End Get
        End Property
        ''' <summary>
        ''' Filled only for the quoted comma layout; every other layout returns "", which makes the
        ''' join in updateTree depend on EZKGFULL alone.
        ''' </summary>
        ReadOnly Property GstNrFull_LINZ() As String
            'Identifikation der Grundstücke
            'Use this to address a grundstücksnummer within the desired cadaster community
            Get
                Dim mGstNrFull As String = ""
                If pFileStructure = 3 Then
                    mGstNrFull = pGst
                    ' Gives "12/3@45001" for parcel 12, sub-number 3 and KG 45001, or "12@45001"
                    ' without a sub-number.
                    If pGstU.Trim.Length > 0 Then mGstNrFull = mGstNrFull & "/" & pGstU
                    mGstNrFull = mGstNrFull & "@" & pKG1
                End If

                Return mGstNrFull
            End Get
        End Property
        ReadOnly Property ET_KG() As String
            Get
                Return pKG1
            End Get
        End Property
        ReadOnly Property ET_KG2() As String
            Get
                Return pKG2
            End Get
        End Property

        ReadOnly Property EZKGFULL() As String
            'Identifikation der Grundstücke unter Einbindung der Einlagezahl (ident mit GSTItem.EZKGFULL)
            'use this for a unique cad- and einlagezahl information
            Get
                ' Second KG number, "/" and the untrimmed Einlagezahl, for example "45001/17". It
                ' must equal GSTitem.EZKGFULL character for character for owners to be attached.
                Return pKG2 & "/" & pEZ
            End Get
        End Property

        ReadOnly Property NodeStr() As String
            Get
                ' Caption and key of owner leaves, e.g. "Name Vorname (01.01.1950), 1234 Ort,
                ' Gasse". Equal texts collapse into one leaf under a VHW node.
                Return ET_FamName & " " & ET_VorName & " (" & ET_GebDatum & "), " & ET_Plz & ", " & ET_Strasse
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' One parcel row from the Grundstück&gt;Einlagezahl file. Three constructors handle the
    ''' fixed-width, quoted comma and CSV layouts, and the BA/NU code arrays can grow when the same
    ''' parcel appears again.
    ''' </summary>
    Friend Class GSTitem

#Region "Member Variables"
        'BE auf katastralgemeinde
        'gstnr auf katastralgemeinde
        Private pFileStructure As Integer = 0

        ''' <summary>
        ''' Every string field starts as "", so properties that trim or concatenate them do not meet
        ''' Nothing whichever constructor ran.
        ''' </summary>
        Private pKG1 As String = ""
        Private pDot As String = ""
        Private pGst As String = ""
        Private pGstU As String = ""
        Private pGrenzKatInd As String = ""
        Private pMblBez As String = ""
        ''' <summary>
        ''' pBA and pNU always have the same length: each constructor fills element 0, and
        ''' addBaNuInfo grows both by one. getBaNuCode and getBaNuMixedCodes rely on this because
        ''' they index pBA with the bounds of pNU.
        ''' </summary>
        Private pBA() As String = {""}
        Private pNU() As String = {""}   'nach 2012 als Array
        Private pTA As String = ""
        Private pFlInd As String = ""
        ''' <summary>
        ''' Area as a whole number; Val makes non-numeric text 0 in the fixed-width and CSV
        ''' constructors.
        ''' </summary>
        Private pAreaGdbM As Integer
        Private pEMZ As String = ""  'EM_ZAEHLER ehem. Mutationszähler
        Private pVHW As String = ""  'GST_VORHERIGE(_1) vorherige Grundstücksnummer
        Private pKGEZ As String = ""
        Private pEZ As String = ""
        ''' <summary>
        ''' True by default; updateTree sets it to False when one parcel collects more than one VHW
        ''' child.
        ''' </summary>
        Private pIsUnique As Boolean = True 'eigentlich ist jedes GSTitemm eindeutig, aber nur mit einem VHW-Text, kein Einlagezahl und keine KNR notiert
        ''' <summary>
        ''' Assigned only by the CSV constructor.
        ''' </summary>
        Private pGFT As String = ""  'spezielles feld, welches bei Gridanzeige jedes Datensatzes eigentlich aussagekräftiger ist als VHW

#End Region

#Region "new"
        ''' <summary>
        ''' Shared by all GSTitem instances and by both code methods, and never reset here, so an
        ''' unsupported version is reported once rather than once per parcel.
        ''' </summary>
        Private Shared pWrongBaNuVersionErrMsgSent As Boolean = False
        ''' <summary>
        ''' Fixed-width layout; which of two column layouts is used is read from the line itself.
        ''' </summary>
        Public Sub New(ByVal LineStr As String)
            Try
                ' A '/' at columns 53 and 58 selects the newer fixed layout (pFileStructure 2);
                ' anything else is read with the older columns (pFileStructure 1).
                If Mid(LineStr, 53, 1) = "/" AndAlso
            Mid(LineStr, 58, 1) = "/" Then
                    'die CSV- Formate Struktur siehe Word beschreibung mit Forman /Struktur Grundstücke Oberösterreich
                    'https://www.edm.oberoesterreich.at/edmempire/documents/Struktur_Grundstuecke.docx
                    pFileStructure = 2
                    pKG1 = Mid(LineStr, 1, 5).Trim  'Feld 0
                    pDot = Mid(LineStr, 6, 1).Trim  'Feld x
                    pGst = Mid(LineStr, 7, 5).Trim  'Feld 1
                    pGstU = Mid(LineStr, 12, 5).Trim    'Feld 2
                    pGrenzKatInd = Mid(LineStr, 18, 1).Trim  'Feld 7
                    pBA(0) = Mid(LineStr, 20, 1).Trim  'Feld 11
                    pNU(0) = Mid(LineStr, 22, 2).Trim 'Feld12
                    pTA = Mid(LineStr, 24, 1).Trim 'Feld 13
                    pFlInd = Mid(LineStr, 25, 1).Trim  'feld 14
                    ' Val takes the leading number of the area column and CInt rounds it. A value
                    ' beyond the Integer range throws, which is reported through the Catch below.
                    pAreaGdbM = CInt(Val(Mid(LineStr, 26, 10).Trim))
                    pEMZ = Mid(LineStr, 38, 6).Trim  'Feld FIX_ZAE /flaeche gbd Error
                    pVHW = Mid(LineStr, 43, 18).Trim   'geaendert 19.11.2021
                    pKGEZ = Mid(LineStr, 62, 6).Trim 'Feld 18
                    pEZ = Mid(LineStr, 68, 7).Trim 'Feld 19
                Else
                    'die Ausgabe der EIKUDA Datenbank
                    pFileStructure = 1
                    pKG1 = Mid(LineStr, 1, 5).Trim
                    pDot = Mid(LineStr, 6, 1).Trim
                    pGst = Mid(LineStr, 7, 5).Trim
                    pGstU = Mid(LineStr, 12, 5).Trim
                    pGrenzKatInd = Mid(LineStr, 18, 1).Trim
                    pMblBez = Mid(LineStr, 20, 9).Trim
                    pBA(0) = Mid(LineStr, 30, 1).Trim
                    pNU(0) = Mid(LineStr, 32, 2).Trim 'nach 2012 als Array
                    pTA = Mid(LineStr, 34, 1).Trim
                    pFlInd = Mid(LineStr, 35, 1).Trim
                    pAreaGdbM = CInt(Val(Mid(LineStr, 35, 10).Trim))
                    pEMZ = Mid(LineStr, 45, 7).Trim
                    pVHW = Mid(LineStr, 52, 10).Trim
                    pKGEZ = Mid(LineStr, 62, 6).Trim
                    ' In this older layout the Einlagezahl is six characters wide, one less than
                    ' in the newer layout.
                    pEZ = Mid(LineStr, 68, 6).Trim
                End If
            Catch ex As Exception
                ' Replaced by an exception that quotes the line, which updateTree logs as an error
                ' in that line.
                Throw New Exception("Ungültige Zeile in Datei Grundstück>Einlagezahl (" & LineStr & ")")
            End Try

        End Sub

        ''' <summary>
        ''' Quoted comma layout: 0 KG, 1 parcel number, 2 Einlagezahl, 3 KG of the Einlagezahl, 4
        ''' area, 5 Mbl, 6 VHW, 7 border flag. There is no Try here, so a short row or a non-numeric
        ''' area throws its original exception to updateTree.
        ''' </summary>
        Public Sub New(ByVal FieldsStr() As String)
            'die beiden Felder werden mit , aufgetrennt
            pFileStructure = 3
            pKG1 = removeQuotationMarks(FieldsStr(0))
            Dim mGstPartStr As String = removeQuotationMarks(FieldsStr(1))
            ' A leading '.' is recorded in pDot but also stays in pGst, so GstNrFull shows the dot
            ' from pGst; GstNrFull_LINZ keeps it as well.
            If mGstPartStr.StartsWith(".") Then pDot = "."
            ' The parcel number is split at '/' with TORTERIO_StringPart index 0 and -1; without
            ' '/' the whole field is the number.
            If mGstPartStr.Contains("/") Then
                pGst = TORTERIO_StringPart(mGstPartStr, 0, "/")
                pGstU = TORTERIO_StringPart(mGstPartStr, -1, "/")
            Else
                pGst = mGstPartStr
                pGstU = ""
            End If
            pGrenzKatInd = removeQuotationMarks(FieldsStr(7))
            pMblBez = removeQuotationMarks(FieldsStr(5))
            pBA(0) = ""
            pNU(0) = "" 'nach 2012 als Array
            pTA = ""
            pFlInd = ""
            ' CInt converts the text itself, so an empty or non-numeric area throws an
            ' invalid-cast error instead of becoming 0.
            pAreaGdbM = CInt(removeQuotationMarks(FieldsStr(4)))
            pEMZ = ""
            pVHW = removeQuotationMarks(FieldsStr(6))
            pKGEZ = removeQuotationMarks(FieldsStr(3))
            pEZ = removeQuotationMarks(FieldsStr(2))

        End Sub

        ''' <summary>
        ''' Semicolon CSV layout with fields 0 to 12. Fields beyond 12 are not read, and the isCSV
        ''' value itself is not used.
        ''' </summary>
        Public Sub New(ByVal FieldsStr() As String, ByVal isCSV As Boolean)
            'die CSV- Formate Struktur siehe Word beschreibung mit Forman /Struktur Grundstücke Oberösterreich
            'https://www.edm.oberoesterreich.at/edmempire/documents/Struktur_Grundstuecke.docx

            'die Werte in 13 bis 15 (BETextBef, BETextZusatz, BetextNach) verwenden wir nicht

            pFileStructure = 2
            Try
                pKG1 = FieldsStr(0)
                ' The whole parcel number, with any dot and sub-number, stays in pGst while pDot
                ' and pGstU remain "", so GstNrFull returns the field exactly as written.
                pGst = FieldsStr(1)
                pGrenzKatInd = FieldsStr(2)
                pBA(0) = FieldsStr(3)
                pNU(0) = FieldsStr(4)
                pTA = FieldsStr(5)
                pFlInd = FieldsStr(6)
                ' Val turns an empty or non-numeric area into 0 instead of failing.
                pAreaGdbM = CInt(Val(FieldsStr(7)))
                pEMZ = FieldsStr(8)
                pVHW = FieldsStr(9)
                pGFT = FieldsStr(10)
                pKGEZ = FieldsStr(11)
                ' Fewer than 13 fields throws inside the Try and is rethrown with the joined row.
                pEZ = FieldsStr(12)

            Catch ex As Exception
                Throw New Exception("Ungültige Zeile in Datei Grundstück>Einlagezahl (" & Join(FieldsStr, ",") & ")")
            End Try
        End Sub
#End Region

#Region "readonly Properties"
        ReadOnly Property KGNR() As String
            Get
                Return pKG1
            End Get
        End Property

        ReadOnly Property VHW() As String
            Get
                Return pVHW
            End Get
        End Property

        ReadOnly Property GstNrFull() As String
            'Identifikation der Grundstücke auf Katastralgemeindeebene
            Get
                Dim mGstNrFull As String
                ' Dot, number and optional "/sub-number": pDot ".", pGst "12", pGstU "3" give
                ' ".12/3"; with an empty pGstU the result is ".12".
                mGstNrFull = pDot.Trim & pGst.Trim
                If pGstU.Trim.Length > 0 Then mGstNrFull = mGstNrFull & "/" & pGstU.Trim
                Return mGstNrFull
            End Get
        End Property
        ReadOnly Property GstNrFull_LINZ() As String
            'Identifikation der Grundstücke
            'Use this to address a grundstücksnummer within the desired cadaster community
            Get
                Dim mGstNrFull As String = ""
                ' Only the quoted comma layout fills this key, so it matches
                ' EZitem.GstNrFull_LINZ, which is also filled only for that layout.
                If pFileStructure = 3 Then
                    mGstNrFull = pGst
                    If pGstU.Trim.Length > 0 Then mGstNrFull = mGstNrFull & "/" & pGstU
                    mGstNrFull = mGstNrFull & "@" & pKG1
                End If

                Return mGstNrFull
            End Get
        End Property
        ReadOnly Property EZ() As String
            Get
                Return pEZ.Trim
            End Get
        End Property
        ReadOnly Property EZKGFULL() As String
            'Identifikation der Grundstücke unter Einbindung der Einlagezahl (ident mit eigentuemer.EZKGFULL)
            'use this for a unique cad- and einlagezahl information
            Get
                ' KG number of the Einlagezahl, "/" and the trimmed Einlagezahl, e.g. "45001/17";
                ' this is the owner join key.
                Return pKGEZ & "/" & EZ
            End Get
        End Property

        ReadOnly Property NodeStr() As String
            Get
                ' Caption of the parcel node, e.g. ".12/3@45001 (EZ:17)". getItemsToLabel finds
                ' items again by this text.
                Return GstNrFull & "@" & pKG1 & " (EZ:" & EZ & ")"
            End Get
        End Property

        ReadOnly Property FullIDStr() As String
            'Identifikation der Grundstücke unter Einbindung der Katastralgemeinde
            Get
                ' Key of the parcel node, e.g. ".12/3@45001". Rows with the same key share one
                ' node, and their BA/NU codes are merged.
                Return GstNrFull & "@" & pKG1
            End Get
        End Property
#End Region

#Region "properties"

        ''' <summary>
        ''' true nur dann, wenn in der Liste der gleiche GST-Knoten (ident mit eigentuemer.FulliIDStr) mehr als einmal aufscheint
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property isUnique As Boolean
            Get
                ' Written by updateTree on both the current row and the node's Tag item when a
                ' parcel becomes ambiguous.
                Return pIsUnique
            End Get
            Set(value As Boolean)
                pIsUnique = value
            End Set
        End Property
#End Region

#Region "functions"

        ''' <summary>
        ''' Fügt die BA/NU Information hinzu 
        ''' </summary>
        ''' <param name="GstItem2">das hinzuzufügende Objekt (ein gleiches) </param>
        Public Sub addBaNuInfo(ByRef GstItem2 As GSTitem)
            ' Adds element 0 of the other item's BA and NU arrays as new last elements, keeping
            ' both arrays the same length. Only element 0 is taken, which is enough because
            ' updateTree passes freshly parsed items that hold a single pair.
            ReDim Preserve pNU(pNU.GetUpperBound(0) + 1)
            pNU(pNU.GetUpperBound(0)) = GstItem2.pNU(0)

            ReDim Preserve pBA(pBA.GetUpperBound(0) + 1)
            pBA(pBA.GetUpperBound(0)) = GstItem2.pBA(0)
        End Sub

        ''' <summary>
        ''' = line3
        ''' </summary>
        ''' <returns></returns>
        Public Function getBaNuCode(BaNuCodeVersion As Integer) As String()
            ' Result slots: 0 BA codes, 1 BA texts, 2 NU codes, 3 NU texts. Each BA/NU pair adds a
            ' "; "-prefixed entry to every slot that gets text, and the prefixes at the front are
            ' stripped at the end.
            Dim mStrArr() As String = {"", "", "", ""} 'Res(0) BA, Res(1) Nutzung, Res(2) NU, Res(3) "Art"

            'Eigentlich stellt. Das Bauart-Feld (bzw. Benutzungsart-Feld) die wichtigste Information dar, welche die 
            'Flächennutzung etwas differenzierter beschreibt. Die ersten sechs Nutzungsarten sind eigentlich die "Mittelklasse" 
            'der Flächennutzungen - einmal unterhalb dieser angesiedelt sind die Flächennutzungen gemäß Bauartcodes 7-9 - das 
            'sind die räumlich eingeschlossenen Gebiete (gelegentlich auch als nicht selbständige Flächen gekennzeichnet).

            'Möchte man den Anteil der landw. genutzten Flächen untersuchen, genügt es also diese MK inkl. der Kodierungen 
            'des Bauartfeldes zu betrachten: Was rasch klar macht, dass z.B. Abox. des Bauartcodes 8 (Hecken/Gebüsche) zur 
            'landw. Nutzung zu rechnen sind, was allerdings wie oben erwähnt, nur landesweit (oder doch gemeindeweit) gilt, während 
            'auf Ebene einer Katastralgemeinde natürlich das Verhältnis ganz anders aussehen kann. Die Wiesen der Katastralgemeinde 
            'finden sind also sowohl unter AG (Agrarische Grundfläche als auch unter Bauartcode 3). Letztere Vorgangsweise war allerdings 
            'länger nicht konsequent, da der Bauartcode 3 den Status eines Sammeltatbestandes hatte - weshalb eigentlich der Bauartcode
            'derzeit so etwas wie das Kretinfeld des Datenbestandes bezeichnet werden kann.

            For mInt As Integer = 0 To pNU.GetUpperBound(0)
                ' The codes go into slots 0 and 2 whatever version is passed, so even an
                ' unsupported version returns the raw codes.
                mStrArr(0) &= "; " & pBA(mInt)
                mStrArr(2) &= "; " & pNU(mInt)

                ' 0 and 1 use the older tables with separate BA and NU codes; 2 reads BA as the
                ' group and NU as a two-digit code within it.
                Select Case BaNuCodeVersion
                    Case 0, 1 ' 1: "Version 1 (bis 2012)" as COMB_BANUVersion stores it
                        Select Case pBA(mInt).Trim.ToUpper
                            Case "0"
                                mStrArr(1) &= "; Bauflächen"
                            Case "1"
                                mStrArr(1) &= "; landw. genutzt"
                            Case "2"
                                ' BA codes 2 and 5 add an empty entry. After "2" and "3", slot 1
                                ' is "; ; Garten", and the final clean-up turns it into "Garten",
                                ' so leading empty entries disappear.
                                mStrArr(1) &= "; "
                            Case "3"
                                mStrArr(1) &= "; Garten"
                            Case "4"
                                mStrArr(1) &= "; Weingarten"
                            Case "5"
                                mStrArr(1) &= "; "
                            Case "6"
                                mStrArr(1) &= "; Alpen"
                            Case "7"
                                mStrArr(1) &= "; Wald"
                            Case "8"
                                mStrArr(1) &= "; Gewässer"
                            Case "9"
                                mStrArr(1) &= "; Sonstige"
                            Case Else
                                mStrArr(1) &= "; BA unbekannt=" & pBA(mInt)
                        End Select

                        ' Old NU codes are looked up on their own, without regard to BA. For pBA
                        ' {"1","7"} and pNU {"51","55"}, slot 1 becomes "landw. genutzt; Wald" and
                        ' slot 3 "Gebäude; Gewässer fließend".
                        Select Case pNU(mInt).Trim.ToUpper
                            Case "18"
                                mStrArr(3) &= "; Sumpf"
                            Case "26"
                                mStrArr(3) &= "; Lagerplatz"
                            Case "27"
                                mStrArr(3) &= "; Werksgelände"
                            Case "30"
                                mStrArr(3) &= "; Friedhof"
                            Case "37"
                                mStrArr(3) &= "; Baurecht"
                            Case "38"
                                mStrArr(3) &= "; rechtl. Wald"
                            Case "39"
                                mStrArr(3) &= "; nicht rechtl."
                            Case "51"
                                mStrArr(3) &= "; Gebäude"
                            Case "52"
                                mStrArr(3) &= "; befestigt"
                            Case "53"
                                mStrArr(3) &= "; begrünt"
                            Case "54"
                                mStrArr(3) &= "; Erholungsfläche"
                            Case "55"
                                mStrArr(3) &= "; Gewässer fließend"
                            Case "56"
                                mStrArr(3) &= "; Gewässer stehend"
                            Case "57"
                                mStrArr(3) &= "; Straßenanlage"
                            Case "58"
                                mStrArr(3) &= "; Bahnanlage"
                            Case "59"
                                mStrArr(3) &= "; Flugverkehrsanlage"
                            Case "60"
                                mStrArr(3) &= "; Hafenanlage"
                            Case "61"
                                mStrArr(3) &= "; Ver-/Entsporgungsanlage"
                            Case "62"
                                mStrArr(3) &= "; Abbaufläche"
                            Case "63"
                                mStrArr(3) &= "; Deponie"
                            Case "64"
                                mStrArr(3) &= "; Ödland"
                            Case "65"
                                mStrArr(3) &= "; Fels/Geröl"
                            Case "66"
                                mStrArr(3) &= "; Gletscher"
                            Case Else
                                mStrArr(3) &= "; NU unbekannt=" & pNU(mInt)
                        End Select

                    ' Version 2: NU is read within its BA group, so "01" means Gebäude under BA 1
                    ' but Wälder under BA 6. Unknown pairs are written as "BA/NU unbekannt=BA/NU"
                    ' into slot 3.
                    Case 2
                        'so in etwa die Auswertungsanleitung in der jedes GST in eine andere Flächennutzungsart klassifiziert wird
                        'nicht Gegenstand dieser Funktion sollen landw. genutzte Flächen sein (auch nicht Kärnten mit dem Kärntner Weingarten)
                        'die auch, so habe ich verstanden, nicht in die FBA aufgenommen werden
                        'Kärnten BA=1/BA=2/
                        Select Case pBA(mInt).Trim.ToUpper
                            ' BA "0", valid in the old tables, has no case here and falls to the
                            ' unknown branch.
                            Case "1"    'Bauflächen
                                mStrArr(1) &= "; Bauflächen"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(3) &= "; Gebäude"
                                    Case "02"
                                        mStrArr(3) &= "; Gebäudenebenflächen"
                                    Case Else
                                        mStrArr(3) &= "; BA/NU unbekannt=" & pBA(mInt) & "/" & pNU(mInt)
                                End Select

                            Case "2"    'landwirtschaftlich genutzte Grundflächen"
                                mStrArr(1) &= "; landwirtschaftlich genutzte Grundflächen"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(3) &= "; Acker, Wiesen, Weiden"
                                    Case "02"
                                        mStrArr(3) &= "; Dauerkulturanlagen oder Erwerbsgärten"
                                    Case "03"
                                        mStrArr(3) &= "; Verbuschte Flächen"
                                    Case Else
                                        mStrArr(3) &= "; BA/NU unbekannt=" & pBA(mInt) & "/" & pNU(mInt)
                                End Select

                            Case "3"    'Gärten
                                mStrArr(1) &= "; Gärten"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(3) &= "; Gärten"
                                    Case Else
                                        mStrArr(3) &= "; BA/NU unbekannt=" & pBA(mInt) & "/" & pNU(mInt)
                                End Select

                            Case "4"    'Weingärten
                                mStrArr(1) &= "; Weingärten"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(3) &= "; Weingärten"
                                    Case Else
                                        mStrArr(3) &= "; BA/NU unbekannt=" & pBA(mInt) & "/" & pNU(mInt)
                                End Select

                            Case "5"    'Alpen
                                mStrArr(1) &= "; Alpen"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(3) &= "; Alpen"
                                    Case Else
                                        mStrArr(3) &= "; BA/NU unbekannt=" & pBA(mInt) & "/" & pNU(mInt)
                                End Select

                            Case "6"    'Wald
                                mStrArr(1) &= "; Wald"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(3) &= "; Wälder"
                                    Case "02"
                                        mStrArr(3) &= "; Krummholzflächen"
                                    Case "03"
                                        mStrArr(3) &= "; Forststraßen"
                                    Case Else
                                        mStrArr(3) &= "; BA/NU unbekannt=" & pBA(mInt) & "/" & pNU(mInt)
                                End Select


                            Case "7"    'Gewässer
                                mStrArr(1) &= "; Gewässer"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(3) &= "; Gewässer fließend"
                                    Case "02"
                                        mStrArr(3) &= "; Gewässer stehend"
                                    Case "03"
                                        mStrArr(3) &= "; Gewässerrandflächen"
                                    Case "04"
                                        mStrArr(3) &= "; Feuchtgebiete"
                                    Case Else
                                        mStrArr(3) &= "; BA/NU unbekannt=" & pBA(mInt) & "/" & pNU(mInt)
                                End Select


                            Case "8"    'Sonstige
                                mStrArr(1) &= "; Sonstige"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01" 'Straßenverkehrsanlage
                                        mStrArr(3) &= "; Straßenverkehrsanlage"
                                    Case "02" 'Schienenverkehrsanlage
                                        mStrArr(3) &= "; Schienenverkehrsanlage"
                                    Case "03" 'Verkehrsrandflächen
                                        mStrArr(3) &= "; Verkehrsrandflächen"
                                    Case "04" 'Parkplätze
                                        mStrArr(3) &= "; Parkplätze"
                                    Case "05" 'Betriebsflächen
                                        mStrArr(3) &= "; Betriebsflächen"
                                    Case "06" 'Abbauflächen, Halden, Deponien
                                        mStrArr(3) &= "; Abbauflächen, Halden, Deponien"
                                    Case "07" 'Freizeitflächen
                                        mStrArr(3) &= "; Freizeitflächen"
                                    Case "08" 'Friedhöfe
                                        mStrArr(3) &= "; Friedhöfe"
                                    Case "09" 'Fels-/Geröllflächen
                                        mStrArr(3) &= "; Fels-/Geröllflächen"
                                    Case "10" 'Vegetationsarme Flächen
                                        mStrArr(3) &= "; Vegetationsarme Flächen"
                                    Case "11" 'Gletscher
                                        mStrArr(3) &= "; Gletscher"
                                    Case Else
                                        mStrArr(3) &= "; BA/NU unbekannt=" & pBA(mInt) & "/" & pNU(mInt)
                                End Select


                            ' BA 9 adds an empty group text and puts only the legal-status text
                            ' into slot 3.
                            Case "9"    'Sonderbestimmung
                                mStrArr(1) &= "; "
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(3) &= "; Rechtlich Weingärten"
                                    Case "02"
                                        mStrArr(3) &= "; Rechtlich nicht Weingärten"
                                    Case "03"
                                        mStrArr(3) &= "; Rechtlich Wald"
                                    Case "04"
                                        mStrArr(3) &= "; Rechtlich nicht Wald"
                                    Case Else
                                        mStrArr(3) &= "; BA/NU unbekannt=" & pBA(mInt) & "/" & pNU(mInt)
                                End Select


                            ' An unknown BA fills both text slots, so their entries stay aligned
                            ' with the code slots.
                            Case Else
                                mStrArr(1) &= "; BA unbekannt=" & pBA(mInt)
                                mStrArr(3) &= "; BA/NU unbekannt=" & pBA(mInt) & "/" & pNU(mInt)
                        End Select

                    ' Any other version leaves slots 1 and 3 empty and sends a single message over
                    ' the whole run through the shared flag.
                    Case Else
                        If Not pWrongBaNuVersionErrMsgSent Then
                            TORTERIOMessaging.MessageAdd("BANU-Code: " & BaNuCodeVersion.ToString & " nicht unterstützt.",
                            "TORTERIO.HMap.F_Eigentuemer.GSTitem.getBaNuCode", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                            pWrongBaNuVersionErrMsgSent = True
                        End If
                End Select
            Next

            ' Clean-up: leading "; " prefixes are removed, trailing ones are not. For example ";
            ' 1; 7" becomes "1; 7", and "; Garten; " becomes "Garten;".
            For mInt As Integer = 0 To mStrArr.GetUpperBound(0) 'aufräumen
                mStrArr(mInt) = mStrArr(mInt).Trim
                Do While mStrArr(mInt).StartsWith(";")
                    mStrArr(mInt) = Mid(mStrArr(mInt), 2).Trim
                Loop
                mStrArr(mInt) = mStrArr(mInt).Trim
            Next

            Return mStrArr
        End Function

        ''' <summary>
        ''' = line4
        ''' </summary>
        ''' <returns></returns>
        Public Function getBaNuMixedCodes(BaNuCodeVersion As Integer, SepChar As String, NewLineChar As String) As String()
            ' Two slots: 0 holds "BA<SepChar>NU" code pairs and 1 holds the matching texts. Pairs
            ' are joined with NewLineChar instead of "; ", so the caller chooses the line break
            ' and the separator.
            Dim mStrArr() As String = {"", ""} 'Res(0) BA/NU-Codes, Res(1) Texte

            'Eigentlich stellt. Das Bauart-Feld (bzw. Benutzungsart-Feld) die wichtigste Information dar, welche die 
            'Flächennutzung etwas differenzierter beschreibt. Die ersten sechs Nutzungsarten sind eigentlich die "Mittelklasse" 
            'der Flächennutzungen - einmal unterhalb dieser angesiedelt sind die Flächennutzungen gemäß Bauartcodes 7-9 - das 
            'sind die räumlich eingeschlossenen Gebiete (gelegentlich auch als nicht selbständige Flächen gekennzeichnet).

            'Möchte man den Anteil der landw. genutzten Flächen untersuchen, genügt es also diese MK inkl. der Kodierungen 
            'des Bauartfeldes zu betrachten: Was rasch klar macht, dass z.B. Abox. des Bauartcodes 8 (Hecken/Gebüsche) zur 
            'landw. Nutzung zu rechnen sind, was allerdings wie oben erwähnt, nur landesweit (oder doch gemeindeweit) gilt, während 
            'auf Ebene einer Katastralgemeinde natürlich das Verhältnis ganz anders aussehen kann. Die Wiesen der Katastralgemeinde 
            'finden sind also sowohl unter AG (Agrarische Grundfläche als auch unter Bauartcode 3). Letztere Vorgangsweise war allerdings 
            'länger nicht konsequent, da der Bauartcode 3 den Status eines Sammeltatbestandes hatte - weshalb eigentlich der Bauartcode
            'derzeit so etwas wie das Kretinfeld des Datenbestandes bezeichnet werden kann.

            For mInt As Integer = 0 To pNU.GetUpperBound(0)
                ' With SepChar "/" and NewLineChar "|", pairs {"1","01"} and {"6","02"} give
                ' "|1/01|6/02", which the clean-up turns into "1/01|6/02".
                mStrArr(0) &= NewLineChar & pBA(mInt) & SepChar & pNU(mInt)

                ' Same version choice as getBaNuCode: 0 and 1 use the older separate tables, 2 the
                ' grouped codes, and anything else sends the shared one-time message.
                Select Case BaNuCodeVersion
                    Case 0, 1 ' 1: "Version 1 (bis 2012)" as COMB_BANUVersion stores it
                        Select Case pBA(mInt).Trim.ToUpper
                            Case "0"
                                mStrArr(1) &= NewLineChar & "Bauflächen"
                            Case "1"
                                mStrArr(1) &= NewLineChar & "landw. genutzt"
                            Case "2"
                                ' BA 2 and 5 still start a new line but add no group text, so the
                                ' NU text that follows begins with SepChar.
                                mStrArr(1) &= NewLineChar
                            Case "3"
                                mStrArr(1) &= NewLineChar & "Garten"
                            Case "4"
                                mStrArr(1) &= NewLineChar & "Weingarten"
                            Case "5"
                                mStrArr(1) &= NewLineChar
                            Case "6"
                                mStrArr(1) &= NewLineChar & "Alpen"
                            Case "7"
                                mStrArr(1) &= NewLineChar & "Wald"
                            Case "8"
                                mStrArr(1) &= NewLineChar & "Gewässer"
                            Case "9"
                                mStrArr(1) &= NewLineChar & "Sonstige"
                            Case Else
                                mStrArr(1) &= NewLineChar & "BA unbekannt=" & pBA(mInt)
                        End Select

                        ' The NU text joins the BA text on the same line after SepChar, e.g.
                        ' "Bauflächen/Gebäude" with BA "0" and NU "51" and SepChar "/".
                        Select Case pNU(mInt).Trim.ToUpper
                            Case "18"
                                mStrArr(1) &= SepChar & "Sumpf"
                            Case "26"
                                mStrArr(1) &= SepChar & "Lagerplatz"
                            Case "27"
                                mStrArr(1) &= SepChar & "Werksgelände"
                            Case "30"
                                mStrArr(1) &= SepChar & "Friedhof"
                            Case "37"
                                mStrArr(1) &= SepChar & "Baurecht"
                            Case "38"
                                mStrArr(1) &= SepChar & "rechtl. Wald"
                            Case "39"
                                mStrArr(1) &= SepChar & "nicht rechtl."
                            Case "51"
                                mStrArr(1) &= SepChar & "Gebäude"
                            Case "52"
                                mStrArr(1) &= SepChar & "befestigt"
                            Case "53"
                                mStrArr(1) &= SepChar & "begrünt"
                            Case "54"
                                mStrArr(1) &= SepChar & "Erholungsfläche"
                            Case "55"
                                mStrArr(1) &= SepChar & "Gewässer fließend"
                            Case "56"
                                mStrArr(1) &= SepChar & "Gewässer stehend"
                            Case "57"
                                mStrArr(1) &= SepChar & "Straßenanlage"
                            Case "58"
                                mStrArr(1) &= SepChar & "Bahnanlage"
                            Case "59"
                                mStrArr(1) &= SepChar & "Flugverkehrsanlage"
                            Case "60"
                                mStrArr(1) &= SepChar & "Hafenanlage"
                            Case "61"
                                mStrArr(1) &= SepChar & "Ver-/Entsporgungsanlage"
                            Case "62"
                                mStrArr(1) &= SepChar & "Abbaufläche"
                            Case "63"
                                mStrArr(1) &= SepChar & "Deponie"
                            Case "64"
                                mStrArr(1) &= SepChar & "Ödland"
                            Case "65"
                                mStrArr(1) &= SepChar & "Fels/Geröl"
                            Case "66"
                                mStrArr(1) &= SepChar & "Gletscher"
                            Case Else
                                mStrArr(1) &= SepChar & "NU unbekannt=" & pNU(mInt)
                        End Select

                    Case 2
                        'so in etwa die Auswertungsanleitung in der jedes GST in eine andere Flächennutzungsart klassifiziert wird
                        'nicht Gegenstand dieser Funktion sollen landw. genutzte Flächen sein (auch nicht Kärnten mit dem Kärntner Weingarten)
                        'die auch, so habe ich verstanden, nicht in die FBA aufgenommen werden
                        'Kärnten BA=1/BA=2/
                        Select Case pBA(mInt).Trim.ToUpper
                            ' Each pair becomes one line: "Bauflächen/Gebäude" for BA 1 and NU 01
                            ' with SepChar "/".
                            Case "1"    'Bauflächen
                                mStrArr(1) &= NewLineChar & "Bauflächen"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(1) &= SepChar & "Gebäude"
                                    Case "02"
                                        mStrArr(1) &= SepChar & "Gebäudenebenflächen"
                                    Case Else
                                        ' Unknown pairs are written with SepChar between all
                                        ' parts, e.g. "Bauflächen/BA/NU unbekannt=1/09" for
                                        ' SepChar "/".
                                        mStrArr(1) &= SepChar & "BA" & SepChar & "NU unbekannt=" & pBA(mInt) & SepChar & pNU(mInt)
                                End Select

                            Case "2"    'landwirtschaftlich genutzte Grundflächen"
                                mStrArr(1) &= NewLineChar & "landwirtschaftlich genutzte Grundflächen"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(1) &= SepChar & "Acker, Wiesen, Weiden"
                                    Case "02"
                                        mStrArr(1) &= SepChar & "Dauerkulturanlagen oder Erwerbsgärten"
                                    Case "03"
                                        mStrArr(1) &= SepChar & "Verbuschte Flächen"
                                    Case Else
                                        mStrArr(1) &= SepChar & "BA" & SepChar & "NU unbekannt=" & pBA(mInt) & SepChar & pNU(mInt)
                                End Select

                            Case "3"    'Gärten
                                mStrArr(1) &= NewLineChar & "Gärten"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(1) &= SepChar & "Gärten"
                                    Case Else
                                        mStrArr(1) &= SepChar & "BA" & SepChar & "NU unbekannt=" & pBA(mInt) & SepChar & pNU(mInt)
                                End Select

                            Case "4"    'Weingärten
                                mStrArr(1) &= NewLineChar & "Weingärten"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(1) &= SepChar & "Weingärten"
                                    Case Else
                                        mStrArr(1) &= SepChar & "BA" & SepChar & "NU unbekannt=" & pBA(mInt) & SepChar & pNU(mInt)
                                End Select

                            Case "5"    'Alpen
                                mStrArr(1) &= NewLineChar & "Alpen"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(1) &= SepChar & "Alpen"
                                    Case Else
                                        mStrArr(1) &= SepChar & "BA" & SepChar & "NU unbekannt=" & pBA(mInt) & SepChar & pNU(mInt)
                                End Select

                            Case "6"    'Wald
                                mStrArr(1) &= NewLineChar & "Wald"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(1) &= SepChar & "Wälder"
                                    Case "02"
                                        mStrArr(1) &= SepChar & "Krummholzflächen"
                                    Case "03"
                                        mStrArr(1) &= SepChar & "Forststraßen"
                                    Case Else
                                        mStrArr(1) &= SepChar & "BA" & SepChar & "NU unbekannt=" & pBA(mInt) & SepChar & pNU(mInt)
                                End Select


                            Case "7"    'Gewässer
                                mStrArr(1) &= NewLineChar & "Gewässer"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(1) &= SepChar & "Gewässer fließend"
                                    Case "02"
                                        mStrArr(1) &= SepChar & "Gewässer stehend"
                                    Case "03"
                                        mStrArr(1) &= SepChar & "Gewässerrandflächen"
                                    Case "04"
                                        mStrArr(1) &= SepChar & "Feuchtgebiete"
                                    Case Else
                                        mStrArr(1) &= SepChar & "BA" & SepChar & "NU unbekannt=" & pBA(mInt) & SepChar & pNU(mInt)
                                End Select


                            Case "8"    'Sonstige
                                mStrArr(1) &= NewLineChar & "Sonstige"
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01" 'Straßenverkehrsanlage
                                        mStrArr(1) &= SepChar & "Straßenverkehrsanlage"
                                    Case "02" 'Schienenverkehrsanlage
                                        mStrArr(1) &= SepChar & "Schienenverkehrsanlage"
                                    Case "03" 'Verkehrsrandflächen
                                        mStrArr(1) &= SepChar & "Verkehrsrandflächen"
                                    Case "04" 'Parkplätze
                                        mStrArr(1) &= SepChar & "Parkplätze"
                                    Case "05" 'Betriebsflächen
                                        mStrArr(1) &= SepChar & "Betriebsflächen"
                                    Case "06" 'Abbauflächen, Halden, Deponien
                                        mStrArr(1) &= SepChar & "Abbauflächen, Halden, Deponien"
                                    Case "07" 'Freizeitflächen
                                        mStrArr(1) &= SepChar & "Freizeitflächen"
                                    Case "08" 'Friedhöfe
                                        mStrArr(1) &= SepChar & "Friedhöfe"
                                    Case "09" 'Fels-/Geröllflächen
                                        mStrArr(1) &= SepChar & "Fels-/Geröllflächen"
                                    Case "10" 'Vegetationsarme Flächen
                                        mStrArr(1) &= SepChar & "Vegetationsarme Flächen"
                                    Case "11" 'Gletscher
                                        mStrArr(1) &= SepChar & "Gletscher"
                                    Case Else
                                        mStrArr(1) &= SepChar & "BA" & SepChar & "NU unbekannt=" & pBA(mInt) & SepChar & pNU(mInt)
                                End Select


                            Case "9"    'Sonderbestimmung
                                ' BA 9 starts a line with no group text, so the line begins with
                                ' SepChar followed by the legal-status text.
                                mStrArr(1) &= NewLineChar
                                Select Case pNU(mInt).Trim.ToUpper
                                    Case "01"
                                        mStrArr(1) &= SepChar & "Rechtlich Weingärten"
                                    Case "02"
                                        mStrArr(1) &= SepChar & "Rechtlich nicht Weingärten"
                                    Case "03"
                                        mStrArr(1) &= SepChar & "Rechtlich Wald"
                                    Case "04"
                                        mStrArr(1) &= SepChar & "Rechtlich nicht Wald"
                                    Case Else
                                        mStrArr(1) &= SepChar & "BA" & SepChar & "NU unbekannt=" & pBA(mInt) & SepChar & pNU(mInt)
                                End Select


                            Case Else
                                ' An unknown BA puts its whole message on one new line, in the
                                ' same SepChar form as an unknown NU.
                                mStrArr(1) &= NewLineChar & "BA" & SepChar & "NU unbekannt=" & pBA(mInt) & SepChar & pNU(mInt)
                        End Select

                    ' Unsupported versions leave slot 1 empty while slot 0 still lists the code
                    ' pairs.
                    Case Else
                        If Not pWrongBaNuVersionErrMsgSent Then
                            TORTERIOMessaging.MessageAdd("BANU-Code: " & BaNuCodeVersion.ToString & " nicht unterstützt.",
                        "TORTERIO.HMap.F_Eigentuemer.GSTitem.getBaNuCode", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                            pWrongBaNuVersionErrMsgSent = True
                        End If
                End Select
            Next

            For mInt As Integer = 0 To mStrArr.GetUpperBound(0) 'aufräumen
                mStrArr(mInt) = mStrArr(mInt).Trim
                ' NewLineChar must not be empty: every text starts with the empty string and Mid
                ' from position 1 returns the text unchanged, so this loop would never end. Trim
                ' runs first, so a whitespace NewLineChar such as a line break is already removed
                ' before this test.
                Do While mStrArr(mInt).StartsWith(NewLineChar)
                    mStrArr(mInt) = Mid(mStrArr(mInt), NewLineChar.Length + 1).Trim
                Loop
                mStrArr(mInt) = mStrArr(mInt).Trim
            Next

            Return mStrArr
        End Function
#End Region
    End Class

#End Region

End Class
