' Sets a parking-area object's defaults from the parking-line type currently shown in the main UI
' combo box. The type name is matched against a list of type names, and the ID at the same index
' becomes the object's type ID. Geometry spacings, symbol block names and parking-number block
' settings are then filled from fixed values and application settings.
Imports TORTERIO.HMap.AppGlobal
Imports System.Data.OleDb
Imports Teigha.DatabaseServices
Imports Teigha.Colors

Partial Public Class HMapObjects

#Region "Parkplatz"

    '==================================================================================================================
    ' Klasse HMapVerkParkplatzFlaeche
    '==================================================================================================================
    Public Class HMapVerkParkplatzFlaeche
        Inherits HMapVerkBase

        ''' <summary>
        ''' Returns True only on a name match; otherwise no field is changed and False is returned.
        ''' </summary>
        Public Overrides Function getDefaults() As Boolean

            getDefaults = False

            Dim pTypeName As String = HMapMainUI.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Text

            ' An empty name array has upper bound -1, so the loop never runs and the result stays
            ' False.
            For i As Integer = 0 To HMapVerkTypes.pVerkTypeDefNamesPPL.GetUpperBound(0)
                If pTypeName = HMapVerkTypes.pVerkTypeDefNamesPPL(i) Then
                    pVerkTypeID = HMapVerkTypes.pVerkTypeDefIDsPPL(i)

                    ' Type slots 2 to 5 reuse the matched ID and are shown, while slot 1 is
                    ' hidden.
                    pTypeID2 = pVerkTypeID
                    pTypeID3 = pVerkTypeID
                    pTypeID4 = pVerkTypeID
                    pTypeID5 = pVerkTypeID

                    pTypeShow1 = False
                    pTypeShow2 = True
                    pTypeShow3 = True
                    pTypeShow4 = True
                    pTypeShow5 = True

                    pTypeGeomCount = 0
                    pTypeGeomDist1 = 5.0
                    pTypeGeomDist2 = 2.5
                    pTypeGeomSymbol = ""
                    pTypeGeomSymbol2 = My.Settings.HMapVerkVerkehrFzgAnzahl_BlockName

                    pTypePlatzNummerBlock = My.Settings.HMapVerkVerkehrParkPlatzNummer_BlockName
                    ' Parking numbers start at 0 and step by 1.
                    pTypePlatzNummerStart = 0
                    pTypePlatzNummerIntervall = 1
                    pTypePlatzNummerInsAngleRelative = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsAngleRelative
                    pTypePlatzNummerBlockScale = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsScale
                    pTypePlatzNummerBlockMoveX = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsMoveX
                    pTypePlatzNummerBlockMoveY = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsMoveY

                    getDefaults = True

                    ' With duplicate names, the first match wins.
                    Exit For
                End If
            Next

        End Function

    End Class 'HMapVerkParkplatzFlaeche

#End Region '"Parkplatz"

End Class 'HMapObjects
