' Keeps a shared registry of ValisDoc wrappers, one per open drawing, matched by document name.
' refreshValisDocColl walks the host's document manager and lets getValisDoc reuse or create a
' wrapper for each drawing. It then drops wrappers whose drawing is no longer open and updates the
' current wrapper from the active document. The registry is static and shared by every instance.
' Finalizing sets the list to Nothing, and initializeValues must rebuild it before getValisDoc can
' run again. The class also caches the database's table list and offers helpers to rebuild indexes
' and drop tables.
Imports Bricscad.ApplicationServices.Application
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports System
Imports Teigha.DatabaseServices
Imports Bricscad.ApplicationServices

Public Class ValisApp
#Region "Constants and variables"
  Private Const AppName = "HMap-Valis Interface"
  Private pIsValid As Boolean = True
  Friend Shared pUIValisControl As UC_ValisMain = Nothing
  Private Shared pValisDocColl As List(Of ValisDoc) = New List(Of ValisDoc)
  Private Shared pValisDocCurrent As ValisDoc = Nothing

  Private Shared pValisDbTables As DataTable = Nothing
  ''' <summary>
  ''' Connection IP the cached table list was loaded for. getDbTables reuses the cache only while a
  ''' new connection reports the same IP.
  ''' </summary>
  Private Shared pValisDbTables_chacheValidForDBConnIP As String = ""

#End Region

