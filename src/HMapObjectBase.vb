' Provides the shared cache handling for drawing objects: an object id and key, a cache-valid
' flag, a change flag and a layer name, exposed as type-descriptor properties. getCacheData opens
' the entity for reading and copies its layer, while saveCacheData opens it for writing and
' applies a changed layer. Derived classes call these first and then handle their own fields. The
' two flags gate the calls, so reading runs only while CacheValuesOK is False and writing only
' while it is True and isChanged is set.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports Teigha.DatabaseServices
Imports Teigha.Runtime

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Partial Public Class HMapObjects

    Partial Public Class HMapObjectBase
        Inherits TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc


        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
        End Sub
        ''' <summary>
        ''' Only this constructor sets the object id; with the other one pObjID keeps its default
        ''' value.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type, ByRef ObjID As ObjectId, ByVal Key As String)
            MyBase.New(ParentClassType)
            pObjID = ObjID
            pKey = Key
        End Sub

        Public Sub myFinalize()
            ' Assigning Nothing to the ObjectId structure resets it to its default value.
            pObjID = Nothing
        End Sub

        '###############################################################################
        '   von abgeleiteter Klasse zu definieren
        '###############################################################################
        <Browsable(False), _
         [ReadOnly](True), _
         DisplayName("ID"), Description("ID des HMap-Objekts"), _
         Category("HMap-Objekt")> _
        Public Property Key() As String
            Get
                Key = pKey
            End Get
            Set(ByVal value As String)
                pKey = value
            End Set
        End Property
        <Browsable(False), [ReadOnly](True)> _
        Private pKey As String
        <Browsable(False)> _
        Public ReadOnly Property ObjID As ObjectId
            Get
                ObjID = pObjID
            End Get
        End Property
        <Browsable(False), [ReadOnly](True)> _
        Protected pObjID As ObjectId

        ''' <summary>
        ''' Returns the entity opened for reading, or Nothing when the cache is already valid, no
        ''' transaction is given, the id is invalid or erased, or opening fails. It never sets
        ''' CacheValuesOK itself.
        ''' </summary>
        Public Function getCacheData(ByRef TrAct As Transaction) As Entity
            If Not CacheValuesOK AndAlso Not TrAct Is Nothing Then
                getCacheData = Nothing
                '--- Cached Data update - Key und dwg-File sind bereits gesetzt und OK!!!
                If pObjID.IsValid AndAlso Not pObjID.IsErased AndAlso Not TrAct Is Nothing Then
                    '--- DB OBJektDaten lesen und in Member uebertragen
                    Try
                        getCacheData = getEntityByObjectID(TrAct, pObjID, OpenMode.ForRead)
                        ' The layer name cached here is what LayerName compares against in its
                        ' setter and what saveCacheData compares on write.
                        pLayerName = getCacheData.Layer
                    Catch ex As System.Exception
                        getCacheData = Nothing
                    End Try
                End If

            End If
        End Function
        ''' <summary>
        ''' Opens the entity for writing only when it is cached and changed; otherwise, and on
        ''' failure, it returns Nothing.
        ''' </summary>
        Public Function saveCacheData(ByRef TrAct As Transaction) As Entity
            If CacheValuesOK AndAlso isChanged Then
                '--- akt. Id und dwg-File neuermitteln, sonst geht's schon schief!!
                If pObjID.IsValid AndAlso Not pObjID.IsErased AndAlso Not TrAct Is Nothing Then
                    Try
                        saveCacheData = getEntityByObjectID(TrAct, pObjID, OpenMode.ForWrite)
                        '--- Layer --> ChangeLayer
                        If pLayerName.Trim.ToUpper <> saveCacheData.Layer.ToUpper Then
                            ' Reached only on a real name difference, ignoring case and blanks
                            ' around the cached name; createLayer receives the trimmed name and
                            ' its id is assigned to LayerId.
                            saveCacheData.LayerId = createLayer(TrAct, saveCacheData.Database, pLayerName.Trim, 7, -1, 0.0, "", True, True, 0)
                        End If

                    Catch ex As System.Exception
                        saveCacheData = Nothing
                    End Try
                End If
            End If
        End Function
        Protected pCacheValuesOK As Boolean = False
        <Browsable(False)> _
        Public Property CacheValuesOK() As Boolean
            Get
                CacheValuesOK = pCacheValuesOK
            End Get
            Set(ByVal value As Boolean)
                pCacheValuesOK = value
            End Set
        End Property
        Protected pisChanged As Boolean = False
        <Browsable(False)> _
        Public Property isChanged() As Boolean
            Get
                isChanged = pisChanged
            End Get
            Set(ByVal value As Boolean)
                pisChanged = value
            End Set
        End Property
        Protected pLayerName As String = ""
        <Browsable(False), _
        DisplayName("Layer"), Description("Layername des Objekts"), _
        Category("CAD-Eigenschaften")> _
        Public Overridable Property LayerName As String
            Get
                If CacheValuesOK Then
                    LayerName = pLayerName
                Else
                    Throw New System.Exception("ElementData not cached")
                End If
            End Get
            Set(ByVal value As String)
                ' The value is trimmed and changes only when the upper-case names differ, so
                ' "road" on layer "ROAD" is ignored. Empty text or Nothing shows a message box and
                ' leaves pLayerName as it was.
                If Not value Is Nothing AndAlso value.Trim.Length > 0 AndAlso value.Trim.ToUpper <> pLayerName.ToUpper Then
                    pLayerName = value.Trim
                    isChanged = True
                ElseIf value Is Nothing OrElse value.Trim.Length = 0 Then
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", _
                           MsgBoxStyle.OkOnly, _
                           "HMap - Hinweis")
                    value = pLayerName
                End If
            End Set
        End Property

    End Class
End Class
