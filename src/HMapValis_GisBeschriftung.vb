' Handles text labels (block references) in a BricsCAD drawing that are tied to rows of a database
' table. The static helpers do three jobs: they push an edited row back onto the matching drawing
' object, they let the user pick a label in the drawing and rebuild it from the block's extended
' data, and they build the versioned table name. The nested creationProperties class holds the
' defaults shown in a property grid. doAction then uses those defaults to create and draw new
' labels in a prompt loop. Type converters translate integer codes into display strings, and
' cDarstArt splits the display-mode integer into bit flags. The trailing classes only carry table
' names for object types without further support.
Imports System.ComponentModel
Imports System.Xml.Serialization

Partial Public Class HMapValis2
    Partial Public Class HMapValis_GisBeschriftung
        Inherits HMapValis_GisObjBase

        ''' <summary>
        ''' Finds the drawing object through the row's table name and its ID, then delegates the
        ''' update to the instance method updateGisObj. It returns False when no object is found.
        ''' DirectCast requires the found object to be a HMapValis_GisBeschriftung; any other type
        ''' raises InvalidCastException in this method.
        ''' </summary>
        Public Shared Function updateGisObjProperties(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef NewDbRow As DataRow, ByVal DwgScale As Double, ByVal sendErrMsg As Boolean) As Boolean
            Dim ret As Boolean = False
            ' The row must have an ID column that converts to Integer, and DBNull there makes CInt
            ' throw.
            Dim pGISObj As HMapValis_GisObjBase = HMapValis2.HMapValis_GisObjBase.findGisObj(AcadDoc, TrAct, NewDbRow.Table.TableName, CInt(NewDbRow.Item("ID")))
            If pGISObj IsNot Nothing Then
                ret = DirectCast(pGISObj, HMapValis_GisBeschriftung).updateGisObj(AcadDoc, TrAct, NewDbRow, DwgScale)
            Else
                ' The message is optional, so callers updating many rows can pass False and stay
                ' silent about missing objects.
                If sendErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein Beschriftungsobjekt mit ID = " + NewDbRow("ID").ToString() + "' gefunden.", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Auto, False, Nothing)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Lets the user pick one block reference and returns the label object behind it, or
        ''' Nothing. There are two accepted routes. The first is the label block itself, carrying
        ''' GIS base extended data. The second is a display-representation block whose extended data
        ''' points to the label block by handle. Every rejection writes a message to the command
        ''' line, and a cancelled pick stays silent.
        ''' </summary>
        Public Shared Function selectItemInModelspace(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction) As HMapValis_GisBeschriftung
            Dim pGisObj As HMapValis_GisBeschriftung = Nothing
            Try
                Dim option1 As New Bricscad.EditorInput.PromptEntityOptions(ControlChars.Lf + "Valis-BESCHriftung wählen: ")
                option1.SetRejectMessage("Gewähltes Objekt ist keine Blockeinfügung (Valis-BESCHriftung)")
                ' Passing True restricts the pick to BlockReference itself, so the prompt rejects
                ' other entity types with the reject message.
                option1.AddAllowedClass(GetType(Teigha.DatabaseServices.BlockReference), True)
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                ' GetEntity waits until the user picks or cancels. The result status decides
                ' whether anything further happens.
                Dim selRes1 As Bricscad.EditorInput.PromptEntityResult = AcadDoc.Editor.GetEntity(option1)
                If Not selRes1 Is Nothing Then
                    ' Any status other than OK, such as a cancel, skips all checks and leaves the
                    ' result as Nothing.
                    If (selRes1.Status = Bricscad.EditorInput.PromptStatus.OK) Then
                        Dim pBlkRefObj As Teigha.DatabaseServices.BlockReference = TrAct.GetObject(selRes1.ObjectId, Teigha.DatabaseServices.OpenMode.ForRead)
                        Dim pObjTypeName As String = ""
                        Dim pTabName As String = ""
                        Dim pRowID As Integer = -1
                        Dim pHandleStr As String = ""
                        Dim pRepHandleStr As String = ""
                        ' getGisBaseEED fills the ByRef variables from the block's extended data
                        ' and returns True only when the block carries GIS base data. Otherwise
                        ' the representation route is tried.
                        If getGisBaseEED(TrAct, pBlkRefObj, pObjTypeName, pTabName, pRowID, pHandleStr) Then
                            ' A copied block keeps its source's extended data but gets a new
                            ' handle. For example, a copy of a block with handle "2A7" stores
                            ' "2A7" but has its own handle, so a mismatch is treated as a copy.
                            If pBlkRefObj.Handle.ToString = pHandleStr Then
                                ' The stored type name must equal this class's name, so labels of
                                ' other GIS object types are rejected here.
                                If pObjTypeName = GetType(HMapValis_GisBeschriftung).Name Then
                                    ' The row data is read back from the entity for the table
                                    ' named in the extended data. The new object is accepted only
                                    ' if isValid reports it as consistent.
                                    Dim pGisDbData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, pBlkRefObj, pTabName)
                                    Dim pTmpGisObj As New HMapValis_GisBeschriftung(pGisDbData, pBlkRefObj.ObjectId)
                                    If pTmpGisObj IsNot Nothing AndAlso pTmpGisObj.isValid Then
                                        pGisObj = pTmpGisObj
                                    Else
                                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein gültiges Element gewählt, nicht ident zu Valis-BESCHriftung", True)
                                    End If
                                Else
                                    TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kopiertes Element, stimmt nicht mit internen Daten zusammen, Typ: Valis-BESCHriftung", True)
                                End If
                            Else
                                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kopiertes Element, stimmt nicht mit internen Daten zusammen, Typ: Valis-BESCHriftung", True)
                            End If
                        ElseIf getDispRepEED(TrAct, pBlkRefObj, pObjTypeName, pTabName, pRowID, pHandleStr, pRepHandleStr) Then
                            ' The same copy check as above, but against the representation's own
                            ' stored handle.
                            If pBlkRefObj.Handle.ToString = pRepHandleStr Then
                                If pObjTypeName = GetType(HMapValis_GisBeschriftung).Name Then
                                    ' The stored handle text is parsed as hexadecimal via the "&h"
                                    ' prefix; for example "2A7" becomes 679. Text that is not hex
                                    ' makes CLng throw, and the Catch below reports it.
                                    Dim pGisHandle As New Teigha.DatabaseServices.Handle(CLng("&h" + pHandleStr))
                                    ' The first argument False means no id is created for an
                                    ' unknown handle. A missing label block therefore yields an id
                                    ' that fails the IsValid test below.
                                    Dim pGisID As Teigha.DatabaseServices.ObjectId = AcadDoc.Database.GetObjectId(False, pGisHandle, 0)
                                    ' An erased label block counts as missing even though its
                                    ' handle still resolves.
                                    If pGisID.IsValid AndAlso Not pGisID.IsErased Then
                                        ' From here on the label block, not the picked
                                        ' representation, supplies the data, so the returned
                                        ' object always refers to the label block.
                                        Dim pGisBlkRefObj As Teigha.DatabaseServices.BlockReference = TrAct.GetObject(pGisID, Teigha.DatabaseServices.OpenMode.ForRead)
                                        Dim pGisDbData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, pGisBlkRefObj, pTabName)
                                        Dim pTmpGisObj As New HMapValis_GisBeschriftung(pGisDbData, pGisBlkRefObj.ObjectId)
                                        If pTmpGisObj IsNot Nothing AndAlso pTmpGisObj.isValid Then
                                            pGisObj = pTmpGisObj
                                        Else
                                            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein gültiges Element gewählt, nicht ident zu Valis-BESCHriftung", True)
                                        End If
                                    Else
                                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Gis-Element nicht vorhanden oder kein gültiges Element gewählt, Typ: Valis-BESCHriftung", True)
                                    End If
                                Else
                                    TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kopiertes Element, stimmt nicht mit internen Daten zusammen, Typ: Valis-BESCHriftung", True)
                                End If
                            Else
                                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kopiertes Element, stimmt nicht mit internen Daten zusammen, Typ: Valis-BESCHriftung", True)
                            End If
                        Else
                            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein gültiger Block gewählt, nicht ident zu Valis-BESCHriftung", True)
                        End If
                    End If
                Else
                    'keine Fehlermeldung
                End If
            Catch ex As System.Exception
                ' Any failure during selection or evaluation is reported and turns into a Nothing
                ' result, so callers only need to test for Nothing.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler während Selektion/Auswertung", ex)
                pGisObj = Nothing
            End Try
            Return pGisObj
        End Function

        ''' <summary>
        ''' The name is the current version prefix followed by this class's table prefix, so the
        ''' same label type maps to a different table for each prefix.
        ''' </summary>
        Friend Shared Function getGisTableName() As String
            Return UC_ValisMain.SharedInstance.getVersionPrefix() + HMapValis_GisBeschriftung.GisTableNamePrefix
        End Function

        ''' <summary>
        ''' The defaults for creating new labels, shown in a property grid through the Browsable and
        ''' Category attributes. doAction copies these values into every new row.
        ''' </summary>
        Public Class creationProperties
            ''' <summary>
            ''' Field initializers run before this body, so the stored settings override the initial
            ''' values below. Only code, layer, the offsets and the two justifications are restored
            ''' here; the other fields keep their declared initial values.
            ''' </summary>
            Public Sub New()
                pCode = My.Settings.VALIS_ObjCreateLastVal_BESCH_CODE
                pLayerID = My.Settings.VALIS_ObjCreateLastVal_BESCH_LAYERID
                pXOffset = My.Settings.VALIS_ObjCreateLastVal_BESCH_XOFFSET
                pYOffset = My.Settings.VALIS_ObjCreateLastVal_BESCH_YOFFSET
                pHJUST = My.Settings.VALIS_ObjCreateLastVal_BESCH_HJUST
                pVJUST = My.Settings.VALIS_ObjCreateLastVal_BESCH_VJUST
            End Sub

