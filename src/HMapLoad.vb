Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIOAcSelect = TORTERIO.TORTERIOAcadConn.TORTERIOAcadTools_SELECTOR

''' <summary>
''' Holds the plug-in's shared state for the session: the palette set, its tab controls and the
''' licence result. All members are Shared, so there is one palette per session.
''' </summary>
Public Class HMapLoad

    Private Const AutoLoad As Boolean = True
    ''' <summary>
    ''' Single AppGlobal instance for the session. InitializeValues_UserInterface creates it only
    ''' while it is Nothing, and myFinalize finalizes and clears it, so a later HMapLoad creates a
    ''' fresh one. HMapVerkehr_updateVerweisLinienAll calls instance members on it, so before the
    ''' palette has been built that command ends in its own message box.
    ''' </summary>
    Private Shared pAppGlobal As AppGlobal

    ''' <summary>
    ''' The palette set also marks whether the UI is built. HMapLoad builds only while this is
    ''' Nothing, and myFinalize closes, disposes and clears it. Although it is declared WithEvents,
    ''' its PaletteActivated handler is attached with AddHandler when it is built.
    ''' </summary>
    Private Shared WithEvents pHMapPaletteSet As Bricscad.Windows.PaletteSet
    ''' <summary>
    ''' The five tab controls below are created together in InitializeValues_UserInterface, each
    ''' only while its field is Nothing. Each is cleared separately in myFinalize, so the next build
    ''' starts from new instances.
    ''' </summary>
    Private Shared pHMapMainUI As UC_HMapMainUI
    Private Shared pHMapDrawUI As UC_HMapDrawUI
    Private Shared pHMapAsciiInOutUI As UC_HMapAsciiInOut
    Private Shared pHMapConfigUI As UC_HMapConfig
    Private Shared pHMapDevEnvUI As UC_HMapDevEnv

    ''' <summary>
    ''' Stays -1 until the palette is built. The draw tab is optional, so the AsciiInOut tab
    ''' index is 1 or 2.
    ''' </summary>
    Friend Shared pHMapAsciiInOutUI_Index As Integer = -1
    ''' <summary>
    ''' True until Initialize finishes without throwing.
    ''' </summary>
    Friend Shared pIsInitializing As Boolean = True

    ''' <summary>
    ''' Starts True so the first Initialize runs the licence check. Initialize re-checks only while
    ''' it is True, so once the check has failed the value stays False for the session. HMapLoad and
    ''' HMapCommand then return without doing anything.
    ''' </summary>
    Private Shared isRegistered As Boolean = True
    ''' <summary>
    ''' -1 means the product name has not been resolved yet.
    ''' </summary>
    Private Shared pProductNameIndex As Integer = -1

    ''' <summary>
    ''' The index resolved here also picks the palette title and the draw tab name, and both are
    ''' fixed when the palette is built.
    ''' </summary>
    Friend Shared ReadOnly Property ProductDisplayName As String
        Get
            ' Resolved once and cached: index 1 when the Autograf module setting is on, else
            ' 0. AutografLoad sets the index directly, which also overrides an earlier choice.
            If pProductNameIndex < 0 Then
                pProductNameIndex = 0
                If My.Settings.ModuleUse_Autograf Then pProductNameIndex = 1
            End If
            Return ProductDisplayNamesList(pProductNameIndex)
        End Get
    End Property

    ''' <summary>
    ''' Nothing until InitializeValues_UserInterface has run, and Nothing again after myFinalize.
    ''' Code in this file that needs the main control, such as HMapPointOnPoly and
    ''' HMapReinitSymbols, reads the field directly.
    ''' </summary>
    Public Shared ReadOnly Property HMapMainUI As UC_HMapMainUI
        Get
            Return pHMapMainUI
        End Get
    End Property

    ''' <summary>
    ''' Nothing before the palette is built and after myFinalize. Its tab index is kept separately
    ''' in pHMapAsciiInOutUI_Index.
    ''' </summary>
    Public Shared ReadOnly Property HMapAsciiInOut As UC_HMapAsciiInOut
        Get
            Return pHMapAsciiInOutUI
        End Get
    End Property

    ''' <summary>
    ''' Created together with the other controls, but added as a tab only when its Initialize
    ''' returns True. This property can therefore return a control that is not shown in the palette.
    ''' </summary>
    Public Shared ReadOnly Property HMapDrawUI As UC_HMapDrawUI
        Get
            Return pHMapDrawUI
        End Get
    End Property

    ' Paletten-Initialisierung und Events
    Public Class HMapInitialize
        Implements Teigha.Runtime.IExtensionApplication

        ' nur, um PaletteSet-EventHandler nur einmal für die Session zu registrieren
        Private Shared pPaletteSetEventHandlerActive As Boolean = False

        ' wird bei reiner Netload-Initialisierung noch vor der Commandline gestartet
        Public Sub Initialize() Implements Teigha.Runtime.IExtensionApplication.Initialize
            ' Entry point when the assembly is loaded. The error ID taken here lets the later
            ' checks see only errors raised during this load. Any such error is shown and then
            ' thrown, so the host reports the load as failed.
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

            ' Eigenschaften der Assembly auswerten für die Registrierung
            Dim myFI As System.IO.FileInfo = New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)

            ' Production Values
            Dim _strPrg As String = "HMap"
            ' The program name, this fixed code, the major version and the build date are the
            ' first four arguments of the registration call below.
            Dim _strPrgBlg As String = "5002"
            ' Only the major number of the assembly version is passed on.
            Dim _strVersionMajor As String = My.Application.Info.Version.Major.ToString
            ' The build date is eight digits, year-month-day, taken from the assembly file's
            ' last write time.
            Dim _strBuDatum As String = myFI.LastWriteTime.ToString("yyyyMMdd")

            ' Damit Datum (z.B. aus ComboBox gelesen) und CSng/CDbl richtig funktionieren
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("en-US", False)
            ' Both cultures are set only on the thread running Initialize. Formatting and parsing
            ' on that thread then write and read '.' as the decimal separator. The mast filter
            ' string in HMapVerkehr_delMastObjsThatExistsInDB is built with plain Double.ToString,
            ' which follows the current thread's culture.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US", False)

            ' Product name of the running host, taken from the host application services. It is
            ' joined with the application version below to identify the host to the registration
            ' check.
            Dim CurrentHostApplication As String = Teigha.DatabaseServices.HostApplicationServices.Current.Product
            ' Product and version joined by "$$" form the host identifier passed to the
            ' registration check.
            Dim pCurrentHostApplicationWithVersion As String = CurrentHostApplication & "$$" & Bricscad.ApplicationServices.Application.Version.ToString
            ' The machine name only decides the wildcard bypass below and is not passed to the
            ' registration call.
            Dim myHostname As String = My.Computer.Name

            ' Registrierung testen
            If isRegistered Then
                ' A host whose upper-cased name matches this wildcard pattern counts as
                ' registered without the registration call.
                isRegistered = (myHostname.ToUpper Like "*TORTERIO*DEVHOST*")
                ' Machines outside the pattern go through the full registration call, whose result
                ' replaces isRegistered directly.
                If Not isRegistered Then
                    ' Produktionsumgebungen
                    isRegistered = TORTERIO.RegUpdate.Registration.Registration.TORTERIO_isregistered(_strPrg, _strPrgBlg, _strVersionMajor, _strBuDatum, False, True, pCurrentHostApplicationWithVersion, False)
                End If
            End If

            ' Everything that follows, from the host connection to the palette, runs only with a
            ' valid registration. Without one, only the licence error is logged, and the final
            ' check shows it and throws.
            If isRegistered Then

                ' The connection must be up before the install path, the support path and the
                ' palette are set. A False result skips all three and logs an error, which the
                ' final check turns into an exception.
                If TORTERIOAcConn.AcConnect() = True Then

                    ' The install root is three folder levels above this assembly. For
                    ' X:\R\S\T\U.dll the three steps give X:\R\S\T, X:\R\S and X:\R, which is
                    ' stored as "X:\R\". The path needs at least three backslashes, otherwise
                    ' Left gets a negative length and throws.
                    Dim strPath_This As String = System.Reflection.Assembly.GetExecutingAssembly.Location
                    Dim strPath_ParentOne As String = Left(strPath_This, strPath_This.LastIndexOf("\"))
                    Dim strPath_ParentTwo As String = Left(strPath_ParentOne, strPath_ParentOne.LastIndexOf("\"))
                    Dim strPath_TORTERIOOoC As String = Left(strPath_ParentTwo, strPath_ParentTwo.LastIndexOf("\"))

                    ' Stored in the user settings with a trailing backslash.
                    ' HMapPointAlongCurveInternal substitutes this value for the
                    ' <TORTERIOAcadAppsPath> placeholder in the symbol folder settings, so those
                    ' folders resolve relative to the install root.
                    My.Settings.TORTERIOAcadAppsPath = strPath_TORTERIOOoC & "\"

                    ' Called with the root without its trailing backslash, because CombinePath
                    ' adds the separator. Failures inside are swallowed there, so this step never
                    ' logs an error and never blocks the checks that follow.
                    InitializeValues_SupportPath(strPath_TORTERIOOoC)

                    ' Each further step runs only while no error has been logged since the
                    ' start of Initialize.
                    If Not TORTERIOMessaging.MessagesErrOccured(LastMLogID) Then TORTERIOAcConn.AcSendMessage("Loading " & ProductDisplayName & "-Modules:", True, False, True)

                    ' Palette erzeugen
                    If Not TORTERIOMessaging.MessagesErrOccured(LastMLogID) Then InitializeValues_UserInterface()

                Else
                    ' Reached only when AcConnect returned False. The logged error makes the final
                    ' block show it and throw.
                    TORTERIOMessaging.MessageAdd2("Could not initialize " & ProductDisplayName & " (TORTERIOAcConn)", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If
            Else
                ' Logged when the licence check failed. The final block then shows it and throws
                ' the licence exception.
                TORTERIOMessaging.MessageAdd2("Fehler bei Registrierung der " & ProductDisplayName & "-Lizenz" & vbCrLf & "Bitte kontaktieren Sie den Planwerk-Support (hotline@planwerk.example)", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            End If

            ' Fehler gleich anzeigen
            If TORTERIOMessaging.MessagesErrOccured(LastMLogID) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)

                ' isRegistered is False only after a failed licence check, so the exception text
                ' separates a licence failure from a connection or palette error.
                If Not isRegistered Then
                    Throw New System.Exception("Fehler bei Registrierung der " & ProductDisplayName & "-Lizenz")
                Else
                    Throw New System.Exception("Fehler bei Initialisieren von " & ProductDisplayName)
                End If
            End If

            ' Reached only when nothing was thrown, so pIsInitializing stays True after a
            ' failed load.
            pIsInitializing = False

        End Sub

        ''' <summary>
        ''' The host calls Terminate when the application ends. It runs myFinalize directly, unlike
        ''' HMapUnLoad, which first clears AppGlobal.AcadDocHandler.
        ''' </summary>
        Public Sub Terminate() Implements Teigha.Runtime.IExtensionApplication.Terminate
            myFinalize()
        End Sub

        ''' <summary>
        ''' Builds the shared controls and the palette. Each is created only while its field is
        ''' Nothing, so a second call after a successful build does nothing, and a call after
        ''' myFinalize builds everything afresh. lngPositionError records the last step reached
        ''' for the outer error message. Errors while building the palette are caught and logged
        ''' by the inner handler.
        ''' </summary>
        Public Shared Sub InitializeValues_UserInterface()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

            Dim lngPositionError As Integer = 0
            Try
                ' The counter reads 2 before the module flag, 3 before AppGlobal, 4 to 8 before
                ' the five controls in field order, and 9 before the palette section. A logged
                ' "Pos:5" therefore means the UC_HMapDrawUI constructor threw. Errors inside the
                ' palette section are caught by the inner handler instead.
                lngPositionError += 1

                lngPositionError += 1
                ' DGM V2 is on when DGM_BC is enabled, or when DGM is enabled and the host's
                ' major version is above "17" or equal to "17" with minor at least "2". All
                ' these parts are compared as strings.
                ModuleEnabled_DGMV2 = (ModuleEnabled_DGM_BC OrElse (ModuleEnabled_DGM AndAlso (TORTERIOAcConn.AcadApp_VersionMain > "17" OrElse (TORTERIOAcConn.AcadApp_VersionMain = "17" AndAlso TORTERIOAcConn.AcadApp_VersionMinor >= "2"))))

                lngPositionError += 1
                ' AppGlobal is created once per build cycle, and the same instance stays in use
                ' until myFinalize clears it.
                If pAppGlobal Is Nothing Then
                    pAppGlobal = New AppGlobal
                End If

                lngPositionError += 1
                If pHMapMainUI Is Nothing Then
                    pHMapMainUI = New UC_HMapMainUI
                End If

                lngPositionError += 1
                If pHMapDrawUI Is Nothing Then
                    pHMapDrawUI = New UC_HMapDrawUI
                End If

                lngPositionError += 1
                If pHMapAsciiInOutUI Is Nothing Then
                    pHMapAsciiInOutUI = New UC_HMapAsciiInOut
                End If

                lngPositionError += 1
                If pHMapConfigUI Is Nothing Then
                    pHMapConfigUI = New UC_HMapConfig
                End If

                lngPositionError += 1
                If pHMapDevEnvUI Is Nothing Then
                    pHMapDevEnvUI = New UC_HMapDevEnv
                End If

                lngPositionError += 1

                ' The palette is built only once. When the field is already set, the controls are
                ' not added again, no further PaletteActivated handler is attached and the
                ' "loaded" message is not sent.
                If pHMapPaletteSet Is Nothing Then

                    Try

                        ' The title is taken from ProductDisplayName at this moment and is not
                        ' updated later. The fixed GUID identifies this palette set to the
                        ' host across sessions.
                        pHMapPaletteSet = New Bricscad.Windows.PaletteSet(ProductDisplayName, New Guid("81D757C4-502F-4d5e-9E75-AB199FEEF034"))
                        ' The palette cannot be resized below 200 × 500 pixels.
                        pHMapPaletteSet.MinimumSize = New System.Drawing.Size(200, 500)

                        ' Starts floating. Whether the user may dock it afterwards depends on the
                        ' host version test below.
                        pHMapPaletteSet.Dock = DockSides.None

                        ' Below host version "18", compared as a string, docking is switched
                        ' off entirely; from there on only left and right docking are allowed.
                        If TORTERIOAcConn.AcadApp_VersionMain < "18" Then
                            pHMapPaletteSet.DockEnabled = DockSides.None
                        Else
                            pHMapPaletteSet.DockEnabled = DockSides.Left Or DockSides.Right
                        End If

                        ' The palette width is taken from the config control, while the height
                        ' stays at the palette's current value.
                        pHMapPaletteSet.Size = New System.Drawing.Size(pHMapConfigUI.Width, pHMapPaletteSet.Size.Height)

                        ' The main, AsciiInOut and config controls receive the palette set through
                        ' setOwnCombos. The draw and DevEnv controls are not passed it.
                        pHMapMainUI.setOwnCombos(pHMapPaletteSet)
                        pHMapAsciiInOutUI.setOwnCombos(pHMapPaletteSet)
                        pHMapConfigUI.setOwnCombos(pHMapPaletteSet)

                        ' Tab order: the main UI is index 0, which HMapLoad activates. The
                        ' draw tab exists only when its Initialize succeeds, so AsciiInOut is
                        ' index 1 or 2, and its index is read back from Count.
                        pHMapPaletteSet.Add("HMap", pHMapMainUI)

                        ' The draw control's Initialize runs here, after the main tab exists. When
                        ' it returns False the control stays created but gets no tab, and
                        ' myFinalize still disposes it.
                        If pHMapDrawUI.Initialize() Then
                            pHMapPaletteSet.Add(ProductDisplayName & "Draw", pHMapDrawUI)
                        End If
                        pHMapPaletteSet.Add("AsciiInOut", pHMapAsciiInOutUI)
                        ' With the draw tab present, Count is 3 at this point and the index
                        ' becomes 2. Without it, Count is 2 and the index is 1.
                        pHMapAsciiInOutUI_Index = pHMapPaletteSet.Count - 1

                        ' Config and DevEnv follow, with VALIS last when that module is on.
                        ' Callers of activatePaletteTab pass indices in this order.
                        pHMapPaletteSet.Add("Einstellungen", pHMapConfigUI)
                        pHMapPaletteSet.Add("DevEnv", pHMapDevEnvUI)
                        If My.Settings.ModuleUse_Valis Then
                            ' The VALIS control is kept on ValisApp rather than in a field of this
                            ' class, so myFinalize neither finalizes nor clears it.
                            ValisApp.pUIValisControl = New UC_ValisMain
                            pHMapPaletteSet.Add("VALIS", ValisApp.pUIValisControl)
                        End If

                        ' AppGlobal receives the main control through its own Shared property, so
                        ' code there can reach it without going through HMapLoad.
                        AppGlobal.HMapMainUI = pHMapMainUI

                        If Not pPaletteSetEventHandlerActive Then
                            ' Attached to the palette set object built just now. PaletteActivated
                            ' then drives the Valis event switching in
                            ' pHMapPaletteSet_PaletteActivated.
                            AddHandler pHMapPaletteSet.PaletteActivated, AddressOf pHMapPaletteSet_PaletteActivated
                        End If

                    Catch ex As System.Exception
                        ' An exception after the constructor leaves the field set but the palette
                        ' only partly filled. HMapLoad then finds it non-Nothing and activates it
                        ' as it is instead of building again.
                        TORTERIOMessaging.MessageAdd2(ProductDisplayName & " loading - Error", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    End Try

                    ' Sent after the inner Try, so "loaded" appears on the command line even when
                    ' the inner handler has just logged a loading error.
                    TORTERIOAcConn.AcSendMessage(ProductDisplayName & " loaded", True, False, True)

                End If
            Catch ex As System.Exception
                ' Reached only for failures outside the palette section, and the position tells
                ' which constructor failed. Nothing is undone here, so the next call creates only
                ' the objects still missing.
                TORTERIOMessaging.MessageAdd2(ProductDisplayName & " loading - Error (Pos:" & lngPositionError.ToString & ")", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' With the Valis module on, the VALIS tab switches document event handling off and
        ''' every other tab switches it back on. The checks avoid setting a value it already
        ''' has.
        ''' </summary>
        Private Shared Sub pHMapPaletteSet_PaletteActivated(sender As Object, e As Bricscad.Windows.PaletteActivatedEventArgs)
            ' Without the Valis module the handler leaves document event handling as it is.
            If My.Settings.ModuleUse_Valis Then
                ' Compares the activated palette's name, which is the tab title given to Add,
                ' upper-cased with "VALIS". Only the tab added under that title switches events
                ' off.
                If e.Activated.Name.ToUpper = "VALIS" Then
                    ' Auto-Beschriftung deaktivieren
                    If AcadDocHandler.EnableEvents Then AcadDocHandler.EnableEvents = False
                Else
                    If Not AcadDocHandler.EnableEvents Then AcadDocHandler.EnableEvents = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds &lt;apps path&gt;\TORTERIOOoC\AcadSupport to the host support path if that
        ''' folder exists and is not yet listed. Any failure is ignored, and loading continues
        ''' without the search path.
        ''' </summary>
        Public Shared Sub InitializeValues_SupportPath(TORTERIOAcadAppsPath As String)

            ' Suchpfad im CAD-System hinzufügen
            Dim strIISHOoCSuppFilePath As String = My.Computer.FileSystem.CombinePath(TORTERIOAcadAppsPath, "TORTERIOOoC\AcadSupport")

            ' The host setting is touched only when the folder exists. With a missing folder
            ' nothing is changed and nothing is logged.
            If My.Computer.FileSystem.DirectoryExists(strIISHOoCSuppFilePath) Then
                Try
                    Dim myAcadApp As BricscadApp.AcadApplication = CType(Bricscad.ApplicationServices.Application.AcadApplication, BricscadApp.AcadApplication)
                    ' The support path is one ';'-separated string, read through the host's COM
                    ' preferences object.
                    Dim currentSupportPathValue As String = myAcadApp.Preferences.Files.SupportPath

                    ' testen, ob der Pfad bereits im Suchpfad enthalten ist
                    If Not (";" & currentSupportPathValue.ToUpper & ";").Contains(";" & strIISHOoCSuppFilePath.ToUpper & ";") Then
                        Dim newSupportPathValue As String
                        ' Appended at the end, so the folders already listed keep their place
                        ' ahead of it. "A;B" becomes "A;B;" followed by the new folder.
                        newSupportPathValue = currentSupportPathValue & ";" & strIISHOoCSuppFilePath
                        myAcadApp.Preferences.Files.SupportPath = newSupportPathValue
                    End If
                Catch ex As System.Exception
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Tears down in a fixed order. Settings are saved first, then database sessions are
        ''' closed, then the palette goes before the controls it hosts, then AppGlobal, with the
        ''' connection last. On Error Resume Next lets every later step run even if an earlier
        ''' one throws. Each field is set to Nothing so that a later HMapLoad rebuilds it.
        ''' </summary>
        Public Shared Sub myFinalize()
            On Error Resume Next
            ' Because of On Error Resume Next, even a failing save does not stop the teardown that
            ' follows.
            My.Settings.Save()

            ' The first VerkehrDB interface is finalized only when it is installed. The VerkDB2
            ' login below is handled separately.
            If UC_HMapConfig.HMapSettings_VerkehrDBInterface.HMapVerkDB_IsInstalled() Then
                HMapVerkDB.HMapVerkDBMain.myFinalize(True)
            End If

            ' Only an active login is logged out, so a repeated myFinalize skips this step.
            If HMapVerkDB2.DBConn.LoginActive Then
                HMapVerkDB2.DBConn.doLogout()
            End If

            ' A second call, for example Terminate after HMapUnLoad, finds the palette and
            ' controls already Nothing. It then only saves settings, logs out and disconnects
            ' again.
            If Not pHMapPaletteSet Is Nothing AndAlso Not pHMapPaletteSet.IsDisposed Then
                pHMapPaletteSet.Close()
                pHMapPaletteSet.Dispose()
                pHMapPaletteSet = Nothing
            End If

            If Not pHMapDrawUI Is Nothing Then
                ' The draw control is disposed directly, while the other controls below get their
                ' own myFinalize call instead.
                If Not pHMapDrawUI.IsDisposed Then pHMapDrawUI.Dispose()
                pHMapDrawUI = Nothing
            End If

            If Not pHMapDevEnvUI Is Nothing AndAlso Not pHMapDevEnvUI.IsDisposed Then
                ' Each of the remaining controls is finalized and cleared only when it still
                ' exists and has not been disposed.
                pHMapDevEnvUI.myFinalize()
                pHMapDevEnvUI = Nothing
            End If

            If Not pHMapConfigUI Is Nothing AndAlso Not pHMapConfigUI.IsDisposed Then
                pHMapConfigUI.myFinalize()
                pHMapConfigUI = Nothing
            End If
            If Not pHMapAsciiInOutUI Is Nothing AndAlso Not pHMapAsciiInOutUI.IsDisposed Then
                pHMapAsciiInOutUI.myFinalize()
                pHMapAsciiInOutUI = Nothing
            End If
            If Not pHMapMainUI Is Nothing AndAlso Not pHMapMainUI.IsDisposed Then
                pHMapMainUI.myFinalize()
                pHMapMainUI = Nothing
            End If

            ' AppGlobal goes after all controls, and its field is cleared so the next build
            ' creates a new instance.
            If Not pAppGlobal Is Nothing Then
                pAppGlobal.myFinalize()
                pAppGlobal = Nothing
            End If

            ' HMapLoad can rebuild the palette after this, but it does not call AcConnect; only
            ' Initialize does.
            TORTERIOAcConn.AcDisConnect()

            On Error GoTo 0
        End Sub

    End Class

    ' Befehle
    Public Class HMapCommands

        ''' <summary>
        ''' Ensures the BeginQuit handler is attached only once per session, however often
        ''' HMapLoad runs.
        ''' </summary>
        Private Shared pEventHandler_ApplicationQuit_Active As Boolean = False

        <CommandMethod("AutografLoad", CommandFlags.UsePickSet Or CommandFlags.Redraw)> Public Shared Sub AutografLoad()
            ' Forces the second product name before loading. The palette title is fixed when
            ' the palette is first built, so this changes the title only if no palette exists
            ' yet.
            Global.TORTERIO.HMap.HMapLoad.pProductNameIndex = 1
            HMapLoad()
        End Sub

        ''' <summary>
        ''' Autograf-named alias of HMapUnLoad.
        ''' </summary>
        <CommandMethod("AutografUnLoad")> Public Shared Sub AutografUnLoad()
            HMapUnLoad()
        End Sub

        ''' <summary>
        ''' Autograf-named alias of HMapUnDock.
        ''' </summary>
        <CommandMethod("AutografUnDock")> Public Shared Sub AutografUnDock()
            HMapUnDock()
        End Sub

        ''' <summary>
        ''' Autograf-named alias of HMapCommand, with the same command flags.
        ''' </summary>
        <CommandMethod("AutografCommand", CommandFlags.UsePickSet Or CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> Public Shared Sub AutografCommand()
            HMapCommand()
        End Sub

        <CommandMethod("AG_BOESCH", CommandFlags.Session Or CommandFlags.Interruptible)> Public Shared Sub HMapAG_BOESCH()
            ' Error display pattern used by most commands: the ID of the last logged error is
            ' taken before the work, and only errors logged after it are shown.
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

            Try
                ' createSigBoesch does all the work. Only an exception escaping it is logged here;
                ' errors it logs itself are picked up by the check below.
                AppGlobal.createSigBoesch()
            Catch exTorterio As System.Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", exTorterio, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If
        End Sub

        ''' <summary>
        ''' Transparent command: typed with a leading apostrophe while another command asks for a
        ''' point, it supplies that point from a stored point number. The NoPaperSpace flag limits
        ''' it to model space.
        ''' </summary>
        <CommandMethod("PN", CommandFlags.Transparent Or CommandFlags.NoPaperSpace Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapAG_TransparentPoint2D()
            Dim CurrentAcDoc As Document = Nothing
            Dim TrActive As Transaction = Nothing

            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                ' PN is meant for transparent use. It does nothing unless a command is in
                ' progress, and then answers that command's point prompt with the coordinates
                ' of the named point.
                If CurrentAcDoc.CommandInProgress <> "" Then

                    ' The transaction is never committed, so nothing is written to the drawing,
                    ' and the Finally disposes it.
                    TrActive = CurrentAcDoc.Database.TransactionManager.StartTransaction

                    ' An empty answer or Esc ends PN without sending anything, which leaves the
                    ' running command at its own prompt.
                    Dim pResultString As PromptResult = CurrentAcDoc.Editor.GetString("Punktnummer: ")
                    If Not pResultString Is Nothing AndAlso pResultString.Status = PromptStatus.OK Then
                        If pResultString.StringResult <> "" Then

                            Dim PnrStr As String = pResultString.StringResult

                            ' HMap-Punkte als Liste holen
                            Dim List_HMapObjects As SortedList(Of String, HMapObjects.HMapBlock) = AppGlobal.getHMapPointsAsList(False)
                            ' No list or an empty list means the drawing holds no HMap points with
                            ' a number attribute. That is reported instead of doing a lookup.
                            If Not List_HMapObjects Is Nothing AndAlso List_HMapObjects.Count > 0 Then

                                ' Keys in the point list are "TORTERIOKey_" plus the sort
                                ' string, so the typed number must go through the same
                                ' PnrToSortStr.
                                Dim SortKey As String = HMapObjects.HMapBlock.PnrToSortStr(PnrStr)
                                ' The key is built from the normalized form, so two typed strings
                                ' that PnrToSortStr maps to the same sort string find the same
                                ' point.
                                If List_HMapObjects.ContainsKey("TORTERIOKey_" & SortKey) Then
                                    Dim pHMapObj As HMapObjects.HMapBlock = List_HMapObjects("TORTERIOKey_" & SortKey)

                                    ' The conversion that follows treats the stored PntX, PntY and
                                    ' PntZ as WCS coordinates.
                                    Dim pPoint3D As Point3d = New Point3d(pHMapObj.PntX, pHMapObj.PntY, pHMapObj.PntZ)

                                    ' Points are stored in WCS, but typed input is read in the
                                    ' current UCS, so the inverse UCS matrix converts them.
                                    ' With the UCS origin moved to (100,0,0), a point at WCS
                                    ' (105,2,0) is sent as 5,2.
                                    Dim pPointTransformed As Point3d = pPoint3D.TransformBy(CurrentAcDoc.Editor.CurrentUserCoordinateSystem.Inverse())

                                    ' The text is typed into the running command as "x,y"
                                    ' followed by vbCr, which submits it as Enter would.
                                    TORTERIOAcConn.AcSendCommand(pPointTransformed.X.ToString.Replace(",", ".") & "," & pPointTransformed.Y.ToString.Replace(",", ".") & vbCr)
                                Else
                                    ' A point number that is not found is only reported. Nothing
                                    ' is sent, so the running command still waits for its point.
                                    TORTERIOAcConn.AcSendMessage("Punkt '" & PnrStr & "' in der Zeichnung nicht gefunden", True, False, True)
                                End If
                            Else
                                TORTERIOAcConn.AcSendMessage("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden", True, False, True)
                            End If

                        End If
                    End If

                End If
            Catch ex As System.Exception
                ' PN opens no message window, so the error is also echoed to the command line
                ' where the user is working.
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                TORTERIOAcConn.AcSendMessage("Fehler: " & ex.Message, True, False, True)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Same flow as PN, differing only in the coordinate string that is sent.
        ''' </summary>
        <CommandMethod("PN3", CommandFlags.Transparent Or CommandFlags.NoPaperSpace Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapAG_TransparentPoint3D()
            Dim CurrentAcDoc As Document = Nothing
            Dim TrActive As Transaction = Nothing

            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                If CurrentAcDoc.CommandInProgress <> "" Then

                    TrActive = CurrentAcDoc.Database.TransactionManager.StartTransaction

                    Dim pResultString As PromptResult = CurrentAcDoc.Editor.GetString("Punktnummer: ")
                    If Not pResultString Is Nothing AndAlso pResultString.Status = PromptStatus.OK Then
                        If pResultString.StringResult <> "" Then

                            Dim PnrStr As String = pResultString.StringResult

                            ' HMap-Punkte als Liste holen
                            Dim List_HMapObjects As SortedList(Of String, HMapObjects.HMapBlock) = AppGlobal.getHMapPointsAsList(False)
                            If Not List_HMapObjects Is Nothing AndAlso List_HMapObjects.Count > 0 Then

                                Dim SortKey As String = HMapObjects.HMapBlock.PnrToSortStr(PnrStr)
                                If List_HMapObjects.ContainsKey("TORTERIOKey_" & SortKey) Then
                                    Dim pHMapObj As HMapObjects.HMapBlock = List_HMapObjects("TORTERIOKey_" & SortKey)

                                    Dim pPoint3D As Point3d = New Point3d(pHMapObj.PntX, pHMapObj.PntY, pHMapObj.PntZ)

                                    ' Z goes through the same UCS conversion. With the UCS origin
                                    ' raised to Z 10, a point at WCS Z 50 is sent with Z 40.
                                    Dim pPointTransformed As Point3d = pPoint3D.TransformBy(CurrentAcDoc.Editor.CurrentUserCoordinateSystem.Inverse())

                                    ' Same as PN, but Z is appended, giving "x,y,z".
                                    TORTERIOAcConn.AcSendCommand(pPointTransformed.X.ToString.Replace(",", ".") & "," & pPointTransformed.Y.ToString.Replace(",", ".") & "," & pPointTransformed.Z.ToString.Replace(",", ".") & vbCr)
                                Else
                                    TORTERIOAcConn.AcSendMessage("Punkt '" & PnrStr & "' in der Zeichnung nicht gefunden", True, False, True)
                                End If
                            Else
                                TORTERIOAcConn.AcSendMessage("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden", True, False, True)
                            End If

                        End If
                    End If

                End If
            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                TORTERIOAcConn.AcSendMessage("Fehler: " & ex.Message, True, False, True)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Builds the UI if needed and brings it up on every call. Does nothing when the
        ''' licence check failed.
        ''' </summary>
        <CommandMethod("HMapLoad", CommandFlags.UsePickSet Or CommandFlags.Redraw)> Public Shared Sub HMapLoad()
            ' immer Activate (als Load)
            If isRegistered Then

                Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

                ' Builds on the first call and again after HMapUnLoad, which clears the palette
                ' field.
                If pHMapPaletteSet Is Nothing Then
                    HMapInitialize.InitializeValues_UserInterface()
                End If

                ' A failed build leaves the field Nothing, which leads to the "UserInterface not
                ' initialized" error below.
                If pHMapPaletteSet IsNot Nothing AndAlso pHMapPaletteSet.IsDisposed = False Then

                    Try
                        ' Tab 0 is the main control, so each HMapLoad brings the main tab to the
                        ' front.
                        pHMapPaletteSet.Activate(0)
                        pHMapPaletteSet.Visible = True

                        ' On hosts below version "18" docking is disabled, so a docked palette
                        ' is reset to floating at screen position (100,100).
                        If pHMapPaletteSet.Dock <> DockSides.None Then
                            ' Reaktivierungs-Reset
                            If TORTERIOAcConn.AcadApp_VersionMain < "18" Then
                                pHMapPaletteSet.DockEnabled = DockSides.None
                                pHMapPaletteSet.Dock = DockSides.None

                                pHMapPaletteSet.Location = New System.Drawing.Point(100, 100)
                            End If
                        End If

                        ' Called on every HMapLoad, not only after a build.
                        pHMapMainUI.ShowPreviewImage()

                        ' Attached once per session; on quit, HMapUnLoad saves settings and
                        ' releases everything.
                        If Not pEventHandler_ApplicationQuit_Active Then
                            AddHandler Bricscad.ApplicationServices.Application.BeginQuit, AddressOf BeginQuit
                            ' The flag is set only after the handler is attached, so if attaching
                            ' throws, the next HMapLoad tries again.
                            pEventHandler_ApplicationQuit_Active = True
                        End If

                        ' Document-Events
                        AppGlobal.AcadDocHandler = New AcadDocHandler(Bricscad.ApplicationServices.Application.DocumentManager)

                    Catch exTorterio As System.Exception
                        ' Activation errors are logged here. The check below then shows them
                        ' together with any build errors.
                        TORTERIOMessaging.MessageAdd2("UserInterface could not be activated", exTorterio, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    End Try

                Else
                    ' Logged when the palette could not be built. The build's own error is already
                    ' in the log and is shown with it.
                    TORTERIOMessaging.MessageAdd2("UserInterface not initialized", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If

                If TORTERIOMessaging.MessagesErrOccured(LastMLogID) Then
                    TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
                End If

            End If

        End Sub

        <CommandMethod("HMapUnLoad")> Public Shared Sub HMapUnLoad()

            ' Cleared before teardown. HMapLoad creates a new document handler on its next call.
            AppGlobal.AcadDocHandler = Nothing ' Ereignishandler lösen

            ' BeginQuit also comes here when the host quits, so apart from Terminate this is the
            ' common teardown path.
            HMapInitialize.myFinalize()

        End Sub

        <CommandMethod("HMapUnDock")> Public Shared Sub HMapUnDock()
            ' The field is passed as it is, so it is Nothing before the first HMapLoad and after
            ' HMapUnLoad.
            TORTERIOAcConn.PaletteSetUnDock(pHMapPaletteSet)
        End Sub

        <CommandMethod("HMapCommand", CommandFlags.UsePickSet Or CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapCommand()

            If isRegistered Then
                ' Without a valid licence the command does nothing and prints nothing.
                AppGlobal.HMapCommandStartFromCommandLine()
            End If

        End Sub

        <CommandMethod("HMapReinitSymbols", CommandFlags.Session)> Public Shared Sub HMapReinitSymbols()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

            ' Does nothing while there is no main UI, i.e. before HMapLoad has built the
            ' palette.
            If pHMapMainUI IsNot Nothing Then
                ' reInitSymbols reports failure through its return value, which is logged with
                ' this command as the source.
                If pHMapMainUI.reInitSymbols() = False Then
                    TORTERIOMessaging.MessageAdd("Fehler bei Neuinitialisierung der Symbole", "TORTERIO.HMap.HMapLoad.HMapReinitSymbols", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If
            End If

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

        End Sub

        <CommandMethod("HMap_PointExportToAscii", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub HMap_PointExportToAscii()
            ' The export is done entirely by AppGlobal, and this command adds no error display of
            ' its own.
            AppGlobal.AsciiFileExport()
        End Sub

        ' diverse Makros

        <CommandMethod("HMapBlRotToVIEW", CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapBlRotToVIEW()
            ' The three rotation commands forward to BlockRotateTools without their own error
            ' handling or message display.
            BlockRotateTools.BlRotToVIEW()
        End Sub

        <CommandMethod("HMapBlRotToUCS", CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapBlRotToUCS()
            BlockRotateTools.BlRotToUCS()
        End Sub

        <CommandMethod("HMapBlRotToWCS", CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapBlRotToWCS()
            BlockRotateTools.BlRotToWCS()
        End Sub

        <CommandMethod("HMapBlMoveToAttHeight", CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapBlMoveToAttHeight()

            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim pDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

            Dim pDocLock As DocumentLock = Nothing
            Dim pTransaction As Transaction = Nothing

            Try
                Dim errormessage As String = ""

                ' Several tags can be given at once, separated by commas. An answer of only
                ' blanks, or Esc, takes the abort branch below.
                Dim ResultName As PromptResult = pDoc.Editor.GetString("Attributsbezeichnung(en) für Höhenattribute angeben, die anzuheben sind (',' für Mehrfachangaben): ")
                If ResultName.Status = PromptStatus.OK AndAlso ResultName.StringResult.Trim.Length > 0 Then

                    ' The list is wrapped in separators and turned into ';'-delimited form, so
                    ' a tag matches only as a whole entry. Input "h,,z" becomes ";H;;Z;" here
                    ' and ";H;Z;" after the loop. Blanks beside the commas stay part of an
                    ' entry, while tags are trimmed before comparison.
                    Dim strFieldtypes As String = ("," & ResultName.StringResult.ToUpper.Trim & ",").Replace(",", ";")
                    ' Repeated because a single Replace pass turns ";;;" into ";;".
                    While strFieldtypes.Contains(";;")
                        strFieldtypes = strFieldtypes.Replace(";;", ";")
                    End While

                    ' The document is locked only after the prompt. With CommandFlags.Session
                    ' the command runs in application context and must lock the document
                    ' itself before writing.
                    pDocLock = pDoc.LockDocument

                    pTransaction = pDoc.TransactionManager.StartTransaction

                    ' Model space is opened for read, and a block is reopened for write only when
                    ' it has to move.
                    Dim pModSpace As BlockTableRecord = getModelSpace(pTransaction, pDoc.Database, OpenMode.ForRead)

                    Dim blRefObjID As ObjectId
                    Dim pBlockRef As BlockReference
                    Dim BlAttRefObjID As ObjectId
                    Dim pAttRef As AttributeReference

                    Dim pIntBlockRefChanged As Integer = 0
                    Dim pAttValueSingle As String

                    ' Only entities placed directly in model space are visited. Blocks in paper
                    ' space layouts or nested inside other blocks are not.
                    For Each blRefObjID In pModSpace
                        ' Only live INSERT entities of model space are considered; the DXF
                        ' class name test avoids opening other entity types.
                        If blRefObjID.IsValid = True AndAlso blRefObjID.IsErased = False AndAlso blRefObjID.ObjectClass.DxfName = "INSERT" Then

                            ' The DXF test above ensures this object is a block reference.
                            pBlockRef = getObjectByObjectID(pTransaction, blRefObjID, OpenMode.ForRead)

                            Dim pBlockRefHasAtt As Boolean = False
                            ' The layer record is read from the reference's LayerId within the
                            ' same transaction.
                            Dim pCurrentLayer As LayerTableRecord = getObjectByObjectID(pTransaction, pBlockRef.LayerId, OpenMode.ForRead)

                            ' Blocks on frozen or switched-off layers are left alone.
                            If pCurrentLayer.IsFrozen = False AndAlso pCurrentLayer.IsOff = False Then

                                ' References without attributes have no height to read and are
                                ' skipped.
                                If Not pBlockRef.AttributeCollection Is Nothing AndAlso pBlockRef.AttributeCollection.Count > 0 Then

                                    For Each BlAttRefObjID In pBlockRef.AttributeCollection
                                        pAttRef = getObjectByObjectID(pTransaction, BlAttRefObjID, OpenMode.ForRead)

                                        ' Both sides are upper-cased and wrapped in ';'. Tag "h"
                                        ' therefore matches list entry "H", while "H1" does not
                                        ' match "H".
                                        If strFieldtypes.Contains(";" & pAttRef.Tag.ToUpper.Trim & ";") Then

                                            ' The first matching attribute's text is used even
                                            ' when it is empty. Empty text gives 0, and 0 never
                                            ' leads to a move.
                                            pAttValueSingle = pAttRef.TextString.Trim
                                            ' Val reads the leading number and ignores the rest
                                            ' after ',' has been turned into '.'. "12,5 m" gives
                                            ' 12.5, and text without a leading number gives 0.
                                            Dim pAttVal_dbl As Double = Val(pAttValueSingle.Replace(",", "."))
                                            ' Heights of 0 or below are never applied, and
                                            ' differences of 0.001 units or less count as equal.
                                            ' An attribute value of 12.5 with Z 12.4995 is left
                                            ' as is.
                                            If pAttVal_dbl > 0 AndAlso Math.Abs(pAttVal_dbl - pBlockRef.Position.Z) > 0.001 Then

                                                ' Reopened for write through the same transaction
                                                ' only when a move is needed, so unchanged blocks
                                                ' are never opened for write.
                                                pBlockRef = getObjectByObjectID(pTransaction, blRefObjID, OpenMode.ForWrite)

                                                ' The target keeps X and Y and takes the attribute
                                                ' value as Z. A block at (10,20,0) with text "12.5"
                                                ' gets the target (10,20,12.5).
                                                BlockRefMove(pTransaction,
                                                             pBlockRef,
                                                             New Point3d(pBlockRef.Position.X, pBlockRef.Position.Y, pAttVal_dbl))

                                                ' Counts moved blocks for the summary line.
                                                pIntBlockRefChanged += 1

                                            End If

                                            pBlockRefHasAtt = True
                                        End If

                                        ' Only the first attribute, in attribute order, whose
                                        ' tag is in the list is evaluated, whether or not it
                                        ' led to a move.
                                        If pBlockRefHasAtt = True Then
                                            Exit For
                                        End If

                                    Next

                                End If

                            End If

                        End If
                    Next

                    ' If nothing changed there is nothing to commit; the Finally then disposes
                    ' the transaction.
                    If pIntBlockRefChanged > 0 Then
                        pTransaction.Commit()
                    End If
                    ' The count is printed even when it is 0.
                    TORTERIOAcConn.AcSendMessage(pIntBlockRefChanged.ToString & " Blöcke geändert", True, False, True)
                Else
                    ' Also reached when the prompt was cancelled, since every status other than OK
                    ' takes this branch.
                    TORTERIOAcConn.AcSendMessage("Keine (gültige) Attributsbezeichnung angegeben, Abbruch.", True, False, True)
                End If

            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapBlMoveToAttHeight", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If pTransaction IsNot Nothing Then
                    pTransaction.Dispose()
                    pTransaction = Nothing
                End If
                If pDocLock IsNot Nothing Then
                    pDocLock.Dispose()
                    pDocLock = Nothing
                End If
            End Try

            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) > LastMLogID Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If
            ' Brings the command prompt back after the result line and any error window.
            TORTERIOAcConn.AcSendCommandPrompt()

        End Sub

        <CommandMethod("HMapTextLesbar", CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapTextLesbar()
            ' Forwards to AppGlobal without error handling of its own.
            AppGlobal.setTextLesbar()
        End Sub

        <CommandMethod("HMapProjectPolyTo3D", CommandFlags.UsePickSet Or CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapProjectPolyTo3D()
            ' Forwards to AppGlobal. The UsePickSet flag lets it see objects selected before the
            ' command started.
            AppGlobal.projectPolyTo3D()
        End Sub

        ' Ereignisse für reine Auswertungsmakros ab- und zuschalten
        <LispFunction("HMapLSP_EventsDisable")> Public Shared Function HMapLSP_EventsDisable(ByVal Args As ResultBuffer) As Object
            ' Lets LISP evaluation routines switch document event handling off and on;
            ' returning Nothing gives nil to LISP.
            AcadDocHandler.EnableEvents = False
            Return Nothing
        End Function
        <LispFunction("HMapLSP_EventsEnable")> Public Shared Function HMapLSP_EventsEnable(ByVal Args As ResultBuffer) As Object
            AcadDocHandler.EnableEvents = True
            Return Nothing
        End Function

        <CommandMethod("HMapInsertAllBlocks", CommandFlags.NoPaperSpace Or CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapInsertAllBlocks()
            ' Both block commands forward to AppGlobal, and their flags limit them to model space.
            AppGlobal.insertAllBlocks()
        End Sub

        <CommandMethod("HMapUpdateAllBlocks", CommandFlags.NoPaperSpace Or CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapUpdateAllBlocks()
            AppGlobal.updateAllBlocks()
        End Sub

        <CommandMethod("HMapBPoly", CommandFlags.Session Or CommandFlags.Interruptible)> Public Shared Sub HMapBPoly()
            Dim currentDoc As Document = Nothing
            Dim pDocLock As DocumentLock = Nothing

            Try
                currentDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                ' Session commands run in application context, so the document must be locked
                ' explicitly before it is changed.
                pDocLock = currentDoc.LockDocument

                ' createBPoly gets the active document. An exception escaping it is logged and
                ' echoed, and the Finally always releases the lock.
                TORTERIOAcBPoly.createBPoly(currentDoc)

            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                TORTERIOAcConn.AcSendMessage("Fehler: " & ex.Message, True, False, True)

            Finally

                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                    pDocLock = Nothing
                End If
            End Try

        End Sub

        <CommandMethod("HMapKPoly", CommandFlags.Session Or CommandFlags.Interruptible)> Public Shared Sub HMapKPoly()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim currentDoc As Document = Nothing
            Dim pDocLock As DocumentLock = Nothing

            Try
                currentDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

                ' Locked like HMapBPoly, because the command runs in application context.
                pDocLock = currentDoc.LockDocument

                ' An exception escaping createKPoly is caught without being logged. Only errors
                ' that createKPoly logged itself are shown by the check below.
                TORTERIOAcKPoly.createKPoly(currentDoc)

            Catch

            Finally

                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                    pDocLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

        End Sub

        <CommandMethod("HMapPointOnPoly", CommandFlags.NoPaperSpace Or CommandFlags.Session Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapPointOnPoly()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                ' Locked before the transaction starts because the command runs with
                ' CommandFlags.Session.
                pLock = CurrentAcDoc.LockDocument

                TrActive = CurrentAcDoc.Database.TransactionManager.StartTransaction

                ' The block type comes from the code in the main palette combo box, so the
                ' palette must have been built. The lookup key is "TORTERIOKey_" plus the
                ' upper-cased code.
                Dim PointType As Type2Block = HMapSymbols.HMapBlockInfos("TORTERIOKey_" & pHMapMainUI.COMB_AcadBlockCodes.Text.ToUpper)

                ' No selection, or an empty one, gives the "nothing selected" message and no
                ' commit.
                Dim selectColl As ObjectIdCollection = selectMultipleCurves(CurrentAcDoc, "Linienzüge selektieren: ", "*", True, False, False, True, False, False)
                If Not selectColl Is Nothing AndAlso selectColl.Count > 0 Then

                    Dim objId As ObjectId
                    For Each objId In selectColl
                        If objId.IsValid = True AndAlso objId.IsErased = False Then
                            ' TryCast drops selected objects that are not curves, so they add no
                            ' points.
                            Dim pCurve As Curve = TryCast(TrActive.GetObject(objId, OpenMode.ForRead), Curve)

                            If Not pCurve Is Nothing Then
                                Dim pColl As New Point3dCollection
                                ' One simulated insert per stretch point, such as each vertex
                                ' of a polyline or both ends of a line.
                                pCurve.GetStretchPoints(pColl)

                                If Not pColl Is Nothing AndAlso pColl.Count > 0 Then
                                    Dim pPnt3DCurve As Point3d
                                    For Each pPnt3DCurve In pColl
                                        ' Every stretch point becomes one simulated insert, at
                                        ' that point, of the block type chosen in the main
                                        ' palette.
                                        AppGlobal.AcadInsertSimulate(PointType.BlockFullName, False, pPnt3DCurve, False, "")
                                    Next
                                End If
                            End If

                        End If
                    Next
                    ' One commit after all curves. An exception before it rolls back whatever was
                    ' written through this transaction.
                    TrActive.Commit()
                Else
                    TORTERIOAcConn.AcSendMessage("Keine Linienzüge selektiert", True, False, True)
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If

            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

        End Sub

        <CommandMethod("HMapDkmAttVisible", CommandFlags.Session Or CommandFlags.Interruptible)> Public Shared Sub HMapDkmAttVisible()
            ' Forwards to AppGlobal.
            AppGlobal.HMapDkmAttVisible()
        End Sub

        <CommandMethod("HMap_DkmSymbScaleable", CommandFlags.Session)> Public Shared Sub HMap_DkmSymbScaleable()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            ' Document events are switched off for the batch and afterwards set back to their
            ' earlier value rather than to True, so a caller that had them off keeps them off.
            ' The restore sits after the Try, which catches every System.Exception, so it is
            ' reached even when the work failed.
            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            AcadDocHandler.EnableEvents = False
            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pLock = CurrentAcDoc.LockDocument()

                ' One transaction covers all blocks, so a failure in the selection or in the loop
                ' discards all scaling done so far.
                TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                ' Commits only on success. Per-block errors inside are logged but still count
                ' as success.
                If HMap_DkmSymbScaleable_internal(CurrentAcDoc, TrActive) Then
                    TrActive.Commit()
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_DkmSymbScaleable", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
        End Sub

        ''' <summary>
        ''' For every HMap block whose cache has SymbScaleToPlanscale set, calls BlockRefScale
        ''' with HMapDWGMassstab / 1000 (0.5 for 500) and then records a symbol scale of 1.
        ''' Returns False only when the selection or the loop itself fails.
        ''' </summary>
        Friend Shared Function HMap_DkmSymbScaleable_internal(ByRef AcadDoc As Document, ByRef TrAct As Transaction) As Boolean
            Dim ErgSuccess As Boolean = True

            Try

                ' References are picked by block name from HMapSymbols.BlockNames_ALL; the other
                ' arguments are passed as they stand.
                Dim pSelectionset As SelectionSet = getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_ALL, "*", True, False, "")
                If Not pSelectionset Is Nothing AndAlso pSelectionset.GetObjectIds.Length > 0 Then
                    For Each pObjId As ObjectId In pSelectionset.GetObjectIds()

                        If pObjId.IsValid AndAlso pObjId.IsErased = False Then

                            ' A new HMapBlock wrapper is built for each ID, and getCacheData fills
                            ' it from the drawing within the caller's transaction.
                            Dim piBlock As New HMapObjects.HMapBlock(pObjId)
                            If Not piBlock Is Nothing Then

                                Try
                                    piBlock.getCacheData(TrAct)

                                    If piBlock.SymbScaleToPlanscale Then
                                        Dim pBlockRef As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrAct, pObjId, Teigha.DatabaseServices.OpenMode.ForRead)
                                        ' The factor is the drawing scale divided by 1000. A
                                        ' HMapDWGMassstab of 1000 gives 1.0, and 250 gives 0.25.
                                        BlockRefScale(TrAct, pBlockRef, AppGlobal.HMapDWGMassstab / 1000)
                                        piBlock.PntSymbScale = 1
                                    End If

                                    ' Cache data is saved for every block, including those not
                                    ' scaled.
                                    piBlock.saveCacheData(TrAct, False)

                                Catch exTORTERIO As System.Exception
                                    ' The handle in hex lets the user find the failing block;
                                    ' the loop continues with the next one.
                                    TORTERIOMessaging.MessageAdd("Fehler bei Skalierungsaktivierung (Handle: &h" & Hex(pObjId.Handle.Value) & ")", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_DkmSymbScaleable", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                End Try

                            End If

                        End If

                    Next
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_DkmSymbScaleable_internal", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                ErgSuccess = False
            End Try

            Return ErgSuccess
        End Function

        ''' <summary>
        ''' Repositions the reference attributes of Betrachtung and VZ objects. Each
        ''' "$BLINSLINE_MAST;*" attribute goes to the mast named in MAST_ID, and each
        ''' "$BLINSLINE_MASTSICHT;*" attribute of a VZ goes to the Betrachtung named in
        ''' MASTSICHT_ID. Without exactly one match the attribute goes to the object's own
        ''' position. Masts are not changed.
        ''' </summary>
        <CommandMethod("HMapVerkehr_ResetVerweisAttByID", CommandFlags.Session)> Public Shared Sub HMapVerkehr_ResetVerweisAttByID()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False
            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pLock = CurrentAcDoc.LockDocument()

                TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                ' The module flag is tested only after the lock and transaction exist. With the
                ' module off, only an error is logged and nothing is committed.
                If ModuleEnabled_VerkehrDB Then

                    ' All traffic objects of the drawing are read into one collection, which the
                    ' ID lookups below search.
                    Dim pVerkehrObjects As HMapVerkDB2.VerkehrObjects = HMapVerkDB2.VerkehrObjFunctions.getObjectsFromDWG(CurrentAcDoc, TrActive, True, False)

                    If Not pVerkehrObjects Is Nothing AndAlso pVerkehrObjects.Count > 0 Then

                        For Each pVerkehrObj As HMapVerkDB2.VerkehrObj_Base In pVerkehrObjects.VerkehrObjArr
                            ' Dispatch is by type name, so a type with another name, even a
                            ' subclass of these three, matches no case.
                            Select Case pVerkehrObj.GetType.Name
                                ' Masts are never repositioned; they only serve as targets of the
                                ' lookups.
                                Case GetType(HMapVerkDB2.VerkehrObj_Mast).Name

                                Case GetType(HMapVerkDB2.VerkehrObj_Betrachtung).Name
                                    Dim pBR As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrActive, pVerkehrObj.GeomObjID, OpenMode.ForRead)

                                    ' MAST_ID names the mast this Betrachtung belongs to.
                                    Dim pVerkehrObjMastIdAtt As String = BlockRefGetAttValue(TrActive, pBR.AttributeCollection, "MAST_ID")
                                    ' The ';' right after MAST keeps this pattern from
                                    ' matching the "$BLINSLINE_MASTSICHT;" reference tag.
                                    Dim pVerkehrObjMastIdAttVerweis As Teigha.DatabaseServices.AttributeReference = BlockRefGetAttRefLike(TrActive, pBR.AttributeCollection, "$BLINSLINE_MAST;*", OpenMode.ForWrite)

                                    If Not pVerkehrObjMastIdAttVerweis Is Nothing Then
                                        ' The Betrachtung lookup passes False as its last
                                        ' argument, while the VZ lookups below pass True.
                                        Dim pVerkehrObjs As HMapVerkDB2.VerkehrObj_Base() = pVerkehrObjects.getVerkehrObject_ByID(GetType(HMapVerkDB2.VerkehrObj_Mast), pVerkehrObjMastIdAtt, False)
                                        ' GetUpperBound(0) = 0 means exactly one element. Zero
                                        ' masts and several masts with that ID both fall back
                                        ' to the object's own position.
                                        If Not pVerkehrObjs Is Nothing AndAlso pVerkehrObjs.GetUpperBound(0) = 0 Then
                                            Dim pBRMast As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrActive, pVerkehrObjs(0).GeomObjID, OpenMode.ForRead)

                                            ' The reference attribute is moved onto the mast's
                                            ' insertion point, and its text is set to the marker
                                            ' "X".
                                            setPositionPoint(pVerkehrObjMastIdAttVerweis, pBRMast.Position)

                                            pVerkehrObjMastIdAttVerweis.TextString = "X"
                                        Else
                                            ' Without exactly one mast, the reference attribute is
                                            ' placed on the Betrachtung's own position, with the
                                            ' same marker text.
                                            setPositionPoint(pVerkehrObjMastIdAttVerweis, pBR.Position)

                                            pVerkehrObjMastIdAttVerweis.TextString = "X"

                                        End If

                                    End If

                                Case GetType(HMapVerkDB2.VerkehrObj_VZ).Name
                                    Dim pBR As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrActive, pVerkehrObj.GeomObjID, OpenMode.ForRead)

                                    Dim pVerkehrObjMastIdAtt As String = BlockRefGetAttValue(TrActive, pBR.AttributeCollection, "MAST_ID")
                                    ' A VZ carries two reference attributes, one to its mast and
                                    ' one to its Betrachtung, handled one after the other.
                                    Dim pVerkehrObjMastIdAttVerweis As Teigha.DatabaseServices.AttributeReference = BlockRefGetAttRefLike(TrActive, pBR.AttributeCollection, "$BLINSLINE_MAST;*", OpenMode.ForWrite)

                                    If Not pVerkehrObjMastIdAttVerweis Is Nothing Then
                                        Dim pVerkehrObjs As HMapVerkDB2.VerkehrObj_Base() = pVerkehrObjects.getVerkehrObject_ByID(GetType(HMapVerkDB2.VerkehrObj_Mast), pVerkehrObjMastIdAtt, True)
                                        If Not pVerkehrObjs Is Nothing AndAlso pVerkehrObjs.GetUpperBound(0) = 0 Then
                                            Dim pBRMast As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrActive, pVerkehrObjs(0).GeomObjID, OpenMode.ForRead)

                                            setPositionPoint(pVerkehrObjMastIdAttVerweis, pBRMast.Position)

                                            pVerkehrObjMastIdAttVerweis.TextString = "X"
                                        Else
                                            setPositionPoint(pVerkehrObjMastIdAttVerweis, pBR.Position)

                                            pVerkehrObjMastIdAttVerweis.TextString = "X"
                                        End If
                                    End If
                                    Dim pVerkehrObjMastSichtIdAttVerweis As Teigha.DatabaseServices.AttributeReference = BlockRefGetAttRefLike(TrActive, pBR.AttributeCollection, "$BLINSLINE_MASTSICHT;*", OpenMode.ForWrite)
                                    Dim pVerkehrObjMastSichtIdAtt As String = BlockRefGetAttValue(TrActive, pBR.AttributeCollection, "MASTSICHT_ID")
                                    If Not pVerkehrObjMastSichtIdAttVerweis Is Nothing Then
                                        ' The Betrachtung is looked up by MASTSICHT_ID, the same
                                        ' way masts are found by MAST_ID.
                                        Dim pVerkehrObjs As HMapVerkDB2.VerkehrObj_Base() = pVerkehrObjects.getVerkehrObject_ByID(GetType(HMapVerkDB2.VerkehrObj_Betrachtung), pVerkehrObjMastSichtIdAtt, True)
                                        If Not pVerkehrObjs Is Nothing AndAlso pVerkehrObjs.GetUpperBound(0) = 0 Then
                                            Dim pBRMastSicht As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrActive, pVerkehrObjs(0).GeomObjID, OpenMode.ForRead)

                                            setPositionPoint(pVerkehrObjMastSichtIdAttVerweis, pBRMastSicht.Position)

                                            pVerkehrObjMastSichtIdAttVerweis.TextString = "X"
                                        Else
                                            setPositionPoint(pVerkehrObjMastSichtIdAttVerweis, pBR.Position)

                                            pVerkehrObjMastSichtIdAttVerweis.TextString = "X"
                                        End If
                                    End If

                            End Select
                        Next

                        ' There is one commit for all changes after the loop, so an exception
                        ' anywhere leaves the drawing unchanged.
                        TrActive.Commit()

                    Else
                        ' Nothing is committed in this case.
                        TORTERIOMessaging.MessageAdd("Keine Verkehrszeichen in der aktuellen Zeichnung gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ResetVerweisAttByID", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    End If

                Else
                    TORTERIOMessaging.MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ResetVerweisAttByID", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ResetVerweisAttByID", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
        End Sub

        <CommandMethod("HMapVerkehr_updateVerweisLinienAll", CommandFlags.Session)> Public Shared Sub HMapVerkehr_updateVerweisLinienAll()

            Try
                ' The flag is cleared so the drawing routine handles all objects without asking
                ' the user, and is then set back to True. If the routine throws, the reset is
                ' skipped and the flag stays False.
                pAppGlobal.pZuweisenVerkehr_VerweisLinieDraw_Selectmanually = False
                pAppGlobal.zuweisenVerkehr_VerweisLinieDraw()
                pAppGlobal.pZuweisenVerkehr_VerweisLinieDraw_Selectmanually = True
            Catch ex As System.Exception
                ' Errors go to a message box rather than to the message log.
                MsgBox("Fehler bei HMapVerkehr_updateVerweisLinienAll: " & vbCrLf & ex.Message)
            End Try

        End Sub

        <CommandMethod("HMapVerkehr_ScaleVzGlobal", CommandFlags.Session)> Public Shared Sub HMapVerkehr_ScaleVzGlobal()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False

            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pLock = CurrentAcDoc.LockDocument()

                TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                ' Checked inside the Try after the lock and transaction exist, as in the other
                ' traffic commands.
                If ModuleEnabled_VerkehrDB Then

                    Dim pVerkehrObjects As HMapVerkDB2.VerkehrObjects = HMapVerkDB2.VerkehrObjFunctions.getObjectsFromDWG(CurrentAcDoc, TrActive, True, False)

                    If Not pVerkehrObjects Is Nothing AndAlso pVerkehrObjects.Count > 0 Then

                        ' Only positive factors are accepted, and Enter takes the default of
                        ' 1.
                        Dim tzOp As New Bricscad.EditorInput.PromptDoubleOptions("Skalierungsfaktor: ")
                        tzOp.AllowNegative = False
                        tzOp.AllowNone = False
                        tzOp.AllowZero = False
                        tzOp.DefaultValue = 1.0
                        tzOp.UseDefaultValue = True

                        ' The factor is asked for only after traffic objects were found.
                        Dim pPromptStatusDouble As Bricscad.EditorInput.PromptDoubleResult = CurrentAcDoc.Editor.GetDouble(tzOp)

                        ' A factor of exactly 1 skips the transforms, so the commit below then
                        ' has nothing to write.
                        If pPromptStatusDouble.Status = PromptStatus.OK AndAlso pPromptStatusDouble.Value <> 1 Then

                            ' jedes Verkehrszeichen / jede Betrachtung wird um den zugehörigen Mast skaliert
                            For Each pVerkehrObj As HMapVerkDB2.VerkehrObj_Base In pVerkehrObjects.VerkehrObjArr

                                Select Case pVerkehrObj.GetType.Name
                                    Case GetType(HMapVerkDB2.VerkehrObj_Mast).Name
                                        ' Masten selbst bleiben unverändert

                                    Case GetType(HMapVerkDB2.VerkehrObj_Betrachtung).Name

                                        ' Masts are never transformed, so the mast positions
                                        ' read in this loop are the untransformed ones
                                        ' whatever the iteration order.
                                        Dim pVerkehrObjMast As HMapVerkDB2.VerkehrObj_Mast = CType(CType(pVerkehrObj, HMapVerkDB2.VerkehrObj_Betrachtung).getParentObj(TrActive, pVerkehrObjects, False), HMapVerkDB2.VerkehrObj_Mast)

                                        If Not pVerkehrObjMast Is Nothing Then
                                            Dim pPnt3DMast As Point3d = CType(getObjectByObjectID(TrActive, pVerkehrObjMast.GeomObjID, OpenMode.ForRead), Teigha.DatabaseServices.BlockReference).Position
                                            ' The Betrachtung is opened for write only once its
                                            ' mast is known, so objects without a mast are left
                                            ' untouched.
                                            Dim pCurBefObj As Teigha.DatabaseServices.Entity = CType(getObjectByObjectID(TrActive, pVerkehrObj.GeomObjID, OpenMode.ForWrite), Teigha.DatabaseServices.Entity)

                                            Dim pScaleMatrix As Matrix3d
                                            ' Scaling about the mast keeps the mast fixed:
                                            ' factor 2 with the mast at (0,0) moves a point at
                                            ' (3,1) to (6,2) and doubles the object's size.
                                            pScaleMatrix = Matrix3d.Scaling(pPromptStatusDouble.Value, pPnt3DMast)

                                            pCurBefObj.TransformBy(pScaleMatrix)

                                        Else
                                            ' An object without a mast is reported with its handle
                                            ' in hex and skipped. The loop goes on with the
                                            ' others.
                                            TORTERIOMessaging.MessageAdd("Fehler: Betrachtung ohne Befestigung/Mast gefunden (Handle: '&h" & Hex(pVerkehrObj.GeomObjID.Handle.Value) & "')", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                        End If

                                    Case GetType(HMapVerkDB2.VerkehrObj_VZ).Name

                                        ' A VZ is scaled about its grandparent, going VZ →
                                        ' Betrachtung → mast.
                                        Dim pVerkehrObjMastSicht As HMapVerkDB2.VerkehrObj_Betrachtung = CType(DirectCast(pVerkehrObj, HMapVerkDB2.VerkehrObj_VZ).getParentObj(TrActive, pVerkehrObjects, False), HMapVerkDB2.VerkehrObj_Betrachtung)

                                        If Not pVerkehrObjMastSicht Is Nothing Then
                                            ' The mast is reached by asking the Betrachtung for
                                            ' its own parent.
                                            Dim pVerkehrObjMast As HMapVerkDB2.VerkehrObj_Mast = CType(pVerkehrObjMastSicht.getParentObj(TrActive, pVerkehrObjects, False), HMapVerkDB2.VerkehrObj_Mast)

                                            If Not pVerkehrObjMast Is Nothing Then
                                                Dim pPnt3DMast As Point3d = CType(getObjectByObjectID(TrActive, pVerkehrObjMast.GeomObjID, OpenMode.ForRead), Teigha.DatabaseServices.BlockReference).Position

                                                Dim pCurElementVZ As Teigha.DatabaseServices.Entity = CType(getObjectByObjectID(TrActive, pVerkehrObj.GeomObjID, OpenMode.ForWrite), Teigha.DatabaseServices.Entity)

                                                Dim pScaleMatrix As Matrix3d
                                                ' The VZ is scaled about the same mast as its
                                                ' Betrachtung, so the whole group keeps its shape.
                                                ' Factor 0.5 with the mast at (0,0) moves a VZ at
                                                ' (4,2) to (2,1).
                                                pScaleMatrix = Matrix3d.Scaling(pPromptStatusDouble.Value, pPnt3DMast)

                                                pCurElementVZ.TransformBy(pScaleMatrix)

                                            Else
                                                TORTERIOMessaging.MessageAdd("Fehler: Verkehrszeichen ohne Befestigung/Mast gefunden (Handle: '&h" & Hex(pVerkehrObj.GeomObjID.Handle.Value) & "')", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                            End If

                                        Else
                                            TORTERIOMessaging.MessageAdd("Fehler: Verkehrszeichen ohne Betrachtung gefunden (Handle: '&h" & Hex(pVerkehrObj.GeomObjID.Handle.Value) & "')", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                        End If

                                End Select
                            Next

                        End If

                        ' Objects reported as orphans above do not stop the commit of all the
                        ' other transforms.
                        TrActive.Commit()

                    Else
                        TORTERIOMessaging.MessageAdd("Keine Verkehrszeichen in der aktuellen Zeichnung gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    End If

                Else
                    TORTERIOMessaging.MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
        End Sub

        ''' <summary>
        ''' Reads a text file of "DB_ID;GZ" lines and appends "GZ:&lt;value&gt;" to the DB_IDSTR
        ''' attribute of every VZ with that DB_ID.
        ''' </summary>
        <CommandMethod("HMapVerkehr_SetDBIDSTR_fromGZFile", CommandFlags.Session)> Public Shared Sub HMapVerkehr_SetDBIDSTR_fromGZFile()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False
            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pLock = CurrentAcDoc.LockDocument()

                TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                If ModuleEnabled_VerkehrDB Then

                    Dim pVerkehrObjects As HMapVerkDB2.VerkehrObjects = HMapVerkDB2.VerkehrObjFunctions.getObjectsFromDWG(CurrentAcDoc, TrActive, True, False)

                    If Not pVerkehrObjects Is Nothing AndAlso pVerkehrObjects.Count > 0 Then

                        ' Spaces are allowed so a path containing blanks can be typed.
                        Dim pFilenameOp As New Bricscad.EditorInput.PromptStringOptions("Datei mit GZ angeben: ")

                        pFilenameOp.AllowSpaces = True

                        Dim pPrompStatusString As Bricscad.EditorInput.PromptResult = CurrentAcDoc.Editor.GetString(pFilenameOp)

                        If pPrompStatusString.Status = PromptStatus.OK Then

                            Dim pFilename As String = pPrompStatusString.StringResult

                            ' A missing file is logged and nothing is changed.
                            If My.Computer.FileSystem.FileExists(pFilename) Then

                                ' Lines are split at CRLF only. At least two elements are
                                ' required, so the file must contain a line break.
                                Dim pContentStrArr() As String = Split(My.Computer.FileSystem.ReadAllText(pFilename), vbCrLf)
                                If pContentStrArr.GetUpperBound(0) > 0 Then

                                    For Each pStr As String In pContentStrArr
                                        Dim pDB_ID As String = TORTERIOString.TORTERIO_StringPart(pStr, 0, ";")
                                        ' Mid is 1-based, so starting at the ID length + 2
                                        ' skips the ID and the one separator after it:
                                        ' "17;A-3" with ID "17" yields GZ "A-3". The ID is
                                        ' trimmed only afterwards, so blanks in front of it
                                        ' shift the start.
                                        Dim pGZ As String = Mid(pStr, pDB_ID.Length + 2).Trim
                                        pDB_ID = pDB_ID.Trim

                                        ' Empty lines, such as the one after a final CRLF, have no
                                        ' GZ and are skipped.
                                        If pDB_ID.Length > 0 AndAlso pGZ.Length > 0 Then

                                            ' Every VZ with this DB_ID is returned. Nothing or an
                                            ' empty array logs that no VZ was found for the line.
                                            Dim pVerkehrObjectVZs As HMapVerkDB2.VerkehrObj_Base() = pVerkehrObjects.getVerkehrObject_ByID(GetType(HMapVerkDB2.VerkehrObj_VZ), pDB_ID, False)

                                            If Not pVerkehrObjectVZs Is Nothing AndAlso pVerkehrObjectVZs.GetUpperBound(0) >= 0 Then
                                                For Each pVerkehrVZ As HMapVerkDB2.VerkehrObj_VZ In pVerkehrObjectVZs

                                                    Dim pVerkehrVZBlockRef As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrActive, pVerkehrVZ.GeomObjID, OpenMode.ForRead)

                                                    ' DB_IDSTR holds the '|'-separated entry list that
                                                    ' HMapVerkehr_SaveOldIDs also extends.
                                                    Dim pGzAttValue As String = BlockRefGetAttValue(TrActive, pVerkehrVZBlockRef.AttributeCollection, "DB_IDSTR")
                                                    Dim pGzAttValueNew As String = pGzAttValue
                                                    ' Entries in DB_IDSTR are separated by '|':
                                                    ' "OLDID:5" plus GZ "A-3" becomes "OLDID:5|GZ:A-3".
                                                    ' An entry already contained is not added again, so
                                                    ' reading the same file twice changes nothing more.
                                                    If pGzAttValue.Trim.Length > 0 Then
                                                        ' The test uses the GZ text exactly as read, so
                                                        ' "GZ:A-3" and "GZ:a-3" count as different entries.
                                                        If Not ("|" & pGzAttValueNew & "|").Contains("|GZ:" & pGZ & "|") Then
                                                            pGzAttValueNew &= "|GZ:" & pGZ
                                                        End If
                                                    Else
                                                        pGzAttValueNew = "GZ:" & pGZ
                                                    End If

                                                    ' A False result from BlockRefSetAttValue is logged
                                                    ' with the whole line, and the next VZ is processed.
                                                    If Not BlockRefSetAttValue(TrActive, pVerkehrVZBlockRef.AttributeCollection, "DB_IDSTR", pGzAttValueNew, False, False) Then
                                                        TORTERIOMessaging.MessageAdd("Die GZ-Eintragung '" & pStr & "' konnte nicht am VZ gespeichert werden", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                                    End If
                                                Next

                                                ' Several VZ sharing one DB_ID all get the GZ, and
                                                ' the duplicate is then reported.
                                                If pVerkehrObjectVZs.GetUpperBound(0) > 0 Then
                                                    TORTERIOMessaging.MessageAdd("Für die DB_ID '" & pDB_ID & "' gibt es mehrfache VZ", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                                End If

                                            Else
                                                TORTERIOMessaging.MessageAdd("Für die GZ-Eintragung '" & pStr & "' konnte kein VZ gefunden werden", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                            End If

                                        End If
                                    Next

                                    ' One commit covers all lines; lines without an ID or a GZ
                                    ' are skipped silently.
                                    TrActive.Commit()
                                Else
                                    ' A file without any line break is rejected before any of its
                                    ' lines is processed.
                                    TORTERIOMessaging.MessageAdd("Fehler beim Einlesen der Datei, keine Datenzeilen, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                End If

                            Else
                                TORTERIOMessaging.MessageAdd("Angegebene Datei existiert nicht, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                            End If

                        End If

                    Else
                        TORTERIOMessaging.MessageAdd("Keine Verkehrszeichen gewählt, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    End If

                Else
                    TORTERIOMessaging.MessageAdd("Keine Verkehrszeichen in der aktuellen Zeichnung gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
        End Sub

        ''' <summary>
        ''' Keeps the current DB_ID of every VZ as "OLDID:&lt;id&gt;" inside DB_IDSTR, once
        ''' only. If DB_IDSTR already holds an OLDID entry in any case, it is left alone, so a
        ''' rerun never overwrites the first saved ID. ResetVzIDs and
        ''' HMapVerkehr_delMastObjsThatExistsInDB empty DB_ID, so the old value survives only if
        ''' it was saved here first.
        ''' </summary>
        <CommandMethod("HMapVerkehr_SaveOldIDs", CommandFlags.Session)> Public Shared Sub HMapVerkehr_SaveOldIDs()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing
            Dim isChanged As Boolean

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False
            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pLock = CurrentAcDoc.LockDocument()

                TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                If ModuleEnabled_VerkehrDB Then

                    Dim pVerkehrObjects As HMapVerkDB2.VerkehrObjects = HMapVerkDB2.VerkehrObjFunctions.getObjectsFromDWG(CurrentAcDoc, TrActive, True, False)
                    If Not pVerkehrObjects Is Nothing AndAlso pVerkehrObjects.Count > 0 Then

                        For Each pVerkehrObj As HMapVerkDB2.VerkehrObj_Base In pVerkehrObjects.VerkehrObjArr

                            ' An exact type test, so subclasses of VerkehrObj_VZ are skipped.
                            If pVerkehrObj.GetType.Equals(GetType(HMapVerkDB2.VerkehrObj_VZ)) Then

                                Dim pVerkehrObjVZBlockRef As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrActive, pVerkehrObj.GeomObjID, OpenMode.ForRead)

                                ' Both values are trimmed. An empty DB_ID still yields the entry
                                ' "OLDID:" with nothing after it.
                                Dim pVzDB_ID As String = BlockRefGetAttValue(TrActive, pVerkehrObjVZBlockRef.AttributeCollection, "DB_ID").Trim
                                Dim pVzDB_IDSTR As String = BlockRefGetAttValue(TrActive, pVerkehrObjVZBlockRef.AttributeCollection, "DB_IDSTR").Trim

                                Dim pVzDB_IDSTR_Upd As String = pVzDB_IDSTR
                                isChanged = False

                                ' An empty DB_IDSTR becomes "OLDID:42"; otherwise the entry is
                                ' appended, giving "GZ:A-3|OLDID:42".
                                If pVzDB_IDSTR_Upd.Trim.Length = 0 Then
                                    pVzDB_IDSTR_Upd = "OLDID:" & pVzDB_ID

                                    isChanged = True
                                Else
                                    ' A case-insensitive search anywhere in the text, so a value
                                    ' containing "oldid:" in any case counts as already saved.
                                    If Not pVzDB_IDSTR_Upd.ToUpper.Contains("OLDID:") Then
                                        pVzDB_IDSTR_Upd &= "|OLDID:" & pVzDB_ID
                                        isChanged = True
                                    End If
                                End If

                                If isChanged Then
                                    If Not BlockRefSetAttValue(TrActive, pVerkehrObjVZBlockRef.AttributeCollection, "DB_IDSTR", pVzDB_IDSTR_Upd, False, False) Then
                                        TORTERIOMessaging.MessageAdd("Die OLDID-Eintragung '" & pVzDB_ID & "' konnte nicht am VZ gespeichert werden", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SaveOldIDs", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                    End If
                                End If

                            End If

                        Next

                        ' Committed whenever traffic objects exist. With none, nothing is logged
                        ' and the Finally discards the empty transaction.
                        TrActive.Commit()
                    End If

                Else
                    TORTERIOMessaging.MessageAdd("Keine Verkehrszeichen in der aktuellen Zeichnung gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SaveOldIDs", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_SaveOldIDs", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
        End Sub

        ''' <summary>
        ''' Empties MAST_ID, MASTSICHT_ID and DB_ID on every attributed block reference in model
        ''' space, not only on traffic objects.
        ''' </summary>
        <CommandMethod("HMapVerkehr_ResetVzIDs", CommandFlags.Session)> Public Shared Sub HMapVerkehr_ResetVzIDs()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False
            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pLock = CurrentAcDoc.LockDocument()

                TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                ' Model space is opened for read, and each attribute is upgraded to write on its
                ' own when it is emptied.
                Dim ModSp As BlockTableRecord = getModelSpace(TrActive, CurrentAcDoc.Database, OpenMode.ForRead)
                ' Counts emptied attributes, not blocks.
                Dim pIntBlockRefChanged As Integer = 0

                Dim BlRefObjID As ObjectId
                For Each BlRefObjID In ModSp

                    If BlRefObjID.IsValid AndAlso BlRefObjID.IsErased = False AndAlso BlRefObjID.ObjectClass.DxfName = "INSERT" Then

                        ' The DXF test above ensures the cast gives a block reference.
                        Dim pBlockRef As BlockReference = TryCast(TrActive.GetObject(BlRefObjID, OpenMode.ForRead), BlockReference)

                        If Not pBlockRef.AttributeCollection Is Nothing AndAlso pBlockRef.AttributeCollection.Count > 0 Then

                            Dim BlAttRefObjID As ObjectId
                            For Each BlAttRefObjID In pBlockRef.AttributeCollection
                                If BlAttRefObjID.IsValid AndAlso BlAttRefObjID.IsErased = False Then
                                    Dim pAttRef As AttributeReference = TryCast(TrActive.GetObject(BlAttRefObjID, OpenMode.ForRead), AttributeReference)

                                    ' The tag test is case-insensitive. The three ID tags are
                                    ' emptied on any block, whatever its name.
                                    Select Case pAttRef.Tag.ToUpper
                                        Case "MAST_ID"
                                            Dim pAttRefOpenForWrite As AttributeReference = pAttRef
                                            ' UpgradeOpen switches the attribute already opened
                                            ' for read to write within the same transaction.
                                            pAttRefOpenForWrite.UpgradeOpen()
                                            pAttRefOpenForWrite.TextString = ""
                                            pIntBlockRefChanged += 1
                                        Case "MASTSICHT_ID"
                                            Dim pAttRefOpenForWrite As AttributeReference = pAttRef

                                            pAttRefOpenForWrite.UpgradeOpen()

                                            pAttRefOpenForWrite.TextString = ""
                                            pIntBlockRefChanged += 1
                                        Case "DB_ID"
                                            Dim pAttRefOpenForWrite As AttributeReference = pAttRef

                                            pAttRefOpenForWrite.UpgradeOpen()

                                            pAttRefOpenForWrite.TextString = ""
                                            pIntBlockRefChanged += 1
                                    End Select

                                    ' The progress line starts with vbCr so it overwrites
                                    ' itself. It is printed whenever the count is a multiple
                                    ' of 100.
                                    If pIntBlockRefChanged Mod 100 = 0 Then
                                        CurrentAcDoc.Editor.WriteMessage(vbCr & pIntBlockRefChanged.ToString & " modified    ")
                                    End If
                                End If

                            Next

                        End If
                    End If

                Next

                ' One commit covers the whole drawing, so an exception anywhere leaves every ID in
                ' place.
                TrActive.Commit()
            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Fehler beim Zurücksetzen der IDs", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ResetVzIDs", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If

                ' Events are restored and focus returned in the Finally, so this also happens
                ' after an error.
                AcadDocHandler.EnableEvents = blnOriginalResetEventHandling

                TORTERIOAcConn.AcSetFocus()
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

        End Sub

        <CommandMethod("HMapVerkehr_getObjectsFromDWG", CommandFlags.Session)> Public Shared Sub HMapVerkehr_getObjectsFromDWG()

            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False
            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pLock = CurrentAcDoc.LockDocument()

                TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                ' Calls getObjectsFromDWG with the last flag True, where the other commands pass
                ' False.
                If ModuleEnabled_VerkehrDB Then

                    ' The transaction is never committed, so any change made through it is
                    ' rolled back on Dispose.
                    Dim pVerkehrObjects As HMapVerkDB2.VerkehrObjects = HMapVerkDB2.VerkehrObjFunctions.getObjectsFromDWG(CurrentAcDoc, TrActive, True, True)

                Else
                    TORTERIOMessaging.MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_getObjectsFromDWG", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_getObjectsFromDWG", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
        End Sub

        ''' <summary>
        ''' Deletes mast blocks that exist in the database at the same spot with the same ID. It
        ''' also deletes every traffic object whose mast reference attribute points at such a
        ''' mast, then empties the ID attributes of all blocks.
        ''' </summary>
        <CommandMethod("HMapVerkehr_delMastObjsThatExistsInDB", CommandFlags.Session)> Public Shared Sub HMapVerkehr_delMastObjsThatExistsInDB()

            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False
            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pLock = CurrentAcDoc.LockDocument()

                TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                ' Opened for write because the mismatch texts are appended to model space
                ' below.
                Dim ModSp As BlockTableRecord = getModelSpace(TrActive, CurrentAcDoc.Database, OpenMode.ForWrite)

                If ModuleEnabled_VerkehrDB Then

                    ' Alle Masten aus der Datenbank holen
                    Dim pDataViewVerkehrsZeichen As System.Data.DataTable = HMapVerkDB2.DBConn.getFromDB_MAST(Nothing, False)
                    ' Nothing below runs when the database returns no mast rows; that case logs
                    ' "no mast blocks found".
                    If Not pDataViewVerkehrsZeichen Is Nothing AndAlso pDataViewVerkehrsZeichen.Rows.Count > 0 Then

                        ' 1. Alle Masten selektieren
                        Dim pFilterMaste As SelectionFilter = New SelectionFilter(
                            {New Teigha.DatabaseServices.TypedValue(0, "INSERT"), New Teigha.DatabaseServices.TypedValue(2, "AL_AL_Mast_allgemein")})

                        ' The filter DXF 0 = INSERT and 2 = block name picks every reference of
                        ' the mast block. Without a space filter, references in all layouts are
                        ' included.
                        Dim pPromptSelResultMasten As PromptSelectionResult = CurrentAcDoc.Editor.SelectAll(pFilterMaste)
                        If Not pPromptSelResultMasten Is Nothing AndAlso pPromptSelResultMasten.Status = PromptStatus.OK AndAlso pPromptSelResultMasten.Value.GetObjectIds().Length > 0 Then

                            ' Masts to delete are collected first and erased only after the
                            ' objects that depend on them.
                            Dim pDbObjectCollToDeleteMasten As New Teigha.DatabaseServices.DBObjectCollection

                            For Each pObjId As ObjectId In pPromptSelResultMasten.Value.GetObjectIds()

                                If pObjId.IsValid AndAlso pObjId.IsErased = False Then
                                    Dim pBlockRef As BlockReference = getObjectByObjectID(TrActive, pObjId, OpenMode.ForRead)
                                    Dim pBlockRef_Position As Point3d = pBlockRef.Position

                                    Dim pVerkehrObjMastIdAtt As String = BlockRefGetAttValue(TrActive, pBlockRef.AttributeCollection, "MAST_ID")

                                    ' The same tolerance applies to X and Y.
                                    Dim Tolerance As Double = 0.1

                                    Dim FilterString As String = ""
                                    ' This is a box of ±0.1 units around the mast in X and Y.
                                    ' A mast at (1000.00, 2000.00) matches rows with X in
                                    ' 999.9..1000.1 and Y in 1999.9..2000.1. DataTable.Select
                                    ' expects '.' as decimal separator, and Double.ToString
                                    ' follows the current culture, so this relies on a culture
                                    ' that writes '.'.
                                    FilterString = "(     (VS_Geom2D_X >= " & (pBlockRef_Position.X - Tolerance).ToString & ")"
                                    FilterString &= " AND (VS_Geom2D_Y >= " & (pBlockRef_Position.Y - Tolerance).ToString & ")"
                                    FilterString &= " AND (VS_Geom2D_X <= " & (pBlockRef_Position.X + Tolerance).ToString & ")"
                                    FilterString &= " AND (VS_Geom2D_Y <= " & (pBlockRef_Position.Y + Tolerance).ToString & "))"

                                    ' Masten aus der Datenbank an dieser Position
                                    Dim pFound As System.Data.DataRow() = pDataViewVerkehrsZeichen.Select(FilterString)

                                    ' Rows are compared in the order Select returns them.
                                    If Not pFound Is Nothing AndAlso pFound.GetLength(0) > 0 Then
                                        For Each pFoundMast As System.Data.DataRow In pFound
                                            ' A matching VS_ID (case-insensitive) queues the
                                            ' mast and stops the comparison for it. Each
                                            ' non-matching row met before that leaves a text of
                                            ' height 1 on layer 0 at the mast, showing both IDs.
                                            If pFoundMast("VS_ID").ToString.ToUpper = pVerkehrObjMastIdAtt.ToUpper Then

                                                ' The open reference object is kept, so its position
                                                ' can still be read in the dependent pass.
                                                pDbObjectCollToDeleteMasten.Add(pBlockRef)

                                                Exit For
                                            Else
                                                Debug.Print("Datenbank: " & pFoundMast("VS_ID").ToString & " / AutoCAD: " & pVerkehrObjMastIdAtt)

                                                ' The mismatch text is a plain DBText in model space
                                                ' and is committed with the first transaction.
                                                Dim pText As New Teigha.DatabaseServices.DBText
                                                pText.SetDatabaseDefaults()

                                                pText.TextString = "Datenbank: " & pFoundMast("VS_ID").ToString & " / AutoCAD: " & pVerkehrObjMastIdAtt
                                                pText.Height = 1

                                                pText.Layer = "0"

                                                pText.Position = pBlockRef_Position

                                                ModSp.AppendEntity(pText)
                                                TrActive.AddNewlyCreatedDBObject(pText, True)
                                            End If

                                        Next

                                    End If

                                End If
                            Next

                            If Not pDbObjectCollToDeleteMasten Is Nothing AndAlso pDbObjectCollToDeleteMasten.Count > 0 Then

                                Dim pObjectsForDeletion_BBs As New Teigha.DatabaseServices.DBObjectCollection()

                                ' alle Verkehrsobjekte (Blöcke) sammeln
                                Dim pVerkehrObjects As HMapVerkDB2.VerkehrObjects = HMapVerkDB2.VerkehrObjFunctions.getObjectsFromDWG(CurrentAcDoc, TrActive, False, False)
                                For Each pVerkehrObj As HMapVerkDB2.VerkehrObj_Base In pVerkehrObjects.VerkehrObjArr
                                    If pVerkehrObj.GeomObjID.IsValid AndAlso pVerkehrObj.GeomObjID.IsErased = False Then
                                        ' Only block references are collected, because the next
                                        ' loop treats every entry as one.
                                        If pVerkehrObj.GeomObjID.ObjectClass.DxfName = "INSERT" Then
                                            pObjectsForDeletion_BBs.Add(getObjectByObjectID(TrActive, pVerkehrObj.GeomObjID, OpenMode.ForRead))
                                        End If
                                    End If
                                Next

                                ' Objekte löschen, deren Mast-Verweis auf einen zu löschenden Mast zeigt
                                For Each pBBRef As Teigha.DatabaseServices.BlockReference In pObjectsForDeletion_BBs
                                    ' Objects without a mast reference attribute are never erased.
                                    Dim pAttRefMast As AttributeReference = BlockRefGetAttRefLike(TrActive, pBBRef.AttributeCollection, "$BlInsLine_MAST;*", OpenMode.ForRead)
                                    If Not pAttRefMast Is Nothing Then
                                        Dim pAttRefMastPosition As Point3d = pAttRefMast.Position
                                        Dim pMastFound As Boolean = False

                                        For Each pDBobjmast As Teigha.DatabaseServices.BlockReference In pDbObjectCollToDeleteMasten
                                            If Not pDBobjmast Is Nothing AndAlso pDBobjmast.ObjectId.IsValid AndAlso pDBobjmast.ObjectId.IsErased = False Then
                                                ' ResetVerweisAttByID puts a dependent object's mast
                                                ' reference attribute on the mast's insertion point.
                                                ' A distance of at most 0.01 therefore counts as
                                                ' pointing at this mast.
                                                If pDBobjmast.Position.DistanceTo(pAttRefMastPosition) <= 0.01 Then
                                                    pMastFound = True
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                        If pMastFound Then
                                            ' Erased through a write reopen in the same
                                            ' transaction.
                                            getObjectByObjectID(TrActive, pBBRef.ObjectId, OpenMode.ForWrite).Erase()
                                            pMastFound = False
                                        End If
                                    End If
                                Next

                                ' Masten löschen
                                For Each pDBobjmast As Teigha.DatabaseServices.BlockReference In pDbObjectCollToDeleteMasten
                                    ' Masts are erased only after the dependent pass above.
                                    ' That pass skips masts that are already erased, so
                                    ' erasing them first would leave no dependent object to
                                    ' match.
                                    getObjectByObjectID(TrActive, pDBobjmast.ObjectId, OpenMode.ForWrite).Erase()
                                Next

                            End If

                        End If

                        ' The first transaction is committed here even when no mast matched.
                        ' Whenever the database returned at least one mast row, the ID reset
                        ' below still runs in a fresh transaction.
                        TrActive.Commit()
                        ' The first transaction is disposed and the variable cleared before the
                        ' second one starts, so the Finally never disposes it twice.
                        TrActive.Dispose()
                        TrActive = Nothing

                        ' IDs zurücksetzen
                        Dim pYesNo As Boolean = False

                        ' The ID reset runs in its own transaction, so leaving it uncommitted does
                        ' not undo the deletions.
                        TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                        Dim pFilterAllBlocks As SelectionFilter = New SelectionFilter(
                                    {New Teigha.DatabaseServices.TypedValue(0, "INSERT")})

                        ' This selection covers every INSERT in the drawing, in all layouts.
                        Dim pPromptSelAllBlocks As PromptSelectionResult = CurrentAcDoc.Editor.SelectAll(pFilterAllBlocks)

                        If Not pPromptSelAllBlocks Is Nothing AndAlso pPromptSelAllBlocks.Status = PromptStatus.OK AndAlso pPromptSelAllBlocks.Value.GetObjectIds().Length > 0 Then

                            ' Every block reference in the drawing is handled here, not only
                            ' traffic objects. Any attribute tagged DB_ID, MAST_ID or
                            ' MASTSICHT_ID is emptied.
                            For Each pObjId As ObjectId In pPromptSelAllBlocks.Value.GetObjectIds()
                                If pObjId.IsValid AndAlso pObjId.IsErased = False Then
                                    Dim pBlockRef As BlockReference = getObjectByObjectID(TrActive, pObjId, OpenMode.ForRead)

                                    ' Mast-bezogene Attributwerte der Verkehrsobjekte leeren
                                    If Not pBlockRef.AttributeCollection Is Nothing Then

                                        Dim AttRefObjID As ObjectId
                                        For Each AttRefObjID In pBlockRef.AttributeCollection
                                            Dim pAttRef As AttributeReference = getObjectByObjectID(TrActive, AttRefObjID, OpenMode.ForRead)

                                            Select Case pAttRef.Tag.ToUpper

                                                Case "DB_ID", "MAST_ID", "MASTSICHT_ID"

                                                    ' Reopened for write only for the three ID tags.
                                                    Dim pAttRefOpenWrite As AttributeReference = getObjectByObjectID(TrActive, AttRefObjID, OpenMode.ForWrite)

                                                    pAttRefOpenWrite.TextString = ""

                                                    pYesNo = True

                                            End Select
                                        Next

                                    End If
                                End If
                            Next
                        End If

                        ' Commits only if at least one such attribute was found; otherwise the
                        ' Finally disposes the transaction unchanged.
                        If pYesNo Then
                            TrActive.Commit()
                        End If

                    Else
                        TORTERIOMessaging.MessageAdd("Keine MastBlöcke gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    End If

                Else
                    TORTERIOMessaging.MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
        End Sub

        <CommandMethod("HMapVerkehr_VZQueryFromDB2", CommandFlags.Session)> Public Shared Sub HMapVerkehr_VZQueryFromDB2()

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False
            Try

                ' Errors from the query are logged but not shown, since this command takes no
                ' LastMLogID.
                AppGlobal.HMapVerkDB2_VZQueryFromDB()

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
            End Try

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
        End Sub

        <CommandMethod("HMapVerkehr_findParkFlaechen", CommandFlags.Session)> Public Shared Sub HMapVerkehr_findParkFlaechen()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False
            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pLock = CurrentAcDoc.LockDocument()

                TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                Dim pFzgName As String = ""

                Dim pPromptStatus As Bricscad.EditorInput.PromptResult = CurrentAcDoc.Editor.GetString(vbCrLf & "Vorgabe FzgName: ")
                If pPromptStatus.Status = PromptStatus.OK Then
                    ' Cancelling the prompt keeps an empty vehicle name, and the search still
                    ' runs.
                    pFzgName = pPromptStatus.StringResult
                End If

                ' The same text is used as the attribute tag in
                ' HMapVerkehr_ParkplatzZahlBeschriftung.
                Dim pCollectAllInPreferenceLayer As String = "FzgAnzahl"

                ' Commits only when the search reports success.
                If HMapObjects_ParkFlaechen.HMapVerkehr_findParkFlaechen(CurrentAcDoc, TrActive, pFzgName, pCollectAllInPreferenceLayer) Then
                    TrActive.Commit()
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
        End Sub

        <CommandMethod("HMapVerkehr_ParkplatzZahlBeschriftung", CommandFlags.Session)> Public Shared Sub HMapVerkehr_ParkplatzZahlBeschriftung()
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False
            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pLock = CurrentAcDoc.LockDocument()

                TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                Dim pAttTag_inPolygon As String = "FzgAnzahl"

                ' getFlaechen collects the areas. Each valid area then gets its HMap data assigned
                ' within this transaction.
                Dim pPolyArrayList As List(Of HMapObjects_ParkFlaechen.ParkFlaecheItem) = HMapObjects_ParkFlaechen.ParkFlaecheItem.getFlaechen(CurrentAcDoc, TrActive)

                Dim pCountInvalid As Integer = 0

                If Not pPolyArrayList Is Nothing AndAlso pPolyArrayList.Count > 0 Then

                    For Each pPolyItem As HMapObjects_ParkFlaechen.ParkFlaecheItem In pPolyArrayList
                        If pPolyItem.isValid() Then
                            If Not pPolyItem.assignHMapInfos(CurrentAcDoc, TrActive, "", pAttTag_inPolygon) Then
                            End If

                        Else
                            ' Areas that fail isValid are only counted, for the debug output.
                            pCountInvalid = pCountInvalid + 1
                        End If
                    Next
                    ' The count of invalid areas is written only to the debug output.
                    Debug.Print(pCountInvalid.ToString & " fehlerhafte Flächen aus gesamt " & pPolyArrayList.Count.ToString)
                    ' Committed whenever areas were found, whatever the results of single
                    ' assignments.
                    TrActive.Commit()
                Else

                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
        End Sub

        <CommandMethod("HMapVerkehr_ParkflaechenAnzahlPerRegion", CommandFlags.UsePickSet Or CommandFlags.NoPaperSpace Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapVerkehr_ParkflaechenAnzahlPerRegion()
            ' For each selected counter block, its curves mark the areas to count in. Each
            ' attribute whose tag carries "=COUNT;" receives the number of matching block
            ' references in the area. No document lock is taken because a command without
            ' CommandFlags.Session runs in document context, where the host locks the
            ' document.
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

                Dim pPromptSSOpt As New Bricscad.EditorInput.PromptSelectionOptions
                ' Duplicates are not allowed, so a counter block picked twice is processed once.
                pPromptSSOpt.AllowDuplicates = False
                pPromptSSOpt.MessageForAdding = "Zählerblöcke selektieren: "
                pPromptSSOpt.MessageForRemoval = "Zählerblöcke deselektieren: "
                ' Objects on locked layers and paper space viewports cannot be picked.
                pPromptSSOpt.RejectObjectsOnLockedLayers = True
                pPromptSSOpt.RejectPaperspaceViewport = True

                ' nur Blöcke im Modellbereich
                Dim pFilter As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter({New Teigha.DatabaseServices.TypedValue(410, "Model"),
                                                                                                                New Teigha.DatabaseServices.TypedValue(0, "INSERT")
                                                                                                               })

                ' The filter allows only block references in model space.
                Dim pPromptSelResult As PromptSelectionResult = CurrentAcDoc.Editor.GetSelection(pPromptSSOpt, pFilter)
                If Not pPromptSelResult Is Nothing AndAlso pPromptSelResult.Status = PromptStatus.OK AndAlso pPromptSelResult.Value IsNot Nothing AndAlso pPromptSelResult.Value.GetObjectIds.Length > 0 Then

                    Dim pSelectionsObjects As ObjectId() = pPromptSelResult.Value.GetObjectIds()

                    ' Each selected counter block is evaluated on its own, so one failing block
                    ' does not stop the others.
                    For i As Integer = 0 To pSelectionsObjects.Length - 1
                        Dim ObjId As ObjectId = pSelectionsObjects(i)
                        If ObjId.IsValid AndAlso ObjId.IsErased = False Then

                            ' The transaction is started only on the first valid object, so a
                            ' selection with no valid object leaves nothing to commit; the
                            ' commit below checks for this.
                            If TrActive Is Nothing Then
                                TrActive = CurrentAcDoc.Database.TransactionManager.StartTransaction
                            End If

                            ' TryCast gives Nothing for anything that is not a block reference,
                            ' and such objects are skipped.
                            Dim pBlockRef As BlockReference = TryCast(TrActive.GetObject(ObjId, OpenMode.ForRead), BlockReference)

                            If Not pBlockRef Is Nothing Then

                                ' Blocks without attributes have nowhere to write a count and are
                                ' skipped.
                                If Not pBlockRef.AttributeCollection Is Nothing AndAlso pBlockRef.AttributeCollection.Count > 0 Then

                                    Dim pDBObjectCollection As New Teigha.DatabaseServices.DBObjectCollection

                                    Try
                                        ' Explode returns copies in memory only; they are
                                        ' never added to the database.
                                        pBlockRef.Explode(pDBObjectCollection)

                                        If pDBObjectCollection.Count > 0 Then
                                            ' Runs backwards so that RemoveAt does not shift
                                            ' entries still to be visited. Everything that is
                                            ' not a Curve is disposed and dropped, and the
                                            ' remaining curves are the area boundaries.
                                            For i2 As Integer = pDBObjectCollection.Count - 1 To 0 Step -1
                                                ' nur Kurven (Bereichsgrenzen) behalten
                                                If TryCast(pDBObjectCollection.Item(i2), Curve) Is Nothing Then
                                                    pDBObjectCollection.Item(i2).Dispose()
                                                    pDBObjectCollection.RemoveAt(i2)
                                                End If

                                            Next
                                        End If

                                        ' A block whose content has no curve is reported as a
                                        ' warning and not evaluated.
                                        If pDBObjectCollection.Count > 0 Then

                                            Dim pAttributeRef_ObjectId As ObjectId
                                            For Each pAttributeRef_ObjectId In pBlockRef.AttributeCollection
                                                If pAttributeRef_ObjectId.IsValid AndAlso pAttributeRef_ObjectId.IsErased = False Then
                                                    Dim pAttRef As AttributeReference = TryCast(TrActive.GetObject(pAttributeRef_ObjectId, OpenMode.ForRead), AttributeReference)
                                                    ' Zählattribut: Tag enthält "=COUNT;" gefolgt von Layer;Tag;Filter...
                                                    If pAttRef.Tag.Replace(" ", "").ToUpper.Contains("=COUNT;") Then
                                                        ' IndexOf is 0-based and Mid is 1-based, hence the
                                                        ' +1. For tag "N=COUNT;PARK;FZG", IndexOf gives 1
                                                        ' and Mid starts at 9, returning "PARK;FZG".
                                                        Dim pParamStr As String = Mid(pAttRef.Tag.ToString, pAttRef.Tag.ToUpper.IndexOf("=COUNT;") + "=COUNT;".Length + 1)

                                                        ' The fields after "=COUNT;" are the layer, the tag,
                                                        ' then pairs of filter attribute name and value.
                                                        ' Fewer than two fields throws, and the inner catch
                                                        ' reports that as an explode error for this block.
                                                        Dim pParamArr() As String = pParamStr.Split(";"c)

                                                        ' Layer, Tag
                                                        Dim pLayerName As String = pParamArr(0)
                                                        Dim pTag As String = pParamArr(1)

                                                        Dim pFilterAttributes() As String = {}

                                                        ' Pairs become "name;value" with the value trimmed.
                                                        ' "PARK;FZG;TYP;PKW" gives the filter list
                                                        ' {"TYP;PKW"}, and a trailing name without a value
                                                        ' gives "TYP;".
                                                        For i3 As Integer = 2 To pParamArr.GetUpperBound(0) Step 2
                                                            ' The array grows by one entry per name/value pair.
                                                            ' For "L;T;A;1;B;2" the loop runs for i3 = 2 and 4
                                                            ' and gives {"A;1", "B;2"}.
                                                            ReDim Preserve pFilterAttributes(pFilterAttributes.GetUpperBound(0) + 1)
                                                            pFilterAttributes(pFilterAttributes.GetUpperBound(0)) = pParamArr(i3) & ";"

                                                            If pParamArr.GetUpperBound(0) >= i3 + 1 Then
                                                                pFilterAttributes(pFilterAttributes.GetUpperBound(0)) &= pParamArr(i3 + 1).Trim
                                                            End If
                                                        Next

                                                        ' Upgraded once before counting, so the attribute
                                                        ' stays writable for all boundaries.
                                                        If Not pAttRef.IsWriteEnabled Then
                                                            pAttRef.UpgradeOpen()
                                                        End If

                                                        Dim pCountTotal As Integer = 0
                                                        For Each pItem2 As Curve In pDBObjectCollection

                                                            ' The hits of each boundary are added without
                                                            ' removing duplicates between boundaries.
                                                            Dim ObjSel As ObjectIdCollection = TORTERIOAcSelect.selectBlockRefsByArea(CurrentAcDoc, TrActive, pItem2, pTag, pLayerName, pFilterAttributes)
                                                            ' The attribute definition is read again for each
                                                            ' curve, and its default text becomes the prefix of
                                                            ' the written value.
                                                            Dim pFindAttributeDefinition As AttributeDefinition = BlockRefGetAttDef(TrActive, pBlockRef.ObjectId, pAttRef.Tag, OpenMode.ForRead)

                                                            If ObjSel Is Nothing Then
                                                                ' The attribute definition's default text is kept as
                                                                ' a prefix: with default "Anzahl: " and 12 hits the
                                                                ' attribute reads "Anzahl: 12". A selection result
                                                                ' of Nothing counts as 0.
                                                                pAttRef.TextString = pFindAttributeDefinition.TextString & pCountTotal.ToString
                                                            Else
                                                                ' After two boundaries with 5 and 7 hits, the
                                                                ' attribute holds the prefix followed by 12. The
                                                                ' text is rewritten after each curve, so the last
                                                                ' write holds the full total.
                                                                pCountTotal += ObjSel.Count
                                                                pAttRef.TextString = pFindAttributeDefinition.TextString & pCountTotal.ToString
                                                            End If

                                                        Next

                                                    End If
                                                End If
                                            Next

                                        Else
                                            TORTERIOMessaging.MessageAdd("Keine Region in Block enthalten (Handle: " & Hex(pBlockRef.Handle.Value) & "), Element nicht ausgewertet!", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ParkflaechenAnzahlPerRegion", Nothing, TORTERIOMessaging.MsgTypes.Wrn, False, Nothing)
                                        End If

                                    Catch exTORTERIO As System.Exception
                                        ' Any error for this block, including a count tag with
                                        ' fewer than two fields after "=COUNT;", is reported as an
                                        ' explode failure. The other selected blocks are still
                                        ' processed.
                                        TORTERIOMessaging.MessageAdd("Fehler bei _EXPLODE von Block Handle: " & Hex(pBlockRef.Handle.Value) & ", Element nicht ausgewertet!", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ParkflaechenAnzahlPerRegion", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                    End Try

                                End If

                            End If

                        End If

                    Next

                    If Not TrActive Is Nothing Then
                        TrActive.Commit()
                    End If
                Else
                    TORTERIOMessaging.MessageAdd("Keine Blöcke für Zählung selektiert. Funktion abgebrochen!", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ParkflaechenAnzahlPerRegion", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Error", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ParkflaechenAnzahlPerRegion", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

        End Sub

        <CommandMethod("TORTERIODwgQuery", CommandFlags.Session)> Public Shared Sub TORTERIODwgQuery()

            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

            Dim CurrentAcDoc As Document = Nothing
            Dim pLock As DocumentLock = Nothing
            Dim TrActive As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents
            ' Events deaktivieren, weil diese die im Programm gesetzten Strichstärken nachrechnen
            AcadDocHandler.EnableEvents = False
            Try
                CurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

                Dim pTORTERIODwgQuery As TORTERIO.TORTERIOAcadConn.TORTERIODwgQuery = New TORTERIO.TORTERIOAcadConn.TORTERIODwgQuery

                ' showDialog returns the number of objects queried, which is echoed on the command
                ' line.
                Dim pIntObjectCount As Integer = pTORTERIODwgQuery.showDialog(CurrentAcDoc, "", "", True, False, False, False)
                TORTERIOAcConn.AcSendMessage(vbCrLf & pIntObjectCount.ToString & " Objekte abgefragt", True, False, True)
                ' Finalized only after a normal run; on an exception this line is skipped.
                pTORTERIODwgQuery.myFinalize()
                pTORTERIODwgQuery = Nothing

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.TORTERIODwgQuery", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pLock Is Nothing Then
                    pLock.Dispose()
                    pLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

            AcadDocHandler.EnableEvents = blnOriginalResetEventHandling

        End Sub

        <CommandMethod("HMap_GstEigentuemer")> Public Shared Sub HMap_GstEigentuemer()
            Dim lastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

            ' There is no Try here, so an exception escaping AppGlobal.HMap_GstEigentuemer goes
            ' straight to the host.
            AppGlobal.HMap_GstEigentuemer()

            If lastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(lastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If
        End Sub

        <CommandMethod("HMap_DgmRaster_Create", CommandFlags.NoPaperSpace Or CommandFlags.NoBlockEditor)> Public Shared Sub HMap_DgmRaster_Create()

            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

            ' Differs from HMap_DgmRaster_CreateTM only in the Boolean passed to
            ' createDgmByPoints3.
            AppGlobal.createDgmByPoints3(False)

            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) > LastMLogID Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If
        End Sub

        <CommandMethod("HMap_DgmRaster_CreateTM", CommandFlags.NoPaperSpace Or CommandFlags.NoBlockEditor)> Public Shared Sub HMap_DgmRaster_CreateTM()

            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

            AppGlobal.createDgmByPoints3(True)

            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) > LastMLogID Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If
        End Sub

        <CommandMethod("XXX_unused_testAnnoInfo")> Public Shared Sub testAnnoInfo()

            Dim CurrentAcDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

            Dim pDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing

            Dim trActive As Teigha.DatabaseServices.Transaction = Nothing

            ' The entity is picked before any transaction starts, and Esc ends the command.
            Dim pEntResult As Bricscad.EditorInput.PromptEntityResult = CurrentAcDoc.Editor.GetEntity("Select Entity: ")
            If Not pEntResult Is Nothing AndAlso pEntResult.Status = Bricscad.EditorInput.PromptStatus.OK Then

                Dim pObjectId As Teigha.DatabaseServices.ObjectId = pEntResult.ObjectId

                Try
                    trActive = CurrentAcDoc.TransactionManager.StartTransaction

                    Dim dbObj As Teigha.DatabaseServices.DBObject = trActive.GetObject(pObjectId, Teigha.DatabaseServices.OpenMode.ForRead)

                    ' Wraps the picked object for the two scale entries set below.
                    Dim pAnnoInfo As New F_HMapScaleListEdit.HMapObjAnnotationInfo(trActive, dbObj)
                    Dim pAnnoScale1 As String = "1:1000"
                    Dim pPoint_pAnnoScale1 As New Teigha.Geometry.Point3d(100, 100, 0)
                    Dim pAnnoScale2 As String = "1:500"
                    Dim pPoint_pAnnoScale2 As New Teigha.Geometry.Point3d(120, 120, 0)

                    Dim pScale3d As New Teigha.Geometry.Scale3d(1, 1, 1)
                    Dim pRotation As Double = 0

                    ' Both entries use fixed test values: scales 1:1000 and 1:500 at points
                    ' (100,100) and (120,120), unit scale and no rotation.
                    pAnnoInfo.setInfoByScale(trActive, pAnnoScale1, pPoint_pAnnoScale1, pScale3d, pRotation, True)

                    pAnnoInfo.setInfoByScale(trActive, pAnnoScale2, pPoint_pAnnoScale2, pScale3d, pRotation, True)

                    trActive.Commit()

                Catch

                Finally
                    If Not trActive Is Nothing Then
                        trActive.Dispose()
                        trActive = Nothing
                    End If
                    If Not pDocLock Is Nothing Then
                        pDocLock.Dispose()
                        pDocLock = Nothing
                    End If
                End Try
            End If

        End Sub

        <CommandMethod("XXX_unused_testSplineLength")> Public Shared Sub XXX_unused_testSplineLength()

            Dim CurrentAcDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

            Dim pDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing

            Dim trActive As Teigha.DatabaseServices.Transaction = Nothing

            Dim pEntResult As Bricscad.EditorInput.PromptEntityResult = CurrentAcDoc.Editor.GetEntity("Select Entity: ")
            If Not pEntResult Is Nothing AndAlso pEntResult.Status = Bricscad.EditorInput.PromptStatus.OK Then

                Dim pObjectId As Teigha.DatabaseServices.ObjectId = pEntResult.ObjectId

                Try
                    trActive = CurrentAcDoc.TransactionManager.StartTransaction

                    ' The pick is assigned to Arc, so any other entity type makes this line throw,
                    ' and the empty Catch ends the command.
                    Dim dbObjArc As Teigha.DatabaseServices.Arc = trActive.GetObject(pObjectId, Teigha.DatabaseServices.OpenMode.ForRead)
                    Dim pAngle As Double = dbObjArc.StartAngle

                    Dim dbObj As Teigha.DatabaseServices.Curve = dbObjArc
                    Dim pParamAtStart As Double = dbObj.StartParam
                    Dim pDistAtStartParam As Double = dbObj.GetDistanceAtParameter(pParamAtStart)

                    Debug.Print("myBREAK")

                    Dim pDist_d As Double = dbObj.GetDistanceAtParameter(dbObj.StartParam)
                    Dim pDist_t As Double = dbObj.GetDistanceAtParameter(dbObj.EndParam)

                    ' Arc length is the difference of the distances at the end and start
                    ' parameters. A quarter circle of radius 2 gives about 3.14.
                    Dim pDist_Diff As Double = pDist_t - pDist_d

                Catch

                Finally
                    If Not trActive Is Nothing Then
                        trActive.Dispose()
                        trActive = Nothing
                    End If
                    If Not pDocLock Is Nothing Then
                        pDocLock.Dispose()
                        pDocLock = Nothing
                    End If
                End Try
            End If

        End Sub

        <CommandMethod("HMapIntern_XDList")> Public Shared Sub HMapIntern_XDList()
            ' Uses the document held by AcadDocHandler, not MdiActiveDocument.
            TORTERIOAcTools.TORTERIO_XDList(AcadDocHandler.AcadDoc)
        End Sub

        <CommandMethod("HMapIntern_XClip")> Public Shared Sub HMapIntern_XClip()
            Dim CurrentAcDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Dim pDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
            Dim TrActive As Teigha.DatabaseServices.Transaction = Nothing

            Try

                ' The block is picked before the two corner points. Esc at any prompt ends the
                ' command without changes.
                Dim prRes1 As PromptEntityResult = CurrentAcDoc.Editor.GetEntity(vbCrLf & "Select Block: ")

                If prRes1.Status = PromptStatus.OK Then

                    Dim pRS As Bricscad.EditorInput.PromptPointResult = CurrentAcDoc.Editor.GetPoint(vbCrLf & "Pnt1: ")
                    Dim pRSArray As Bricscad.EditorInput.PromptPointResult = CurrentAcDoc.Editor.GetPoint(vbCrLf & "Pnt2: ")

                    If pRS.Status = PromptStatus.OK AndAlso pRSArray.Status = PromptStatus.OK Then

                        ' Clip bestimmen
                        Dim pClipPoints As Teigha.Geometry.Point2dCollection = New Teigha.Geometry.Point2dCollection
                        ' The boundary comes from the two picked corners plus the midpoint of
                        ' their diagonal. Corners (0,0) and (10,10) give (0,0), (10,0), (5,5),
                        ' (10,10), (0,10).
                        pClipPoints.Add(New Teigha.Geometry.Point2d(pRS.Value.X, pRS.Value.Y))
                        pClipPoints.Add(New Teigha.Geometry.Point2d(pRSArray.Value.X, pRS.Value.Y))
                        pClipPoints.Add(New Teigha.Geometry.Point2d((pRS.Value.X + pRSArray.Value.X) / 2, (pRS.Value.Y + pRSArray.Value.Y) / 2))
                        pClipPoints.Add(New Teigha.Geometry.Point2d(pRSArray.Value.X, pRSArray.Value.Y))
                        pClipPoints.Add(New Teigha.Geometry.Point2d(pRS.Value.X, pRSArray.Value.Y))

                        ' Block
                        pDocLock = CurrentAcDoc.LockDocument

                        TrActive = CurrentAcDoc.TransactionManager.StartTransaction

                        ' Opened for read; write access is taken only for creating the extension
                        ' dictionary.
                        Dim pBR As Teigha.DatabaseServices.BlockReference = TrActive.GetObject(prRes1.ObjectId, Teigha.DatabaseServices.OpenMode.ForRead)
                        ' The filter dictionary lives in the reference's extension dictionary,
                        ' which is created here if it does not exist yet. Write access is
                        ' needed only for creating it.
                        If Not pBR.ExtensionDictionary.IsValid Then
                            pBR.UpgradeOpen()
                            pBR.CreateExtensionDictionary()
                            pBR.DowngradeOpen()
                        End If

                        Dim pClipBoundary As Teigha.Geometry.Point2dCollection = New Teigha.Geometry.Point2dCollection

                        ' The insertion point is projected onto the default XY plane to get a 2D
                        ' point.
                        Dim pMaskenSymbolePos2D As Teigha.Geometry.Point2d = pBR.Position.Convert2d(New Teigha.Geometry.Plane())

                        ' Clip muss relativ zur Blockreferenz angegeben werden
                        For Each pPntFromRef As Teigha.Geometry.Point2d In pClipPoints
                            ' Subtracting the insertion point moves the boundary into block
                            ' coordinates: a corner at (110,50) for a block at (100,40) becomes
                            ' (10,10). Rotation and scale of the reference are not applied.
                            pClipBoundary.Add(New Teigha.Geometry.Point2d(pPntFromRef.X - pMaskenSymbolePos2D.X, pPntFromRef.Y - pMaskenSymbolePos2D.Y))
                        Next

                        ' Front and back clip at 1.0E+300 leave the clip unlimited in depth,
                        ' and the last argument enables the filter.
                        Dim sfd As Teigha.DatabaseServices.Filters.SpatialFilterDefinition = New Teigha.DatabaseServices.Filters.SpatialFilterDefinition(pClipBoundary, Teigha.Geometry.Vector3d.ZAxis, 0, 1.0E+300, 1.0E+300, True)
                        Dim sf As Teigha.DatabaseServices.Filters.SpatialFilter = New Teigha.DatabaseServices.Filters.SpatialFilter
                        sf.Definition = sfd

                        Dim pBRExtDictionary As Teigha.DatabaseServices.DBDictionary
                        ' Opened for write because the ACAD_FILTER entry may be added below.
                        pBRExtDictionary = TrActive.GetObject(pBR.ExtensionDictionary, Teigha.DatabaseServices.OpenMode.ForWrite)

                        ' ACAD_FILTER / SPATIAL is the key pair the host reads a block clip
                        ' from; an existing SPATIAL entry is replaced.
                        If pBRExtDictionary.Contains("ACAD_FILTER") Then
                            Dim pACAD_FILTER_Dic As Teigha.DatabaseServices.DBDictionary = TrActive.GetObject(pBRExtDictionary.GetAt("ACAD_FILTER"), Teigha.DatabaseServices.OpenMode.ForWrite)
                            If pACAD_FILTER_Dic.Contains("SPATIAL") Then
                                ' An earlier SPATIAL filter is removed before the new one is set.
                                pACAD_FILTER_Dic.Remove("SPATIAL")
                            End If
                            pACAD_FILTER_Dic.SetAt("SPATIAL", sf)

                        Else
                            Dim pFilterDic As New Teigha.DatabaseServices.DBDictionary
                            pBRExtDictionary.SetAt("ACAD_FILTER", pFilterDic)
                            ' A new ACAD_FILTER dictionary is registered with the transaction
                            ' before the filter is added to it.
                            TrActive.AddNewlyCreatedDBObject(pFilterDic, True)

                            pFilterDic.SetAt("SPATIAL", sf)

                        End If
                        ' In either branch, the filter object is registered after it has been
                        ' placed in a dictionary.
                        TrActive.AddNewlyCreatedDBObject(sf, True)

                        TrActive.Commit()
                    End If
                End If

            Catch

            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If

                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                    pDocLock = Nothing
                End If
                ' Regen runs even after an error so the display matches the drawing.
                CurrentAcDoc.Editor.Regen()
            End Try

        End Sub

        <CommandMethod("HMapIntern_BmDeleteFromDb")> Public Shared Sub HMapIntern_BmDeleteFromDb()

            ' Runs only after the user confirms with OK.
            If MsgBox("Wirklich löschen?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

                Try
                    ' The deletion runs in cleanAllBMfromDB, and any exception is logged under
                    ' this command's name.
                    HMapVerkDB2.DBConn.cleanAllBMfromDB()
                Catch ex As System.Exception
                    TORTERIOMessaging.MessageAdd("Fehler bei Bm-Löschen", "HMapIntern_BmDeleteFromDb", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End Try

                If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                    TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
                End If

            End If

        End Sub

        <CommandMethod("HMapIntern_SyncDbTable2DisplayTable")> Public Shared Sub HMapIntern_SyncDbTable2DisplayTable()
            ' Same confirmation and the same cleanAllBMfromDB call as HMapIntern_BmDeleteFromDb,
            ' logged under that command's name.
            If MsgBox("Wirklich löschen?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

                Try
                    HMapVerkDB2.DBConn.cleanAllBMfromDB()
                Catch ex As System.Exception
                    TORTERIOMessaging.MessageAdd("Fehler bei Bm-Löschen", "HMapIntern_BmDeleteFromDb", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End Try

                If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                    TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Runs over every DWG in the symbol folder. If the first reference of the block with
        ''' the same name lies within 0.1 of the origin, the file's base point moves to the
        ''' centre of that reference's extents and the file is saved in place. Reference and
        ''' definition are then replaced by a new insert from the changed file. A name without a
        ''' block definition or without any reference throws and ends the whole run before the
        ''' commit.
        ''' </summary>
        <CommandMethod("HMapIntern_BmReassignInsPnt")> Public Shared Sub HMapIntern_BmReassignInsPnt()
            ' The symbol folder is fixed in code.
            Dim pSymbolsFilePath As String = "R:\WORK\TORTERIOAcadAppsBaseNET\Symbols\HMapVerkehrUserdefined"

            ' Only the folder's top level is searched, for files matching *.DWG.
            Dim pSymbolFilesColl As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(pSymbolsFilePath, FileIO.SearchOption.SearchTopLevelOnly, {"*.DWG"})

            Dim pCurrentAcDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Dim pCurrentAcDocDB As Teigha.DatabaseServices.Database = pCurrentAcDoc.Database
            Dim pDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
            Dim TrActive As Teigha.DatabaseServices.Transaction = Nothing
            Dim pModSp As Teigha.DatabaseServices.BlockTableRecord

            Try

                pDocLock = pCurrentAcDoc.LockDocument

                TrActive = pCurrentAcDocDB.TransactionManager.StartTransaction
                Dim pCurAcDocBT As Teigha.DatabaseServices.BlockTable = getObjectByObjectID(TrActive, pCurrentAcDocDB.BlockTableId, OpenMode.ForRead)
                pModSp = getModelSpace(TrActive, pCurrentAcDocDB, OpenMode.ForWrite)

                For Each pSymbolFile As String In pSymbolFilesColl

                    Dim pBlockName As String = TORTERIOString.TORTERIO_StringPart2(pSymbolFile.ToUpper, -1, "\", ".DWG", False)

                    Dim pBlockDef As Teigha.DatabaseServices.BlockTableRecord = getObjectByObjectID(TrActive, pCurAcDocBT(pBlockName), OpenMode.ForWrite)

                    ' GetBlockReferenceIds(True, True) lists only direct references, and the first
                    ' of them is the one checked and replaced.
                    Dim pBr As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrActive, pBlockDef.GetBlockReferenceIds(True, True)(0), OpenMode.ForWrite)

                    If pBr.Position.DistanceTo(Point3d.Origin) < 0.1 Then
                        ' Uses the centre of the extents in XY with Z set to 0: extents from
                        ' (2,4) to (6,8) give (4,6,0).
                        Dim pNewInsPnt As New Point3d((pBr.GeometricExtents.MinPoint.X + pBr.GeometricExtents.MaxPoint.X) / 2, (pBr.GeometricExtents.MinPoint.Y + pBr.GeometricExtents.MaxPoint.Y) / 2, 0)

                        ' Blockdefinition in der DWG-Datei bearbeiten
                        Dim pBlockDBAcDoc As New Teigha.DatabaseServices.Database(False, True)
                        ' The symbol file is read into a separate database, with no document
                        ' opened for it.
                        pBlockDBAcDoc.ReadDwgFile(pSymbolFile, FileOpenMode.OpenForReadAndAllShare, True, "")

                        ' Insbase is the base point used when this file is inserted as a block.
                        pBlockDBAcDoc.Insbase = pNewInsPnt

                        ' CloseInput(True) reads the whole file in, so the SaveAs below can write
                        ' over it.
                        pBlockDBAcDoc.CloseInput(True)

                        ' The file is written right away, outside the transaction, so a later
                        ' failure rolls the drawing back but leaves the saved files changed.
                        ' AC1027 is the DWG 2013 file format.
                        pBlockDBAcDoc.SaveAs(pSymbolFile, True, DwgVersion.AC1027, Nothing)

                        pBlockDBAcDoc.Dispose()

                        ' The ID, position, scale and rotation are kept so the replacement
                        ' reference can be built after the erase.
                        Dim pBrObjId As Teigha.DatabaseServices.ObjectId = pBr.ObjectId
                        Dim pBrInsPnt As Point3d = pBr.Position
                        Dim pBrScale As Teigha.Geometry.Scale3d = pBr.ScaleFactors
                        Dim pBrRot As Double = pBr.Rotation

                        pBr.Erase()
                        ' Reference and definition are erased so that the following insert
                        ' loads the definition from the changed file.
                        pBlockDef.Erase()

                        ' The new reference goes to the new base point, with the saved scale and
                        ' rotation.
                        Dim pInserted As Teigha.DatabaseServices.ObjectId = TORTERIOAcTools.BlockRefInsert(TrActive, pModSp, pSymbolFile, pNewInsPnt, pBrObjId, pBrScale, pBrRot, True, TORTERIOMessaging.MsgTypes.Err)

                    End If

                Next

                TrActive.Commit()
            Catch exTorterio As System.Exception
                ' Errors go to a message box, and the Finally rolls the transaction back.
                MsgBox("Fehler" & vbCrLf & exTorterio.Message)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                End If
                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                End If
            End Try

        End Sub

        <CommandMethod("HMapIntern_ParkflaechenDist")> Public Shared Sub HMapIntern_ParkflaechenDist()

            Dim pCurrentAcDoc As Bricscad.ApplicationServices.Document = Nothing
            Dim pDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
            Dim TrActive As Teigha.DatabaseServices.Transaction = Nothing

            Try

                pCurrentAcDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                pDocLock = pCurrentAcDoc.LockDocument

                Dim pFilterFahrzeugeSelSet As Bricscad.EditorInput.SelectionSet = Nothing
                Dim pFilterPolyModSp As MPolygon_TORTERIO = Nothing
                Dim pFilterPolyExtents As Teigha.DatabaseServices.Extents3d = Nothing

                ' Stays -1 until a positive spacing is entered.
                Dim pFilterPolyFzgVerteilung As Double = -1
                Dim pPunkteSpaced As Teigha.Geometry.Point2dCollection

                ' pBl gates each stage. Every step that fails or is cancelled sets it False, and
                ' the later stages then skip.
                Dim pBl As Boolean = True
                If pBl = True Then

                    ' The user picks the vehicles, and every block name is allowed.
                    pFilterFahrzeugeSelSet = getSelectionSet_ByBlockNames(pCurrentAcDoc.Editor, "*", "*", True, True, "Fahrzeuge wählen: ")
                    pBl = (Not pFilterFahrzeugeSelSet Is Nothing AndAlso pFilterFahrzeugeSelSet.GetObjectIds().Length > 0)

                End If

                If pBl = True Then
                    If TrActive Is Nothing Then
                        TrActive = pCurrentAcDoc.TransactionManager.StartTransaction
                    End If

                    ' A single closed curve forms the area. It is wrapped in MPolygon_TORTERIO for
                    ' the inside test.
                    Dim pFilterPolyCurve As Teigha.DatabaseServices.Curve = selectSingleCurve(TrActive, pCurrentAcDoc, "Bereichsgrenze (geschlossene Polylinie) zeigen: ", Teigha.DatabaseServices.OpenMode.ForRead, True)
                    If Not pFilterPolyCurve Is Nothing Then

                        pFilterPolyModSp = New MPolygon_TORTERIO(pFilterPolyCurve)
                        If Not pFilterPolyModSp Is Nothing Then

                            ' The extents give the grid range and the point estimate below.
                            pFilterPolyExtents = pFilterPolyCurve.GeometricExtents

                        Else
                            pBl = False
                        End If

                    Else
                        pBl = False
                    End If

                End If

                If pBl = True Then

                    ' A typed or picked distance is accepted. Zero, a negative value or Esc ends
                    ' the command.
                    Dim pFilterPolyFzgVerteilungOp As Bricscad.EditorInput.PromptDoubleResult = pCurrentAcDoc.Editor.GetDistance("Rasterweite angeben: ")
                    If pFilterPolyFzgVerteilungOp.Status = PromptStatus.OK AndAlso pFilterPolyFzgVerteilungOp.Value > 0 Then

                        pFilterPolyFzgVerteilung = pFilterPolyFzgVerteilungOp.Value

                        ' Gives a rough point count from the bounding box: 1000 × 500 units at
                        ' spacing 2 gives 1000 * 500 / 2 / 2 = 125000, which triggers the
                        ' confirmation.
                        Dim pEstimateSize As Double = (pFilterPolyExtents.MaxPoint.X - pFilterPolyExtents.MinPoint.X) * (pFilterPolyExtents.MaxPoint.Y - pFilterPolyExtents.MinPoint.Y) / pFilterPolyFzgVerteilung / pFilterPolyFzgVerteilung

                        ' Above 100000 points the user is only asked and may continue.
                        If pEstimateSize > 100000 Then

                            Dim pFeedback As Bricscad.EditorInput.PromptResult = pCurrentAcDoc.Editor.GetKeywords("Mehr als 100000 Punkte, fortsetzen?", New String() {"Ja", "Nein"})
                            If pFilterPolyFzgVerteilungOp.Status = PromptStatus.OK AndAlso pFeedback.StringResult.ToUpper = "JA" Then
                                ' weiter
                            Else
                                pBl = False
                            End If
                        End If

                    Else
                        ' ESC gedrückt, abbrechen
                        pBl = False
                    End If

                End If

                ' Created in every case, but filled only when every earlier step succeeded.
                pPunkteSpaced = New Teigha.Geometry.Point2dCollection
                If pBl Then
                    If TrActive Is Nothing Then
                        TrActive = pCurrentAcDoc.TransactionManager.StartTransaction
                    End If

                    For Each ObjId As Teigha.DatabaseServices.ObjectId In pFilterFahrzeugeSelSet.GetObjectIds()
                        If ObjId.IsValid AndAlso ObjId.IsErased = False Then
                            Dim pBlockRef As Teigha.DatabaseServices.BlockReference = TryCast(TrActive.GetObject(ObjId, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.BlockReference)

                            ' Proxy references are skipped; only the insertion points of the
                            ' remaining blocks count as vehicles.
                            If Not pBlockRef Is Nothing AndAlso pBlockRef.IsAProxy = False Then

                                pPunkteSpaced.Add(New Teigha.Geometry.Point2d(pBlockRef.Position.X, pBlockRef.Position.Y))
                            End If
                        End If
                    Next

                    ' Without any non-proxy vehicle there is nothing to measure, and no points are
                    ' written.
                    pBl = (Not pPunkteSpaced Is Nothing AndAlso pPunkteSpaced.Count > 0)
                End If

                If pBl Then

                    ' Opened for write here, after all prompts are done.
                    Dim pModSpace As Teigha.DatabaseServices.BlockTableRecord = getModelSpace(TrActive, pCurrentAcDoc.Database, Teigha.DatabaseServices.OpenMode.ForWrite)

                    ' Rasterpunkte innerhalb der Bereichsgrenze mit Fahrzeugdichte als Höhe
                    For pX As Double = pFilterPolyExtents.MinPoint.X To pFilterPolyExtents.MaxPoint.X Step pFilterPolyFzgVerteilung
                        For pY As Double = pFilterPolyExtents.MinPoint.Y To pFilterPolyExtents.MaxPoint.Y Step pFilterPolyFzgVerteilung

                            Dim p3DPnt As New Teigha.Geometry.Point3d(pX, pY, 0)

                            If pFilterPolyModSp.isInside2D(p3DPnt, 0) = True Then

                                ' getFzgValue gives the density at this grid point from all
                                ' vehicle positions.
                                Dim FzgValue As Double = getFzgValue(New Point2d(pX, pY), pPunkteSpaced)

                                Dim dbpoint As New Teigha.DatabaseServices.DBPoint()
                                ' The density value becomes the Z coordinate of the new point.
                                dbpoint.Position = New Point3d(pX, pY, FzgValue)
                                dbpoint.SetDatabaseDefaults()
                                pModSpace.AppendEntity(dbpoint)
                                TrActive.AddNewlyCreatedDBObject(dbpoint, True)

                            End If

                        Next

                    Next

                    ' One commit for all grid points.
                    TrActive.Commit()
                End If

            Catch exTorterio As System.Exception
                MsgBox("Fehler: " & exTorterio.Message)
            Finally
                If Not TrActive Is Nothing Then
                    TrActive.Dispose()
                    TrActive = Nothing
                End If
                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                    pDocLock = Nothing
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Returns the density value at Pnt. Every vehicle closer than 500 units adds 500 /
        ''' distance, with distances under 1 counted as 1. A vehicle 250 units away adds 2, one
        ''' 0.5 units away adds the cap of 500, and one 500 or more units away adds nothing.
        ''' </summary>
        Private Shared Function getFzgValue(Pnt As Teigha.Geometry.Point2d, ByRef FzgPoints As Teigha.Geometry.Point2dCollection) As Double
            Dim pFzgValue As Double = 0
            Dim pIntFuzz As Double
            Dim PntFzgItem As Teigha.Geometry.Point2d

            For Each PntFzgItem In FzgPoints

                pIntFuzz = PntFzgItem.GetDistanceTo(Pnt)
                If pIntFuzz < 500 Then
                    If pIntFuzz < 1 Then
                        pIntFuzz = 1
                    End If

                    pFzgValue += 500 / pIntFuzz

                End If

            Next
            Return pFzgValue

        End Function

        <CommandMethod("HMapPointAlongCurve", CommandFlags.UsePickSet Or CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub HMapPointAlongCurve()
            ' Empty arguments make the internal routine prompt for the block and use the current
            ' layer.
            HMapPointAlongCurveInternal("", "", "")
        End Sub
        ''' <summary>
        ''' Inserts the block at the curve's points at integer parameters 0, 1, … up to
        ''' EndParam; on polylines these are the vertices. An empty BlockName is prompted for,
        ''' and an empty LayerName uses the current layer.
        ''' </summary>
        Public Shared Sub HMapPointAlongCurveInternal(BlockName As String, LayerName As String, PntNumberStart As String)
            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
            Dim pCurrentAcDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim pDocLock As DocumentLock = Nothing
            Dim pTransaction As Transaction = Nothing

            Try

                Dim pGo As Boolean = True

                Dim pBlockName As String = BlockName
                Dim pBlockName_Ganz2 As String = "08"
                Dim pBlockName_Ganz3 As String = "09"

                ' Only an empty or blank BlockName leads to the prompt. Esc then ends the command
                ' before the document is locked.
                If pGo AndAlso String.IsNullOrWhiteSpace(BlockName) Then

                    Dim selOpt As String = "Code/Blockname entlang Polylinie: "

                    Dim pPromptResult As PromptResult = pCurrentAcDoc.Editor.GetString(selOpt)
                    If Not pPromptResult Is Nothing AndAlso pPromptResult.Status = PromptStatus.OK Then
                        pBlockName = pPromptResult.StringResult
                    Else
                        pGo = False
                    End If
                End If

                If pGo Then
                End If

                If pGo Then
                End If

                If Not pGo Then
                    Exit Sub
                End If

                ' Locked only after the prompt has succeeded.
                pDocLock = pCurrentAcDoc.LockDocument
                pTransaction = pCurrentAcDoc.Database.TransactionManager.StartTransaction
                Dim pModSp As BlockTableRecord = getModelSpace(pTransaction, pCurrentAcDoc.Database, OpenMode.ForWrite)

                Dim pBlockFullName As String = pBlockName
                ' The block name is resolved against the preferred and the default symbol
                ' folder, with the <TORTERIOAcadAppsPath> placeholder replaced by the stored
                ' apps path. The preferred folder is upper-cased as a whole before the
                ' replace, so the placeholder matches there regardless of case.
                pBlockFullName = BlockNameToFullName(pTransaction, pCurrentAcDoc, pBlockFullName, New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath),
                                                                                                                  Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)

                Dim pScaleCode As New Teigha.Geometry.Scale3d(1, 1, 1)
                ' Clayer, the current layer, is the default.
                Dim pLayerId As ObjectId = pCurrentAcDoc.Database.Clayer

                If Not String.IsNullOrWhiteSpace(LayerName) Then
                    ' If the layer cannot be created, the blocks fall back to the current
                    ' layer and an error is logged.
                    pLayerId = TORTERIOAcTools.createLayer(pTransaction, pCurrentAcDoc.Database, LayerName, 7, -1, 0, "", True, True, 0)
                    If Not pLayerId.IsValid Then
                        TORTERIOMessaging.MessageAdd2("Layer '" & LayerName & "' konnte nicht angelegt werden, Blöcke werden auf aktuellen Layer gesetzt.", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                        ' in aktuellem Layer ablegen
                        pLayerId = pCurrentAcDoc.Database.Clayer
                    End If
                End If

                ' All curves picked here are processed. With no selection the transaction is still
                ' committed, with nothing in it.
                Dim pObjIdColl As ObjectIdCollection = selectMultipleCurves(pCurrentAcDoc, "Linienzüge auswählen: ", "*", True, False, False, True, False, False)

                If Not pObjIdColl Is Nothing AndAlso pObjIdColl.Count > 0 Then
                    Dim pObjIdItem As ObjectId
                    For Each pObjIdItem In pObjIdColl

                        Dim pCurve As Curve = TryCast(pTransaction.GetObject(pObjIdItem, OpenMode.ForRead), Curve)

                        ' EndParam sets the number of steps. An open polyline with three vertices
                        ' has EndParam 2 and gives parameters 0, 1 and 2.
                        Dim ScheitelStartParam As Double = pCurve.EndParam
                        Dim ScheitelParam As Point3d
                        Dim ScheitelParam_d1 As Point3d
                        ' ein Punkt je Parameterschritt (Stützpunkt)
                        For i As Double = 0 To ScheitelStartParam Step 1

                            ' The point on the curve at this parameter, which on a polyline is a
                            ' vertex.
                            Dim LinienplanPoint As Point3d = pCurve.GetPointAtParameter(i)

                            Dim pInsertPoint As Boolean = False
                            ' A point is skipped when it lies within 0.0001 of the previous
                            ' parameter's point or of the first point. A closed four-vertex
                            ' polyline has EndParam 4, and its point at parameter 4 repeats
                            ' parameter 0, so no second block is placed there.
                            If i = 0 Then
                                pInsertPoint = True
                                ScheitelParam = LinienplanPoint
                            Else
                                If LinienplanPoint.DistanceTo(ScheitelParam_d1) > 0.0001 Then
                                    If LinienplanPoint.DistanceTo(ScheitelParam) > 0.0001 Then
                                        pInsertPoint = True
                                    End If
                                End If
                            End If

                            If pInsertPoint Then

                                ' Inserted with unit scale and rotation 0 on the chosen layer.
                                Dim newId As ObjectId = TORTERIOAcTools.BlockRefInsert(pTransaction, pModSp, pBlockFullName, LinienplanPoint, pLayerId, pScaleCode, 0, True, TORTERIOMessaging.MsgTypes.Err)

                                Dim pBlockRef As BlockReference = pTransaction.GetObject(newId, OpenMode.ForWrite)
                                ' AcadInsertSimulate receives this COM wrapper of the new
                                ' reference.
                                Dim pBlockRef2 As BricscadDb.AcadBlockReference = pBlockRef.AcadObject

                                ' The typed name is reduced to a block code for the lookup in
                                ' HMapSymbols.
                                Dim pBlockCode As String = HMapObjects.HMapBlock.DWGNameToBlockName(pBlockName)
                                ' Only blocks known as HMap symbols get the HMap insert
                                ' handling; other blocks stay plain references.
                                If HMapSymbols.torteRioMapKnownBlock(pBlockCode, False, False) AndAlso HMapSymbols.HMapBlockInfos.Contains("TORTERIOKey_" & pBlockCode.ToUpper) Then
                                    Dim pResultInputType As Type2Block = HMapSymbols.HMapBlockInfos("TORTERIOKey_" & pBlockCode.ToUpper)
                                    If Not pResultInputType Is Nothing Then

                                        Dim pBlockCodeWithSpecCode As String = pBlockName
                                        If i = ScheitelStartParam - 1 AndAlso pCurve.Closed Then
                                            pBlockCodeWithSpecCode &= pBlockName_Ganz2
                                        ElseIf i = ScheitelStartParam AndAlso Not pCurve.Closed Then
                                            pBlockCodeWithSpecCode &= pBlockName_Ganz3
                                        End If

                                        ' Runs the HMap insert handling on the block just
                                        ' inserted.
                                        AppGlobal.AcadInsertSimulate(pBlockRef2)
                                    End If
                                End If
                            End If
                            ' Remembered as the previous point for the duplicate test at the
                            ' next parameter.
                            ScheitelParam_d1 = LinienplanPoint
                        Next

                    Next

                End If

                ' One commit for all curves.
                pTransaction.Commit()

            Catch

                ' Any exception only prints "Error", and the Finally then discards the
                ' transaction.
                TORTERIOAcConn.AcSendMessage("Error", True, False, True)

            Finally
                If Not pTransaction Is Nothing Then
                    pTransaction.Dispose()
                    pTransaction = Nothing
                End If
                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                    pDocLock = Nothing
                End If
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If
        End Sub

        ''' <summary>
        ''' The index follows the Add order in InitializeValues_UserInterface, and the palette
        ''' must exist.
        ''' </summary>
        Public Shared Sub activatePaletteTab(Index As Integer)
            pHMapPaletteSet.Activate(Index)
        End Sub

        ''' <summary>
        ''' When the host quits, everything is unloaded, so settings are saved and the database
        ''' session is logged out.
        ''' </summary>
        Private Shared Sub BeginQuit(sender As Object, e As EventArgs)
            HMapUnLoad()
        End Sub

        ''' <summary>
        ''' Copies the loops of a picked hatch as polylines into the hatch's own block, loop 0
        ''' first and then every further loop. External loops get colour 3 and outermost loops
        ''' colour 4. No explicit lock is taken, as a command without CommandFlags.Session does
        ''' not need one.
        ''' </summary>
        <CommandMethod("AN_Test01", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub AN_Test01()

            Dim CurrentAcDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim pTransaction As Transaction = Nothing

            Try

                pTransaction = CurrentAcDoc.TransactionManager.StartTransaction

                ' The hatch is picked by geometry type name within this transaction.
                Dim pHatch As Hatch = selectSingle_byGeomName(pTransaction, CurrentAcDoc, "Select Hatch: ", GetType(Hatch).Name, OpenMode.ForRead, False)

                Dim pHatchBoundary As HatchLoop

                ' Loop 0 is copied here on its own; loops 1 onward follow in the block below.
                pHatchBoundary = pHatch.GetLoopAt(0)

                ' Polyline loops copy their vertices with bulges, and other loops are segmented
                ' into straight pieces.
                If pHatchBoundary.IsPolyline Then

                    Dim pPolyline As New Teigha.DatabaseServices.Polyline
                    For Each pItem As BulgeVertex In pHatchBoundary.Polyline
                        pPolyline.AddVertexAt(pPolyline.NumberOfVertices,
                                              pItem.Vertex,
                                              pItem.Bulge,
                                              0.0,
                                              0.0)
                    Next

                    ' Only this branch closes its polyline; the segmented branch below leaves its
                    ' polyline open.
                    pPolyline.Closed = True
                    pPolyline.SetDatabaseDefaults()
                    ' LoopType is a bit set, hence the And mask.
                    If ((pHatchBoundary.LoopType And HatchLoopTypes.External) = HatchLoopTypes.External) Then
                        pPolyline.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(3))
                    End If

                    Dim acBlkTblRec As BlockTableRecord

                    ' The outline is added to the block that owns the hatch, so it lands in the
                    ' same space.
                    acBlkTblRec = pTransaction.GetObject(pHatch.BlockId, OpenMode.ForWrite)
                    acBlkTblRec.AppendEntity(pPolyline)
                    pTransaction.AddNewlyCreatedDBObject(pPolyline, True)
                Else

                    Dim pPlineSeg As New Teigha.DatabaseServices.Polyline

                    For Each pCurve2d As Curve2d In pHatchBoundary.Curves

                        ' Each boundary curve is turned into points with the values 0.02 and 0.001
                        ' as passed. Only the points are kept, with no bulges.
                        Dim curve2D_Points As Point3dCollection = TORTERIOCurveSegmented.CurveToPoints_SegArcsOnly(pCurve2d, 0.02, 0.001)

                        For Each pPnt3D As Point3d In curve2D_Points

                            pPlineSeg.AddVertexAt(pPlineSeg.NumberOfVertices,
                                              New Teigha.Geometry.Point2d(pPnt3D.X, pPnt3D.Y),
                                              0.0,
                                              0.0,
                                              0.0)
                        Next

                    Next

                    pPlineSeg.SetDatabaseDefaults()
                    If ((pHatchBoundary.LoopType And HatchLoopTypes.External) = HatchLoopTypes.External) Then
                        pPlineSeg.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(3))
                    End If

                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = pTransaction.GetObject(pHatch.BlockId, OpenMode.ForWrite)
                    acBlkTblRec.AppendEntity(pPlineSeg)
                    pTransaction.AddNewlyCreatedDBObject(pPlineSeg, True)

                End If

                ' The inner loops all go into the owner block, opened once here.
                If pHatch.NumberOfLoops > 1 Then

                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = pTransaction.GetObject(pHatch.BlockId, OpenMode.ForWrite)

                    For i As Integer = 1 To pHatch.NumberOfLoops - 1

                        Dim pInnerAreaLoop As HatchLoop = pHatch.GetLoopAt(i)
                        Dim pPolylineInnerLoop As New Teigha.DatabaseServices.Polyline

                        If pInnerAreaLoop.IsPolyline Then
                            For Each pItem As BulgeVertex In pHatch.GetLoopAt(i).Polyline
                                pPolylineInnerLoop.AddVertexAt(pPolylineInnerLoop.NumberOfVertices,
                              pItem.Vertex,
                              pItem.Bulge,
                              0.0,
                              0.0)
                            Next
                        Else

                            For Each pCurve2d As Curve2d In pInnerAreaLoop.Curves

                                Dim curve2D_Points As Point3dCollection = TORTERIOCurveSegmented.CurveToPoints_SegArcsOnly(pCurve2d, 0.02, 0.001)

                                For Each pPnt3D As Point3d In curve2D_Points

                                    pPolylineInnerLoop.AddVertexAt(pPolylineInnerLoop.NumberOfVertices,
                                                      New Teigha.Geometry.Point2d(pPnt3D.X, pPnt3D.Y),
                                                      0.0,
                                                      0.0,
                                                      0.0)
                                Next

                            Next

                        End If

                        pPolylineInnerLoop.Closed = True
                        pPolylineInnerLoop.SetDatabaseDefaults()
                        ' Outermost takes priority over External when both bits are set.
                        If ((pInnerAreaLoop.LoopType And HatchLoopTypes.Outermost) = HatchLoopTypes.Outermost) Then
                            pPolylineInnerLoop.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(4))
                        ElseIf ((pInnerAreaLoop.LoopType And HatchLoopTypes.External) = HatchLoopTypes.External) Then
                            pPolylineInnerLoop.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(3))
                        End If

                        acBlkTblRec.AppendEntity(pPolylineInnerLoop)
                        pTransaction.AddNewlyCreatedDBObject(pPolylineInnerLoop, True)

                    Next

                End If

                pTransaction.Commit()

            Catch

            Finally
                If Not pTransaction Is Nothing Then
                    pTransaction.Dispose()
                    pTransaction = Nothing
                End If
            End Try

        End Sub

        <CommandMethod("AN_TestSeg")> Public Shared Sub AN_TestSeg()

            Dim LastMLogID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)

            Dim CurrentAcDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim pDocLock As DocumentLock = Nothing
            Dim pTransaction As Transaction = Nothing

            Try

                pDocLock = CurrentAcDoc.LockDocument
                pTransaction = CurrentAcDoc.Database.TransactionManager.StartTransaction

                Dim pCurve As Teigha.DatabaseServices.Curve = selectSingleCurve(pTransaction, CurrentAcDoc, "Select curves: ", OpenMode.ForRead, False)
                If Not pCurve Is Nothing Then

                    ' Segmented with 0.1 and 0. The points form a new polyline coloured red (ACI
                    ' 1).
                    Dim curve2D_Points As Teigha.Geometry.Point3dCollection = TORTERIOCurveSegmented.CurveToPoints_SegArcsOnly(pCurve, 0.1, 0)

                    If Not curve2D_Points Is Nothing Then

                        ' The result goes into the block that holds the picked curve.
                        Dim currentModSp As BlockTableRecord = pTransaction.GetObject(pCurve.BlockId, OpenMode.ForWrite)

                        Dim pPoly As Teigha.DatabaseServices.Polyline = New Teigha.DatabaseServices.Polyline
                        For Each pItem As Point3d In curve2D_Points
                            pPoly.AddVertexAt(pPoly.NumberOfVertices,
                                              New Teigha.Geometry.Point2d(pItem.X, pItem.Y),
                                              0.0,
                                              0.0,
                                              0.0)
                        Next
                        pPoly.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(1))
                        currentModSp.AppendEntity(pPoly)
                        pTransaction.AddNewlyCreatedDBObject(pPoly, True)
                        pTransaction.Commit()

                    End If

                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd("Unknown error during curve-segmentation", "TORTERIO.HMap.HMapLoad.HMapCommands.AN_TestSeg", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not pTransaction Is Nothing Then
                    pTransaction.Dispose()
                    pTransaction = Nothing
                End If
                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                End If
                pDocLock = Nothing
            End Try

            If LastMLogID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) Then
                TORTERIOMessaging.MessagesShow(LastMLogID, TORTERIOMessaging.MsgTypes.Err, Nothing, False, False)
            End If

        End Sub

        <CommandMethod("ISHintern_createPointsFromTriangles", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub TORTERIOGeomToPoints_createPointsFromTriangles()
            TORTERIOGeomConvert.TORTERIOGeomToPoints_createPointsFromTriangles()
        End Sub

        <CommandMethod("TORTERIO_GeomToTriangles_importFromGML", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub TORTERIOGeomToTriangles_importFromGML()

            ' GML-Datei importieren
            Dim pGMLImportdoc As F_GmlToDXF = New F_GmlToDXF

            Bricscad.ApplicationServices.Application.ShowModalDialog(pGMLImportdoc)

            If Not pGMLImportdoc Is Nothing Then

                If Not pGMLImportdoc.IsDisposed Then
                    pGMLImportdoc.Dispose()
                End If

                pGMLImportdoc = Nothing
            End If

        End Sub

        <CommandMethod("ISHintern_GeomToPoints_importGML", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub ISHintern_GeomToPoints_importGML()
            TORTERIOGeomConvert.TORTERIOGeomToPoints_importGML()
        End Sub

        <CommandMethod("ANTest01", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub ANTest01()
            ' Arc, Polyline, Spline ...

            Dim pCurve As Teigha.DatabaseServices.Curve = Nothing

            Dim CurrentAcDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim pDocLock As DocumentLock = Nothing
            Dim pTransaction As Transaction = Nothing

            Dim pControlPoint As Point3d = New Point3d
            Try

                pDocLock = CurrentAcDoc.LockDocument
                pTransaction = CurrentAcDoc.Database.TransactionManager.StartTransaction

                pCurve = selectSingleCurve(pTransaction, CurrentAcDoc, "Select curves: ", OpenMode.ForRead, False)
                If Not pCurve Is Nothing Then

                    Dim pPnt_Promt As Bricscad.EditorInput.PromptPointResult = CurrentAcDoc.Editor.GetPoint("Punkt zeigen: ")

                    If pPnt_Promt.Status = PromptStatus.OK Then
                        ' GetClosestPointTo with extend True also finds points on the curve's
                        ' extension beyond its ends. The result is only printed to the debug
                        ' output.
                        Debug.Print(pCurve.GetClosestPointTo(pPnt_Promt.Value, True).ToString)
                    End If

                End If

            Catch

            Finally
                pTransaction.Dispose()
                pTransaction = Nothing
                pDocLock.Dispose()
                pDocLock = Nothing
            End Try

        End Sub

        <CommandMethod("ANTest02", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub ANTest02()

            Dim CurrentAcDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim pImage As System.Drawing.Bitmap = Nothing

            Try

                Dim plB As Double = 100

                ' The preview window runs from (9100,500) to (10100,1500) and is rendered at
                ' 200 × 200 pixels.
                Dim pMNPnt As New Point3d(9000 + plB, 500, 0)
                Dim pMXPnt As New Point3d(10000 + plB, 1500, 0)

                Dim pModSp As Teigha.DatabaseServices.ObjectId = getModelSpaceID(CurrentAcDoc.Database)
                Dim pSize As System.Drawing.Size = New System.Drawing.Size(200, 200)

                ' Renders the model space area between the two corners into a 200 × 200 bitmap.
                pImage = TORTERIOAcBlockPreview.getImage(CurrentAcDoc, pModSp, pMNPnt, pMXPnt, pSize, True, Nothing)
                If Not pImage Is Nothing Then
                    ' The image is saved only when rendering returned one.
                    pImage.Save("C:\TEMP\XX.png", System.Drawing.Imaging.ImageFormat.Png)
                End If

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd2("Unknown Error", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not pImage Is Nothing Then
                    pImage.Dispose()
                    pImage = Nothing
                End If

            End Try

        End Sub

        <CommandMethod("ANTest03", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub ANTest03()

            Dim CurrentAcDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim pDocLock As DocumentLock = Nothing
            Dim pTransaction As Transaction = Nothing

            Try

                pDocLock = CurrentAcDoc.LockDocument

                Dim pT1 As Date = Now

                ' 200 rounds of opening every model space entity for read.
                ANTest03_testLoop(CurrentAcDoc.Database, OpenMode.ForRead, 200)

                Dim pT2 As Date = Now

                ' Elapsed time of the whole loop, in seconds.
                MsgBox((Now - pT1).TotalSeconds.ToString)

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd2("Unknown Error", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally

            End Try

        End Sub
        ''' <summary>
        ''' Opens every model-space entity in a new transaction per round, Count times, for the
        ''' timing in ANTest03.
        ''' </summary>
        Private Shared Sub ANTest03_testLoop(ByRef AcadDocDB As Teigha.DatabaseServices.Database, ByRef OpenMode As OpenMode, Count As Integer)

            For pCount As Integer = 1 To Count

                Dim pTr2 As Transaction = AcadDocDB.TransactionManager.StartTransaction

                Dim pModSp As BlockTableRecord = getModelSpace(pTr2, AcadDocDB, OpenMode)

                ANTest03_testLoopOpen(pModSp, pTr2, OpenMode)

                ' Each round commits and disposes its own transaction, so the timing includes
                ' transaction start and end.
                pTr2.Commit()
                pTr2.Dispose()
                pTr2 = Nothing

            Next

        End Sub
        Private Shared Sub ANTest03_testLoopOpen(ByRef ModSP As BlockTableRecord, ByRef TrAct As Transaction, ByRef OpenMode As OpenMode)

            Dim pObjId As ObjectId
            Dim pDbObj As DBObject
            Dim pLY As String

            For Each pObjId In ModSP
                ' Each entity is opened in the given mode, and its layer name is read.
                pDbObj = TrAct.GetObject(pObjId, OpenMode)
                pLY = CType(pDbObj, Teigha.DatabaseServices.Entity).Layer
            Next

        End Sub

        <CommandMethod("ANTest04", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub ANTest04()

            Dim CurrentAcDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim pDocLock As DocumentLock = Nothing
            Dim pTransaction As Transaction = Nothing

            Try

                pDocLock = CurrentAcDoc.LockDocument

                pTransaction = CurrentAcDoc.TransactionManager.StartTransaction

                ' Polylinie erzeugen
                Dim pPline As New Teigha.DatabaseServices.Polyline

                ' Four vertices of a 10 × 10 square. Closed is not set, so the polyline stays
                ' open.
                pPline.AddVertexAt(0, New Teigha.Geometry.Point2d(0, 0), 0, 0, 0)
                pPline.AddVertexAt(1, New Teigha.Geometry.Point2d(10, 0), 0, 0, 0)
                pPline.AddVertexAt(2, New Teigha.Geometry.Point2d(10, 10), 0, 0, 0)
                pPline.AddVertexAt(3, New Teigha.Geometry.Point2d(0, 10), 0, 0, 0)
                ' Thickness 1 extrudes the polyline along its normal.
                pPline.Thickness = 1.0

                Dim pObjID As ObjectId

                Dim ModSp As BlockTableRecord = getModelSpace(pTransaction, CurrentAcDoc.Database, OpenMode.ForWrite)

                pObjID = ModSp.AppendEntity(pPline)
                pTransaction.AddNewlyCreatedDBObject(pPline, True)

                ' Committed before the read-back, so the second transaction sees the polyline in
                ' the database.
                pTransaction.Commit()
                pTransaction.Dispose()
                pTransaction = Nothing

                pTransaction = CurrentAcDoc.TransactionManager.StartTransaction

                Dim pCurve As Curve = pTransaction.GetObject(pObjID, OpenMode.ForRead)

                ' Segmented with 0.1, and each point becomes a DBPoint in model space.
                Dim pPnt3dColl As Teigha.Geometry.Point3dCollection = TORTERIOAcTools.CurveToPoints_SegArcsOnly(pCurve, 0.1)

                Dim pModSpPoints As BlockTableRecord = getModelSpace(pTransaction, CurrentAcDoc.Database, OpenMode.ForWrite)
                For Each pPnt3D As Point3d In pPnt3dColl
                    Dim pNewPointDB As Teigha.DatabaseServices.DBPoint = New Teigha.DatabaseServices.DBPoint(pPnt3D)
                    pModSpPoints.AppendEntity(pNewPointDB)
                    pTransaction.AddNewlyCreatedDBObject(pNewPointDB, True)
                Next

                pTransaction.Commit()
                pTransaction.Dispose()
                pTransaction = Nothing

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd2("Unknown Error", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not pTransaction Is Nothing Then
                    pTransaction.Dispose()
                    pTransaction = Nothing
                End If
                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                    pDocLock = Nothing
                End If
            End Try

        End Sub

        <CommandMethod("ANTest05", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub ANTest05()

            Dim CurrentAcDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim pDocLock As DocumentLock = Nothing
            Dim pTransaction As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents

            Try

                AcadDocHandler.EnableEvents = False

                Dim pTextFile As String = "C:\TEMP\PNT1.txt"

                pDocLock = CurrentAcDoc.LockDocument

                pTransaction = CurrentAcDoc.TransactionManager.StartTransaction

                Dim pMods As BlockTableRecord = getModelSpace(pTransaction, CurrentAcDoc.Database, OpenMode.ForRead)

                Dim pStructure As String = ""
                Dim p_IntCount As Integer = 0

                For Each ObjId As ObjectId In pMods
                    ' Only POINT entities are opened, and the DXF class name test skips the rest.
                    If ObjId.ObjectClass.DxfName = "POINT" Then
                        Dim pPoint_Entity As Teigha.DatabaseServices.DBPoint = TryCast(pTransaction.GetObject(ObjId, OpenMode.ForRead), Teigha.DatabaseServices.DBPoint)
                        ' Coordinates are written with '.' as decimal separator and joined by ';',
                        ' one point per line. The point (1.5, 2, 0) gives "1.5;2;0".
                        Dim pPoint_x As String = pPoint_Entity.Position.X.ToString.Replace(",", ".")
                        Dim pPoint_y As String = pPoint_Entity.Position.Y.ToString.Replace(",", ".")
                        Dim pPoint_z As String = pPoint_Entity.Position.Z.ToString.Replace(",", ".")
                        pStructure &= pPoint_x & ";" & pPoint_y & ";" & pPoint_z & vbCrLf
                        p_IntCount = p_IntCount + 1
                        ' Text is appended to the file in blocks of 10000 points to keep the
                        ' string short.
                        If p_IntCount Mod 10000 = 0 Then
                            My.Computer.FileSystem.WriteAllText("C:\TEMP\PNT.txt", pStructure, True)
                            pStructure = ""
                        End If

                    End If

                Next

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd2("Unknown Error", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not pTransaction Is Nothing Then
                    pTransaction.Dispose()
                    pTransaction = Nothing
                End If
                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                    pDocLock = Nothing
                End If

                ' Events are restored only when their state differs from the value before the
                ' command.
                If Not blnOriginalResetEventHandling = AcadDocHandler.EnableEvents Then
                    AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
                End If

            End Try

        End Sub

        <CommandMethod("ANTest06", CommandFlags.NoPaperSpace Or CommandFlags.NoOem Or CommandFlags.NoBlockEditor)> Public Shared Sub ANTest06()

            Dim CurrentAcDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim pDocLock As DocumentLock = Nothing
            Dim pTransaction As Transaction = Nothing

            Dim blnOriginalResetEventHandling As Boolean = AcadDocHandler.EnableEvents

            ' Builds a 10001-character string: 100 × 3 = 300, then 3 × 300 + 100 = 1000, then
            ' × 5 = 5000, then × 2 = 10000, plus one "X".
            Dim sampleString_1 As String = "1234567890123456789012345678901234567890123456789012345678901234567890123456789012345678901234567890"
            Dim sampleString_3 As String = sampleString_1 & sampleString_1 & sampleString_1
            Dim sampleString_12 As String = sampleString_3 & sampleString_3 & sampleString_3 & sampleString_1
            Dim sampleString_60 As String = sampleString_12 & sampleString_12 & sampleString_12 & sampleString_12 & sampleString_12
            Dim sampleString_120 As String = sampleString_60 & sampleString_60
            Dim sampleString_Plus1 As String = sampleString_120 & "X"

            Try

                AcadDocHandler.EnableEvents = False
                pDocLock = CurrentAcDoc.LockDocument

                pTransaction = CurrentAcDoc.TransactionManager.StartTransaction

                Dim pModSp As BlockTableRecord
                pModSp = getModelSpace(pTransaction, CurrentAcDoc.Database, OpenMode.ForWrite)

                Dim Pnt1 As Point3d = New Point3d(0.0, 0.0, 0.0)
                Dim Pnt2 As Point3d = New Point3d(10.0, 10.0, 0.0)
                Dim pLine As Teigha.DatabaseServices.Line = New Teigha.DatabaseServices.Line(Pnt1, Pnt2)
                pModSp.AppendEntity(pLine)
                pTransaction.AddNewlyCreatedDBObject(pLine, True)

                ' The line is appended to the database first, because an extension dictionary
                ' can only be created on an object that belongs to a database.
                Dim pObjId As ObjectId = pLine.ExtensionDictionary
                If Not pObjId.IsValid Then
                    pLine.CreateExtensionDictionary()
                    pObjId = pLine.ExtensionDictionary
                End If

                Dim pAcDBDict As Teigha.DatabaseServices.DBDictionary
                pAcDBDict = pTransaction.GetObject(pObjId, OpenMode.ForWrite)

                Dim HMapKeyString As String = "HMapDB"

                ' The Xrecord is added only when the key is missing. Each run creates a new line,
                ' so on that line the key is always missing.
                If Not pAcDBDict.Contains(HMapKeyString) Then
                    Dim pXrec As Teigha.DatabaseServices.Xrecord = New Teigha.DatabaseServices.Xrecord

                    ' Group code 300 holds a text string in the Xrecord.
                    Dim pResBuf As New Teigha.DatabaseServices.ResultBuffer(
                        New Teigha.DatabaseServices.TypedValue(300, sampleString_Plus1))

                    ' The Xrecord's data is that single text item.
                    pXrec.Data = pResBuf

                    pAcDBDict.SetAt(HMapKeyString, pXrec)

                    pTransaction.AddNewlyCreatedDBObject(pXrec, True)

                End If

                pTransaction.Commit()

            Catch exTORTERIO As System.Exception
                TORTERIOMessaging.MessageAdd2("Unknown Error", exTORTERIO, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Finally
                If Not pTransaction Is Nothing Then
                    pTransaction.Dispose()
                    pTransaction = Nothing
                End If
                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                    pDocLock = Nothing
                End If

                If Not blnOriginalResetEventHandling = AcadDocHandler.EnableEvents Then
                    AcadDocHandler.EnableEvents = blnOriginalResetEventHandling
                End If

            End Try

        End Sub

        <CommandMethod("ANTest07")> Public Shared Sub ANTest07()

            Dim CurrentAcDoc As Document = TORTERIOAcConn.AcadDocument_Current
            Dim pDocLock As DocumentLock = Nothing
            Dim pTransaction As Transaction = Nothing

            Dim pUsePlotter As String = "Print As PDF.pc3"
            Dim pUsePaperSize As String = "A3"
            Dim pNewLayoutName As String = "TempAN01"

            Try

                pDocLock = CurrentAcDoc.LockDocument

                pTransaction = CurrentAcDoc.TransactionManager.StartTransaction

                ' neues Layout anlegen
                Dim ExistingLayoutObjID As ObjectId = Teigha.DatabaseServices.LayoutManager.Current.CreateLayout(pNewLayoutName)
                Dim ExistingLayout As Teigha.DatabaseServices.Layout = pTransaction.GetObject(ExistingLayoutObjID, OpenMode.ForWrite)

                If ExistingLayout.TabSelected = False Then
                    Teigha.DatabaseServices.LayoutManager.Current.CurrentLayout = pNewLayoutName
                End If

                ' PlotSettings(False) is for paper space, and it copies the new layout's settings.
                Dim pPlotSettings As New Teigha.DatabaseServices.PlotSettings(False)
                pPlotSettings.CopyFrom(ExistingLayout)

                Dim pPlotSettingsValidator As Teigha.DatabaseServices.PlotSettingsValidator = Teigha.DatabaseServices.PlotSettingsValidator.Current
                ' The device and media name are set on the copied settings object, which is not
                ' assigned back to the layout.
                pPlotSettingsValidator.SetPlotConfigurationName(pPlotSettings, pUsePlotter, pUsePaperSize)

            Catch exTORTERIO As System.Exception
                Debug.Print("Err: " & exTORTERIO.Message)
            Finally
                If Not pTransaction Is Nothing Then
                    pTransaction.Dispose()
                    pTransaction = Nothing
                End If
                If Not pDocLock Is Nothing Then
                    pDocLock.Dispose()
                    pDocLock = Nothing
                End If

            End Try

        End Sub

    End Class

End Class
