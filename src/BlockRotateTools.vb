Imports BricscadApp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry


''' <summary>
''' Tools rund um Block
''' </summary>
Public Class BlockRotateTools


	''' <summary>
	''' Block in Richtung Blick drehen
	''' </summary>
	Public Shared Sub BlRotToVIEW()

		' Type 0 (turn with the item) is allowed in every command, next to the type of this
		' command.
		Dim RotTypeAllowed() As Integer = {0, 1}


		Try

			' Doc holen
			Dim acadDoc As Bricscad.ApplicationServices.Document = AcadDocHandler.AcadDoc
			' VIEWTWIST is read through the COM document and negated, so blocks undo the view
			' twist.
			Dim AcadDocCOM As IAcadDocument = TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(acadDoc, False)

			' VIEWTWIST abrufen
			Dim Rot As Double = -1.0R * CDbl(AcadDocCOM.GetVariable("VIEWTWIST"))

			' Rotieren mit Winkel Rot
			BlRotate(acadDoc, Rot, RotTypeAllowed)

		Catch ex As Exception
			TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Start von BlRotToVIEW", "TORTERIO.HMap.BlockRotateTools.BlRotToVIEW", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exception, False)
		End Try

	End Sub


	''' <summary>
	''' Block in Richtung UCS drehen
	''' </summary>
	Public Shared Sub BlRotToUCS()

		Dim RotTypeAllowed() As Integer = {0, 2}


		Try

			' Doc holen
			Dim acadDoc As Bricscad.ApplicationServices.Document = AcadDocHandler.AcadDoc
			Dim AcadDocCOM As IAcadDocument = TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(acadDoc, False)

			Dim UcsXDir As Vector3d = acadDoc.Database.Ucsxdir
			' Only the X and Y parts of the UCS X axis are used, so the angle lies in the
			' world XY plane.
			Dim Rot As Double = TORTERIOAcadConn.TORTERIOAcTools.getAngle(New Point2d(0, 0), New Point2d(UcsXDir.X, UcsXDir.Y))

			' Rotieren mit Winkel Rot
			BlRotate(acadDoc, Rot, RotTypeAllowed)

		Catch ex As Exception
			TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Start von BlRotToUCS", "TORTERIO.HMap.BlockRotateTools.BlRotToUCS", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exception, False)
		End Try

	End Sub

	''' <summary>
	''' Block in Richtung WCS drehen
	''' </summary>
	Public Shared Sub BlRotToWCS()

		Dim RotTypeAllowed() As Integer = {0, 3}


		Try

			' Doc holen
			Dim acadDoc As Bricscad.ApplicationServices.Document = AcadDocHandler.AcadDoc
			Dim AcadDocCOM As IAcadDocument = TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(acadDoc, False)

			' Rotieren mit Winkel 0
			BlRotate(acadDoc, 0.0R, RotTypeAllowed)

		Catch ex As Exception
			TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Start von BlRotToWCS", "TORTERIO.HMap.BlockRotateTools.BlRotToWCS", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exception, False)
		End Try

	End Sub

	''' <summary>
	''' Blöcke mit Winkel Rot und unter Beachtung RotTypes (Winkelart; siehe RotType in BlockItem) drehen
	''' </summary>
	''' <param name="AcadDoc"></param>
	''' <param name="Rot">Drehwinkel in Radians</param>
	''' <param name="AllowedRotTypes">Arr der erlaubten Drehtypen von Winkel</param>
	''' <returns></returns>
	Private Shared Function BlRotate(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByVal Rot As Double, ByVal AllowedRotTypes() As Integer) As Boolean

		Dim BlRotated As Boolean = False

		Dim CfgColl As Collection = getCfgColl()
		' Without a usable config nothing turns, not even unlisted blocks, and the command
		' start and end hooks are not called.
		If IsNothing(CfgColl) Then Exit Function

		Try
			If HMapCommandBeforeStart(True) Then
				Dim myDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
				Dim myT As Transaction = Nothing

				' Any error skips Commit, so the transaction is disposed uncommitted and none
				' of the rotations are kept.
				Try
					' Doc locken
					myDocLock = AcadDoc.LockDocument()
					' Transaktion starten
					myT = AcadDoc.Database.TransactionManager.StartTransaction

					Dim selSet As Bricscad.EditorInput.SelectionSet

					' SelSet mit allen relevanten Blöcken abfragen
					selSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, BlockNames_ALL, "*", True, False, "")

					For Each ObjId As Bricscad.EditorInput.SelectedObject In selSet
						Dim BlRef As BlockReference = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(myT, ObjId.ObjectId, OpenMode.ForWrite)
						Dim BlName As String = TORTERIOAcadConn.TORTERIOAcTools.getBlockName(myT, BlRef, True).ToUpper

						Dim BlockFound As Boolean = False
						For Each BlIt As BlockItem In CfgColl
							If BlIt.NameEquals(BlName) Then
								' Suchen, ob Type im arr vorhanden
								For jj As Integer = 0 To AllowedRotTypes.GetUpperBound(0)
									' Wenn Drehtype übereinstimmt, dann Block drehen
									If BlIt.RotType = AllowedRotTypes(jj) Then
										' Rotate
										TORTERIOAcadConn.TORTERIOAcTools.BlockRefRotation(myT, BlRef, Rot + BlIt.RotAngle)
										Exit For
									End If
								Next
								' A matching entry whose RotType is not allowed still counts
								' as found, so that block is left unturned rather than falling
								' back to Rot. Only the first matching entry is used.
								BlockFound = True
								Exit For
							End If
						Next

						' Wenn Block nicht in cfg, dann mit Winkel Rot drehen
						If Not BlockFound Then
							' Blocks with no config entry turn to Rot without any extra angle.
							TORTERIOAcadConn.TORTERIOAcTools.BlockRefRotation(myT, BlRef, Rot)
						End If
					Next

					' BlRot Commit
					myT.Commit()

				Catch ex As Exception
					TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Drehen der Blöcke", "TORTERIO.HMap.BlockRotateTools.BlRotate", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exception, False)
				Finally
					' Transaktion am Schluss Dispose
					If Not myT Is Nothing Then
						' The transaction is disposed before the document lock is released.
						myT.Dispose()
						myT = Nothing
					End If
					' Doc unlock 
					If Not myDocLock Is Nothing Then
						myDocLock.Dispose()
						myDocLock = Nothing
					End If
				End Try

			End If

		Catch
		Finally

			' AfterEnd
			HMapCommandAfterEnd()

		End Try


		Return BlRotated

	End Function


	''' <summary>
	''' Lds Config einlesen und in Coll abspeichern
	''' </summary>
	''' <returns></returns>
	Private Shared Function getCfgColl() As Collection

		Dim CfgColl As Collection = Nothing

		If My.Settings.HMapConfigFile_SymbViewRotate.Length > 0 Then
			Dim CfgFn As String = Replace(My.Settings.HMapConfigFile_SymbViewRotate, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
			If My.Computer.FileSystem.FileExists(CfgFn) Then

				Try

					CfgColl = New Collection
					Dim singleLine As String
					Dim allLines As String = My.Computer.FileSystem.ReadAllText(CfgFn, System.Text.Encoding.ASCII)
					Dim Lines() As String = Split(allLines.Replace(vbCrLf, vbLf), vbLf)
					For Each singleLine In Lines
						' Kommentare rausparsen und prüfen ob Einträge dann ungleich Blank
						Dim linestr As String = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(singleLine, 0, "'").Trim
						' Text after ' is cut off, and lines starting with ; are skipped.
						If linestr.Length > 0 AndAlso Not linestr.StartsWith(";") Then
							' neuer Block
							CfgColl.Add(New BlockItem(linestr), Nothing, Nothing, Nothing)
						End If
					Next singleLine
					' A file without entries is treated like a missing one.
					If CfgColl.Count = 0 Then CfgColl = Nothing

				Catch ex As Exception
					CfgColl = Nothing
					TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einlesen der Konfigurationsdatei ('" & CfgFn & "')", "TORTERIO.HMap.BlockRotateTools.getCfgColl", Nothing,
													 TORTERIOTools.TORTERIOMessaging.MsgTypes.Exception, False)
				End Try
			Else
				TORTERIOTools.TORTERIOMessaging.MessageAdd("Konfigurationsdatei existiert nicht ('" & My.Settings.HMapConfigFile_SymbViewRotate & "')", "TORTERIO.HMap.BlockRotateTools.getCfgColl", Nothing,
												 TORTERIOTools.TORTERIOMessaging.MsgTypes.Exception, False)
			End If
		Else
			TORTERIOTools.TORTERIOMessaging.MessageAdd("Konfigurationsdatei nicht definiert", "TORTERIO.HMap.BlockRotateTools.getCfgColl", Nothing,
											 TORTERIOTools.TORTERIOMessaging.MsgTypes.Exception, False)

		End If

		Return CfgColl

	End Function

	''' <summary>
	''' Hilfsklasse für Konfigurationsdatei Item
	''' </summary>
	''' <remarks></remarks>
	Friend Class BlockItem

		Private pBlockNameFilter As String = ""
		Private pFilterIncludesWildchars As Boolean = False

		''' <summary>
		''' Without a second column RotType stays 0, and without a third RotAngle stays 0.
		''' </summary>
		Friend RotType As Integer = 0
		Friend RotAngle As Double

		Friend Sub New(ByRef LineStr As String)
			' A line reads NAME;TYPE;ANGLE in degrees, e.g. "TREE*;1;90" gives filter TREE*,
			' RotType 1 and RotAngle 90 * PI / 180 = 1.5708 rad. The name is upper-cased so
			' matching ignores case.
			Dim Splitted As String() = LineStr.ToUpper.Split(";"c)

			' Blockname mit Wilchars
			pBlockNameFilter = Splitted(0).Trim
			' RotType = 0 ... nach Item Drehen (0 ist default)
			'         = 1 ... nach View Drehen
			'         = 2 ... nach UCS Drehen
			'         = 3 ... nach WCS Drehen
			If Splitted.GetUpperBound(0) >= 1 Then RotType = CInt(Val(Splitted(1).Trim))

			' Drehwinkel
			If Splitted.GetUpperBound(0) >= 2 Then RotAngle = CDbl(Val(Splitted(2).Trim.Replace(",", "."))) * Math.PI / 180.0R

			' Like matching is used only when the name holds * or ?, otherwise the name must
			' match exactly.
			If pBlockNameFilter.IndexOfAny(New Char() {"*"c, "?"c}) >= 0 Then pFilterIncludesWildchars = True

		End Sub

		Friend Function NameEquals(ByVal BlName As String) As Boolean
			NameEquals = False
			If pFilterIncludesWildchars Then
				If BlName.ToUpper Like pBlockNameFilter Then NameEquals = True
			Else
				If BlName.ToUpper = pBlockNameFilter Then NameEquals = True
			End If
		End Function

	End Class


End Class
