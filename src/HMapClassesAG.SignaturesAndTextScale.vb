' Defines several commands built on HMapClassBaseAG, each bound to a property grid and a text box,
' whose setPropertyGridContent decides what the grid shows and then calls setCommandName.
' AGTextScale and AGTextUnderline load their options from My.Settings in their constructors and
' expose them as grid properties. Their startCommand gathers text objects from the pre-selection
' or from interactive picks and edits them inside one document lock and transaction. The Finally
' block releases both. Each startCommand records the last message id before working and displays
' any messages logged after it, so errors are gathered rather than raised.
Option Strict On
Option Explicit On
Option Infer Off

Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Imports TORTERIO.TORTERIOAcadTools.TORTERIOAcAnonymousBlock

Imports TORTERIO.TORTERIOStringLib.TORTERIOStringLib.TORTERIOStringOperations
Imports TORTERIO.TORTERIOStringLib.TORTERIOStringLib.TORTERIOLengthOperations
Imports TORTERIO.TORTERIOStringLib.TORTERIOStringLib.TORTERIOAreaOperations

Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcDocument
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcEvents
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcVisibility
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports System.ComponentModel

Partial Public Class HMapClassesAG

#Region "AGPunktInterpolate"
  Partial Public Class AGPunktInterpolate
    Inherits HMapClassBaseAG

    ''' <summary>
    ''' Gives the grid a single read-only entry, because this command has no editable options; it
    ''' only tells the user to click start.
    ''' </summary>
    <DisplayName("Info")> _
    <Description("Keine Eigenschaften / Klick auf 'Start / OK'")> _
    <Category("Info")> _
    Public ReadOnly Property Info As String
      Get
        Return "Keine Eigenschaften / Klick auf 'Start / OK'"
      End Get
    End Property

    ''' <summary>
    ''' Runs interpolatePoints on the active document and then redraws the screen. Any exception is
    ''' logged instead of propagating, and new messages are shown at the end.
    ''' </summary>
    Public Function startCommand() As Boolean
      ' Snapshot of the newest message id; the comparison after the Try tells whether anything was
      ' logged during the run. Example: if the id is 17 here and two messages are added, the later
      ' id is 19 > 17, and 17 is passed to MessagesShow.
      Dim errorCounter1 As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
      Dim acDoc As Document = Nothing
      Dim acDocLocked As DocumentLock = Nothing
      Dim acTransact As Transaction = Nothing
      Try
        acDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        interpolatePoints()
        acDoc.Editor.UpdateScreen()
      Catch ex As Exception
        TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
      Finally
        If acTransact IsNot Nothing Then
          acTransact.Dispose()
          acTransact = Nothing
        End If
        If acDocLocked IsNot Nothing Then
          acDocLocked.Dispose()
          acDocLocked = Nothing
        End If
      End Try
      If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > errorCounter1 Then
        TORTERIOMessaging.MessagesShow(errorCounter1, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
      End If
    End Function


    ''' <summary>
    ''' No options exist to persist, so there is nothing to save here.
    ''' </summary>
    Public Function saveAsDefaults() As Boolean
      Dim savedOK As Boolean = False
      Try
        '--- nothing to do ---
      Catch ex As Exception
        TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
      End Try
    End Function

    ''' <summary>
    ''' Shows this object itself in the grid unless only the command name should be refreshed;
    ''' setCommandName runs in both cases.
    ''' </summary>
    Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, _
                                                     Optional ByVal NewBlockName As String = "") As Boolean
      If updateCommandNameOnly = False Then pPG.SelectedObject = Me
      setCommandName()
    End Function

  End Class

  Partial Public Class AGBoesch
    Inherits HMapClassBaseAG

    ''' <summary>
    ''' Passed to the base constructor as this command's identifier.
    ''' </summary>
    Private Const thisCommandName As String = "AG_BOESCH"

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox)
      MyBase.New(PG, TxtBox, thisCommandName)
    End Sub

    ''' <summary>
    ''' Forwards the value source to the base; setPropertyGridContent branches on pCalledFromMenu
    ''' and pCalledFromSelectedObject afterwards.
    ''' </summary>
    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox, calledFrom As TORTERIO.HMap.HMapClassesAG.ValueSource)
      MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
    End Sub

    ''' <summary>
    ''' When called from the menu, the grid gets a fresh AGBoeschDetail on the same grid, so the
    ''' editable options live in that detail object. When called from a selected object, the grid is
    ''' left as it is. Any other origin throws before setCommandName, so the name is not updated in
    ''' that case.
    ''' </summary>
    Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, _
                                                     Optional ByVal NewBlockName As String = "") As Boolean
      If pCalledFromMenu Then
        If updateCommandNameOnly = False Then pPG.SelectedObject = New AGBoeschDetail(pPG)
      ElseIf pCalledFromSelectedObject Then
        '--- do nothing  ...ist doch nichts da zum Editieren ;-) ---
      Else
        ' Propagates to the caller of setPropertyGridContent; nothing here catches it.
        Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
      End If
      setCommandName()
    End Function


  End Class

