Imports Teigha.DatabaseServices

''' <summary>
''' Display settings of a terrain model entity (HMapObjects.HMapBCDGM reads and writes them through
''' this class). They are kept in the entity's extended data under the
''' application name "HMapDGM", in this order: contour lines shown, contour distance A and B,
''' colour index A and B, border shown, points shown, triangles shown.
''' </summary>
Public NotInheritable Class HMapDGMDisplay

    Public Const XDataAppName As String = "HMapDGM"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reads the settings of the terrain model ObjID. False, with the arguments unchanged, when the
    ''' entity does not exist or carries no complete record.
    ''' </summary>
    Public Shared Function getCacheData(ByRef ObjID As ObjectId, ByRef ContourShow As Boolean,
                                        ByRef ContourADist As Double, ByRef ContourBDist As Double,
                                        ByRef ContourAColor As Teigha.Colors.Color, ByRef ContourBColor As Teigha.Colors.Color,
                                        ByRef BorderShow As Boolean, ByRef PointsShow As Boolean, ByRef TriangleShow As Boolean) As Boolean
        If ObjID.IsNull OrElse Not ObjID.IsValid OrElse ObjID.IsErased Then Return False
        Using TrAct As Transaction = ObjID.Database.TransactionManager.StartTransaction()
            Dim Rb As ResultBuffer = TrAct.GetObject(ObjID, OpenMode.ForRead).GetXDataForApplication(XDataAppName)
            If Rb Is Nothing Then Return False
            Dim Vals() As TypedValue = Rb.AsArray
            ' Vals(0) is the application name.
            If Vals.Length < 9 Then Return False
            ContourShow = CShort(Vals(1).Value) <> 0
            ContourADist = CDbl(Vals(2).Value)
            ContourBDist = CDbl(Vals(3).Value)
            ContourAColor = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(Vals(4).Value))
            ContourBColor = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(Vals(5).Value))
            BorderShow = CShort(Vals(6).Value) <> 0
            PointsShow = CShort(Vals(7).Value) <> 0
            TriangleShow = CShort(Vals(8).Value) <> 0
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Writes the settings to the terrain model ObjID in the caller's transaction. False when the
    ''' entity does not exist or cannot be written.
    ''' </summary>
    Public Shared Function saveCacheData(ByRef TrAct As Transaction, ByRef ObjID As ObjectId, ByRef ContourShow As Boolean,
                                         ByRef ContourADist As Double, ByRef ContourBDist As Double,
                                         ByRef ContourAColor As Teigha.Colors.Color, ByRef ContourBColor As Teigha.Colors.Color,
                                         ByRef BorderShow As Boolean, ByRef PointsShow As Boolean, ByRef TriangleShow As Boolean) As Boolean
        If TrAct Is Nothing OrElse ObjID.IsNull OrElse Not ObjID.IsValid OrElse ObjID.IsErased Then Return False
        Try
            Dim Obj As DBObject = TrAct.GetObject(ObjID, OpenMode.ForWrite)
            Dim RegApps As RegAppTable = CType(TrAct.GetObject(Obj.Database.RegAppTableId, OpenMode.ForRead), RegAppTable)
            If Not RegApps.Has(XDataAppName) Then
                RegApps.UpgradeOpen()
                Dim RegApp As New RegAppTableRecord
                RegApp.Name = XDataAppName
                RegApps.Add(RegApp)
                TrAct.AddNewlyCreatedDBObject(RegApp, True)
            End If
            Obj.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, XDataAppName),
                                         New TypedValue(DxfCode.ExtendedDataInteger16, CShort(If(ContourShow, 1, 0))),
                                         New TypedValue(DxfCode.ExtendedDataReal, ContourADist),
                                         New TypedValue(DxfCode.ExtendedDataReal, ContourBDist),
                                         New TypedValue(DxfCode.ExtendedDataInteger16, ColorIndexOf(ContourAColor)),
                                         New TypedValue(DxfCode.ExtendedDataInteger16, ColorIndexOf(ContourBColor)),
                                         New TypedValue(DxfCode.ExtendedDataInteger16, CShort(If(BorderShow, 1, 0))),
                                         New TypedValue(DxfCode.ExtendedDataInteger16, CShort(If(PointsShow, 1, 0))),
                                         New TypedValue(DxfCode.ExtendedDataInteger16, CShort(If(TriangleShow, 1, 0))))
            Return True
        Catch ex As System.Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("DGM-Einstellungen konnten nicht gespeichert werden", "TORTERIO.HMap.HMapDGMDisplay.saveCacheData", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>Colour index of a colour; 256 (by layer) when none is given.</summary>
    Private Shared Function ColorIndexOf(ByVal Clr As Teigha.Colors.Color) As Short
        If Clr Is Nothing Then Return 256
        Return Clr.ColorIndex
    End Function

End Class
