' Wraps a Civil sample line for the property grid. It offers a checked name, a layer forwarded to
' the base class, and two style names: one for the line and one for its label. getCacheData runs
' the base one-argument read, then passes the name and each style with its list to
' AcadVersionSpecific and stores the result in CacheValuesOK. saveCacheData does the base save,
' then writes the name and both style names through the matching helper.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Partial Public Class HMapObjects


    Partial Public Class HMapCivilSampleLine
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' Forwards to the inherited myFinalize.
        ''' </summary>
        Public Sub myFinalizes()
            myFinalize()
        End Sub

#Region "HMapSampleLine - Property"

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
            Set(ByVal value As String)
                ' A name made only of blanks is refused with a hint and pName stays as it was;
                ' otherwise the trimmed text is kept and isChanged is set.
                If value.Trim.Length > 0 Then
                    pName = value.Trim
                    isChanged = True
                Else
                    MsgBox("Wert muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Redeclared only to add Browsable(True); reading and writing go straight to
        ''' MyBase.LayerName.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
    Public Overloads Property LayerName() As String
            Get
                Return MyBase.LayerName
            End Get
            Set(ByVal value As String)
                MyBase.LayerName = value
            End Set
        End Property

        'pSampleLineStyleName wird auch ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
      System.ComponentModel.DisplayName("Stil-Linie"), _
      System.ComponentModel.Description("Darstellungsstil fuer SampleLine/Querprofillinie"), _
      System.ComponentModel.Category("STIL")> _
    Public Property SampleLineStyleName() As String ' SampleLineStyleName
            Get
                Return pSampleLineStyleName
            End Get
            Set(ByVal value As String)
                ' Both style names are stored as given, without trimming and without marking the
                ' object changed.
                pSampleLineStyleName = value
            End Set
        End Property
        'pSampleLabelStyleName wird auch ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
      System.ComponentModel.DisplayName("Stil-Beschriftung"), _
      System.ComponentModel.Description("Darstellungsstil fuer SampleLine/Querprofillinie-Beschriftung"), _
      System.ComponentModel.Category("STIL")> _
    Public Property SampleLabelStyleName() As String '
            Get
                Return pSampleLabelStyleName
            End Get
            Set(ByVal value As String)
                pSampleLabelStyleName = value
            End Set
        End Property

#End Region

#Region "Cache-DB"

        Public Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' The base read comes first and its result is not kept; AcadDoc is not passed on by
            ' this method.
            getCacheData(TrAct)
            ' Each style name is paired with its list, line style first, label style second. The
            ' helper's Boolean is kept in CacheValuesOK and returned.
            CacheValuesOK = AcadVersionSpecific.getHMapObjCacheData_HMapSampleLine(ObjID, pName, _
                            pSampleLineStyleName, pSampleLineStyleNameList, _
                            pSampleLabelStyleName, pSampleLabelStyleNameList)
            Return CacheValuesOK
        End Function

        ''' <summary>
        ''' The base save runs before the sample-line write, and only the names are handed to the
        ''' helper, not the lists.
        ''' </summary>
        Public Overloads Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            '
            saveCacheData(TrAct)
            'pName wird nicht ueber IOM uebertragen - nur DefPoints getrackt! OR weil KEIN COMMANDLINE KONTEXT
            CacheValuesOK = AcadVersionSpecific.saveHMapObjCacheData_HMapSampleLine(TrAct, AcadDoc, ObjID, pName, pSampleLineStyleName, _
                                                                           pSampleLabelStyleName)
            Return CacheValuesOK
        End Function

#End Region

    End Class
End Class
