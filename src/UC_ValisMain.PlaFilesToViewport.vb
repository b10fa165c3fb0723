' Links a combo box of PLA file names and a button on the VALIS user control to the viewports of
' the current drawing. The combo's choice is saved in the user settings as soon as it changes. The
' button reads the chosen PLA file and maps each layer's numeric description to its layer record.
' It then turns every zero bit in the layer settings of the file's 'DATEN' view into a layer to
' freeze, and refreezes the current layout's viewports after the first one inside one transaction.
' Errors go to the shared message list, and only the messages added during the click are shown at
' the end.
Imports TORTERIO.HMap.GlobalResources
Imports TORTERIO.TORTERIOTools

Imports Microsoft.VisualBasic.FileIO

Imports System.Math
Imports System.IO.Path
Imports System.Xml.XPath

Imports Acad = Bricscad.ApplicationServices.Application
Imports ADB = Teigha.DatabaseServices
Imports AcadApp = Bricscad.ApplicationServices
Imports AcColor = Teigha.Colors
Imports AcLayout = Teigha.DatabaseServices.LayoutManager
Imports AcWindows = Bricscad.Windows
Imports AcRx = Teigha.Runtime

Imports TORTERIO.TORTERIOAcadConn

Imports HMapDRM
Imports HMapREG
Imports TORTERIODkmTools


Imports System
Imports System.Convert