#Region "initialize/start - clean up/end"
  ''' <summary>
  ''' A list already exists when the type loads, so the rebuild below runs only after
  ''' finalizeDocColl has set it to Nothing, which ReInit triggers. Returns False only when
  ''' refreshValisDocColl fails.
  ''' </summary>
  Private Function initializeValues(ByVal ReInit As Boolean, ByVal SendErrMsg As Boolean) As Boolean
    initializeValues = True

    If ReInit = True Then      'only cleanup if refreshing due to new Document
      finalizeDocColl()
    End If

    If pValisDocColl Is Nothing Then
      pValisDocColl = New List(Of ValisDoc)
      'fill Valis-DocColl with all opened (and activated) Autocad-Docs
      If refreshValisDocColl(SendErrMsg) Then

        Dim tValisDoc As ValisDoc = getValisDocCurrent(SendErrMsg)
        If Not tValisDoc Is Nothing Then
          tValisDoc.setUI()
        End If
      Else
        'error initializing DocColl
        initializeValues = False
      End If
    End If
  End Function

#End Region
#Region "Documents"

  Public Shared Function refreshValisDocColl(ByVal SendErrMsg As Boolean) As Boolean
    Dim tappVersion As String
    Dim tValisDoc As ValisDoc

    refreshValisDocColl = True
    Try
      ' Reading the host version serves as a probe; if it throws, nothing is refreshed.
      tappVersion = Bricscad.ApplicationServices.Application.Version.ToString
    Catch ex As Exception
      refreshValisDocColl = False
    End Try

    If refreshValisDocColl Then

      Try
        Dim tDocColl As DocumentCollection = Bricscad.ApplicationServices.Application.DocumentManager
        For Each tAcadDoc As Document In tDocColl
          If tAcadDoc.Database Is Nothing Then
          Else
            ' Called for the registry side effect of reusing or creating the drawing's wrapper;
            ' the returned value is not needed here.
            tValisDoc = getValisDoc(tAcadDoc, False)
          End If
        Next

        'remove ValisDocs deposited in the Dic for not opened documents
        For zPos As Integer = pValisDocColl.Count - 1 To 0 Step -1
          ' The outer loop runs backwards so Remove does not skip entries. A wrapper whose name
          ' lookup throws counts as not open and is removed.
          Dim chkValisDoc As ValisDoc = pValisDocColl(zPos)
          Dim isContained As Boolean = False
          For Each tAcadDoc As Document In Bricscad.ApplicationServices.Application.DocumentManager
            Try
              If tAcadDoc.Name = chkValisDoc.AcadDoc.Name Then
                isContained = True
                Exit For
              End If
            Catch ex As Exception
            End Try
          Next
          If Not isContained Then
            pValisDocColl.Remove(chkValisDoc)
          End If
        Next

        ' Sets pValisDocCurrent to the active drawing's wrapper, or to Nothing.
        getValisDocCurrent(SendErrMsg)

      Catch ex As Exception
        refreshValisDocColl = False
      End Try
    End If
    ' Callers get False when the version probe fails or the refresh throws, True otherwise.
    Return refreshValisDocColl
  End Function

  ''' <summary>
  ''' After myFinalize on each wrapper the list is emptied and dropped, so isValid turns False and
  ''' getValisDoc cannot run until the list is rebuilt.
  ''' </summary>
  Private Sub finalizeDocColl()
    If Not pValisDocColl Is Nothing Then
      For Each pValisDoc As ValisDoc In pValisDocColl
        pValisDoc.myFinalize()
        pValisDoc = Nothing
      Next
      pValisDocColl.Clear()
      pValisDocColl = Nothing
    End If
  End Sub

  Public Sub myFinalize()
    finalizeDocColl()
    pIsValid = False
  End Sub

  ''' <summary>
  ''' True only while this instance has not been finalized and the shared list exists.
  ''' </summary>
  Public ReadOnly Property isValid() As Boolean
    Get
      isValid = pIsValid AndAlso Not pValisDocColl Is Nothing
    End Get
  End Property

  ''' <summary>
  ''' Stores nothing itself; reads and writes go straight to AcadDocHandler.EnableEvents.
  ''' </summary>
  Public Shared Property HMapEventsEnabled As Boolean
    Set(value As Boolean)
      AcadDocHandler.EnableEvents = value
    End Set
    Get
      Return AcadDocHandler.EnableEvents
    End Get
  End Property


#End Region

  ''' <summary>
  ''' Reuses the cache when it holds rows and a new ValisDbConnect reports the IP recorded at the
  ''' last successful load. An empty result leaves a table with columns but no rows and keeps the
  ''' old IP, so the next call queries again. An exception makes the function return Nothing.
  ''' </summary>
  Public Shared Function getDbTables(ValisDbConnIP As String) As DataTable
    Try
      Dim tValisConn As New ValisDbConnect
      If pValisDbTables IsNot Nothing AndAlso pValisDbTables.Rows.Count > 0 AndAlso tValisConn.DBConnIP = pValisDbTables_chacheValidForDBConnIP Then
        'use cached  DataTable

        'avoid requerying everytime user openDia..  
        ' following changes not jet detected:  new Tables, deleted or renamed Tables

      Else

        pValisDbTables = New DataTable
        pValisDbTables.Columns.Add("DbID", GetType(Integer))
        pValisDbTables.Columns.Add("DbName", GetType(String))
        pValisDbTables.Columns.Add("FullStr", GetType(String))
        Dim tTableList As DataTable = ValisDbConnect.getData(My.Settings.VALIS_SQL_DbTablesQueryUser, False, False, "V_DATENBANK_TEMP", True, False, True)

        If tTableList IsNot Nothing AndAlso tTableList.Rows.Count > 0 Then
          Dim rowIndex As Integer = 0
          For Each row As DataRow In tTableList.Rows
            ' Val reads the leading number of the ID text, so a non-numeric ID becomes 0. The name
            ' ROADS with ID 12 gives the display text "ROADS [12]".
            Dim tID As Integer = Val(row("ID").ToString)
            Dim tName As String = row("NAME").ToString
            Dim tFullStr As String = tName & " [" & tID & "]"

            pValisDbTables.Rows.Add(tID, tName, tFullStr)
          Next
          pValisDbTables_chacheValidForDBConnIP = tValisConn.DBConnIP
        Else
          ' During initialization the message is tagged NotFound instead of using the default
          ' type.
          If HMapLoad.pIsInitializing = False Then
            MessageAdd2("no valid Valis DB-Tables found")
          Else
            MessageAdd2("no valid Valis DB-Tables found", Nothing, MsgTypes.NotFound)
          End If
        End If
      End If
    Catch ex As Exception
      MessageAdd2("Error getting Valis DB-Tables to SelectionList", ex)
      pValisDbTables = Nothing
    End Try
    Return pValisDbTables
  End Function

