' Keeps one shared loaded environment-settings object and its editor form, and offers shared
' lookups over the typed table sections in it. initEnvironment loads the content from the
' configured settings file on first use or when asked to, and every lookup calls it first, so
' callers never load anything themselves. The layer, point-type and line-type list getters build
' cached collections from the valid sub-items of matching sections, record which file they came
' from, and rebuild when that file name changes or the last build gave nothing. After more than
' three failed builds in a row they stop loading and only post a message. The single-item getters
' scan sections of one exact type and return the first valid sub-item whose code matches, some
' also checking the scale; problems are reported through the TORTERIO message store rather than by
' exceptions.
Partial Public Class ValisEnvironmentContent

    ''' <summary>
    ''' Shared editor form; initEnvironment creates a new one whenever this is Nothing or the form
    ''' has been disposed.
    ''' </summary>
    Friend Shared pValisEnvForm As F_ValisEnvironment = Nothing
    ''' <summary>
    ''' Shared loaded content used by every lookup; initEnvironment replaces it only on first use or
    ''' on reInit, and only when the settings file exists.
    ''' </summary>
    Friend Shared pValisEnvContent As ValisEnvironmentContent = Nothing

    Private pContent As SortedList(Of String, EnvSettingItem)

    Private Const KeySep As String = "|"
    Private Const getFilesTopLevelOnly As Boolean = True

