' Wraps a Civil profile for the property grid, with a checked name, a layer forwarded to the base
' class and a style name that is stored without checks. getCacheData runs the base one-argument
' read, then calls AcadVersionSpecific with the name, the style and the style list, and keeps the
' Boolean in CacheValuesOK. saveCacheData writes in the same order, passing the transaction, the
' document and the two strings.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Partial Public Class HMapObjects

    Partial Public Class HMapCivilProfile
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' Forwards to the inherited myFinalize.
        ''' </summary>
        Public Sub myFinalizes()
            myFinalize()
        End Sub

#Region "HMapCivilProfile - Property"
        'pName wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Name"), _
     System.ComponentModel.Description("Name"), _
     System.ComponentModel.Category("allgemein")> _
    Public Property Name() As String
            Get
                Return pName
            End Get
            Set(ByVal Value As String)
                ' Whitespace-only input is refused with a hint and leaves pName unchanged; any
                ' other input is trimmed, stored and flagged with isChanged.
                If Value.Trim.Length > 0 Then
                    pName = Value.Trim
                    isChanged = True
                Else
                    MsgBox("Wert muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        ' wird nicht ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True)> _
    Public Overloads Property LayerName() As String
            Get
                Return MyBase.LayerName
            End Get
            Set(ByVal value As String)
                MyBase.LayerName = value
            End Set
        End Property

        'pStyleName wird auch ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
      System.ComponentModel.DisplayName("Stil"), _
      System.ComponentModel.Description("Darstellungsstil fuer Profil"), _
      System.ComponentModel.Category("STIL")> _
    Public Overloads Property StyleName() As String '
            Get
                Return pStyleName
            End Get
            Set(ByVal value As String)
                ' Stored as it is, with no trimming and no isChanged.
                pStyleName = value
            End Set
        End Property


#End Region

#Region "Cache-DB"

        Public Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' TrAct reaches only the base overload, and AcadDoc is not used by this read.
            getCacheData(TrAct)
            CacheValuesOK = AcadVersionSpecific.getHMapObjCacheData_HMapProfile(ObjID, pName, pStyleName, pStyleNameList)
            Return CacheValuesOK
        End Function

        ''' <summary>
        ''' The base save result is not kept; the caller sees only the profile-specific result
        ''' through CacheValuesOK.
        ''' </summary>
        Public Overloads Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            '
            saveCacheData(TrAct)
            'pName wird nicht ueber IOM uebertragen
            CacheValuesOK = AcadVersionSpecific.saveHMapObjCacheData_HMapProfile(TrAct, AcadDoc, ObjID, pName, pStyleName)
            Return CacheValuesOK
        End Function

#End Region

    End Class
End Class