#Region "Private properties"
            Private pCode As String = ""
            Private pLayerID As Integer = 1
            Private pX As Double = 0.0
            Private pY As Double = 0.0
            Private pXOffset As Double = 0.0
            Private pYOffset As Double = 0.0
            Private pTEXT As String = ""
            Private pHJUST As Integer = 0
            Private pVJUST As Integer = 0
            ''' <summary>
            ''' No property exposes this field, so doAction writes its initial value 0 into
            ''' LINEPATH.
            ''' </summary>
            Private pLinePath As Integer = 0
            Private pPath As Integer = 0
            Private pGap As Double = 0.0
            Private pLineSpace As Double = 0.0
            ''' <summary>
            ''' The rotation is kept in radians. The ROT property converts to and from degrees for
            ''' the grid, while doAction writes this radian value into the row.
            ''' </summary>
            Private pRot As Double = 0.0
            Private pDarstArt As Integer = 0
            Private pDarstCode As Integer = 0
            ''' <summary>
            ''' Created lazily from pDarstArt by the DarstArt getter, and replaced whenever
            ''' DarstArtObj is set.
            ''' </summary>
            Private pObj As cDarstArt = Nothing

#End Region

#Region "Public properties"

            ''' <summary>
            ''' The converter supplies the list of allowed codes for the grid's drop-down.
            ''' </summary>
            <Browsable(True), DisplayName("Code"), Description("Code für die Darstellung"), Category("GisProperties"), TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_PUNKTTYPENTAB.PunktTypenStrListConverter))>
            Public Property Code() As String
                Get
                    Return pCode
                End Get
                Set(ByVal value As String)
                    pCode = value
                    ' Every assignment writes the settings file at once, so each grid edit
                    ' immediately becomes the default for the next session. The same holds for the
                    ' other setters that call My.Settings.Save.
                    My.Settings.VALIS_ObjCreateLastVal_BESCH_CODE = value
                    My.Settings.Save()
                End Set
            End Property

            <Browsable(True), DisplayName("Layer"), Description("Layername"), Category("GisProperties"), TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.LayerTabListConverter))>
            Public Property LayerID() As Integer
                Get
                    Return pLayerID
                End Get
                Set(ByVal value As Integer)
                    pLayerID = value
                    My.Settings.VALIS_ObjCreateLastVal_BESCH_LAYERID = pLayerID
                    My.Settings.Save()
                End Set
            End Property

            <Browsable(True), DisplayName("X-Versatz"), Description("Versatz in X-Richtung"), Category("GisProperties")>
            Public Property XOffset() As Double
                Get
                    Return pXOffset
                End Get
                Set(ByVal value As Double)
                    pXOffset = value
                    My.Settings.VALIS_ObjCreateLastVal_BESCH_XOFFSET = value
                    My.Settings.Save()
                End Set
            End Property

            <Browsable(True), DisplayName("Y-Versatz"), Description("Versatz in Y-Richtung"), Category("GisProperties")>
            Public Property YOffset() As Double
                Get
                    Return pYOffset
                End Get
                Set(ByVal value As Double)
                    pYOffset = value
                    My.Settings.VALIS_ObjCreateLastVal_BESCH_YOFFSET = value
                    My.Settings.Save()
                End Set
            End Property

            ''' <summary>
            ''' The setter also stores the text as the last value, and doAction assigns this
            ''' property after each placed label, which persists the text each time.
            ''' </summary>
            <Browsable(True), DisplayName("TEXT"), Description("TEXT Inhalt, entweder direkter Text oder Verweis auf andere Tabelle,Record,AttCode"), Category("GisProperties")>
            Public Property TEXT() As String
                Get
                    Return pTEXT
                End Get
                Set(ByVal value As String)
                    pTEXT = value
                    My.Settings.VALIS_ObjCreateLastVal_BESCH_TEXT = value
                    My.Settings.Save()
                End Set
            End Property

            ''' <summary>
            ''' Shows the horizontal justification codes 0, 1, 2, 5 and 6 as German labels in an
            ''' exclusive drop-down. The code and label arrays pair up by index, so both must keep
            ''' the same length and order.
            ''' </summary>
            Public Class HJUSTStringConverter
                Inherits StringConverter

                ''' <summary>
                ''' These arrays are Friend Shared, so other code in the assembly can read the same
                ''' code list without creating a converter.
                ''' </summary>
                Friend Shared pValuesToUse() As Integer = {0, 1, 2, 5, 6}
                Friend Shared pValuesToShow() As String = {"Links", "Mitte", "Rechts", "Links + 1 Zeichen", "Rechts + 1 Zeichen"}

                Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                    ' The standard values are the integer codes. The grid turns each one into its
                    ' label through ConvertTo.
                    Return New StandardValuesCollection(pValuesToUse)
                End Function

                ''' <summary>
                ''' Maps a displayed label back to its code by searching the label array. For
                ''' example, "Rechts" is found at index 2 and gives 2, and "Links + 1 Zeichen" is
                ''' found at index 3 and gives 5. Text that matches no label gives 1.
                ''' </summary>
                Public Overloads Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
                    Dim pCode As Integer = 1
                    Dim pFound As Boolean = False
                    Dim pcnt As Integer

                    ' The loop bounds come from the code array but also index the label array,
                    ' which is why both arrays must be the same length.
                    For pcnt = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToShow(pcnt) = CStr(value) Then
                            pCode = pValuesToUse(pcnt)
                            pFound = True
                            Exit For
                        End If
                    Next

                    Return pCode
                End Function

                ''' <summary>
                ''' Maps a code to its label, whatever destinationType asks for. A code outside the
                ''' list, such as 3 or 4, gives an empty string.
                ''' </summary>
                Public Overloads Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
                    Dim pName As String = ""
                    Dim pFound As Boolean = False
                    Dim pcnt As Integer

                    For pcnt = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        ' CInt(value) assumes the grid passes the integer code or numeric text;
                        ' non-numeric text makes CInt throw.
                        If pValuesToUse(pcnt) = CInt(value) Then
                            pName = pValuesToShow(pcnt)
                            pFound = True
                            Exit For
                        End If
                    Next

                    Return pName
                End Function
            End Class

            ''' <summary>
            ''' Same scheme as the horizontal converter, but the codes 0 to 4 equal their array
            ''' indexes. An unknown label falls back to 1, shown as "Oben".
            ''' </summary>
            Public Class VJUSTStringConverter
                Inherits StringConverter

                Friend Shared pValuesToUse() As Integer = {0, 1, 2, 3, 4}
                Friend Shared pValuesToShow() As String = {"Oben + halbe Zeilenhöhe", "Oben", "Mitte", "Unten", "Unten + halbe Zeilenhöhe"}

                Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                    Return New StandardValuesCollection(pValuesToUse)
                End Function

                Public Overloads Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
                    Dim pCode As Integer = 1
                    Dim pFound As Boolean = False
                    Dim pcnt As Integer

                    For pcnt = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToShow(pcnt) = CStr(value) Then
                            pCode = pValuesToUse(pcnt)
                            pFound = True
                            Exit For
                        End If
                    Next

                    Return pCode
                End Function

                Public Overloads Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
                    Dim pName As String = ""
                    Dim pFound As Boolean = False
                    Dim pcnt As Integer

                    For pcnt = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToUse(pcnt) = CInt(value) Then
                            pName = pValuesToShow(pcnt)
                            pFound = True
                            Exit For
                        End If
                    Next

                    Return pName
                End Function
            End Class

            <Browsable(True), DisplayName("HJUST"), Description("Horizontale Ausrichtung"), Category("GisProperties"), TypeConverter(GetType(HJUSTStringConverter))>
            Public Property HJust() As Integer
                Get
                    Return pHJUST
                End Get
                Set(ByVal value As Integer)
                    pHJUST = value
                    My.Settings.VALIS_ObjCreateLastVal_BESCH_HJUST = value
                    My.Settings.Save()
                End Set
            End Property

            ''' <summary>
            ''' The vertical justification is persisted to settings exactly like HJust.
            ''' </summary>
            <Browsable(True), DisplayName("VJUST"), Description("Vertikale Ausrichtung"), Category("GisProperties"), TypeConverter(GetType(VJUSTStringConverter))>
            Public Property VJust() As Integer
                Get
                    Return pVJUST
                End Get
                Set(ByVal value As Integer)
                    pVJUST = value
                    My.Settings.VALIS_ObjCreateLastVal_BESCH_VJUST = value
                    My.Settings.Save()
                End Set
            End Property

            ''' <summary>
            ''' Writing direction codes 0 to 3. Unlike the two converters above, these arrays are
            ''' private instance fields, so each converter instance has its own copy. Unknown text
            ''' converts to 1, "nach links".
            ''' </summary>
            Public Class PathStringConverter
                Inherits StringConverter

                Private pValuesToUse() As Integer = {0, 1, 2, 3}
                Private pValuesToShow() As String = {"nach rechts", "nach links", "nach oben", "nach unten"}

                Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                    Return New StandardValuesCollection(pValuesToUse)
                End Function

                Public Overloads Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
                    Dim pCode As Integer = 1
                    Dim pFound As Boolean = False
                    Dim pcnt As Integer

                    For pcnt = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToShow(pcnt) = CStr(value) Then
                            pCode = pValuesToUse(pcnt)
                            pFound = True
                            Exit For
                        End If
                    Next

                    Return pCode
                End Function

                Public Overloads Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
                    Dim pName As String = ""
                    Dim pFound As Boolean = False
                    Dim pcnt As Integer

                    For pcnt = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToUse(pcnt) = CInt(value) Then
                            pName = pValuesToShow(pcnt)
                            pFound = True
                            Exit For
                        End If
                    Next

                    Return pName
                End Function
            End Class

            ''' <summary>
            ''' From this property on, setters only change the field and nothing is written to
            ''' My.Settings, so these values reset with each new instance.
            ''' </summary>
            <Browsable(True), DisplayName("PATH"), Description("Schreibrichtung"), Category("GisProperties"), TypeConverter(GetType(PathStringConverter))>
            Public Property PATH() As Integer
                Get
                    Return pPath
                End Get
                Set(ByVal value As Integer)
                    pPath = value
                End Set
            End Property

            ''' <summary>
            ''' The description gives the scale: 0 keeps the default character spacing and 0.5 adds
            ''' half a character spacing. The value is passed unchanged into the GAP column.
            ''' </summary>
            <Browsable(True), DisplayName("GAP"), Description("Zeichenabstand (0...Vorgabe, 0.5...halber Zeichenabstand zusätzlich, ..."), Category("GisProperties")>
            Public Property GAP() As Double
                Get
                    Return pGap
                End Get
                Set(ByVal value As Double)
                    pGap = value
                End Set
            End Property

            <Browsable(True), DisplayName("LINESPACE"), Description("Zeilenabstand (0...Vorgabe, 0.5...halber Zeilenabstand zusätzlich, ..."), Category("GisProperties")>
            Public Property LINESPACE() As Double
                Get
                    Return pLineSpace
                End Get
                Set(ByVal value As Double)
                    pLineSpace = value
                End Set
            End Property

            ''' <summary>
            ''' The grid works in degrees while the field holds radians. For example, entering 90
            ''' stores PI/2, about 1.5708, and reading that back gives 90 again.
            ''' </summary>
            <Browsable(True), DisplayName("Drehung"), Description("Drehung (basierend auf 360°)"), Category("GisProperties")>
            Public Property ROT() As Double
                Get
                    Return (pRot * 180.0) / PI
                End Get
                Set(ByVal value As Double)
                    pRot = value * PI / 180.0
                End Set
            End Property

            ''' <summary>
            ''' A hidden integer view of the display flags. DarstArt carries XmlIgnore, so XML
            ''' serialization stores the flags through this property.
            ''' </summary>
            <Browsable(False), DisplayName("DARST_ART"), Description("Darstellungsart/Unterstreichung/Verweispfeil/..."), Category("GisProperties")>
            Public Property DarstArtObj() As Integer
                Get
                    ' Reading goes through DarstArt, which creates the flags object from the last
                    ' integer when it does not exist yet.
                    pDarstArt = DarstArt.toInteger
                    Return pDarstArt
                End Get
                Set(ByVal value As Integer)
                    pDarstArt = value
                    ' Setting the integer rebuilds the flags object, so both views agree right
                    ' after deserialization.
                    pObj = New cDarstArt(pDarstArt)
                End Set
            End Property

            <Browsable(True), DisplayName("DARST_ART"), Description("Darstellungsart/Unterstreichung/Verweispfeil/..."), Category("GisProperties"), XmlIgnore>
            Public Property DarstArt() As cDarstArt
                Get
                    ' The flags object is built only on first access, from whatever integer was
                    ' last stored. Later flag edits change only pObj until DarstArtObj is read
                    ' again.
                    If pObj Is Nothing Then
                        pObj = New cDarstArt(pDarstArt)
                    End If
                    Return pObj
                End Get
                Set(ByVal value As cDarstArt)
                    ' Assigning Nothing makes the next read rebuild the flags from the last stored
                    ' integer.
                    pObj = value
                End Set
            End Property

            ''' <summary>
            ''' Returns the ids of all labels drawn during the loop; the collection is empty if the
            ''' user stops at the first prompt.
            ''' </summary>
            Public Function doAction(ByRef AcadDocED As Bricscad.EditorInput.Editor, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DestSpace As Teigha.DatabaseServices.BlockTableRecord, ByVal DwgScale As Double) As Teigha.DatabaseServices.ObjectIdCollection
                Dim pColl As New Teigha.DatabaseServices.ObjectIdCollection
                ' Je Beschriftung den Text (Vorgabe: TEXT dieser Eigenschaften) und die Position fragen, bis
                ' die Eingabe endet. Die Zeile kommt in die Beschriftungstabelle (negative ID = noch nicht in
                ' der Datenbank) und wird gezeichnet wie bei der Abfrage, mit dem 'changedFlag'.
                Do
                    Dim pTextOpt As New Bricscad.EditorInput.PromptStringOptions(ControlChars.Lf + "Text: ")
                    pTextOpt.AllowSpaces = True
                    pTextOpt.DefaultValue = TEXT
                    ' With UseDefaultValue set, pressing Enter returns the previous text. The loop
                    ' therefore ends on cancel, or on an empty answer only when no previous text
                    ' exists.
                    pTextOpt.UseDefaultValue = True
                    Dim pTextRes As Bricscad.EditorInput.PromptResult = AcadDocED.GetString(pTextOpt)
                    If pTextRes.Status <> Bricscad.EditorInput.PromptStatus.OK OrElse String.IsNullOrEmpty(pTextRes.StringResult) Then Exit Do
                    Dim pPosRes As Bricscad.EditorInput.PromptPointResult = AcadDocED.GetPoint(ControlChars.Lf + "Position zeigen: ")
                    ' Cancelling the position prompt ends the loop before TEXT is assigned, so the
                    ' text of an unplaced label is not kept.
                    If pPosRes.Status <> Bricscad.EditorInput.PromptStatus.OK Then Exit Do
                    TEXT = pTextRes.StringResult

                    ' A table is obtained through the ID list "-1", and the new row is built
                    ' against it and added to it before drawing.
                    Dim pTB As DataTable = ValisDbConnect.addRowsToBESCHRIFTUNGfromIDs("-1")
                    ' The row is created through the base class with the layer ID chosen in the
                    ' grid; the remaining columns are filled from this object below.
                    Dim pRow As DataRow = HMapValis_GisObjBase.newGisDbRow(pTB, LayerID)
                    pRow("CODE") = Code
                    pRow("TEXT") = TEXT
                    pRow("X") = pPosRes.Value.X
                    pRow("Y") = pPosRes.Value.Y
                    ' The radian field is written here, not the degree value of ROT.
                    pRow("ROT") = pRot
                    pRow("HJUST") = HJust
                    pRow("VJUST") = VJust
                    pRow("XOFFSET") = XOffset
                    pRow("YOFFSET") = YOffset
                    pRow("PATH") = PATH
                    pRow("GAP") = GAP
                    pRow("LINESPACE") = LINESPACE
                    ' LINEPATH always receives the initial value of pLinePath, because no property
                    ' sets it.
                    pRow("LINEPATH") = pLinePath
                    ' DASTART and DARST_ART are separate columns. DASTART is always 0 here, while
                    ' DARST_ART gets the flag sum; for example, B2 and B6 set give 2 + 32 = 34.
                    pRow("DASTART") = 0
                    pRow("DARST_ART") = DarstArt.toInteger
                    pTB.Rows.Add(pRow)

                    Dim pGisObj As New HMapValis_GisBeschriftung(New HMapValis_DbData(pRow))
                    ' The drawing scale is passed divided by 1000; for example, 500 becomes 0.5.
                    ' Only an id whose draw call returns 1 is collected.
                    If pGisObj.drawGisObjectInCAD(TrAct, DestSpace, "", Nothing, DwgScale / 1000.0, True) = 1 Then pColl.Add(pGisObj.ObjID)
                Loop
                Return pColl
            End Function

            ''' <summary>
            ''' The expandable converter lets the grid list B1 to B6 as sub-entries of DARST_ART.
            ''' NotifyParentProperty makes a change to any flag refresh the parent's text.
            ''' </summary>
            <TypeConverter(GetType(ExpandableObjectConverter))>
            Public Class cDarstArt
                <NotifyParentProperty(True), DisplayName("rudimentär"), Description("rudimentär, wie 6 (bit 1 / 1)")>
                Public Property B1 As Boolean

                <NotifyParentProperty(True), DisplayName("Verweislinie"), Description("Verweislinie, wenn Beschriftung verschoben (bit 2 / 2)")>
                Public Property B2 As Boolean

                <NotifyParentProperty(True), DisplayName("Unterstreichung wenn verschoben"), Description("Unterstreichung, wenn Beschriftung verschoben (bit 3 / 4)")>
                Public Property B3 As Boolean

                <NotifyParentProperty(True), DisplayName("Unterstreichung 1 Linie immer"), Description("Unterstreichung immer (bit 4 / 8)")>
                Public Property B4 As Boolean

                <NotifyParentProperty(True), DisplayName("Unterstreichung 2 Linien immer"), Description("Unterstreichung 2 Linien (bit 5 / 16)")>
                Public Property B5 As Boolean

                <NotifyParentProperty(True), DisplayName("Pfeil am Ende Verweislinie"), Description("Pfeil am Ende Verweislinie (bit 6 / 32)")>
                Public Property B6 As Boolean

                ''' <summary>
                ''' Decodes the integer bit by bit, and bits above 32 are ignored. For example, 13 =
                ''' 8 + 4 + 1 sets B1, B3 and B4.
                ''' </summary>
                Public Sub New(ByVal Val As Integer)
                    B1 = (Val And 1) = 1
                    B2 = (Val And 2) = 2
                    B3 = (Val And 4) = 4
                    B4 = (Val And 8) = 8
                    B5 = (Val And 16) = 16
                    B6 = (Val And 32) = 32
                End Sub

                ''' <summary>
                ''' Shows the same sum as toInteger as the collapsed DARST_ART text in the grid.
                ''' </summary>
                Public Overrides Function ToString() As String
                    Return (IIf(B1, 1, 0) + IIf(B2, 2, 0) + IIf(B3, 4, 0) + IIf(B4, 8, 0) + IIf(B5, 16, 0) + IIf(B6, 32, 0)).ToString()
                End Function

                Public Function toInteger() As Integer
                    ' Rebuilds the integer from the flags. It is the inverse of the constructor
                    ' for values 0 to 63; for example, B1, B3 and B4 give 1 + 4 + 8 = 13.
                    Return IIf(B1, 1, 0) + IIf(B2, 2, 0) + IIf(B3, 4, 0) + IIf(B4, 8, 0) + IIf(B5, 16, 0) + IIf(B6, 32, 0)
                End Function
            End Class
