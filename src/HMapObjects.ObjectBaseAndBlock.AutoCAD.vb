' Wraps an AutoCAD entity, and in particular a block reference, as a property-grid object. The
' object caches the entity's layer, position, scale and configured attribute and extended-data
' values, lets them be edited in memory, and writes them back inside a transaction the caller
' supplies. The call sequence is getCacheData to load the cache, then property setters that mark
' the object changed, then saveCacheData to push the differences to the drawing. HMapObjectBase
' owns the object id, the layer cache and the CacheValuesOK and isChanged flags. HMapBlock calls
' the base first and then reads or writes block-specific data on the entity the base opened, and
' its cached getters throw until a load has succeeded.
#Region "Imports"
Imports System.ComponentModel
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor

#End Region

Partial Public Class HMapObjects

    ''' <summary>
    ''' Base wrapper for one drawing entity; it holds the entity's ObjectId, a cached layer name and
    ''' the cache and dirty flags that both the base and derived get/save methods test before
    ''' touching the database.
    ''' </summary>
    Public Class HMapObjectBase
        Inherits TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc

#Region "Fields and Ctor"
        ''' <summary>
        ''' Identifier exposed through Key; it is set by the three-argument constructor or the Key
        ''' setter and is otherwise left Nothing.
        ''' </summary>
        Private Property pKey As String


        ''' <summary>
        ''' Protected so derived types can assign it; a default ObjectId is not valid, so get and
        ''' save do nothing until it refers to a live entity.
        ''' </summary>
        Protected pObjID As ObjectId
        ''' <summary>
        ''' Dirty flag: set by setters that see a real change, required by the base saveCacheData,
        ''' and cleared by HMapBlock.saveCacheData only after a complete write.
        ''' </summary>
        Private pisChanged As Boolean = False
        ''' <summary>
        ''' True only after a successful load; cached getters throw while it is False, and
        ''' getCacheData skips reloading while it is True.
        ''' </summary>
        Private pCacheValuesOK As Boolean = False
        ''' <summary>
        ''' Starts empty and is filled from the entity's layer during the base getCacheData.
        ''' </summary>
        Private pLayerName As String = ""

        ''' <summary>
        ''' Leaves the object id at its default and the key at Nothing, so nothing can be read from
        ''' the drawing until pObjID is assigned.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
        End Sub

        ''' <summary>
        ''' Stores the entity id and key without opening the entity; the cache is filled later by
        ''' getCacheData.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type, ByRef ObjID As ObjectId, Key As String)
            MyBase.New(ParentClassType)
            pObjID = ObjID
            pKey = Key
        End Sub

        ''' <summary>
        ''' Resetting the id to its default makes IsValid false, so later get and save calls return
        ''' without opening anything.
        ''' </summary>
        Public Sub myFinalize()
            pObjID = Nothing

        End Sub


