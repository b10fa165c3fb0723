' The maker's GIS constants (TORTERIO.TORTERIOGisGlobals), written from their callers.
Namespace TORTERIO

    Public NotInheritable Class TORTERIOGisGlobals

        Private Sub New()
        End Sub

        ''' <summary>Half of pi: a quarter turn in radians, e.g. the normal to a direction.</summary>
        Public Const PIH As Double = Math.PI / 2.0

    End Class

End Namespace