#Region "Externe Konstrukte bereitstellen, ValisEnvironmentContent PART 1 ENDE, PART 2 bis 5 Klassenstruktur EnvironmentItem/-File"

    Private Shared pCachedListsValidFor As String = ""

    ''' <summary>Environment-Settings initialisieren/laden und ggf. Form anzeigen</summary>
    Friend Shared Function initEnvironment(ByVal reInit As Boolean, ByVal showForm As Boolean, ByVal ShowErr As Boolean) As Boolean
        ' The current last message ID marks where this call starts, so that the error check and
        ' the message display below cover only messages added during this call.
        Dim lastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        ' Checked once per call; both loading the content and initialising a new form depend on
        ' it.
        Dim envFileExists As Boolean = My.Computer.FileSystem.FileExists(My.Settings.VALIS_EnvironmentFile)

        ' Existing content is kept unless reInit is set. If reInit is requested but the file is
        ' missing, only a message is added and the previous content stays in place, so the result
        ' still reflects the old content.
        If pValisEnvContent Is Nothing OrElse reInit Then
            If envFileExists Then
                pValisEnvContent = New ValisEnvironmentContent(My.Settings.VALIS_EnvironmentFile)
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("ENVIRONMENT-Datei existiert nicht oder nicht angegeben, bitte neu einstellen ('" & My.Settings.VALIS_EnvironmentFile & "')")
            End If
        End If

        ' An existing, undisposed form is left as it is and is not given the newly loaded content
        ' after a reInit.
        If pValisEnvForm Is Nothing OrElse pValisEnvForm.IsDisposed Then
            pValisEnvForm = New F_ValisEnvironment
            ' If the file is missing, the new form is created without init and so has no content
            ' attached.
            If envFileExists Then pValisEnvForm.init(pValisEnvContent)
        End If

        ' Only errors posted since lastMsgID are shown, so older errors from earlier calls do not
        ' appear again.
        If ShowErr AndAlso TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(lastMsgID) Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, True, False)
        End If

        If Not pValisEnvForm Is Nothing AndAlso showForm Then
            pValisEnvForm.Show()
            pValisEnvForm.BringToFront()
        End If

        ' The lookups use this result as their gate: True only when content exists and reports
        ' itself valid.
        initEnvironment = Not pValisEnvContent Is Nothing AndAlso pValisEnvContent.isValid
    End Function

    ''' <summary>
    ''' Layer cache: the table itself, whether it counts as built, the file name it was built from,
    ''' and how many builds in a row gave no rows.
    ''' </summary>
    Private Shared pCachedLayerNames As DataTable = Nothing
    Private Shared pCachedLayerNamesValid As Boolean = False
    Private Shared pCachedLayerNamesValidForFile As String = ""
    Private Shared pCachedLayerNamesHadErrorCounter As Integer = 0

    ''' <summary>
    ''' With Reset, disposes any previous table and creates an empty one with an Integer ID column
    ''' and a String VALUE column; without Reset it only creates the table when none exists.
    ''' </summary>
    Private Shared Sub createLayerNamesTable(ByVal Reset As Boolean)
        If Reset OrElse pCachedLayerNames Is Nothing Then
            If Not pCachedLayerNames Is Nothing Then pCachedLayerNames.Dispose()
            pCachedLayerNames = Nothing

            pCachedLayerNames = New DataTable("LayerNames")
            pCachedLayerNames.Columns.Add(New DataColumn("ID", GetType(Integer)))
            pCachedLayerNames.Columns.Add(New DataColumn("VALUE", GetType(String)))
        End If
    End Sub

    ''' <summary>Layernamen aus Environment als DataTable, struktur ID|Name</summary>
    ''' <remarks>ERSETZT die alten checkTopoLayerNameValid, isMapLayerName und getFemIDFromLayername - wird durch installer geprüft/korr. ind. den EnvSettings</remarks>
    Public Shared Function getLayerNames() As DataTable

        'wenn Tabelle nicht vorhanden ODER nicht gecached (Liste nicht aktualisiert, kein Eintrag validall) ODER Filename geändert
        If pCachedLayerNames Is Nothing OrElse Not pCachedLayerNamesValid OrElse pCachedLayerNamesValidForFile <> pValisEnvContent.ContentFileName Then


            ' Retry limit: the counter grows by one on each failed build and goes back to 0 on
            ' success. Once it exceeds 3, that is after four failures in a row, no load is tried
            ' and each call only adds the abort message.
            If Not pCachedLayerNamesHadErrorCounter > 3 Then

                ' Called without reInit, form or error display, so the content is loaded only if
                ' it is not loaded yet and nothing is shown to the user here.
                If initEnvironment(False, False, False) Then

                    ' A fresh table on each rebuild, so rows from an earlier file or an earlier
                    ' build are never mixed in.
                    createLayerNamesTable(True)

                    For Each item In pValisEnvContent.Content.Values

                        ' The exact type is compared, so only sections whose runtime type is
                        ' exactly LAYERTAB count. Every valid such section adds its rows, so rows
                        ' from several sections end up in one table.
                        If item.GetType.Equals(GetType(EnvSettingsFileItem_LAYERTAB)) AndAlso item.isValid Then

                            For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_LAYERTAB).pContentItems.Values

                                If Not itm Is Nothing AndAlso itm.IsValid Then

                                    Dim aitm As EnvSettingsFileItem_LAYERTAB.Item = CType(itm, EnvSettingsFileItem_LAYERTAB.Item)
                                    ' The table has no key constraint, so the same LayerID can be
                                    ' added more than once; getLayerName deals with that case.
                                    pCachedLayerNames.Rows.Add(aitm.LayerID, aitm.Layername)

                                End If

                            Next

                        End If

                    Next


                Else
                    ' Failed load: the table becomes Nothing, and the block below counts this as a
                    ' failed build.
                    pCachedLayerNames = Nothing
                End If
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der Layerliste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")

            End If

            ' An empty table counts as a failure too. For example, a valid file with no valid
            ' layer sub-items leaves 0 rows, so the cache becomes Nothing, the counter rises, and
            ' the next call tries again.
            If Not pCachedLayerNames Is Nothing AndAlso pCachedLayerNames.Rows.Count > 0 Then
                pCachedLayerNamesValid = True
                pCachedLayerNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedLayerNamesHadErrorCounter = 0
            Else
                pCachedLayerNames = Nothing
                pCachedLayerNamesValid = False
                pCachedLayerNamesValidForFile = ""
                pCachedLayerNamesHadErrorCounter += 1
            End If

        End If

        ' May be Nothing after a failed build or once the retry limit is reached; the callers in
        ' this class check for that.
        getLayerNames = pCachedLayerNames
    End Function

    ''' <summary>Layernamen aus Environment als Liste, Name=ID|LayerName</summary>
    Public Shared Function getLayerNameAsArray() As SortedList(Of String, Integer)
        ' Keyed by layer name with the ID as value. SortedList.Add throws an ArgumentException if
        ' the same layer name occurs twice in the table.
        getLayerNameAsArray = New SortedList(Of String, Integer)

        Dim tbl As DataTable = getLayerNames()

        If Not tbl Is Nothing AndAlso tbl.Rows.Count > 0 Then
            For Each row As DataRow In tbl.Rows
                ' The ID cell is read via its text and converted with CInt.
                Dim aid As Integer = CInt(row("ID").ToString)
                Dim aName As String = row("VALUE").ToString

                getLayerNameAsArray.Add(aName, aid)
            Next
        End If

    End Function

    ''' <summary>Layername in Abhängigkeit von LayerID aus Environmentsettings holen</summary>
    Public Shared Function getLayerName(ByVal LayerNumber As Integer) As String
        ' Stays empty only if Select returned Nothing; every other path below sets a value.
        getLayerName = ""

        Dim tbl As DataTable = getLayerNames()
        If Not tbl Is Nothing AndAlso tbl.Rows.Count > 0 Then

            ' The filter expression is built from the integer. For example, LayerNumber 12 gives
            ' "ID = 12", which matches every row whose ID is 12.
            Dim rows() As DataRow = tbl.Select("ID = " & LayerNumber.ToString)

            If Not rows Is Nothing Then
                ' The number of matching rows decides the result. With 0 rows the number itself is
                ' returned as text, for example "12". With 1 row its VALUE is returned. With 2 or
                ' more rows the number is returned and a warning is added.
                Select Case rows.GetLength(0)
                    Case 0 'nicht gefunden, LayerNumber verwenden
                        getLayerName = LayerNumber.ToString

                    Case 1 'eindeutig gefunden, Name verwenden
                        getLayerName = rows(0)("VALUE").ToString

                    Case Is >= 2 'Mehr als einer gefunden (sollte nicht sein, keine Constraints), LayerNumber verwenden, Warnung abgeben
                        getLayerName = LayerNumber.ToString
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("ID=" & LayerNumber.ToString & " mehrfach gefunden/nicht eindeutig, ID wird statt dessen verwendet.")

                End Select
            End If

        Else
            ' No usable table at all: the number is returned as text and a message is added for
            ' each such call.
            getLayerName = LayerNumber.ToString
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein Layername für ID=" & LayerNumber.ToString & " gefunden, ID wird statt dessen verwendet.")

        End If
    End Function

    ''' <summary>Layername mit Präfix versehen und in gültigen CAD-Namen umgewandelt</summary>
    Public Shared Function getLayerNameCAD(ByVal LayerName As String) As String
        ' Adds the prefix before conversion. For example, "Gebaeude" is passed on as
        ' "VALIS_Gebaeude", so the prefix is part of what convertToValidName adjusts.
        getLayerNameCAD = AppConstants.convertToValidName("VALIS_" & LayerName & "")
    End Function

    ''' <summary>
    ''' Point-type cache: a name-to-key list plus the same valid flag, source file name and failure
    ''' counter as the layer cache.
    ''' </summary>
    Private Shared pCachedPunktTypTable As SortedList(Of String, Integer) = Nothing
    Private Shared pCachedPunktTypNamesValid As Boolean = False
    Private Shared pCachedPunktTypNamesValidForFile As String = ""
    Private Shared pCachedPunktTypNamesHadErrorCounter As Integer = 0

    ''' <summary>Punkttypenliste (Name=~, Text, Int=PTyp) aus Environment als SortedList</summary>
    Friend Shared Function getPunkttypNames() As SortedList(Of String, Integer)

        'wenn Tabelle nicht vorhanden ODER nicht gecached (Liste nicht aktualisiert, kein Eintrag validall) 
        If pCachedPunktTypTable Is Nothing OrElse Not pCachedPunktTypNamesValid OrElse pCachedPunktTypNamesValidForFile <> pValisEnvContent.ContentFileName Then

            ' Same retry limit as the layer list: after more than three failed builds in a row,
            ' only the abort message is added.
            If Not pCachedPunktTypNamesHadErrorCounter > 3 Then

                'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
                If initEnvironment(False, False, False) Then

                    ' A new list on each rebuild replaces the previous one.
                    pCachedPunktTypTable = New SortedList(Of String, Integer)

                    For Each item In pValisEnvContent.Content.Values

                        If item.GetType.Equals(GetType(EnvSettingsFileItem_PUNKTTYPENTAB)) AndAlso item.isValid Then

                            For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_PUNKTTYPENTAB).pContentItems.Values

                                If Not itm Is Nothing AndAlso itm.IsValid Then

                                    Dim aitm As EnvSettingsFileItem_PUNKTTYPENTAB.Item = CType(itm, EnvSettingsFileItem_PUNKTTYPENTAB.Item)
                                    ' SortedList.Add throws an ArgumentException if two valid
                                    ' items, in the same or in different PUNKTTYPENTAB sections,
                                    ' have the same Name.
                                    pCachedPunktTypTable.Add(aitm.Name, aitm.KeyAsInt)

                                End If

                            Next

                        End If

                    Next

                Else
                    pCachedPunktTypTable = Nothing
                End If
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der Punkttypenliste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")

            End If

            ' On failure the list is not set to Nothing, unlike the layer cache. A successful load
            ' with no items therefore returns an empty list, while a failed load returns Nothing.
            If Not pCachedPunktTypTable Is Nothing AndAlso pCachedPunktTypTable.Count > 0 Then
                pCachedPunktTypNamesValid = True
                pCachedPunktTypNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedPunktTypNamesHadErrorCounter = 0
            Else
                pCachedPunktTypNamesValid = False
                pCachedPunktTypNamesValid = False
                pCachedPunktTypNamesValidForFile = ""
                pCachedPunktTypNamesHadErrorCounter += 1
            End If

        End If

        ' The returned list is the shared cached instance, so every caller gets the same object.
        getPunkttypNames = pCachedPunktTypTable
    End Function

    ''' <summary>
    ''' Line-type cache: a list of codes plus the same valid flag, source file name and failure
    ''' counter as the other caches.
    ''' </summary>
    Private Shared pCachedLinienTypNames As List(Of String) = Nothing
    Private Shared pCachedLinienTypNamesValid As Boolean = False
    Private Shared pCachedLinienTypNamesValidForFile As String = ""
    Private Shared pCachedLinienTypNamesHadErrorCounter As Integer = 0

    ''' <summary>Linientypenliste (Name) aus Environment als List</summary>
    Friend Shared Function getLinientypNames() As List(Of String)

        'wenn Tabelle nicht vorhanden ODER nicht gecached (Liste nicht aktualisiert, kein Eintrag validall) 
        If pCachedLinienTypNames Is Nothing OrElse Not pCachedLinienTypNamesValid OrElse pCachedLinienTypNamesValidForFile <> pValisEnvContent.ContentFileName Then

            ' Same retry limit as the other caches.
            If Not pCachedLinienTypNamesHadErrorCounter > 3 Then

                'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
                If initEnvironment(False, False, False) Then

                    pCachedLinienTypNames = New List(Of String)

                    For Each item In pValisEnvContent.Content.Values

                        If item.GetType.Equals(GetType(EnvSettingsFileItem_LINIENTAB)) AndAlso item.isValid Then

                            For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_LINIENTAB).pContentItems.Values

                                If Not itm Is Nothing AndAlso itm.IsValid Then

                                    Dim aitm As EnvSettingsFileItem_LINIENTAB.Item = CType(itm, EnvSettingsFileItem_LINIENTAB.Item)
                                    ' A List accepts duplicates, so a code that appears in several
                                    ' items or sections is listed more than once.
                                    pCachedLinienTypNames.Add(aitm.Code)

                                End If

                            Next

                        End If

                    Next

                Else
                    pCachedLinienTypNames = Nothing
                End If
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der Linientypenliste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")

            End If

            If Not pCachedLinienTypNames Is Nothing AndAlso pCachedLinienTypNames.Count > 0 Then
                ' Sorted only after a successful build, using the default string comparer, so
                ' callers get the codes in order and not in file order.
                pCachedLinienTypNames.Sort()
                pCachedLinienTypNamesValid = True
                pCachedLinienTypNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedLinienTypNamesHadErrorCounter = 0
            Else
                pCachedLinienTypNamesValid = False
                pCachedLinienTypNamesValid = False
                pCachedLinienTypNamesValidForFile = ""
                pCachedLinienTypNamesHadErrorCounter += 1
            End If

        End If

        ' The shared cached list is returned as is, or Nothing after a failed load.
        getLinientypNames = pCachedLinienTypNames
    End Function


    ''' <summary>
    ''' Returns the first valid sub-item of an exactly typed PUNKTTYPENTAB section whose Code equals
    ''' CODE, or Nothing.
    ''' </summary>
    Public Shared Function getPUNKTTYP(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_PUNKTTYPENTAB.Item
        ' Stays Nothing if the environment is not valid or if no item matches.
        getPUNKTTYP = Nothing

        'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
        If initEnvironment(False, False, False) Then

            ' Every call first goes through initEnvironment, which checks the file on disk and may
            ' recreate the form, but loads the content only on first use. Sections are scanned in
            ' the order Content.Values yields them.
            For Each item In pValisEnvContent.Content.Values

                If item.GetType.Equals(GetType(EnvSettingsFileItem_PUNKTTYPENTAB)) AndAlso item.isValid Then

                    For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_PUNKTTYPENTAB).pContentItems.Values

                        If Not itm Is Nothing AndAlso itm.IsValid Then

                            Dim aitm As EnvSettingsFileItem_PUNKTTYPENTAB.Item = CType(itm, EnvSettingsFileItem_PUNKTTYPENTAB.Item)

                            If aitm.Code = CODE Then
                                getPUNKTTYP = aitm
                            End If

                            ' Stops the inner loop at the first hit; the matching check in the
                            ' outer loop then stops the section loop too, so the earliest matching
                            ' section wins.
                            If Not getPUNKTTYP Is Nothing Then Exit For

                        End If

                    Next

                End If

                If Not getPUNKTTYP Is Nothing Then Exit For
            Next


        End If
    End Function

    ''' <summary>
    ''' Returns the first valid PUNKTSYMBOLTAB sub-item whose Code equals CODE and whose ScaleCode
    ''' isScaleValid accepts for ScaleCodeStr, or Nothing.
    ''' </summary>
    Public Shared Function getPUNKTSYMBOL(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_PUNKTSYMBOLTAB.Item
        getPUNKTSYMBOL = Nothing

        'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
        If initEnvironment(False, False, False) Then

            For Each item In pValisEnvContent.Content.Values

                If item.GetType.Equals(GetType(EnvSettingsFileItem_PUNKTSYMBOLTAB)) AndAlso item.isValid Then

                    For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_PUNKTSYMBOLTAB).pContentItems.Values

                        If Not itm Is Nothing AndAlso itm.IsValid Then

                            Dim aitm As EnvSettingsFileItem_PUNKTSYMBOLTAB.Item = CType(itm, EnvSettingsFileItem_PUNKTSYMBOLTAB.Item)

                            ' An item with the right code but a rejected scale is skipped and the
                            ' search goes on, so a later item with the same code and a fitting
                            ' scale can still be returned.
                            If aitm.Code = CODE AndAlso isScaleValid(ScaleCodeStr, aitm.ScaleCode) Then
                                getPUNKTSYMBOL = aitm
                            End If

                            If Not getPUNKTSYMBOL Is Nothing Then Exit For

                        End If

                    Next

                End If

                ' Leaves the section loop once a match is found; otherwise the next section is
                ' searched.
                If Not getPUNKTSYMBOL Is Nothing Then Exit For
            Next

        End If
    End Function
    ''' <summary>
    ''' Same search as getPUNKTSYMBOL over LINIENTAB sections: Code must equal CODE and isScaleValid
    ''' must accept the item's ScaleCode.
    ''' </summary>
    Public Shared Function getLINIENDEF(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_LINIENTAB.Item
        getLINIENDEF = Nothing

        'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
        If initEnvironment(False, False, False) Then

            For Each item In pValisEnvContent.Content.Values

                If item.GetType.Equals(GetType(EnvSettingsFileItem_LINIENTAB)) AndAlso item.isValid Then

                    For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_LINIENTAB).pContentItems.Values

                        If Not itm Is Nothing AndAlso itm.IsValid Then

                            Dim aitm As EnvSettingsFileItem_LINIENTAB.Item = CType(itm, EnvSettingsFileItem_LINIENTAB.Item)

                            ' With several items sharing a code, the first one whose scale fits is
                            ' returned.
                            If aitm.Code = CODE AndAlso isScaleValid(ScaleCodeStr, aitm.ScaleCode) Then
                                getLINIENDEF = aitm
                            End If

                            If Not getLINIENDEF Is Nothing Then Exit For

                        End If

                    Next

                End If

                If Not getLINIENDEF Is Nothing Then Exit For
            Next

        End If
    End Function
    ''' <summary>
    ''' Returns the first valid GRUNDLINIENTAB sub-item whose Code equals CODE; no scale check is
    ''' made.
    ''' </summary>
    Public Shared Function getGRUNDLINIENDEF(ByVal CODE As String) As EnvSettingsFileItem_GRUNDLINIENTAB.Item
        getGRUNDLINIENDEF = Nothing

        'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
        If initEnvironment(False, False, False) Then

            For Each item In pValisEnvContent.Content.Values

                If item.GetType.Equals(GetType(EnvSettingsFileItem_GRUNDLINIENTAB)) AndAlso item.isValid Then

                    For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_GRUNDLINIENTAB).pContentItems.Values

                        If Not itm Is Nothing AndAlso itm.IsValid Then

                            Dim aitm As EnvSettingsFileItem_GRUNDLINIENTAB.Item = CType(itm, EnvSettingsFileItem_GRUNDLINIENTAB.Item)

                            If aitm.Code = CODE Then
                                getGRUNDLINIENDEF = aitm
                            End If

                            If Not getGRUNDLINIENDEF Is Nothing Then Exit For

                        End If

                    Next

                End If

                ' The first matching section ends the search; later sections with the same code
                ' are never reached.
                If Not getGRUNDLINIENDEF Is Nothing Then Exit For
            Next

        End If
    End Function
    ''' <summary>
    ''' Returns the first valid LINIENSYMBOLTAB sub-item whose Code equals CODE, or Nothing if the
    ''' environment is not valid or nothing matches.
    ''' </summary>
    Public Shared Function getLINIENSYMBOL(ByVal CODE As String) As EnvSettingsFileItem_LINIENSYMBOLTAB.Item
        getLINIENSYMBOL = Nothing

        'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
        If initEnvironment(False, False, False) Then

            For Each item In pValisEnvContent.Content.Values

                If item.GetType.Equals(GetType(EnvSettingsFileItem_LINIENSYMBOLTAB)) AndAlso item.isValid Then

                    For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_LINIENSYMBOLTAB).pContentItems.Values

                        If Not itm Is Nothing AndAlso itm.IsValid Then

                            Dim aitm As EnvSettingsFileItem_LINIENSYMBOLTAB.Item = CType(itm, EnvSettingsFileItem_LINIENSYMBOLTAB.Item)

                            If aitm.Code = CODE Then
                                getLINIENSYMBOL = aitm
                            End If

                            If Not getLINIENSYMBOL Is Nothing Then Exit For

                        End If

                    Next

                End If


                If Not getLINIENSYMBOL Is Nothing Then Exit For
            Next


        End If
    End Function
    ''' <summary>
    ''' Returns the first valid SYMBLINIENTAB sub-item whose Code equals CODE, or Nothing.
    ''' </summary>
    Public Shared Function getSYMBOLLINIEN(ByVal CODE As String) As EnvSettingsFileItem_SYMBLINIENTAB.Item
        getSYMBOLLINIEN = Nothing

        'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
        If initEnvironment(False, False, False) Then

            For Each item In pValisEnvContent.Content.Values

                If item.GetType.Equals(GetType(EnvSettingsFileItem_SYMBLINIENTAB)) AndAlso item.isValid Then

                    For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_SYMBLINIENTAB).pContentItems.Values

                        If Not itm Is Nothing AndAlso itm.IsValid Then

                            Dim aitm As EnvSettingsFileItem_SYMBLINIENTAB.Item = CType(itm, EnvSettingsFileItem_SYMBLINIENTAB.Item)

                            If aitm.Code = CODE Then
                                getSYMBOLLINIEN = aitm
                            End If

                            If Not getSYMBOLLINIEN Is Nothing Then Exit For

                        End If

                    Next

                End If

                If Not getSYMBOLLINIEN Is Nothing Then Exit For
            Next

        End If
    End Function
    ''' <summary>
    ''' Returns the first valid TEXTTAB sub-item whose Code equals CODE and whose ScaleCode
    ''' isScaleValid accepts for ScaleCodeStr, or Nothing.
    ''' </summary>
    Public Shared Function getTEXTDEF(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_TEXTTAB.Item
        getTEXTDEF = Nothing

        'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
        If initEnvironment(False, False, False) Then

            For Each item In pValisEnvContent.Content.Values

                If item.GetType.Equals(GetType(EnvSettingsFileItem_TEXTTAB)) AndAlso item.isValid Then

                    For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_TEXTTAB).pContentItems.Values

                        If Not itm Is Nothing AndAlso itm.IsValid Then

                            Dim aitm As EnvSettingsFileItem_TEXTTAB.Item = CType(itm, EnvSettingsFileItem_TEXTTAB.Item)

                            ' The code and the scale must both fit; an item with a matching code
                            ' but a rejected scale does not end the search.
                            If aitm.Code = CODE AndAlso isScaleValid(ScaleCodeStr, aitm.ScaleCode) Then
                                getTEXTDEF = aitm
                            End If

                            If Not getTEXTDEF Is Nothing Then Exit For

                        End If

                    Next

                End If

                If Not getTEXTDEF Is Nothing Then Exit For
            Next

        End If
    End Function
    ''' <summary>
    ''' Returns the first valid ATTRIBUTBESCHRIFTUNGSTAB sub-item whose Code equals CODE; no scale
    ''' check is made.
    ''' </summary>
    Public Shared Function getATTRIBUTBESCHRIFTUNGDEF(ByVal CODE As String) As EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB.Item
        getATTRIBUTBESCHRIFTUNGDEF = Nothing

        'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
        If initEnvironment(False, False, False) Then

            For Each item In pValisEnvContent.Content.Values

                If item.GetType.Equals(GetType(EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB)) AndAlso item.isValid Then

                    For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB).pContentItems.Values

                        If Not itm Is Nothing AndAlso itm.IsValid Then

                            Dim aitm As EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB.Item = CType(itm, EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB.Item)

                            If aitm.Code = CODE Then
                                getATTRIBUTBESCHRIFTUNGDEF = aitm
                            End If

                            If Not getATTRIBUTBESCHRIFTUNGDEF Is Nothing Then Exit For

                        End If

                    Next

                End If

                If Not getATTRIBUTBESCHRIFTUNGDEF Is Nothing Then Exit For
            Next


        End If
    End Function
    ''' <summary>
    ''' Returns the first valid FONTTAB sub-item whose Code equals CODE, or Nothing if the
    ''' environment is not valid or no font matches.
    ''' </summary>
    Public Shared Function getFONT(ByVal CODE As String) As EnvSettingsFileItem_FONTTAB.Item
        getFONT = Nothing

        'wenn Settings nicht geladen (nur Form existiert) dann Settings (init) initialisieren und laden
        If initEnvironment(False, False, False) Then

            For Each item In pValisEnvContent.Content.Values

                If item.GetType.Equals(GetType(EnvSettingsFileItem_FONTTAB)) AndAlso item.isValid Then

                    For Each itm As EnvSettingsFileItem_SubItem In CType(item, EnvSettingsFileItem_FONTTAB).pContentItems.Values

                        If Not itm Is Nothing AndAlso itm.IsValid Then

                            Dim aitm As EnvSettingsFileItem_FONTTAB.Item = CType(itm, EnvSettingsFileItem_FONTTAB.Item)

                            If aitm.Code = CODE Then
                                getFONT = aitm
                            End If

                            If Not getFONT Is Nothing Then Exit For

                        End If

                    Next

                End If

                ' Ends the section scan after the first match, so among duplicate codes the
                ' earliest valid one wins.
                If Not getFONT Is Nothing Then Exit For
            Next


        End If
    End Function

#End Region


End Class