#Region "ValisDoc"
  ''' <summary>
  ''' Returns Nothing for a missing or disposed document or database. Otherwise it returns the first
  ''' wrapper with the same document name, or creates, registers and returns a new one. A wrapper
  ''' whose name cannot be read is skipped in the match.
  ''' </summary>
  Public Shared Function getValisDoc(ByRef AcadDoc As Document, ByVal SendErrMsg As Boolean) As ValisDoc
    Dim tValisDoc As ValisDoc = Nothing

    If Not AcadDoc Is Nothing AndAlso Not AcadDoc.IsDisposed _
    AndAlso Not AcadDoc.Database Is Nothing AndAlso Not AcadDoc.Database.IsDisposed Then

      For Each pValisDoc As ValisDoc In pValisDocColl
        Try
          If pValisDoc.AcadDoc.Name = AcadDoc.Name Then
            tValisDoc = pValisDoc
            Exit For
          End If
        Catch ex As Exception
        End Try
      Next
      If tValisDoc Is Nothing Then
        tValisDoc = New ValisDoc(AcadDoc)
        pValisDocColl.Add(tValisDoc)
      End If
    Else
    End If
    Return tValisDoc
  End Function

  ''' <summary>
  ''' Always overwrites pValisDocCurrent, with Nothing when there is no active drawing with a
  ''' database or no wrapper could be obtained.
  ''' </summary>
  Public Shared Function getValisDocCurrent(ByVal SendErrMsg As Boolean) As ValisDoc
    Dim tValisDoc As ValisDoc = Nothing

    Dim tDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
    If Not tDoc Is Nothing AndAlso Not tDoc.Database Is Nothing Then
      Dim tnewValisDoc As ValisDoc = getValisDoc(tDoc, SendErrMsg)
      If Not tnewValisDoc Is Nothing Then
        tValisDoc = tnewValisDoc
        pValisDocCurrent = tnewValisDoc
      Else
        If SendErrMsg Then
          MessageAdd2("Aktuelle DWG kann nicht als ValisDoc verwendet werden ('" & tDoc.Name & "')")
        End If

        tValisDoc = Nothing
        pValisDocCurrent = Nothing
      End If
    Else
      tValisDoc = Nothing
      pValisDocCurrent = Nothing
    End If

    Return tValisDoc
  End Function

  ''' <summary>
  ''' Builds a throwaway ValisDoc for each open drawing only to test isValid; these wrappers are not
  ''' added to the registry. The padded labels keep the names aligned.
  ''' </summary>
  Public Shared Function getListOfActiveDWG() As List(Of String)
    Dim tStrList As New List(Of String)
    For Each DwgDoc As Document In Bricscad.ApplicationServices.Application.DocumentManager
      Dim tValidaoest As New ValisDoc(DwgDoc)
      If tValidaoest IsNot Nothing AndAlso tValidaoest.isValid Then
        tStrList.Add("ValisDoc: ..... " & DwgDoc.Name)
      Else
        tStrList.Add("No ValisDoc: .. " & DwgDoc.Name)
      End If
    Next
    Return tStrList
  End Function

  ''' <summary>
  ''' Rebuilds each index whose name starts with V_ but not V_DB_, so V_ROADS_IDX is rebuilt and
  ''' V_DB_MAIN is skipped. The name is quoted so its case is kept. A failed rebuild is reported and
  ''' makes the result False, but the loop continues. With no matching indexes the result stays
  ''' True.
  ''' </summary>
  Public Shared Function regenIndex() As Boolean
    regenIndex = True
    Dim tCntr As Integer = 0
    Dim tCntrE As Integer = 0
    Dim tTable As DataTable = ValisDbConnect.getData("select index_name, status from all_indexes order by index_name asc", False, False, "IndexTables", False, False, True)
    If tTable IsNot Nothing AndAlso tTable.Rows.Count > 0 Then
      For Each tRow As DataRow In tTable.Rows
        Dim tIdxName As String = tRow("INDEX_NAME").ToString
        If tIdxName.StartsWith("V_") AndAlso Not tIdxName.StartsWith("V_DB_") Then
          Dim tSQLUpdate As String = "alter index """ & tIdxName & """ rebuild"
          If ValisDbConnect.runSqlStatement(tSQLUpdate) = False Then
            MessageAdd2("Fehler beim Reindizieren von Index '" & tIdxName & "'.")
            Debug.Print("Index '" & tIdxName & "' failed ")
            regenIndex = False
            tCntrE += 1
          Else
            Debug.Print("Index '" & tIdxName & "' succeeded ")
            tCntr += 1
          End If
          Debug.Print("reindexing: " & tIdxName)
        End If
      Next
    End If
  End Function
  ''' <summary>
  ''' Compares upper-cased names against the upper-cased Like pattern, so tmp_* matches TMP_A and
  ''' Tmp_B. PURGE drops each matching table without keeping it in the recycle bin. Any failed drop
  ''' makes the result False while the loop goes on.
  ''' </summary>
  Public Shared Function deleteTables(TableNameFilter As String) As Boolean
    deleteTables = True
    Dim tTable As DataTable = ValisDbConnect.getData("SELECT * FROM all_tables;", False, False, "IndexTables", False, False, True)
    If tTable IsNot Nothing AndAlso tTable.Rows.Count > 0 Then
      For Each tRow As DataRow In tTable.Rows
        Dim tTableName As String = tRow("TABLE_NAME").ToString
        If tTableName.ToUpper Like TableNameFilter.ToUpper Then
          Debug.Print("DeleteTable: " & tTableName)
          Dim tSQLDrop As String = "drop table """ & tTableName & """ PURGE"

          If ValisDbConnect.runSqlStatement(tSQLDrop) = False Then
            MessageAdd2("Fehler beim Reindizieren von Index '" & tTableName & "'.")
            deleteTables = False
          End If

        End If


      Next
    End If
  End Function
#End Region

End Class