#End Region

#Region "AGMauer"

  Partial Public Class AGMauer
    Inherits HMapClassBaseAG

    Private Const thisCommandName As String = "AG_MAUER"

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox)
      MyBase.New(PG, TxtBox, thisCommandName)
    End Sub

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox, calledFrom As TORTERIO.HMap.HMapClassesAG.ValueSource)
      MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
    End Sub

    ''' <summary>
    ''' Same three-way branching as AGBoesch, with AGMauerDetail as the menu content.
    ''' </summary>
    Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, _
                                                     Optional ByVal NewBlockName As String = "") As Boolean
      If pCalledFromMenu Then
        If updateCommandNameOnly = False Then pPG.SelectedObject = New AGMauerDetail(pPG)
      ElseIf pCalledFromSelectedObject Then
        '--- do nothing ---
      Else
        Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
      End If
      setCommandName()
    End Function

  End Class

#End Region

#Region "AGTreppe"
  Partial Public Class AGTreppe
    Inherits HMapClassBaseAG

    Private Const thisCommandName As String = "AG_TREPPE"

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox)
      MyBase.New(PG, TxtBox, thisCommandName)
    End Sub

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox, calledFrom As TORTERIO.HMap.HMapClassesAG.ValueSource)
      MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
    End Sub

    ''' <summary>
    ''' Same branching as AGBoesch, with AGTreppeDetail as the menu content.
    ''' </summary>
    Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, _
                                                     Optional ByVal NewBlockName As String = "") As Boolean
      If pCalledFromMenu Then
        If updateCommandNameOnly = False Then pPG.SelectedObject = New AGTreppeDetail(pPG)
      ElseIf pCalledFromSelectedObject Then
        '--- do nothing ---
      Else
        Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
      End If
      setCommandName()
    End Function

  End Class

#End Region