Partial Public Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Saves the new choice to the settings right away; an empty combo text leaves the last stored
    ''' file name unchanged.
    ''' </summary>
    Private Sub COMB04_PlotPlaFiles_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles COMB04_PlotPlaFiles.SelectedIndexChanged
        'speicher die letzte Auswahl in den Einstellungen
        '-------------------------------------------------------------------------------------------------
        If Not String.IsNullOrEmpty(COMB04_PlotPlaFiles.Text) Then
            My.Settings.VALIS_PlotPlaFileLastSelected = COMB04_PlotPlaFiles.Text
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Every outcome, including unexpected exceptions, is reported as a message rather than thrown,
    ''' so the handler never stops the host application's UI.
    ''' </summary>
    Private Sub CMD_PlaFiles_AssignToViewport_Click(sender As Object, e As System.EventArgs) Handles CMD_PlaFiles_AssignToViewport.Click
        '###############################################################################################################
        Dim ml_LastMsgNum As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        '###############################################################################################################

        Dim mDoc As AcadApp.Document = TORTERIOAcConn.AcadDocument_Current
        ' The lock and the transaction are declared outside the Try so that Finally can dispose
        ' whichever ones were opened last, even after an exception.
        Dim mDocLock As AcadApp.DocumentLock = Nothing
        Dim mTrans As ADB.Transaction = Nothing
        Dim mPlaFullFile As String
        Dim mPla As ValisEnvironmentContent.EnvSettings_PLA
        Dim mTBLTableLayer As ADB.LayerTable
        Dim myLayer2IdDic As Dictionary(Of Long, ADB.LayerTableRecord)
        Dim mLayerIds As ADB.ObjectIdCollection
        Dim mNum As Integer
        Dim myLayerTableRecord As ADB.LayerTableRecord
        Dim mLayerIdsFreeze As ADB.ObjectIdCollection
        Dim mLayerNum As Integer
        Dim myLayerSettingInt64 As Int64
        Dim myLayerSettingBin As String
        Dim myBitNum As Integer
        Dim iChar As Char
        Dim myLayer2IdCurrent As Integer

        Try
            If Not String.IsNullOrWhiteSpace(Me.COMB04_PlotPlaFiles.Text) Then
                ' The combo holds only the file name, and the full path is rebuilt from the PLA
                ' folder setting at click time. A file deleted since the list was filled is
                ' therefore caught by the existence check below.
                mPlaFullFile = My.Computer.FileSystem.CombinePath(My.Settings.VALIS_PlaFolder, Me.COMB04_PlotPlaFiles.Text)
                If My.Computer.FileSystem.FileExists(mPlaFullFile) Then
                    mPla = New ValisEnvironmentContent.EnvSettings_PLA(mPlaFullFile, True)
                    If mPla IsNot Nothing Then
                        For Each myViewItem As ValisEnvironmentContent.EnvSettings_PLA.ViewItem In mPla.pViewItems
                            ' Only view items named DATEN, compared case-insensitively through
                            ' ToUpper, are applied. If the file holds several, each repeats the
                            ' whole pass, and the last one that commits decides the final viewport
                            ' state.
                            If myViewItem.pAusschnittName.ToUpper = "DATEN" Then
                                mLayerIdsFreeze = New ADB.ObjectIdCollection()

                                'LOCK the Document
                                '###############################################################################################################
                                If mTrans IsNot Nothing Then mTrans.Dispose() : mTrans = Nothing
                                ' A transaction and lock left over from an earlier DATEN item are
                                ' disposed before new ones are opened, so at most one of each is
                                ' alive. The old transaction is rolled back if it was never
                                ' committed.
                                If mDocLock IsNot Nothing Then mDocLock.Dispose() : mDocLock = Nothing
                                mDocLock = mDoc.LockDocument()
                                '###############################################################################################################

                                mTrans = mDoc.Database.TransactionManager.StartTransaction()

                                '##################################################################################
                                'ACHTUNG: Die Nummern der Layerzeichnung ist nicht ganz klar: einerseits gibt es im Layer eine Beschreibugn
                                'als Nummer, andererseits gibt es eine bestimmte Folge, die man spricht z. B. FlexGeb als erste Nummer.
                                ' Da Beschreibung und Folge unterschiedlich ist, muss mit der Beschreibung als Layerzeichnung weitergearbeitet werden.
                                'Daher: als erstes ist eine Liste aller Beschreibungen (=Nummern) der Layer zu erzeugen.
                                '##################################################################################

                                mTBLTableLayer = mTrans.GetObject(mDoc.Database.LayerTableId, ADB.OpenMode.ForRead)
                                ' Only numeric descriptions greater than zero become keys, and the
                                ' first layer seen with a number wins, so later duplicates are
                                ' ignored. CInt rounds a description such as '3.6' to 4, and a
                                ' value beyond Integer range throws into the Catch.
                                myLayer2IdDic = New Dictionary(Of Long, ADB.LayerTableRecord)
                                For Each myLayerId As ADB.ObjectId In mTBLTableLayer
                                    If myLayerId.IsValid AndAlso Not myLayerId.IsErased Then
                                        myLayerTableRecord = mTrans.GetObject(myLayerId, ADB.OpenMode.ForRead)
                                        'ist Beschreibung = Layerzeichnung-Nummer
                                        If Not String.IsNullOrWhiteSpace(myLayerTableRecord.Description) AndAlso IsNumeric(myLayerTableRecord.Description) Then
                                            mNum = CInt(myLayerTableRecord.Description)
                                            If mNum > 0 Then
                                                If Not myLayer2IdDic.ContainsKey(mNum) Then myLayer2IdDic.Add(mNum, myLayerTableRecord)
                                            End If
                                        ElseIf myLayerTableRecord.Name = "GisBaseGeom" OrElse myLayerTableRecord.Name = "ValisGisPoint" OrElse myLayerTableRecord.Name = "ValisGisLine" Then
                                            ' These three GIS layers are frozen in addition to the
                                            ' PLA bits, but only when their description is empty
                                            ' or not numeric. A numbered one is treated like any
                                            ' other numbered layer.
                                            mLayerIdsFreeze.Add(myLayerId)
                                        End If
                                    End If
                                Next

                                ' mLayerNum is the layer number of bit 0 in the current settings
                                ' word: 0 for the first word, 32 for the second, and so on.
                                mLayerIds = New ADB.ObjectIdCollection()
                                mLayerNum = 0

                                For Each myLayerSettingInt64 In myViewItem.pLayerSettings
                                    ' The binary digits are reversed so that character index
                                    ' equals bit position, least significant first. For example,
                                    ' value 5 gives '101', which is padded to 32 characters and
                                    ' reversed to '10100...0'. Bits 0 and 2 are on; bit 1 and bits
                                    ' 3 to 31 are off.
                                    myLayerSettingBin = StrReverse(Convert.ToString(myLayerSettingInt64, 2).PadLeft(32, "0"c))
                                    myBitNum = 0
                                    For Each iChar In myLayerSettingBin.ToCharArray
                                        If iChar = "0" Then
                                            '"0" = AUS
                                            myLayer2IdCurrent = mLayerNum + myBitNum
                                            If myLayer2IdDic.ContainsKey(myLayer2IdCurrent) Then
                                                mLayerIds.Add(myLayer2IdDic(myLayer2IdCurrent).ObjectId)
                                            End If
                                        End If
                                        myBitNum += 1
                                    Next

                                    mLayerNum += 32
                                Next

                                ' When no zero bit hits a known layer, nothing is changed, not
                                ' even the fixed GIS layers. The transaction is then left
                                ' uncommitted and is discarded on disposal.
                                If mLayerIds.Count > 0 Then
                                    Dim layoutname As String = AcLayout.Current.CurrentLayout
                                    Dim layoutid As ADB.ObjectId
                                    Dim aLayout As ADB.Layout
                                    Dim ViewPortIndex As Integer
                                    Dim myBlockTableRecord As ADB.BlockTableRecord

                                    layoutid = AcLayout.Current.GetLayoutId(layoutname)
                                    aLayout = mTrans.GetObject(layoutid, ADB.OpenMode.ForRead)
                                    ViewPortIndex = 0
                                    myBlockTableRecord = CType(mTrans.GetObject(aLayout.BlockTableRecordId, ADB.OpenMode.ForRead), ADB.BlockTableRecord)
                                    For Each myId As ADB.ObjectId In myBlockTableRecord
                                        ' Viewports are recognised by their DXF class name and
                                        ' opened for write, which relies on the document lock
                                        ' taken above.
                                        If (myId.IsValid AndAlso Not myId.IsErased) And myId.ObjectClass.DxfName = "VIEWPORT" Then
                                            Dim myViewport As ADB.Viewport = mTrans.GetObject(myId, ADB.OpenMode.ForWrite)
                                            ' The first viewport found in the layout's block is
                                            ' left as it is; only the viewports after it get the
                                            ' PLA layer state.
                                            If ViewPortIndex > 0 Then
                                                ' Thawing first clears whatever an earlier
                                                ' assignment froze, so each viewport ends with
                                                ' exactly the switched-off layers and the GIS layers
                                                ' frozen.
                                                myViewport.ThawAllLayersInViewport()

                                                myViewport.FreezeLayersInViewport(mLayerIds.GetEnumerator)
                                                myViewport.FreezeLayersInViewport(mLayerIdsFreeze.GetEnumerator)
                                            End If
                                            ViewPortIndex += 1
                                        End If
                                    Next

                                    ' Each DATEN item commits its own transaction before the next
                                    ' item disposes it and opens a new one.
                                    mTrans.Commit()
                                End If
                            End If
                        Next
                    Else
                        TORTERIOMessaging.MessageAdd2("Fehler bei Datei-Einlesen: '" & mPlaFullFile & "'", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    End If
                Else
                    TORTERIOMessaging.MessageAdd2("Datei existiert nicht (mehr): " & mPlaFullFile, Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
            Else
                TORTERIOMessaging.MessageAdd2("Keine PLA-Datei selektiert.", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End If
        Catch ex As System.Exception
            ' An exception ends the whole click, but viewports already changed by an earlier
            ' committed DATEN item stay changed.
            TORTERIOMessaging.MessageAdd2("Unbekannter Fehler bei PLA-LayerZuweisung", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            ' If Commit was not reached, disposing the transaction discards its changes; the lock
            ' is released last.
            If mTrans IsNot Nothing Then mTrans.Dispose()
            If mDocLock IsNot Nothing Then mDocLock.Dispose()
        End Try

        '###############################################################################################################
        If ml_LastMsgNum < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) Then TORTERIOMessaging.MessagesShow(ml_LastMsgNum, TORTERIOMessaging.MsgTypes.All, Nothing, True, False)
    End Sub

End Class
