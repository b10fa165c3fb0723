' Abstract base, derived from HMapObjectBase, whose two constructors pass their arguments to the
' base and set pSideDir to 0, and whose myFinalize disposes pSigLines before the base cleanup.
Partial Public Class HMapObjects

    Partial Public MustInherit Class HMapSigBase
        Inherits HMapObjectBase

        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
            pSideDir = 0
        End Sub

        Public Sub New(ByRef ParentClassType As Type, ByRef ObjID As Teigha.DatabaseServices.ObjectId, Key As String)
            MyBase.New(ParentClassType, ObjID, Key)
            pSideDir = 0
        End Sub

        Public Overloads Sub myFinalize()
            'explizit die Blöcke (intern-referenzierte Objekte) aufheben -> alle anderen bleiben erhalten und werden durch Garbage collected
            If pSigLines IsNot Nothing Then
                pSigLines.Dispose()
                ' Clearing the field makes a repeated myFinalize call skip the Dispose.
                pSigLines = Nothing
            End If

            MyBase.myFinalize()

        End Sub

    End Class

End Class