#End Region

        ''' <summary>
        ''' ReadOnly(True) only affects the property grid; code can still assign through the setter.
        ''' </summary>
        <[ReadOnly](True)>
        <Browsable(False)>
        <DisplayName("ID")>
        <Description("ID des HMap-Objekts")>
        <Category("HMap-Objekt")>
        Public Property Key As String
            Get
                Return pKey
            End Get
            Set(value As String)
                pKey = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property ObjID As ObjectId
            Get
                Return pObjID
            End Get
        End Property

        ''' <summary>
        ''' Opens the entity for read, copies its layer into pLayerName and returns the entity so a
        ''' derived class can read more from it. It returns Nothing when the cache is already valid,
        ''' the transaction is missing, the id is invalid or erased, or the open fails. It never
        ''' sets CacheValuesOK itself; the caller does that.
        ''' </summary>
        Public Function getCacheData(ByRef TrAct As Transaction) As Entity
            Dim aRet As Entity = Nothing

            If CacheValuesOK = False Then
                If TrAct IsNot Nothing Then
                    If pObjID.IsValid AndAlso Not pObjID.IsErased AndAlso TrAct IsNot Nothing Then
                        Try
                            ' The returned entity belongs to TrAct, so callers read from it inside
                            ' the same transaction.
                            aRet = TORTERIOAcadConn.TORTERIOAcTools.getEntityByObjectID(TrAct, pObjID, OpenMode.ForRead)
                            ' A failure here or in the open is caught and turned into a Nothing
                            ' result.
                            pLayerName = aRet.Layer
                        Catch ex As Exception
                            aRet = Nothing
                        End Try
                    End If
                End If
            End If
            Return aRet
        End Function

        ''' <summary>
        ''' Opens the entity for write and applies a pending layer change, then returns the
        ''' write-opened entity so the derived class can update it further. Nothing is written
        ''' unless the cache is loaded and isChanged is set, and any failure returns Nothing.
        ''' </summary>
        Public Function saveCacheData(ByRef TrAct As Transaction) As Entity

            Dim aRet As Entity = Nothing
            If CacheValuesOK AndAlso isChanged Then
                If pObjID.IsValid AndAlso Not pObjID.IsErased AndAlso TrAct IsNot Nothing Then
                    Try
                        aRet = TORTERIOAcadConn.TORTERIOAcTools.getEntityByObjectID(TrAct, pObjID, OpenMode.ForWrite)

                        ' The comparison ignores case and surrounding blanks of the cached name,
                        ' so a cached "Walls " against an entity layer "WALLS" causes no write.
                        If pLayerName.Trim.ToUpper <> aRet.Layer.ToUpper Then
                            ' The layer is obtained through createLayer in the entity's own
                            ' database and assigned by id rather than by name.
                            aRet.LayerId = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, aRet.Database, pLayerName.Trim, 7, -1, 0.0#, "", True, True, 0)
                        End If
                    Catch ex As Exception
                        aRet = Nothing
                    End Try

                End If
            End If

            Return aRet

        End Function
        <Browsable(False)>
        Public Property CacheValuesOK As Boolean
            Get
                Return pCacheValuesOK
            End Get
            Set(value As Boolean)
                pCacheValuesOK = value
            End Set
        End Property

        <Browsable(False)>
        Public Property isChanged As Boolean
            Get
                Return pisChanged
            End Get
            Set(value As Boolean)
                pisChanged = value
            End Set
        End Property


        <Browsable(False)>
        <DisplayName("Layer")>
        <Description("Layername des Objekts")>
        <Category("CAD-Eigenschaften")>
        Public Overridable Property LayerName As String
            Get
                ' Reading before getCacheData has succeeded throws, so the grid and any code must
                ' load the cache first.
                If CacheValuesOK Then
                    Return pLayerName
                Else
                    Throw New Exception("ElementData not cached")
                End If

            End Get
            Set(value As String)
                ' The comparison ignores case, so renaming "abc" to "ABC" keeps the old spelling
                ' and leaves isChanged untouched.
                If value IsNot Nothing AndAlso value.Trim.Length > 0 Then
                    If value.Trim.ToUpper <> pLayerName.ToUpper Then
                        pLayerName = value.Trim
                        isChanged = True
                    End If
                ElseIf value Is Nothing OrElse value.Trim.Length = 0 Then
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                    value = pLayerName

                End If
            End Set
        End Property
    End Class

    Partial Public Class HMapBlock
        Inherits HMapObjectBase


#Region "Ctor and Fields"


        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
        End Sub

        Public Sub myFinalizes()
            MyBase.myFinalize()
        End Sub
#End Region

