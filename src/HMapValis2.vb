' Keeps shared state for the HMapValis2 class: a counter that hands out rising command IDs, the
' XML most recently written to an entity, and a helper that prepares XML serializers for a data
' table. getTableSerializer clones the table's schema and swaps an SDO column for two string
' columns. It builds one serializer for the table and, when SDO exists, a second one for the
' runtime type of the first row's SDO value.
Imports Bricscad.ApplicationServices
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Partial Public Class HMapValis2

#Region "Properties"
  Private Const SerializeSDO As Boolean = False

  'Verwendet um für interne ObjektIDs zu verwenden.
  Public Shared pValisCommandID As Integer = 0

  Friend Shared pLastXmlStr As String = ""
#End Region

  ''' <summary>
  ''' Increments before returning, so the first ID handed out is 1 and each later call yields the
  ''' previous value plus one.
  ''' </summary>
  Public Shared Function createValisCommandID() As Integer
    pValisCommandID += 1
    Return pValisCommandID
  End Function

#Region "Internal functions"

  Public Shared ReadOnly Property ValisCommandID() As Integer
    Get
      Return pValisCommandID
    End Get
  End Property

  Public Shared Function getTableSerializer(ByRef TB As DataTable,
                                            ByRef RetSerTABLE As Xml.Serialization.XmlSerializer,
                                            ByRef RetSerSDO As Xml.Serialization.XmlSerializer) As Boolean
    Dim RetVal As Boolean = True
    Try
      'Kopie der Datentabelle erstellen, SDO wird ignoriert, da immer anders...
      Dim pSerializerSDOInter As Xml.Serialization.XmlSerializer = Nothing
      Dim pSerializerInter As Xml.Serialization.XmlSerializer = Nothing
      Dim tb2 As DataTable = TB.Clone
      If tb2.Columns.Contains("SDO") Then
        ' Needs at least one row when an SDO column exists; any exception is reported and makes
        ' the function return False, with the ByRef outputs left as passed in.
        Dim SdoGeom As Object = TB.Rows(0).Item("SDO")
        pSerializerSDOInter = New Xml.Serialization.XmlSerializer(SdoGeom.GetType)
        tb2.Columns.Add("SDOGeomStr", GetType(String))
        tb2.Columns.Add("SDOGeomTypeStr", GetType(String))
        tb2.Columns.Remove("SDO")
      End If
      pSerializerInter = New Xml.Serialization.XmlSerializer(tb2.GetType)
      RetSerTABLE = pSerializerInter
      RetSerSDO = pSerializerSDOInter
    Catch ex As Exception
      MessageAdd2("Fehler bei Erstellung XMLSerializer/-deserialier für Table '" & TB.TableName & "'", ex)
      RetVal = False
    End Try
    Return RetVal
  End Function

#End Region

End Class
