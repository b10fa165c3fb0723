Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput

Public Class F_ValisObjectCreate

  Private Const pShowModal As Boolean = False

  Private Shared pFormShared As F_ValisObjectCreate = Nothing


  Public Sub New()
    ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()
  End Sub


  ''' <summary>
  ''' Reuses the shared form while it is open and visible; otherwise a new one is created. Returns
  ''' True only if the form ends up shown and not disposed.
  ''' </summary>
  Public Shared Function showForm(GisType As Type) As Boolean
    Dim vRetOK As Boolean = True

    If pFormShared IsNot Nothing AndAlso Not pFormShared.IsDisposed AndAlso pFormShared.Visible Then
      ' Know
    Else
      pFormShared = New F_ValisObjectCreate
    End If
    If pFormShared IsNot Nothing AndAlso Not pFormShared.IsDisposed Then
      '' itemCollection in die UserControl geben...
      pFormShared.UC_ValisObjectCreate1.GisType = GisType
      '... und anzeigen
      If Not pFormShared.Visible Then
        Dim dlgMode As Boolean = pShowModal
        Dim dia As Form = pFormShared
        ' Shown modeless through AutoCAD, so the drawing stays usable while the form is open.
        Bricscad.ApplicationServices.Application.ShowModelessDialog(dia)
      Else
        pFormShared.BringToFront()
      End If
    End If

    vRetOK = pFormShared IsNot Nothing AndAlso Not pFormShared.IsDisposed AndAlso pFormShared.Visible
    Return vRetOK
  End Function


  Public Sub doAction() Handles UC_ValisObjectCreate1.doAction
    ' Recorded before any work, so that afterwards only messages added during this run are shown.
    Dim idLast As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID()
    ' 1. aktuelles Form-Fenster verstecken
    Me.Hide()
    ' 2. Aktion ausführen -> Modeless Form darf dabei nicht gemanaged werden, sonst gibt es ein Deadlock
    '   Actions aktualisieren und starten
    HMapValis2.createValisCommandID()

    Dim doc As Document = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
    Dim l As DocumentLock = Nothing
    Dim tr As Transaction = Nothing
    Dim errorInWork As Boolean = False

    Try
      If doc.Database IsNot Nothing Then
        ' The document is locked because this runs from a modeless form rather than from a
        ' command.
        l = doc.LockDocument
        tr = doc.Database.TransactionManager.StartTransaction

        Dim scale As Double = AppGlobal.getDwgScale
        Dim btr As BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)

        Dim createdObjects As New Teigha.DatabaseServices.ObjectIdCollection

        ' The creation type is chosen by the full type name of the property grid's object. The
        ' transaction is committed only when the matching doAction returns a collection.
        ' Types without creation properties leave the grid empty; their combo text names them in
        ' the message below.
        Dim vTypeName As String = If(UC_ValisObjectCreate1.PG_CreationPropsGIS.SelectedObject Is Nothing, UC_ValisObjectCreate1.GisTypeName, UC_ValisObjectCreate1.PG_CreationPropsGIS.SelectedObject.GetType.FullName)
        If vTypeName = GetType(HMapValis2.HMapValis_GisPoint.creationProperties).FullName Then
          Dim mySelection As HMapValis2.HMapValis_GisPoint.creationProperties = UC_ValisObjectCreate1.PG_CreationPropsGIS.SelectedObject
          Dim rv As Teigha.DatabaseServices.ObjectIdCollection = mySelection.doAction(doc.Editor, tr, btr, scale)
          If rv IsNot Nothing Then
            createdObjects = rv
            errorInWork = True
          End If
        ElseIf vTypeName = GetType(HMapValis2.HMapValis_GisLine.creationProperties).FullName Then
          Dim mySelection As HMapValis2.HMapValis_GisLine.creationProperties = UC_ValisObjectCreate1.PG_CreationPropsGIS.SelectedObject
          Dim rv As Teigha.DatabaseServices.ObjectIdCollection = mySelection.doAction(doc.Editor, tr, btr, scale)
          If rv IsNot Nothing Then
            createdObjects = rv
            errorInWork = True
          End If
        ElseIf vTypeName = GetType(HMapValis2.HMapValis_GisBeschriftung.creationProperties).FullName Then
          Dim mySelection As HMapValis2.HMapValis_GisBeschriftung.creationProperties = UC_ValisObjectCreate1.PG_CreationPropsGIS.SelectedObject
          Dim rv As Teigha.DatabaseServices.ObjectIdCollection = mySelection.doAction(doc.Editor, tr, btr, scale)
          If rv IsNot Nothing Then
            createdObjects = rv
            errorInWork = True
          End If
        Else
          ' For an unsupported type nothing is committed, so the transaction is discarded in
          ' Finally.
          TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("GIS-Objekttyp '" & vTypeName & "' noch nicht unterstützt.", Nothing, , , Nothing)
          errorInWork = False
        End If
        If errorInWork Then tr.Commit()

      Else
        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine DWG aktuell im Applikationsfenster", Nothing, , , Nothing)
      End If

    Catch ex As Exception
      TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten", ex, , , Nothing)

    Finally
      ' The transaction is disposed before the lock is released; uncommitted changes are dropped
      ' here.
      If tr IsNot Nothing Then tr.Dispose()
      tr = Nothing
      If l IsNot Nothing Then l.Dispose()
      l = Nothing
    End Try

    ' 3. Modeless Form „wieder aufwecken“ (Show)
    Me.Show()

    ' Nur wenn neue Meldung(en) vorhanden sind, dann anzeigen:
    If idLast < TORTERIOTools.TORTERIOMessaging.MessagesLastID() Then
      ' Neue Meldungen anzeigen
      TORTERIOTools.TORTERIOMessaging.MessagesShow(idLast)
    End If
  End Sub


  Public Sub closeAction() Handles UC_ValisObjectCreate1.closeAction
    '' Alles plätten ...
    Me.Close()
    ' After disposal, the next showForm sees IsDisposed and builds a new form.
    Me.Dispose()
  End Sub

End Class
