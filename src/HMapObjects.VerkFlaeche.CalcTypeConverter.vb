' Lets a property editor show a surface's type as a name picked from a list, while the value
' behind it stays a numeric type ID. The constructor loads two parallel arrays from HMapVerkTypes:
' pID holds the IDs and pArr holds the names. GetStandardValues offers pArr as the drop-down,
' ConvertFrom maps a chosen name back to its ID, and ConvertTo maps an ID to its name for display.
Imports HMapVerkDB
Imports System.ComponentModel
Imports System.Globalization

Partial Public Class HMapObjects

    Partial Public Class HMapVerkFlaeche
        Inherits HMapObjects.HMapVerkBase


        ''' <summary>
        ''' TypeConverter FLAECHE
        ''' </summary>
        Private Class CalcTypeConverter
            Inherits StringConverter

            Public Sub New()
                ' pArr is indexed with pID's bounds below, so both arrays must have the same
                ' length and order, with pID(i) belonging to pArr(i).
                pID = HMapVerkTypes.pVerkTypeDefIDsF
                pArr = HMapVerkTypes.pVerkTypeDefNamesF
            End Sub

            Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                GetStandardValues = New StandardValuesCollection(pArr)
            End Function

            Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object

                Dim retID As Integer = -1
                Dim bool As Boolean = False
                'pID(i) -- TYPEID
                'pArr(i) -- Key

                For i As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)

                    ' Linear search where the first match wins. For example, with pID = {3, 7} and
                    ' pArr = {"A", "B"}, the text "B" gives 7 and the text "C" leaves the result
                    ' at -1.
                    If pArr(i) = CType(value, String) Then
                        retID = pID(i)
                        bool = True
                        Exit For

                    End If

                Next

                Return (retID)

            End Function


            Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As System.Type) As Object
                'TYPEID zum Arraykey

                Dim retArrKey As String = ""
                Dim bool As Boolean = False

                For i As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)

                    ' The ID is compared as text, so an Integer 7 becomes "7" and matches pID(i) =
                    ' 7. A match returns a String whatever destinationType asks for.
                    If pID(i).ToString = CType(value, String) Then
                        retArrKey = pArr(i)
                        bool = True
                        Exit For
                    End If

                Next

                ' An unknown ID falls back to StringConverter, which for a string target returns
                ' the value's own text.
                If Not bool Then retArrKey = CStr(MyBase.ConvertTo(context, culture, value, destinationType))

                Return (retArrKey)

            End Function


        End Class

    End Class

End Class