#Region "AGZaun"
  Partial Public Class AGZaun
    Inherits HMapClassBaseAG

    Private Const thisCommandName As String = "AG_ZAUN"

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox)
      MyBase.New(PG, TxtBox, thisCommandName)
    End Sub

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox, calledFrom As TORTERIO.HMap.HMapClassesAG.ValueSource)
      MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
    End Sub

    ''' <summary>
    ''' Same branching as AGBoesch, with AGZaunDetail as the menu content.
    ''' </summary>
    Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, _
                                                     Optional ByVal NewBlockName As String = "") As Boolean
      If pCalledFromMenu Then
        If updateCommandNameOnly = False Then pPG.SelectedObject = New AGZaunDetail(pPG)
      ElseIf pCalledFromSelectedObject Then
        '--- do nothing ---
      Else
        Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
      End If
      setCommandName()
    End Function

  End Class

#End Region

#Region "AGTextScale"

  ''' <summary>
  ''' Scales the height of TEXT and MTEXT entities, either by multiplying the current height or by
  ''' setting a fixed height. The grid edits this object directly.
  ''' </summary>
  Public Class AGTextScale
    Inherits HMapClassBaseAG

    Private Const thisCommandName As String = "AG_TEXTSCALE"

    ''' <summary>
    ''' Multiplier in relative mode, target height in absolute mode. The setter only accepts values
    ''' above zero.
    ''' </summary>
    Private pScaleFactor As Double
    Private pScaleFactorIsRelative As Boolean

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox)
      MyBase.New(PG, TxtBox, thisCommandName)
      ' Both constructors load the last saved defaults, so the grid opens with the values of the
      ' previous run that saved them.
      pScaleFactor = My.Settings.HMapAG_TextScale_ScaleFactor
      pScaleFactorIsRelative = My.Settings.HMapAG_TextScale_ScaleFactorIsRelative
    End Sub

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox, calledFrom As TORTERIO.HMap.HMapClassesAG.ValueSource)
      MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
      pScaleFactor = My.Settings.HMapAG_TextScale_ScaleFactor
      pScaleFactorIsRelative = My.Settings.HMapAG_TextScale_ScaleFactorIsRelative
    End Sub

    <DisplayName("Skalierfaktor")> _
    <Description("Skalierfaktor für Text")> _
    <Category("Text skalieren")> _
    Public Property ScaleFactor As Double
      Get
        Return pScaleFactor
      End Get
      Set(ByVal value As Double)
        ' Zero or negative input shows a message box and keeps the previous value. Example:
        ' entering -2 while the factor is 1.5 leaves it at 1.5, so no text can be given a zero or
        ' negative height through this setter.
        If value <= 0.0 Then
          MsgBox("Wert 'Skalierfaktor' muss > 0.0 sein")
        Else
          pScaleFactor = value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Chooses the branch in startCommand. Example with factor 2.0 and a text 2.5 high: relative
    ''' gives 5.0, absolute gives 2.0 whatever the old height was.
    ''' </summary>
    <DisplayName("Skalierfaktor ist Relativangabe")> _
    <Description("Skalierfaktor ist 'relativ' zu aktueller Skalierung (Multiplikator) oder 'absolut' ... dann wird dem Text dieser Wert als Texthöhe.")> _
    <Category("Text skalieren")> _
    Public Property ScaleFactorIsRelativ As Boolean
      Get
        Return pScaleFactorIsRelative
      End Get
      Set(ByVal value As Boolean)
        pScaleFactorIsRelative = value
      End Set
    End Property

    ''' <summary>
    ''' Collects text ids first without locking, then opens the lock and transaction only if
    ''' something was found. It edits each object and commits once. Defaults are saved only when the
    ''' run logged no new message.
    ''' </summary>
    Public Function startCommand() As Boolean
      Dim errorCounter1 As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
      Dim acDoc As Document = Nothing
      Dim acDocLocked As DocumentLock = Nothing
      Dim acTransact As Transaction = Nothing
      Dim counter As Integer = 0
      Dim counterError As Integer = 0
      Try
        acDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        ' Without a database nothing happens and no message is logged.
        If acDoc.Database IsNot Nothing Then
          Dim objectIDs As New ObjectIdCollection
          'Get DBTEXT/MTEXT already selected...
          Dim selResult0 As PromptSelectionResult = acDoc.Editor.SelectImplied
          If selResult0 IsNot Nothing AndAlso selResult0.Value IsNot Nothing AndAlso selResult0.Value.GetObjectIds.Length > 0 Then
            For Each oId As ObjectId In selResult0.Value.GetObjectIds
              If oId.IsValid AndAlso (Not oId.IsErased) AndAlso
                 (oId.ObjectClass.DxfName = "TEXT" OrElse oId.ObjectClass.DxfName = "MTEXT") Then
                '--- all other types => not valid => not selected ---
                objectIDs.Add(oId)
              End If
            Next
          End If
          'Get DBTEXT/MTEXT through user selection...
          If objectIDs.Count <= 0 Then
            AcSetFocus()
            ' The returned ids are re-checked with the same validity and DXF-name test as the
            ' pre-selection.
            Dim selSet As SelectionSet = getSelectionSet_ByObjectType(acDoc.Editor, "TEXT,MTEXT", "*", True, True, "Textobjekte wählen: ")
            If selSet IsNot Nothing AndAlso selSet.GetObjectIds.Length > 0 Then
              For Each oId As ObjectId In selSet.GetObjectIds
                If oId.IsValid AndAlso (Not oId.IsErased) AndAlso
                   (oId.ObjectClass.DxfName = "TEXT" OrElse oId.ObjectClass.DxfName = "MTEXT") Then
                  '--- all other types => not valid => not selected ---
                  objectIDs.Add(oId)
                End If
              Next
            End If
          End If
          'Do processing
          If objectIDs.Count > 0 Then
            AcSetFocus()
            ' The document is locked before the transaction starts and stays locked until the
            ' Finally block, which disposes the transaction first and the lock second.
            acDocLocked = acDoc.LockDocument
            acTransact = acDoc.Database.TransactionManager.StartTransaction
            For Each oId As ObjectId In objectIDs
              ' DBText keeps its height in Height, MText in TextHeight. Each object has its own
              ' Try, so an object that cannot be opened for write or changed only raises
              ' counterError and the loop goes on.
              If oId.ObjectClass.DxfName = "TEXT" Then
                Try
                  Dim t As DBText = CType(acTransact.GetObject(oId, OpenMode.ForWrite), DBText)
                  If pScaleFactorIsRelative Then
                    ' Example: height 3.5 with factor 0.5 becomes 1.75.
                    t.Height = t.Height * pScaleFactor
                  Else
                    t.Height = pScaleFactor
                  End If
                  counter += 1
                Catch ex As Exception
                  counterError += 1
                End Try
              ElseIf oId.ObjectClass.DxfName = "MTEXT" Then
                Try
                  Dim t As MText = CType(acTransact.GetObject(oId, OpenMode.ForWrite), MText)
                  If pScaleFactorIsRelative Then
                    t.TextHeight = t.TextHeight * pScaleFactor
                  Else
                    t.TextHeight = pScaleFactor
                  End If
                  counter += 1
                Catch ex As Exception
                  counterError += 1
                End Try
              Else
                '--- noch nichts / sollte niemals passieren
              End If
            Next
            ' One commit saves all successful edits together. If an exception reaches the outer
            ' Catch instead, the transaction is disposed uncommitted and every edit of this run is
            ' discarded.
            acTransact.Commit()
            acDoc.Editor.UpdateScreen()
            ' Reports both counts, e.g. "Texte bearbeitet: 5 / nicht bearbeitbar: 1". Per-object
            ' failures are only counted here and never logged as messages.
            AcSendMessage("Texte bearbeitet: " & counter.ToString & " / nicht bearbeitbar: " & CStr(counterError), True, False, True)
          End If
        End If
      Catch ex As Exception
        TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
      Finally
        If acTransact IsNot Nothing Then
          acTransact.Dispose()
          acTransact = Nothing
        End If
        If acDocLocked IsNot Nothing Then
          acDocLocked.Dispose()
          acDocLocked = Nothing
        End If
      End Try
      ' Because counterError adds no messages, objects that failed do not block saving. Only
      ' logged errors keep the old defaults.
      If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > errorCounter1 Then
        TORTERIOMessaging.MessagesShow(errorCounter1, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
      Else
        saveAsDefaults()
      End If

    End Function


    ''' <summary>
    ''' Copies both fields into the settings and calls Save so they persist across sessions. A
    ''' failure is logged, not raised.
    ''' </summary>
    Public Function saveAsDefaults() As Boolean
      Dim savedOK As Boolean = False
      Try
        My.Settings.HMapAG_TextScale_ScaleFactor = pScaleFactor
        My.Settings.HMapAG_TextScale_ScaleFactorIsRelative = pScaleFactorIsRelative
        My.Settings.Save()
      Catch ex As Exception
        TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
      End Try
    End Function

    Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, _
                                                     Optional ByVal NewBlockName As String = "") As Boolean
      ' The grid edits this object directly, so changes to ScaleFactor go straight into the fields
      ' read by startCommand.
      If updateCommandNameOnly = False Then pPG.SelectedObject = Me
      setCommandName()
    End Function

  End Class

