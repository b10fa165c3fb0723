' Members of the Autograf (AG) detail classes that their users call but no first-commit file
' declares: the constructors New(PropertyGrid) of the detail classes shown in the command grid
' (called from HMapClassesAG.6/.7), the settings-object fields of AGDgmCreate01/AGProfileCreate
' (HMapClassesAG.7), and the four shared fields that HMapClassesAG.10 (the BricsCAD version of the
' detail classes) uses and only HMapClassesAG.9 (the other version, left out of the build) declares.
' The shared fields get their values in the Shared Sub New of HMapClassesAG.10.
' AGPunktDetail_selectedObject (HMapClassesAG.10) gets a New(ObjID), as its base HMapBlock needs one.
Imports System.Windows.Forms
Imports TORTERIO.HMap.HMapObjects

Partial Public Class HMapClassesAG

    Partial Public Class AGPunkt
        Partial Public Class AGPunktDetail_selectedObject
            ''' <summary>The selected block reference ObjID (HMapBlock has no parameterless New).</summary>
            Public Sub New(ByVal ObjID As Teigha.DatabaseServices.ObjectId)
                MyBase.New(ObjID)
            End Sub
        End Class
    End Class

    Partial Public Class AGBoesch
        Partial Public Class AGBoeschDetail
            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(GetType(AGBoeschDetail))
            End Sub
        End Class
    End Class

    Partial Public Class AGTreppe
        Partial Public Class AGTreppeDetail
            Private Shared pDist As Double
            Private Shared pType As Integer

            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(GetType(AGTreppeDetail))
            End Sub
        End Class
    End Class

    Partial Public Class AGZaun
        Partial Public Class AGZaunDetail
            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(GetType(AGZaunDetail))
            End Sub
        End Class
    End Class

    Partial Public Class AGMauer
        Partial Public Class AGMauerDetail
            Private Shared pMauerDefBy As String
            Private Shared pMauerOffsetDist As Double

            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(GetType(AGMauerDetail))
            End Sub
        End Class
    End Class

    Partial Public Class AGDgmCreate01
        Private pObjSettings_calledFromMenu As AGDgmDetail = Nothing
        Private pObjSettings_calledFromSelectedObject As AGDgmDetail = Nothing

        Partial Public Class AGDgmDetail
            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(GetType(AGDgmDetail))
            End Sub
        End Class
    End Class

    Partial Public Class AGProfileCreate
        Private pObjSettings_calledFromMenu As AGProfileDetail = Nothing
        Private pObjSettings_calledFromSelectedObject As AGProfileDetail = Nothing

        Partial Public Class AGProfileDetail
            Public Sub New(ByRef PG As PropertyGrid)
                MyBase.New(GetType(AGProfileDetail))
            End Sub
        End Class
    End Class

End Class
