' Snaps the points of user-selected drawing objects onto a square grid and reports which HMap
' application names were found in their extended data. rasterGeom takes the grid spacing from its
' argument or, if that is not positive, from a prompt, and then asks for a selection. For each
' valid object it reads the XData, decides whether to move the object, and writes the snapped
' points back through late-bound COM point properties. rasterGeom_CalcPoint does the rounding of
' every coordinate. The caller's transaction must be active, because objects are opened through
' it.
Imports TORTERIO.TORTERIOTools
Imports Bricscad.ApplicationServices
Imports TORTERIO.TORTERIOAcadConn
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports BricscadDb

Public Class HMapFunctionsOLD
    ''' <summary>
    ''' Returns a Collection of object ids keyed by HMap app name; it stays empty when the user
    ''' cancels or selects nothing.
    ''' </summary>
    Public Shared Function rasterGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal RasterDistanz As Double) As Collection
        Dim avail_geom_ids As New Collection
        Dim cancel_Flag As Boolean = True
        Dim raster As Double = RasterDistanz
        Dim filtered_ids As ObjectIdCollection = Nothing

        ' Only a spacing of zero or less triggers the prompt, so callers pass 0.0 to let the user
        ' choose. cancel_Flag is True while processing should go on.
        If RasterDistanz <= 0.0 Then
            Dim raster_in As PromptDoubleResult = AcadDoc.Editor.GetDouble(vbCr & "Rasterabstand: ")
            If raster_in.Status = PromptStatus.OK Then
                If raster_in.Value > 0.0 Then
                    raster = raster_in.Value
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Rasterabstand muss grösser 0.0 sein", "TORTERIO.HMap.HMapFunctionsOLD.rasterGeom", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    cancel_Flag = False
                End If
            Else
                cancel_Flag = False
            End If
        Else
            raster = RasterDistanz
        End If


        If cancel_Flag Then
            Dim elements As ObjectIdCollection = TORTERIOAcTools.getSelectionSet_byUser_asIDs(AcadDoc.Editor, vbCr & "Objekte zum Rastern wählen: ", False, "")
            If Not elements Is Nothing AndAlso elements.Count > 0 Then
                filtered_ids = elements
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Elemente ausgewählt", "TORTERIO.HMap.HMapFunctionsOLD.rasterGeom", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                cancel_Flag = False
            End If
        End If

        ' Both the spacing and the selection steps must have left cancel_Flag True to reach this
        ' point.
        If cancel_Flag Then
            For Each element_id As ObjectId In filtered_ids
                If element_id.IsValid AndAlso Not element_id.IsErased Then
                    Dim dbobject_elem As DBObject = TORTERIOAcTools.getObjectByObjectID(TrAct, element_id, OpenMode.ForRead)
                    ' Defaults to True, so objects without any HMap app name are snapped as well.
                    Dim hmap_element_flag As Boolean = True
                    Dim hmap_id_saved As String = ""
                    If Not dbobject_elem.XData Is Nothing Then
                        Dim xdata_array() As TypedValue = dbobject_elem.XData.AsArray
                        For k As Integer = 0 To xdata_array.GetUpperBound(0)
                            ' In Like, only * acts as a wildcard in this pattern, so a name must
                            ' start with HMap and contain a literal $. Only the first matching app
                            ' name per object is used, because of the Exit For.
                            If xdata_array(k).TypeCode = DxfCode.ExtendedDataRegAppName AndAlso xdata_array(k).Value.ToString Like "HMap*$*" Then
                                ' Collection keys are unique, so only the first object seen for
                                ' each app name is recorded.
                                If Not avail_geom_ids.Contains(xdata_array(k).Value.ToString) Then
                                    avail_geom_ids.Add(element_id, xdata_array(k).Value.ToString)
                                End If

                                ' The entry two places after the app name decides whether to snap:
                                ' 1 moves the object, and any other value leaves it untouched.
                                If CInt(xdata_array(k + 2).Value) = 1 Then
                                    hmap_element_flag = True
                                Else
                                    hmap_element_flag = False
                                End If
                                Exit For
                            End If
                        Next
                    End If

                    If hmap_element_flag Then
                        Try
                            Dim entity As AcadEntity = CType(dbobject_elem.AcadObject, AcadEntity)
                            Dim vPT As Double()

                            ' Each property sits in its own Try, so a type that lacks it simply
                            ' skips that step while the others still run. Attributes keep their
                            ' insertion point and viewports keep their centre.
                            Try
                                vPT = CObj(entity).InsertionPoint
                                If entity.ObjectName <> "AcDbAttribute" Then
                                    CObj(entity).InsertionPoint = rasterGeom_CalcPoint(vPT, raster)
                                End If
                            Catch ex As Exception
                            End Try

                            Try
                                vPT = CObj(entity).BasePoint
                                CObj(entity).BasePoint = rasterGeom_CalcPoint(vPT, raster)
                            Catch ex As Exception
                            End Try

                            Try
                                vPT = CObj(entity).SecondPoint
                                CObj(entity).SecondPoint = rasterGeom_CalcPoint(vPT, raster)
                            Catch ex As Exception
                            End Try

                            Try
                                vPT = CObj(entity).Center
                                If entity.ObjectName <> "AcDbViewport" Then
                                    CObj(entity).Center = rasterGeom_CalcPoint(vPT, raster)
                                End If
                            Catch ex As Exception
                            End Try

                            Try
                                vPT = CObj(entity).StartPoint
                                CObj(entity).StartPoint = rasterGeom_CalcPoint(vPT, raster)
                            Catch ex As Exception
                            End Try

                            Try
                                vPT = CObj(entity).EndPoint
                                CObj(entity).EndPoint = rasterGeom_CalcPoint(vPT, raster)
                            Catch ex As Exception
                            End Try

                            ' Coordinates is a flat array of all vertices, which the per-element
                            ' rounding handles unchanged.
                            Try
                                vPT = CObj(entity).Coordinates
                                CObj(entity).Coordinates = rasterGeom_CalcPoint(vPT, raster)
                            Catch ex As Exception
                            End Try
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Next
        End If

        Return avail_geom_ids

    End Function

    Private Shared Overloads Function rasterGeom_CalcPoint(ByVal in_points() As Double, RasterDistance As Double) As Double()
        Dim out_points(UBound(in_points)) As Double

        For i As Integer = LBound(in_points) To UBound(in_points)
            ' Adding half the spacing before Int rounds to the nearest multiple, with halves going
            ' up. With spacing 5, 12.4 gives Int(2.98)*5 = 10, 12.5 gives 15, and -12.5 gives
            ' Int(-2)*5 = -10.
            out_points(i) = Int((in_points(i) + RasterDistance / 2.0) / RasterDistance) * RasterDistance
        Next

        Return out_points
    End Function
End Class