#End Region

#Region "AGTextunderline"

  Partial Public Class AGTextUnderline
    Inherits HMapClassBaseAG

    Private Const thisCommandName As String = "AG_TEXTUNDERLINE"

    ''' <summary>
    ''' Single or double underline option, loaded from settings in both constructors and written
    ''' back by saveAsDefaults.
    ''' </summary>
    Private pTextUnderlineDouble As Boolean

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox)
      MyBase.New(PG, TxtBox, thisCommandName)
      pTextUnderlineDouble = My.Settings.HMapAG_TextUnderline_Double
    End Sub

    Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid, ByRef TxtBox As System.Windows.Forms.TextBox, calledFrom As TORTERIO.HMap.HMapClassesAG.ValueSource)
      MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
      pTextUnderlineDouble = My.Settings.HMapAG_TextUnderline_Double
    End Sub

    <DisplayName("Doppelt unterstreichen")> _
    <Description("Unterstreichen des Textes mit zwei Linien (alternativ nur eine Linie)")> _
    <Category("Text unterstreichen")> _
    Public Property TextUnderlineDouble As Boolean
      Get
        Return pTextUnderlineDouble
      End Get
      Set(ByVal value As Boolean)
        pTextUnderlineDouble = value
      End Set
    End Property

    ''' <summary>
    ''' Saves defaults before any work, so the chosen option persists even if the run fails. The
    ''' lock and transaction are opened up front because both the pre-selection and the interactive
    ''' picks call doUnderline within the same transaction.
    ''' </summary>
    Public Function startCommand() As Boolean
      Dim errorCounter1 As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
      Dim acDoc As Document = Nothing
      Dim acDocLocked As DocumentLock = Nothing
      Dim acTransact As Transaction = Nothing
      Try
        saveAsDefaults()
        acDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        If acDoc.Database IsNot Nothing Then
          acDocLocked = acDoc.LockDocument
          acTransact = acDoc.Database.TransactionManager.StartTransaction
          '******************************
          ' Texte schon gewählt ?
          '******************************
          Dim gotAll As Boolean = False
          ' Each valid TEXT or MTEXT in the pre-selection goes to doUnderline; the first failure
          ' logs a message and stops the loop. gotAll becomes true whenever the pre-selection was
          ' non-empty, even if it held no text, so the prompt is skipped and the transaction is
          ' committed.
          Dim selResult0 As PromptSelectionResult = acDoc.Editor.SelectImplied
          If selResult0 IsNot Nothing AndAlso selResult0.Value IsNot Nothing AndAlso selResult0.Value.GetObjectIds.Length > 0 Then
            For Each oId As ObjectId In selResult0.Value.GetObjectIds
              If oId.IsValid AndAlso
                 (Not oId.IsErased) AndAlso
                 (oId.ObjectClass.DxfName = "TEXT" OrElse oId.ObjectClass.DxfName = "MTEXT") Then
                '--- all other types => not valid => not selected ---
                If doUnderline(acTransact, oId) = False Then
                  TORTERIOMessaging.MessageAdd2("Fehler bei Unterstreichung aufgetreten", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                  Exit For
                End If
              End If
            Next
            gotAll = True
          End If
          '******************************
          ' Texte wählen lassen
          '******************************
          If gotAll = False Then
            AcSetFocus()
            Dim text_keywords() As String = {"AcDbText", "AcDbMText", "AcDbAttribute"}
            ' Repeats single picks until the pick returns Nothing or doUnderline fails. A wrong
            ' type only prints a message and prompts again, and an exception is logged while the
            ' loop continues. Attributes are accepted here, unlike on the pre-selection path.
            While True
              Try

                Dim acDbObj_or_Nothing As DBObject = selectSingleNested_byGeomName(acTransact, acDoc, "Text/Attribut wählen: ", "*", OpenMode.ForRead, "", Nothing)
                ' Exact type equality is used, so only these three concrete types count as text.
                If acDbObj_or_Nothing IsNot Nothing AndAlso
                   (acDbObj_or_Nothing.GetType.Equals(GetType(DBText)) OrElse
                    acDbObj_or_Nothing.GetType.Equals(GetType(MText)) OrElse
                    acDbObj_or_Nothing.GetType.Equals(GetType(AttributeReference))) Then
                  ' gotAll stays true after the first success, so ending the loop later by a
                  ' cancel or a failure still commits the earlier picks. If the very first pick
                  ' fails, nothing is committed.
                  If doUnderline(acTransact, acDbObj_or_Nothing.ObjectId) = True Then
                    gotAll = True
                  Else
                    TORTERIOMessaging.MessageAdd2("Fehler bei Unterstreichung aufgetreten", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    Exit While
                  End If
                ElseIf acDbObj_or_Nothing Is Nothing Then
                  Exit While
                Else
                  AcSendMessage("Falscher Objekttyp gewählt (zulässig: Text, MText, Attribut)", True, False, True)
                End If
              Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler bei Unterstreichung aufgetreten", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
              End Try
            End While
          End If
          ' Without any successful underline, the transaction is disposed in Finally without a
          ' commit, which discards it.
          If gotAll = True Then
            acTransact.Commit()
            acDoc.Editor.UpdateScreen()
          End If
        End If
      Catch ex As Exception
        TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
      Finally
        If acTransact IsNot Nothing Then
          acTransact.Dispose()
          acTransact = Nothing
        End If
        If acDocLocked IsNot Nothing Then
          acDocLocked.Dispose()
          acDocLocked = Nothing
        End If
      End Try
      If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > errorCounter1 Then
        TORTERIOMessaging.MessagesShow(errorCounter1, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
      End If
    End Function

    ''' <summary>
    ''' Writes the underline option to the settings and saves them; errors are logged through the
    ''' messaging log.
    ''' </summary>
    Public Function saveAsDefaults() As Boolean
      Dim savedOK As Boolean = False
      Try
        My.Settings.HMapAG_TextUnderline_Double = pTextUnderlineDouble
        My.Settings.Save()
      Catch ex As Exception
        TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
      End Try
    End Function

    ''' <summary>
    ''' Shows this object in the grid so TextUnderlineDouble can be edited before startCommand.
    ''' </summary>
    Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, _
                                                     Optional ByVal NewBlockName As String = "") As Boolean
      If updateCommandNameOnly = False Then pPG.SelectedObject = Me
      setCommandName()
    End Function

  End Class

#End Region

End Class
