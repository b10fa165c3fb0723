' HMapValisDbConnector (the maker's VALIS database library, written from its callers): runs a
' statement whose bind variables are SDO geometries or plain values.
Imports HMapValisDbConnector.TORTERIOOraDefs
Imports Oracle.DataAccess.Client

Namespace HMapValisDbConnector

    Public Class TORTERIOOracleConnect

        ''' <summary>Runs SqlStr on the connection with each parameter's geometry bound (by name) as
        ''' MDSYS.SDO_GEOMETRY, or its value where it holds no geometry. True when at least one row
        ''' was written. A closed connection is opened and closed again; database errors are thrown
        ''' to the caller.</summary>
        Public Shared Function saveGeom2(conn As OracleConnection, SqlStr As String, params As List(Of TORTERIOOraParameter)) As Boolean
            If conn Is Nothing Then Throw New ArgumentNullException(NameOf(conn))
            Dim opened As Boolean = False
            If conn.State <> ConnectionState.Open Then conn.Open() : opened = True
            Try
                Using cmd As New OracleCommand(SqlStr, conn)
                    cmd.BindByName = True
                    If params IsNot Nothing Then
                        For Each p As TORTERIOOraParameter In params
                            If p.Geom Is Nothing Then cmd.Parameters.Add(New OracleParameter(p.ParamName, p.Value)) : Continue For
                            Dim op As OracleParameter = cmd.Parameters.Add(p.ParamName, OracleDbType.Object)
                            op.UdtTypeName = "MDSYS.SDO_GEOMETRY"
                            op.Value = SdoGeometry.fromSpatialGeom(p.Geom)
                        Next
                    End If
                    Return cmd.ExecuteNonQuery() > 0
                End Using
            Finally
                If opened Then conn.Close()
            End Try
        End Function

    End Class

End Namespace
