' Wraps a Civil section line for the property grid: the line as drawn in a section plan, with its
' own line style and label style. The name is checked and trimmed in its setter, the layer is
' forwarded to the base class, and the two style names are stored without checks. getCacheData
' runs the base one-argument read, then calls AcadVersionSpecific with the name and each style
' paired with its list, and keeps the Boolean in CacheValuesOK as the return value.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Partial Public Class HMapObjects

    Partial Public Class HMapCivilSectionLine
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' Forwards to the inherited myFinalize.
        ''' </summary>
        Public Sub myFinalizes()
            myFinalize()
        End Sub


#Region "HMapSectionLine - Property"
        'pName wird nicht ueber IOM uebertragen - nur DefPoints getrackt!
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
                ' Whitespace-only input brings up the hint and leaves pName unchanged; other input
                ' is stored trimmed and sets isChanged.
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
                ' Both accessors forward to MyBase; the redeclaration only adds Browsable(True)
                ' for the property grid.
                Return MyBase.LayerName
            End Get
            Set(ByVal value As String)
                MyBase.LayerName = value
            End Set
        End Property

        'pSectionLineStyleName wird auch ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
      System.ComponentModel.DisplayName("Stil-Profillinie"), _
      System.ComponentModel.Description("Darstellungsstil fuer SampleLine/Querprofillinie in Querprofilplan"), _
      System.ComponentModel.Category("STIL")> _
    Public Property SectionLineStyleName() As String
            Get
                Return pSectionLineStyleName
            End Get
            Set(ByVal value As String)
                ' Any string is accepted, with no trimming and no isChanged; the same goes for the
                ' label style below.
                pSectionLineStyleName = value
            End Set
        End Property
        'pSectionLineLabelStyleName wird auch ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
      System.ComponentModel.DisplayName("Stil-Profillinie-Beschriftung"), _
      System.ComponentModel.Description("Beschriftungsstil fuer SampleLine/Querprofillinie in Querprofilplan"), _
      System.ComponentModel.Category("STIL")> _
    Public Property SectionLineLabelStyleName() As String
            Get
                Return pSectionLineLabelStyleName
            End Get
            Set(ByVal value As String)
                pSectionLineLabelStyleName = value
            End Set
        End Property

#End Region

#Region "Cache-DB"

        Public Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' The base one-argument read runs first and its result is discarded; AcadDoc is not
            ' used here.
            getCacheData(TrAct)
            ' The line style and its list come first, then the label style and its list, in the
            ' order the helper expects.
            CacheValuesOK = AcadVersionSpecific.getHMapObjCacheData_HMapSectionLine(ObjID, pName, _
                                    pSectionLineStyleName, pSectionLineStyleNameList, _
                                    pSectionLineLabelStyleName, pSectionLineLabelStyleNameList)
            Return CacheValuesOK
        End Function

#End Region

    End Class
End Class
