' The maker's extended-data codes (TORTERIO.TORTERIOTools.xData), written from their callers.
Namespace TORTERIO.TORTERIOTools

    ''' <summary>Codes kept in an entity's extended data, right after the owning object's key.</summary>
    Public NotInheritable Class xData

        Private Sub New()
        End Sub

        ''' <summary>
        ''' What an entity is to the profile (HMapProfile) that owns it: its axis, its profile line,
        ''' a characteristic line, a stationing point, an own-definition curve, or a DGM point.
        ''' </summary>
        Public Enum GeomType As Integer
            Achse = 1
            Achsprofil = 2
            Charakteristisch = 3
            HMapStationierung = 4
            EigeneDefinition = 5
            HMap_AECH_Pnt = 6
        End Enum

    End Class

End Namespace