#Region "Basic Functions"

        ''' <summary>
        ''' Loads what the grid shows for a block reference: position, symbol definition, scale,
        ''' extended data and configured attribute values. It calls the base first to open the
        ''' entity and cache the layer, then fills the block fields. On any exception CacheValuesOK
        ''' stays False and the method returns False. When the cache is already valid it returns
        ''' True without reading again.
        ''' </summary>
        Public Overloads Function getCacheData(ByRef TrAct As Transaction) As Boolean

            If CacheValuesOK = False Then
                If TrAct IsNot Nothing Then
                    Try
                        Dim myEInter As Entity = MyBase.getCacheData(TrAct)
                        If myEInter IsNot Nothing Then
                            ' With implicit conversion a non-block entity throws here, and the
                            ' outer handler turns that into a False result.
                            Dim myBlkRef As BlockReference = myEInter
                            If myBlkRef IsNot Nothing Then
                                pPntX = myBlkRef.Position.X
                                pPntY = myBlkRef.Position.Y

                                'Symboldefinition auslesen
                                pBlock = HMapSymbols.getPointDef(TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrAct, myBlkRef, True))
                                ' The definition is looked up by the name getBlockName returns,
                                ' and the group by the definition's own BlockName; both are kept
                                ' for the grid and for saveCacheData.
                                pGroup = HMapSymbols.getPointGroup(pBlock.BlockName)

                                ' For plan-scaled symbols the stored scale is plan-relative: with
                                ' HMapDWGMassstab 500 and a block X factor of 0.5, pScale becomes
                                ' 0.5 * (1000 / 500) = 1.0. Only the X factor is read, and
                                ' saveCacheData reverses the conversion.
                                If pBlock.ScaleToPlanscale = 0 Then
                                    pScale = myBlkRef.ScaleFactors.X
                                    pSymbScaleToPlanscale = False
                                Else
                                    pScale = myBlkRef.ScaleFactors.X * (1000 / HMapDWGMassstab)
                                    pSymbScaleToPlanscale = True
                                End If

                                'AttributeIndex ermitteln
                                pBlock.evalAttIndex(TrAct, myEInter.Database)


                                ' Without configured properties only the extended data is cached.
                                ' With them, each property is first looked up in extended data
                                ' and, if not found there, in the block's attribute references.
                                If pBlock.Properties IsNot Nothing AndAlso pBlock.Properties.Count > 0 Then
                                    Dim myAttDataColl As Collection
                                    ' Any exception inside this block is passed on to the outer
                                    ' handler, which leaves the object uncached and returns
                                    ' False.
                                    Try
                                        myAttDataColl = getAttValues(TrAct, myBlkRef, pBlock.Attributes)
                                        ' Extended-data entries are keyed by the property name as
                                        ' configured, while grid values are stored under the
                                        ' upper-cased name.
                                        pEEDDataCached = getEEDValues(myBlkRef)

                                        For Each aCfgblkProp As Type2BlockProperties In pBlock.Properties
                                            'prüft ob in EED oder AttData value vorhanden
                                            Dim FoundVal As Boolean = False


                                            ' HOEHE always takes this branch, so its value is
                                            ' never taken from extended data here; FoundVal stays
                                            ' False and the attribute pass below always resolves
                                            ' it.
                                            If aCfgblkProp.PropName.ToUpper = "HOEHE" Then
                                                'Höhe ist vorhanden --> ungenaues Property in TORTERIOTypeDescriptor einfügen --> 2 weitere noch nicht definierte Attribute
                                                AddProperty(aCfgblkProp.PropName.ToUpper, "Höhe", GetType(Double), aCfgblkProp.PropName, 0.0#, "HMap-PunktDetails", New TypeConv_DoubleDecPlacesZ, Nothing, Nothing, False)
                                            Else
                                                'übrige aus der Symbolkatalogbeschreibung übernomene Properties
                                                Select Case aCfgblkProp.PropType
                                                    Case Type2BlockProperties.PropTypeEnum.Int
                                                        AddProperty(aCfgblkProp.PropName.ToUpper, aCfgblkProp.PropName, GetType(Integer), aCfgblkProp.PropName, "", "HMap-PunktDetails", Nothing, Nothing, False)
                                                        ' Val reads digits up to the first invalid character
                                                        ' and yields 0 for empty text, so an entry "12abc"
                                                        ' gives 12; any present entry counts as found, even
                                                        ' one that evaluates to 0.
                                                        If pEEDDataCached.Contains(aCfgblkProp.PropName) Then
                                                            '.... for later use
                                                            Dim iD1 As Integer = Val(CType(pEEDDataCached.Item(aCfgblkProp.PropName), ISHXData).ValueStr)
                                                            Item(aCfgblkProp.PropName.ToUpper) = iD1
                                                            FoundVal = True
                                                        End If

                                                    Case Type2BlockProperties.PropTypeEnum.Dbl
                                                        AddProperty(aCfgblkProp.PropName.ToUpper, aCfgblkProp.PropName, GetType(Double), aCfgblkProp.PropName, "", "HMap-PunktDetails", Nothing, Nothing, False)
                                                        ' Commas are replaced because Val only accepts a
                                                        ' period as the decimal separator, so "3,75" becomes
                                                        ' 3.75 instead of 3.
                                                        If pEEDDataCached.Contains(aCfgblkProp.PropName) Then
                                                            '.... for later use
                                                            Dim dv1 As Double = Val((CType(pEEDDataCached.Item(aCfgblkProp.PropName), ISHXData).ValueStr).Replace(",", "."))
                                                            Item(aCfgblkProp.PropName.ToUpper) = dv1
                                                            FoundVal = True
                                                        End If
                                                    Case Type2BlockProperties.PropTypeEnum.DateStr
                                                        AddProperty(aCfgblkProp.PropName.ToUpper, aCfgblkProp.PropName, GetType(Date?), aCfgblkProp.PropName, "", "HMap-PunktDetails", Nothing, Nothing, False)
                                                        ' Text that does not parse as a date simply counts
                                                        ' as not found and falls through to the attributes;
                                                        ' only unexpected errors are reported through
                                                        ' MessageAdd2, and the loop continues.
                                                        Try
                                                            If pEEDDataCached.Contains(aCfgblkProp.PropName) Then
                                                                '.... for later use
                                                                Dim dt1 As Date
                                                                If Date.TryParse(CType(pEEDDataCached.Item(aCfgblkProp.PropName), ISHXData).ValueStr, dt1) Then
                                                                    Item(aCfgblkProp.PropName.ToUpper) = dt1
                                                                    FoundVal = True
                                                                End If
                                                            End If
                                                        Catch ex As Exception
                                                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Datumsauswertung", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgUserError, False, Nothing)
                                                        End Try


                                                    ' Any property type not matched above, including
                                                    ' Str, is handled as text.
                                                    Case Else ' Type2BlockProperties.PropTypeEnum.Str
                                                        AddProperty(aCfgblkProp.PropName.ToUpper, aCfgblkProp.PropName, GetType(String), aCfgblkProp.PropName, "", "HMap-PunktDetails", Nothing, Nothing, False)
                                                        If pEEDDataCached.Contains(aCfgblkProp.PropName) Then
                                                            '.... for later use
                                                            Dim st1 As String = CType(pEEDDataCached.Item(aCfgblkProp.PropName), ISHXData).ValueStr
                                                            Item(aCfgblkProp.PropName.ToUpper) = st1
                                                            ' Unlike the numeric cases, an empty extended-data
                                                            ' string does not count as found, so attribute text
                                                            ' can still supply the value.
                                                            FoundVal = Not String.IsNullOrEmpty(st1)
                                                        End If
                                                End Select
                                            End If

                                            'wenn noch nicht gefunden, dann Attributdaten auswerten
                                            If FoundVal = False Then
                                                ' Every attribute reference whose configuration line
                                                ' names the property is used, so if several match,
                                                ' the last one processed sets the value.
                                                For Each aTORTERIOAttRef As TORTERIOAttRef In myAttDataColl
                                                    ' Matches both the plain tag and the tag followed by
                                                    ' "|", ignoring case; for PropName "pnr" a CfgLine
                                                    ' containing "<PNR>" or "<PNR|" qualifies.
                                                    If aTORTERIOAttRef.CfgLine.ToUpper.IndexOf("<" & aCfgblkProp.PropName.ToUpper & ">") >= 0 OrElse aTORTERIOAttRef.CfgLine.ToUpper.IndexOf("<" & aCfgblkProp.PropName.ToUpper & "|") >= 0 Then
                                                        Dim sv1 As String = aTORTERIOAttRef.getPropValue(aCfgblkProp.PropName)
                                                        Select Case aCfgblkProp.PropName.ToUpper
                                                            Case "HOEHE"
                                                                'Visible-0Property
                                                                If Item("HOEHE_Visible") Is Nothing Then
                                                                    ' Created only once, taking the visibility of the
                                                                    ' first matching height attribute.
                                                                    AddProperty(aCfgblkProp.PropName.ToUpper & "_Visible", "Höhe sichtbar", GetType(Boolean), "HöhenAttribut sichtbar/unsichtbar", aTORTERIOAttRef.AcadAttVisible, "HMap-PunktDetails", Nothing, Nothing, False)
                                                                End If
                                                                'DezStellen-Property
                                                                If aTORTERIOAttRef.CfgLine.ToUpper.IndexOf("<" & aCfgblkProp.PropName.ToUpper & "|") < 0 Then
                                                                    ' Only for the plain <HOEHE> form: the decimal
                                                                    ' places default to the HMapPnt_HeightDecPlaces
                                                                    ' setting or reuse an existing HOEHE_DecPlaces
                                                                    ' value, and that property is added only once.
                                                                    Dim DecPlaces As Integer = My.Settings.HMapPnt_HeightDecPlaces
                                                                    If Not Item("HOEHE_DecPlaces") Is Nothing Then
                                                                        DecPlaces = CType(Item("HOEHE_DecPlaces"), Integer)
                                                                    Else
                                                                        AddProperty("HOEHE_DecPlaces", "Höhe DezimalStellen", GetType(Short), "Höhenwert-Dezimalsstellen, wenn -1, dann unbegrenzte Stellenanzahl", DecPlaces, "HMap-PunktDetails", Nothing, Nothing, False)
                                                                    End If

                                                                    ' An extended-data HeightDecPlaces entry overrides
                                                                    ' the default; a non-numeric text throws in the
                                                                    ' conversion, which leaves the whole object
                                                                    ' uncached.
                                                                    If pEEDDataCached.Contains("HeightDecPlaces") Then
                                                                        '.... for later use
                                                                        Item(aCfgblkProp.PropName.ToUpper & "_DecPlaces") = CType(CType(pEEDDataCached.Item("HeightDecPlaces"), ISHXData).ValueStr, Integer)
                                                                    Else
                                                                        Item(aCfgblkProp.PropName.ToUpper & "_DecPlaces") = DecPlaces
                                                                    End If
                                                                End If


                                                                ' A nonzero extended-data Z wins over the attribute
                                                                ' text; exactly 0.0 falls back to the attribute, so
                                                                ' Z "0" with attribute "12,40" yields 12.4.
                                                                If pEEDDataCached.Contains("Z") Then
                                                                    Dim zV As Double = Val((CType(pEEDDataCached.Item("Z"), ISHXData).ValueStr).Replace(",", "."))
                                                                    If zV <> 0.0# Then
                                                                        Item(aCfgblkProp.PropName.ToUpper) = zV
                                                                    Else
                                                                        Item(aCfgblkProp.PropName.ToUpper) = CDbl(Val(sv1.Replace(",", ".")))
                                                                    End If
                                                                Else
                                                                    Item(aCfgblkProp.PropName.ToUpper) = CDbl(Val(sv1.Replace(",", ".")))
                                                                End If
                                                            Case "PNR"
                                                                'Visible-0Property
                                                                If Item("PNR_Visible") Is Nothing Then
                                                                    AddProperty("PNR_Visible", aCfgblkProp.PropName & " sichtbar", GetType(Boolean), "PunktnummernAttribut sichtbar/unsichtbar", aTORTERIOAttRef.AcadAttVisible, "HMap-PunktDetails", Nothing, Nothing, False)
                                                                End If
                                                                ' The point number is kept as plain attribute text,
                                                                ' with no numeric parsing.
                                                                Item("PNR") = sv1

                                                            Case Else
                                                                ' Other properties receive the raw attribute text,
                                                                ' whatever type was declared for them above.
                                                                Item(aCfgblkProp.PropName.ToUpper) = sv1
                                                        End Select
                                                    End If
                                                Next
                                            End If
                                        Next
                                    Catch ex As Exception
                                        Throw
                                    End Try
                                Else
                                    'Set pEEDDataCached if not allready done
                                    If myBlkRef.XData IsNot Nothing Then
                                        ' Extended data is read only when the reference carries
                                        ' XData; otherwise pEEDDataCached keeps whatever it held
                                        ' before.
                                        pEEDDataCached = getEEDValues(myBlkRef)
                                    End If
                                End If

                                ' Set only after every step above succeeded; the handler below
                                ' clears it again on any failure.
                                CacheValuesOK = True
                            End If
                        End If
                    Catch ex As Exception
                        CacheValuesOK = False
                    End Try
                End If
            End If

            Return CacheValuesOK
        End Function

        ''' <summary>
        ''' Writes the cached position, scale, symbol definition, extended data and attribute values
        ''' back to the block reference inside TrAct. It returns False only when an exception
        ''' occurs, and True when nothing is attempted because the cache is not loaded or TrAct is
        ''' missing. ignoreAutomaticScalingCalc skips only the scale step.
        ''' </summary>
        Overloads Function saveCacheData(ByRef TrAct As Transaction, Optional ignoreAutomaticScalingCalc As Boolean = False) As Boolean

            Dim aRet As Boolean = True

            If CacheValuesOK AndAlso TrAct IsNot Nothing Then
                '--------------------------------------------
                'CAD-Werte speichern
                '--------------------------------------------
                Try
                    ' The base save writes only when isChanged is set, so forcing it makes the
                    ' base open the entity for write and apply the layer even when only grid
                    ' values changed.
                    isChanged = True
                    ' If the base returns Nothing (invalid or erased id, or a failed open),
                    ' nothing else is written and isChanged stays True.
                    Dim myEInter As Entity = MyBase.saveCacheData(TrAct)
                    If myEInter IsNot Nothing Then
                        Dim myBlkRef As BlockReference = myEInter
                        If myBlkRef IsNot Nothing Then
                            'CAD Positionsupdates 
                            'Symboldefinition auslesen
                            pBlockPrev = HMapSymbols.getPointDef(TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrAct, myBlkRef, True))

                            ' Records whether a move was requested, for the annotation-scale sync
                            ' below.
                            Dim positionDidChange As Boolean = False
                            'BlockRefMove only works for points with DimZeroOn
                            'use either 0 (Zto0=true) or readValue (Zto0 = false)
                            '2022-05-23: Symbole mit Z<>0 und Txt Zto0<>TRUE werden nicht auf 0.0 gesetzt 
                            If pPntX <> myBlkRef.Position.X OrElse pPntY <> myBlkRef.Position.Y Then
                                ' A change in X or Y moves the block; its Z is 0 or the cached
                                ' height PntZ, depending on the AppForm_Point_Zto0 setting.
                                positionDidChange = True
                                If My.Settings.AppForm_Point_Zto0 Then
                                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefMove_noMatrix(TrAct, myBlkRef, New Point3d(pPntX, pPntY, 0.0#))
                                ElseIf Not My.Settings.AppForm_Point_Zto0 Then
                                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefMove_noMatrix(TrAct, myBlkRef, New Point3d(pPntX, pPntY, PntZ))
                                End If
                            ElseIf PntZ <> myBlkRef.Position.Z Then
                                ' With X and Y unchanged, only a height difference leads here; the
                                ' flag is set even when the setting leaves the block in place, for
                                ' example with Zto0 on, the block at Z 0 and PntZ 5.
                                positionDidChange = True
                                If My.Settings.AppForm_Point_Zto0 AndAlso myBlkRef.Position.Z <> 0.0# Then
                                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefMove_noMatrix(TrAct, myBlkRef, New Point3d(pPntX, pPntY, 0.0#))
                                ElseIf Not My.Settings.AppForm_Point_Zto0 AndAlso myBlkRef.Position.Z <> PntZ Then
                                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefMove_noMatrix(TrAct, myBlkRef, New Point3d(pPntX, pPntY, PntZ))
                                End If
                            End If

                            ' Only plan-scaled symbols are synchronised, and only while annotation
                            ' scaling is active in F_HMapScaleListEdit; a failed sync does not
                            ' stop the save.
                            If positionDidChange AndAlso F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive AndAlso pBlock.ScaleToPlanscale = 1 Then
                                If Not F_HMapScaleListEdit.syncBlockPositions(TrAct, myBlkRef, myBlkRef.Position) Then
                                    Debug.Print("wieso?")
                                End If
                            End If


                            'CAD Scale-Updates
                            If Not ignoreAutomaticScalingCalc Then
                                ' Scale-independent symbols get pScale as it is. Plan-scaled
                                ' symbols convert back to the drawing factor, for example
                                ' HMapDWGMassstab 500 and pScale 1.0 give 1.0 / 1000 * 500 = 0.5,
                                ' the inverse of getCacheData. A write happens only when the
                                ' result differs from the current X factor.
                                Dim ScaleSetRet1 As Boolean = False
                                If pBlock.ScaleToPlanscale = 0 AndAlso pScale <> myBlkRef.ScaleFactors.X Then
                                    ScaleSetRet1 = TORTERIOAcadConn.TORTERIOAcTools.BlockRefScale(TrAct, myBlkRef, pScale)

                                ElseIf pBlock.ScaleToPlanscale = 1 AndAlso ((pScale / (1000 / HMapDWGMassstab)) <> myBlkRef.ScaleFactors.X) Then
                                    '-------------------------------------------------------------------
                                    'zuerst wird pScale auf maßstab aufbereitet, dann Skalierung anwenden
                                    '-------------------------------------------------------------------
                                    ScaleSetRet1 = TORTERIOAcadConn.TORTERIOAcTools.BlockRefScale(TrAct, myBlkRef, pScale / 1000 * HMapDWGMassstab)

                                End If
                            End If

                            'CAD Layer-Updates erfolgen im Base-Object

                            If pBlock.BlockName <> TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrAct, myBlkRef, True) Then
                                ' When the block name no longer matches the cached definition, the
                                ' definition and its attribute index are reloaded, so the
                                ' attribute pass below uses the current definition.
                                pBlock = HMapSymbols.getPointDef(TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrAct, myBlkRef, True))

                                pBlock.evalAttIndex(TrAct, myBlkRef.Database)
                            End If

                            ' Extended data is written before the attributes, from the current
                            ' property values of this object.
                            setEEDValues(TrAct, myBlkRef, Me)

                            ' The attribute references are read again for the write, so each one
                            ' applies its own configured value from this object.
                            Dim allAttDataCollOK As Collection = getAttValues(TrAct, myBlkRef, pBlock.Attributes)
                            If allAttDataCollOK IsNot Nothing AndAlso allAttDataCollOK.Count > 0 Then
                                Dim bodenMarkTextChanged As Boolean = False
                                For Each aTORTERIOAttRef As TORTERIOAttRef In allAttDataCollOK
                                    ' Using Or instead of OrElse makes every setAttValues call
                                    ' run; the flag records whether any of them reported a change.
                                    bodenMarkTextChanged = bodenMarkTextChanged Or aTORTERIOAttRef.setAttValues(TrAct, Me)
                                Next
                                If bodenMarkTextChanged Then
                                    ' setBodenMarkTextAttributes runs once, after all attributes
                                    ' have been written.
                                    HMapVerkPunkt.setBodenMarkTextAttributes(TrAct, myBlkRef)

                                End If

                            End If

                            ' Cleared only on this complete path; a failed save leaves the object
                            ' marked as changed.
                            isChanged = False

                        End If
                    End If

                Catch ex As Exception
                    aRet = False
                End Try
            End If
            Return aRet
        End Function

        Public Function getDefaults() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Shadows the base property only to make it visible in the grid; storage, validation and
        ''' the uncached exception stay in the base.
        ''' </summary>
        <Browsable(True)>
        Public Shadows Property LayerName As String
            Get
                Return MyBase.LayerName
            End Get
            Set(value As String)
                MyBase.LayerName = value
            End Set
        End Property


#End Region
        '=========================================================================================================================
        '=========================================================================================================================
        'Properties
        '=========================================================================================================================
        '=========================================================================================================================
#Region "getter and setter"

        <DisplayName("Rechtswert (Welt-X)")>
        <Description("Position (CAD-X) des Punktes in bezug auf Weltkoordinatensystem")>
        <Category("HMap-PunktEigenschaften")>
        Public Property PntX As Double
            Get
                If CacheValuesOK Then
                    Return pPntX
                Else
                    Throw New Exception("ElementData not cached")
                End If
            End Get
            Set(value As Double)
                ' Assigning the same value does not mark the object changed, and the setter works
                ' whether or not the cache is loaded.
                If value <> pPntX Then
                    pPntX = value
                    isChanged = True
                End If
            End Set
        End Property
        <DisplayName("Hochwert (Welt-Y)")>
        <Description("Position (CAD-Y) des Punktes in bezug auf Weltkoordinatensystem")>
        <Category("HMap-PunktEigenschaften")>
        Public Property PntY As Double
            Get
                If CacheValuesOK Then
                    Return pPntY
                Else
                    Throw New Exception("ElementData not cached")
                End If
            End Get
            Set(value As Double)
                If value <> pPntY Then
                    pPntY = value
                    isChanged = True
                End If
            End Set
        End Property


        ''' <summary>
        ''' Read from the HOEHE grid value with comma decimals accepted; it is 0 when the value is
        ''' missing or cannot be read.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property PntZ As Double
            Get
                Try
                    If Item("HOEHE") IsNot Nothing Then
                        Return Val(Item("HOEHE").ToString.Replace(",", "."))
                    End If
                    Return 0.0#
                Catch ex As Exception
                    Return 0.0#
                End Try

            End Get
        End Property

        <DisplayName("SymbolSkalierung")>
        <Description("Vergroesserung/Verkleinerung des gesamten Symbols fest")>
        <Category("HMap-PunktEigenschaften")>
        Public Property PntSymbScale As Double
            Get
                If CacheValuesOK Then
                    Return pScale
                Else
                    Throw New Exception("ElementData not cached")
                End If
            End Get
            Set(value As Double)
                ' Holds the plan-relative value for plan-scaled symbols (see getCacheData); a
                ' change marks the object for the scale step in saveCacheData.
                If value <> pScale Then
                    pScale = value
                    isChanged = True
                End If
            End Set
        End Property

        <[ReadOnly](True)>
        <DisplayName("SymbolSkalierung maßstabsabhängig")>
        <Description("Symbolskalierung richtet sich nach Maßstab (TRUE) oder Skalierfaktor maßstabsunabhängig (FALSE)")>
        <Category("HMap-PunktEigenschaften")>
        Public ReadOnly Property SymbScaleToPlanscale As Boolean
            Get
                ' Not guarded by the cache flag, so it reads False before getCacheData has run.
                Return pSymbScaleToPlanscale
            End Get
        End Property

        <[ReadOnly](True)>
        <DisplayName("SymbolGruppe")>
        <Description("HMap-SymbolGruppe, zu der dieses Symbol gehört")>
        <Category("HMap-PunktEigenschaften")>
        Public ReadOnly Property SymbolGroupName() As String
            Get
                If CacheValuesOK Then
                    ' A symbol without a group yields an empty name rather than throwing.
                    Return If(pGroup IsNot Nothing, pGroup.GroupName, "").ToString

                Else
                    Throw New Exception("ElementData not cached")
                End If

            End Get
        End Property

#End Region

    End Class


End Class
