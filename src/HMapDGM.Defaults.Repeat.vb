' Saves an HMapDGM object's display settings (borders, triangles, contours, contour distances and
' colours, smoothing) to the application settings and loads them back into an object's fields, so
' getDefaults reads whatever savePropertiesAsDefaults last stored.
Partial Public Class HMapObjects

    Partial Public Class HMapDGM
        Inherits HMapObjectBase

        ''' <summary>
        ''' Shared, so the object is passed in explicitly. The result starts as True and turns False
        ''' only if an assignment or My.Settings.Save throws, so the caller sees failure as a return
        ''' value rather than an exception.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults(ByRef DgmObj As HMapDGM) As Boolean
            savePropertiesAsDefaults = True
            Try
                My.Settings.HMapDGM_ShowBorders = DgmObj.BoundaryShow
                My.Settings.HMapDGM_ShowTriangles = DgmObj.FaceShow
                My.Settings.HMapDGM_ShowContours = DgmObj.ContourShow
                My.Settings.HMapDGM_ContDistA = DgmObj.ContourADist
                My.Settings.HMapDGM_ContDistB = DgmObj.ContourBDist
                My.Settings.HMapDGM_ContColA = DgmObj.pContourColA
                My.Settings.HMapDGM_ContColB = DgmObj.pContourColB
                My.Settings.HMapDGM_ContSmooth = DgmObj.ContourSmooth
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try
        End Function

        ''' <summary>
        ''' Prefix, suffix and decimal places are never saved by savePropertiesAsDefaults, so they
        ''' are reset to fixed values (empty, empty, 2). Always returns True.
        ''' </summary>
        Public Function getDefaults() As Boolean
            pContourLabelPrefix = ""
            pContourLabelSuffix = ""
            pContourDezPlaces = 2
            pContourADist = My.Settings.HMapDGM_ContDistA
            pContourBDist = My.Settings.HMapDGM_ContDistB
            pBoundaryShow = My.Settings.HMapDGM_ShowBorders
            pFaceShow = My.Settings.HMapDGM_ShowTriangles
            pContourShow = My.Settings.HMapDGM_ShowContours
            pContourSmooth = My.Settings.HMapDGM_ContSmooth
            pContourADist = My.Settings.HMapDGM_ContDistA
            pContourBDist = My.Settings.HMapDGM_ContDistB
            pContourColA = My.Settings.HMapDGM_ContColA
            pContourColB = My.Settings.HMapDGM_ContColB
            Return True
        End Function

    End Class

End Class
