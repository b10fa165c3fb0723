' Maps the Oracle spatial point object type to three nullable Decimal coordinates, copying each
' attribute by name to and from the object through the base class's SetValue and GetValue.
Imports Oracle.DataAccess.Types

<OracleCustomTypeMapping("MDSYS.SDO_POINT_TYPE")> _
Public Class SdoPoint
	Inherits OracleCustomTypeBase(Of SdoPoint)

	<OracleObjectMapping("X")>
	Public Property X() As Decimal?

	<OracleObjectMapping("Y")>
	Public Property Y() As Decimal?

	<OracleObjectMapping("Z")>
	Public Property Z() As Decimal?

	Public Overrides Sub MapFromCustomObject()
		SetValue("X", X)
		SetValue("Y", Y)
		SetValue("Z", Z)

	End Sub

	Public Overrides Sub MapToCustomObject()
		X = GetValue(Of Decimal?)("X")
		Y = GetValue(Of Decimal?)("Y")
		Z = GetValue(Of Decimal?)("Z")

    End Sub

End Class