#End Region
        End Class

    End Class

    ''' <summary>
    ''' A symbol type that only provides its table prefix, display name and table name, built the
    ''' same way as for labels.
    ''' </summary>
    Public Class HMapValis_GisSymbol
        Inherits HMapValis_GisObjBase_notSupported

        Public Const GisTableNamePrefix As String = "SYMBOL"
        Public Const ObjectTypeDisplayName As String = "Valis-SYMBOL"

        Public Sub New()
        End Sub

        Friend Shared Function getGisTableName() As String
            Return UC_ValisMain.SharedInstance.getVersionPrefix() + HMapValis_GisSymbol.GisTableNamePrefix
        End Function

    End Class

    ''' <summary>
    ''' The common base for object types that carry only names. Its protected constructor allows
    ''' creation only through derived classes.
    ''' </summary>
    Public MustInherit Class HMapValis_GisObjBase_notSupported
        Protected Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' A dimension type with the same structure as the symbol type. Its table-name function is
    ''' called getTableName rather than getGisTableName.
    ''' </summary>
    Public Class HMapValis_GisBemassung
        Inherits HMapValis_GisObjBase_notSupported

        Public Const GisTableNamePrefix As String = "BEMASS"
        Public Const ObjectTypeDisplayName As String = "Valis-BEMASSung (x)"

        Public Sub New()
        End Sub

        Friend Shared Function getTableName() As String
            Return UC_ValisMain.SharedInstance.getVersionPrefix() + HMapValis_GisBemassung.GisTableNamePrefix
        End Function

    End Class

    ''' <summary>
    ''' A hectare-marker type with the same structure as the dimension type, including the
    ''' getTableName function.
    ''' </summary>
    Public Class HMapValis_GisHektarmarken
        Inherits HMapValis_GisObjBase_notSupported

        Public Const GisTableNamePrefix As String = "HEKTAR"
        Public Const ObjectTypeDisplayName As String = "Valis-HEKTARmarken (x)"

        Public Sub New()
        End Sub

        Friend Shared Function getTableName() As String
            Return UC_ValisMain.SharedInstance.getVersionPrefix() + HMapValis_GisHektarmarken.GisTableNamePrefix
        End Function

    End Class
End Class
