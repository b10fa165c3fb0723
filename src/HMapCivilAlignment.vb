' Wraps a Civil alignment for editing in a property grid. The name and the two station-label
' spacings are checked in their setters, and each accepted edit sets isChanged. The start station
' and the two style names are stored without checks. getCacheData first runs the base one-argument
' read, then passes the fields and both style-name lists to AcadVersionSpecific and keeps its
' Boolean in CacheValuesOK. saveCacheData follows the same order for writing; it adds the
' transaction and document and sends only the chosen names, not the lists.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Partial Public Class HMapObjects


    Partial Public Class HMapCivilAlignment
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' Public forwarder to the inherited myFinalize; it does no work of its own.
        ''' </summary>
        Public Sub myFinalizes()
            myFinalize()
        End Sub

#Region "HMapCivilAlignment - Property"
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
                ' The value is trimmed before the length test. "   " is refused with a hint and
                ' pName keeps its old value, while " Achse 1 " is stored as "Achse 1" and marks
                ' the object changed.
                If value.Trim.Length > 0 Then
                    pName = value.Trim
                    isChanged = True
                Else
                    MsgBox("Wert muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        'pStation0 wird nicht ueber IOM uebertragen - nur DefPoints getrackt!
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Station0"), _
     System.ComponentModel.Description("Stationswert an Achsanfang"), _
     System.ComponentModel.Category("allgemein")> _
    Public Property Station0() As Double 'Station0
            Get
                Return pStation0
            End Get
            Set(ByVal value As Double)
                ' Unlike the other validated setters, any value is taken here, zero and negatives
                ' included, and isChanged is left as it is.
                pStation0 = value
            End Set
        End Property
        'pStationLabelDistMain wird nicht ueber IOM uebertragen - nur DefPoints getrackt!
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Stationierung-Dist01"), _
     System.ComponentModel.Description("Stationierungsbeschriftung - Abstand Hauptstationierung"), _
     System.ComponentModel.Category("Stationierung")> _
    Public Property StationLabelDistMain() As Double 'StationLabelDistMain
            Get
                Return pStationLabelDistMain
            End Get
            Set(ByVal value As Double)
                ' Only strictly positive spacings are kept: 0.0 or -5.0 show the hint and leave
                ' the old spacing, while 20.0 is stored and sets isChanged.
                If value > 0.0 Then
                    pStationLabelDistMain = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property
        'pStationLabelDistSub wird nicht ueber IOM uebertragen - nur DefPoints getrackt!
        '
        <System.ComponentModel.Browsable(True), _
     System.ComponentModel.DisplayName("Stationierung-Dist02"), _
     System.ComponentModel.Description("Stationierungsbeschriftung - Abstand Nebenstationierung"), _
     System.ComponentModel.Category("Stationierung")> _
    Public Property StationLabelDistSub() As Double 'StationLabelDistSub
            Get
                Return pStationLabelDistSub
            End Get
            Set(ByVal value As Double)
                ' Same rule as the main spacing, checked on its own: nothing ties the sub spacing
                ' to the main one.
                If value > 0.0 Then
                    pStationLabelDistSub = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Redeclares the inherited LayerName with Browsable(True) so the property grid lists it;
        ''' both accessors only forward to MyBase, so the value is held by the base class.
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

        'pStyleName wird auch ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
      System.ComponentModel.DisplayName("Stil"), _
      System.ComponentModel.Description("Darstellungsstil fuer Achse"), _
      System.ComponentModel.Category("STIL")> _
    Public Overloads Property StyleName() As String '
            Get
                Return pStyleName
            End Get
            Set(ByVal value As String)
                ' Any string is taken as it is, without trimming and without setting isChanged.
                pStyleName = value
            End Set
        End Property
        'pLabelStyleName wird auch ueber IOM uebertragen
        '
        <System.ComponentModel.Browsable(True), _
      System.ComponentModel.DisplayName("Stil-Beschriftung"), _
      System.ComponentModel.Description("Beschriftungsstil fuer Achse"), _
      System.ComponentModel.Category("STIL")> _
    Public Overloads Property LabelStyleName() As String '
            Get
                Return pLabelStyleName
            End Get
            Set(ByVal value As String)
                pLabelStyleName = value
            End Set
        End Property
#End Region

#Region "Cache-DB"

        Public Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' The base one-argument overload runs before the alignment-specific read, and its
            ' result is not kept. AcadDoc is not used by this read, and TrAct reaches only the
            ' base overload.
            getCacheData(TrAct)
            ' Each style name goes along with its list. The single Boolean from the helper becomes
            ' CacheValuesOK and is also the return value.
            CacheValuesOK = AcadVersionSpecific.getHMapObjCacheData_HMapAlignment(ObjID, pName, pStationLabelDistMain, pStationLabelDistSub, _
                                                                         pStation0, pStyleName, pStyleNameList, _
                                                                         pLabelStyleName, pLabelStyleNameList)
            Return CacheValuesOK
        End Function

        ''' <summary>
        ''' Write counterpart of getCacheData: the base save runs first, then the alignment fields
        ''' are passed with the transaction and document, and only the helper's Boolean is returned.
        ''' </summary>
        Public Overloads Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            '
            saveCacheData(TrAct)
            'pName, pStationLabelDistMain, pStationLabelDistSub, pStation0 wird nicht ueber IOM uebertragen - nur DefPoints getrackt!
            CacheValuesOK = AcadVersionSpecific.saveHMapObjCacheData_HMapAlignment(TrAct, AcadDoc, ObjID, pName, pStationLabelDistMain, pStationLabelDistSub, _
                                                                         pStation0, pStyleName, pLabelStyleName)
            Return CacheValuesOK
        End Function


#End Region

    End Class

End Class
