' Stand-in for Oracle.DataAccess (ODP.NET): the Oracle object types of the program (SDO_GEOMETRY,
' SDO_POINT_TYPE) as the PostgreSQL composite types of oracle_compat.sql, and the bridge between
' them and the program's classes marked with OracleCustomTypeMapping (found in the loaded
' assemblies, as ODP.NET finds them).
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Oracle.DataAccess.Types

Namespace Oracle.DataAccess.Client

    ''' <summary>Row of the PostgreSQL composite type sdo_point_type (used by the stand-in only).</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public NotInheritable Class PgSdoPointType
        Public Property x As Decimal?
        Public Property y As Decimal?
        Public Property z As Decimal?
    End Class

    ''' <summary>Row of the PostgreSQL composite type sdo_geometry (used by the stand-in only).</summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public NotInheritable Class PgSdoGeometry
        Public Property sdo_gtype As Decimal?
        Public Property sdo_srid As Decimal?
        Public Property sdo_point As PgSdoPointType
        Public Property sdo_elem_info As Decimal()
        Public Property sdo_ordinates As Decimal()
    End Class

    Friend NotInheritable Class OracleObjects

        Private Sub New()
        End Sub

        ''' <summary>PostgreSQL composite classes and the Oracle type names they stand for.</summary>
        Private Shared ReadOnly pgTypes As New Dictionary(Of Type, String) From {
            {GetType(PgSdoGeometry), "SDO_GEOMETRY"},
            {GetType(PgSdoPointType), "SDO_POINT_TYPE"}}

        Private Shared ReadOnly mappings As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
        Private Shared registered As Boolean = False
        Private Shared ReadOnly lockObj As New Object

        ''' <summary>Lets Npgsql read and write the composite types as the classes above.</summary>
        Friend Shared Sub RegisterComposites()
            SyncLock lockObj
                If registered Then Return
                Dim translator As New Npgsql.NameTranslation.NpgsqlNullNameTranslator()
                Npgsql.NpgsqlConnection.GlobalTypeMapper.MapComposite(Of PgSdoPointType)("sdo_point_type", translator)
                Npgsql.NpgsqlConnection.GlobalTypeMapper.MapComposite(Of PgSdoGeometry)("sdo_geometry", translator)
                registered = True
            End SyncLock
        End Sub

        Private Shared Function bareName(udtName As String) As String
            Dim n As String = If(udtName, "").Trim.ToUpperInvariant
            Dim dot As Integer = n.LastIndexOf("."c)
            Return If(dot >= 0, n.Substring(dot + 1), n)
        End Function

        ''' <summary>The class marked with OracleCustomTypeMapping for the Oracle type, or Nothing.</summary>
        Friend Shared Function MappedType(udtName As String) As Type
            Dim key As String = bareName(udtName)
            SyncLock lockObj
                Dim t As Type = Nothing
                If mappings.TryGetValue(key, t) Then Return t
                For Each asm As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                    If asm.IsDynamic Then Continue For
                    Dim types() As Type
                    Try
                        types = asm.GetTypes()
                    Catch ex As ReflectionTypeLoadException
                        types = ex.Types.Where(Function(x) x IsNot Nothing).ToArray
                    End Try
                    For Each cand As Type In types
                        Dim attr As OracleCustomTypeMappingAttribute = CType(Attribute.GetCustomAttribute(cand, GetType(OracleCustomTypeMappingAttribute), False), OracleCustomTypeMappingAttribute)
                        If attr IsNot Nothing AndAlso bareName(attr.UdtTypeName) = key AndAlso Not cand.IsAbstract Then
                            t = cand
                            Exit For
                        End If
                    Next
                    If t IsNot Nothing Then Exit For
                Next
                If t IsNot Nothing Then mappings(key) = t
                Return t
            End SyncLock
        End Function

        Friend Shared Function IsComposite(clrType As Type) As Boolean
            Return clrType IsNot Nothing AndAlso pgTypes.ContainsKey(clrType)
        End Function

        Private Shared ReadOnly arrayTypes As New Dictionary(Of String, Type) From {
            {"integer[]", GetType(Integer())}, {"bigint[]", GetType(Long())}, {"smallint[]", GetType(Short())},
            {"double precision[]", GetType(Double())}, {"real[]", GetType(Single())}, {"numeric[]", GetType(Decimal())},
            {"text[]", GetType(String())}, {"character varying[]", GetType(String())}}

        ''' <summary>Field type as the program sees it: the mapped class for an object column, the
        ''' element-typed array for a collection (VARRAY) column.</summary>
        Friend Shared Function ProgramFieldType(pgClrType As Type, pgTypeName As String) As Type
            If pgClrType Is GetType(Array) Then
                Dim t As Type = Nothing
                If arrayTypes.TryGetValue(If(pgTypeName, "").ToLowerInvariant, t) Then Return t
            End If
            If IsComposite(pgClrType) Then
                Dim t As Type = MappedType(pgTypes(pgClrType))
                Return If(t, GetType(Object))
            End If
            Return pgClrType
        End Function

        Private Shared Function createCustom(udtName As String) As IOracleCustomType
            Dim t As Type = MappedType(udtName)
            If t Is Nothing Then Throw New InvalidCastException("Custom type mapping for 'MDSYS." & bareName(udtName) & "' is not specified or is invalid.")
            Dim inst As Object = Activator.CreateInstance(t)
            If TypeOf inst Is IOracleCustomTypeFactory Then Return CType(inst, IOracleCustomTypeFactory).CreateObject()
            Return CType(inst, IOracleCustomType)
        End Function

        ''' <summary>A value read from PostgreSQL as the program's class (objects recursively).</summary>
        Friend Shared Function ToProgramValue(con As OracleConnection, value As Object) As Object
            If value Is Nothing OrElse value Is DBNull.Value OrElse Not IsComposite(value.GetType) Then Return value
            Dim attrs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each p As PropertyInfo In value.GetType.GetProperties()
                Dim v As Object = p.GetValue(value)
                If v IsNot Nothing AndAlso IsComposite(v.GetType) Then v = ToProgramValue(con, v)
                attrs(p.Name.ToUpperInvariant) = v
            Next
            Dim obj As IOracleCustomType = createCustom(pgTypes(value.GetType))
            Dim h As GCHandle = GCHandle.Alloc(attrs)
            Try
                obj.ToCustomObject(con, GCHandle.ToIntPtr(h))
            Finally
                h.Free()
            End Try
            Return obj
        End Function

        ''' <summary>The program's object as the PostgreSQL composite value of the Oracle type udtName.</summary>
        Friend Shared Function ToPgValue(con As OracleConnection, obj As IOracleCustomType, udtName As String) As Object
            If String.IsNullOrEmpty(udtName) Then
                Dim attr As OracleCustomTypeMappingAttribute = CType(Attribute.GetCustomAttribute(obj.GetType, GetType(OracleCustomTypeMappingAttribute), True), OracleCustomTypeMappingAttribute)
                If attr IsNot Nothing Then udtName = attr.UdtTypeName
            End If
            Dim key As String = bareName(udtName)
            Dim pgType As Type = pgTypes.FirstOrDefault(Function(kv) kv.Value = key).Key
            If pgType Is Nothing Then Throw New NotSupportedException("Oracle object type '" & udtName & "' is not available in the database")
            Dim attrs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim h As GCHandle = GCHandle.Alloc(attrs)
            Try
                obj.FromCustomObject(con, GCHandle.ToIntPtr(h))
            Finally
                h.Free()
            End Try
            Dim result As Object = Activator.CreateInstance(pgType)
            For Each p As PropertyInfo In pgType.GetProperties()
                Dim v As Object = Nothing
                If Not attrs.TryGetValue(p.Name.ToUpperInvariant, v) OrElse v Is Nothing OrElse v Is DBNull.Value Then Continue For
                If IsComposite(p.PropertyType) Then
                    v = ToPgValue(con, CType(v, IOracleCustomType), pgTypes(p.PropertyType))
                ElseIf p.PropertyType Is GetType(Decimal()) Then
                    v = CType(v, IEnumerable).Cast(Of Object).Select(Function(e) Convert.ToDecimal(e)).ToArray
                Else
                    v = Convert.ToDecimal(v)
                End If
                p.SetValue(result, v)
            Next
            Return result
        End Function

    End Class

End Namespace
