' A user control for choosing which kind of Valis GIS object to create and editing the settings
' for creating it. The chosen type is held in pGisType, set either through GisType or GisTypeName
' or by the user picking an entry in the first combo box. Picking an entry fills the GIS property
' grid and the table-name combo box, and picking a table fills the data property grid. Each of the
' three buttons records its outcome in FormClosedWith before raising doAction or closeAction. The
' display strings must be spelled the same in the constructor, both properties and the selection
' handler, because the mapping works by string comparison.
Imports TORTERIO.TORTERIOTools

Public Class UC_ValisObjectCreate


#Region "Constructors"

#End Region

#Region "New Objects"
    ''' <summary>
    ''' The outcome reported by FormClosedWith; unknown stays in place until one of the buttons is
    ''' clicked.
    ''' </summary>
    Public Enum FormCloseType
        unknown
        GisOnly
        GisAndObject
        Cancel
    End Enum
#End Region


#Region "Form Events declarations"

    ''' <summary>
    ''' Both OK buttons raise doAction and Cancel raises closeAction, so a handler of doAction reads
    ''' FormClosedWith to tell GisOnly from GisAndObject.
    ''' </summary>
    Public Event doAction()
    Public Event closeAction()

#End Region

    ''' <summary>
    ''' The grid help panes are shrunk to 36 pixels, and the combo items are added after
    ''' InitializeComponent so the designer-created combo exists.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        'Diese Methode braucht die Windows Form-Designer.
        InitializeComponent()
        'Property Grid Hilfsbereich Höhe ändern
        changePGHelpSectionHeight(PG_CreationPropsGIS, 36)
        changePGHelpSectionHeight(PG_CreationPropsDATA, 36)

        ' These labels are the keys matched in GisTypeName and in the selection handler; only
        ' PUNKT, GRAFIK and BESCHriftung get creation properties there, and the others only post a
        ' message.
        COMB_01_GisObjectType.Items.Add("Valis-PUNKT")
        COMB_01_GisObjectType.Items.Add("Valis-GRAFIK")
        COMB_01_GisObjectType.Items.Add("Valis-POLYGON")
        COMB_01_GisObjectType.Items.Add("Valis-BEMASSung (x)")
        COMB_01_GisObjectType.Items.Add("Valis-BESCHriftung")
        COMB_01_GisObjectType.Items.Add("Valis-HEKTARmarken (x)")
        COMB_01_GisObjectType.Items.Add("Valis-RASTER (x)")
        COMB_01_GisObjectType.Items.Add("Valis-SYMBOL")


    End Sub

    ''' <summary>
    ''' Looks for the grid's child control whose runtime type name is "DocComment" and sets the
    ''' non-public userSized field on its base type, so the grid treats the new height as chosen by
    ''' the user. If no such child exists, nothing changes.
    ''' </summary>
    Private Sub changePGHelpSectionHeight(ByRef PG As PropertyGrid, ByVal NewHeight As Integer)
        'Property Grid Hilfsbereich Höhe ändern
        For Each cont As Control In PG.Controls
            If cont.GetType().Name = "DocComment" Then
                Dim field As System.Reflection.FieldInfo = cont.GetType().BaseType.GetField("userSized", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
                field.SetValue(cont, True)
                cont.Height = NewHeight
                Exit For
            End If
        Next
    End Sub

#Region "Properties GisTypeName"

    ''' <summary>
    ''' The single store behind GisType and GisTypeName; Nothing means no type is chosen.
    ''' </summary>
    Private pGisType As System.Type

    ''' <summary>
    ''' Maps the stored type to its combo label and back. A null type or an unknown type reads as
    ''' "undefiniert", and an unknown label stores Nothing and clears the combo selection.
    ''' </summary>
    Public Property GisTypeName As String
        Get
            Dim _x As String = "undefiniert"
            ' Deliberately empty, so a null type keeps the "undefiniert" default.
            If pGisType Is Nothing Then
            ElseIf pGisType.Equals(GetType(HMapValis2.HMapValis_GisPoint)) Then
                _x = "Valis-PUNKT"
            ElseIf pGisType.Equals(GetType(HMapValis2.HMapValis_GisLine)) Then
                _x = "Valis-GRAFIK"
            ElseIf pGisType.Equals(GetType(HMapValis2.HMapValis_GisPolygon)) Then
                _x = "Valis-POLYGON"
            ElseIf pGisType.Equals(GetType(HMapValis2.HMapValis_GisBemassung)) Then
                _x = "Valis-BEMASSung (x)"
            ElseIf pGisType.Equals(GetType(HMapValis2.HMapValis_GisBeschriftung)) Then
                _x = "Valis-BESCHriftung"
            ElseIf pGisType.Equals(GetType(HMapValis2.HMapValis_GisHektarmarken)) Then
                _x = "Valis-HEKTARmarken (x)"
            ElseIf pGisType.Equals(GetType(HMapValis2.HMapValis_GisRaster)) Then
                _x = "Valis-RASTER (x)"
            ElseIf pGisType.Equals(GetType(HMapValis2.HMapValis_GisSymbol)) Then
                _x = "Valis-SYMBOL"
            End If
            Return _x
        End Get
        Set(ByVal value As String)
            Select Case value
                Case "Valis-PUNKT"
                    pGisType = GetType(HMapValis2.HMapValis_GisPoint)
                Case "Valis-GRAFIK"
                    pGisType = GetType(HMapValis2.HMapValis_GisLine)
                Case "Valis-POLYGON"
                    pGisType = GetType(HMapValis2.HMapValis_GisPolygon)
                Case "Valis-BEMASSung (x)"
                    pGisType = GetType(HMapValis2.HMapValis_GisBemassung)
                Case "Valis-BESCHriftung"
                    pGisType = GetType(HMapValis2.HMapValis_GisBeschriftung)
                Case "Valis-HEKTARmarken (x)"
                    pGisType = GetType(HMapValis2.HMapValis_GisHektarmarken)
                Case "Valis-RASTER (x)"
                    pGisType = GetType(HMapValis2.HMapValis_GisRaster)
                Case "Valis-SYMBOL"
                    pGisType = GetType(HMapValis2.HMapValis_GisSymbol)
                Case Else
                    pGisType = Nothing
            End Select
            ' Keeps the combo in step with the property; changing its selection runs the selection
            ' handler, which rebuilds both grids.
            updateCombo_GisType()
        End Set
    End Property

    ''' <summary>
    ''' Selects the combo item matching pGisType by the type's short Name. For example, setting
    ''' GisType to HMapValis_GisSymbol selects "Valis-SYMBOL", whose handler then posts the
    ''' not-implemented message.
    ''' </summary>
    Private Sub updateCombo_GisType()
        If pGisType IsNot Nothing Then
            Select Case pGisType.Name
                Case GetType(HMapValis2.HMapValis_GisPoint).Name
                    COMB_01_GisObjectType.SelectedItem = "Valis-PUNKT"
                Case GetType(HMapValis2.HMapValis_GisLine).Name
                    COMB_01_GisObjectType.SelectedItem = "Valis-GRAFIK"
                Case GetType(HMapValis2.HMapValis_GisPolygon).Name
                    COMB_01_GisObjectType.SelectedItem = "Valis-POLYGON"
                Case GetType(HMapValis2.HMapValis_GisBemassung).Name
                    COMB_01_GisObjectType.SelectedItem = "Valis-BEMASSung (x)"
                Case GetType(HMapValis2.HMapValis_GisBeschriftung).Name
                    COMB_01_GisObjectType.SelectedItem = "Valis-BESCHriftung"
                Case GetType(HMapValis2.HMapValis_GisHektarmarken).Name
                    COMB_01_GisObjectType.SelectedItem = "Valis-HEKTARmarken (x)"
                Case GetType(HMapValis2.HMapValis_GisRaster).Name
                    COMB_01_GisObjectType.SelectedItem = "Valis-RASTER (x)"
                Case GetType(HMapValis2.HMapValis_GisSymbol).Name
                    COMB_01_GisObjectType.SelectedItem = "Valis-SYMBOL"
                ' A type that passed the GisType check but has no label is dropped here, so
                ' GisType then reads Nothing while the combo keeps its earlier selection.
                Case Else
                    pGisType = Nothing
            End Select
        Else
            ' Clearing the selection raises SelectedIndexChanged if an item was selected, and the
            ' handler then empties both grids.
            COMB_01_GisObjectType.SelectedIndex = -1
        End If

    End Sub

    Public Property GisType As System.Type
        Get
            Return pGisType
        End Get
        Set(ByVal value As System.Type)
            ' IsSubclassOf is false for the base classes themselves, so only derived types are
            ' accepted; any other non-null type throws.
            If value IsNot Nothing AndAlso (value.IsSubclassOf(GetType(HMapValis2.HMapValis_GisObjBase)) OrElse value.IsSubclassOf(GetType(HMapValis2.HMapValis_GisObjBase_notSupported))) Then
                pGisType = value
                updateCombo_GisType()
            ElseIf value Is Nothing Then
                pGisType = Nothing
                updateCombo_GisType()
            Else
                Throw New Exception("Objekt " & value.Name & " kann nicht gesetzt werden als Definition für GisType In UC_ValisObjectCreate")
            End If

        End Set
    End Property

#End Region

#Region "Property FormClosedWith"
    ''' <summary>
    ''' Nothing shown resets this, so after the control is reused it keeps the last button's value
    ''' until another button is clicked.
    ''' </summary>
    Private pFormClosedWith As FormCloseType = FormCloseType.unknown
    ReadOnly Property FormClosedWith As FormCloseType
        Get
            Return pFormClosedWith
        End Get
    End Property
#End Region

#Region "COMBO Selected Index Changed"
    ''' <summary>
    ''' Both grids and the table list are cleared first, so a type change never leaves the previous
    ''' type's settings on screen.
    ''' </summary>
    Private Sub COMB_01_GisObjectType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_01_GisObjectType.SelectedIndexChanged
        PG_CreationPropsGIS.SelectedObject = Nothing
        PG_CreationPropsDATA.SelectedObject = Nothing
        COMB_02_DataType.Items.Clear()
        Select Case COMB_01_GisObjectType.Text
            Case "Valis-PUNKT"
                PG_CreationPropsGIS.SelectedObject = New HMapValis2.HMapValis_GisPoint.creationProperties
                ' Selecting index 0 fires the data-type handler, which loads that first table's
                ' data object; an empty table list would make this assignment throw.
                COMB_02_DataType.Items.AddRange(HMapValis2_AdminTables.ValisAdmin_TableNameItem.getTables_ObjectsOnly.Keys.ToArray)
                COMB_02_DataType.SelectedIndex = 0
            Case "Valis-GRAFIK"
                PG_CreationPropsGIS.SelectedObject = New HMapValis2.HMapValis_GisLine.creationProperties
                COMB_02_DataType.Items.AddRange(HMapValis2_AdminTables.ValisAdmin_TableNameItem.getTables_ObjectsOnly.Keys.ToArray)
                COMB_02_DataType.SelectedIndex = 0
            Case "Valis-BESCHriftung"
                PG_CreationPropsGIS.SelectedObject = New HMapValis2.HMapValis_GisBeschriftung.creationProperties
                COMB_02_DataType.Items.AddRange(HMapValis2_AdminTables.ValisAdmin_TableNameItem.getTables_ObjectsOnly.Keys.ToArray)
                COMB_02_DataType.SelectedIndex = 0
            ' For the other types both grids stay empty and the user is only told that detailed
            ' settings are missing.
            Case Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Detaileinstellungen für Erstellung von Typ: '" & COMB_01_GisObjectType.Text & "' noch nicht implementiert", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' combo DataType auf Änderung
    ''' </summary>
    Private Sub COMB_02_DataType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_02_DataType.SelectedIndexChanged
        PG_CreationPropsDATA.SelectedObject = Nothing
        ' The data object is built from the table name shown in the combo.
        Dim tpp As New HMapValis2.HMapValis_ObjectData(COMB_02_DataType.Text)
        If tpp IsNot Nothing Then
            PG_CreationPropsDATA.SelectedObject = tpp
        End If
    End Sub
#End Region

#Region "Button Events an MAIN gerooutet"

    Private Sub CMD_StartOK_GisOnly_Click(sender As Object, e As EventArgs) Handles CMD_StartOK_GisOnly.Click
        ' The outcome is stored before the event is raised, so handlers of doAction already see
        ' it.
        pFormClosedWith = FormCloseType.GisOnly
        RaiseEvent doAction()
    End Sub

    Private Sub CMD_OKStart_Click(sender As Object, e As EventArgs) Handles CMD_OKStart.Click
        pFormClosedWith = FormCloseType.GisAndObject
        RaiseEvent doAction()
    End Sub

    Private Sub CMD_Cancel_Click(sender As Object, e As EventArgs) Handles CMD_Cancel.Click
        ' Cancel raises closeAction rather than doAction, leaving the decision to close with the
        ' host.
        pFormClosedWith = FormCloseType.Cancel
        RaiseEvent closeAction()
    End Sub

#End Region


End Class
