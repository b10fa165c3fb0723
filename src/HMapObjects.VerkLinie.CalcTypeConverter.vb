' Maps a line's type between numeric type IDs and display names for property editing by searching
' the parallel arrays pID and pArr, where pID(i) is the ID of the name pArr(i). ConvertFrom turns
' a name into its ID and ConvertTo turns an ID back into its name.
Imports HMapVerkDB
Imports System.ComponentModel
Imports System.Globalization

Partial Public Class HMapObjects
    Partial Public Class HMapVerkLinie
        Inherits HMapObjects.HMapVerkBase

        Partial Private Class CalcTypeConverter
            Inherits StringConverter

            Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object

                Dim retID As Integer = -1
                Dim bool As Boolean = False
                'pID(i) -- TYPEID
                'pArr(i) -- Key

                For i As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)

                    ' The first name that matches wins. A name with no match leaves -1 as the
                    ' result, so callers must treat -1 as not found.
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

                    ' Compared as text, so an ID of 12 passed as an Integer becomes "12" before
                    ' the test.
                    If pID(i).ToString = CType(value, String) Then
                        retArrKey = pArr(i)
                        bool = True
                        Exit For
                    End If

                Next

                ' If no ID matches, the base StringConverter produces the text instead, so unknown
                ' IDs still display.
                If Not bool Then retArrKey = CStr(MyBase.ConvertTo(context, culture, value, destinationType))

                Return (retArrKey)

            End Function


        End Class

    End Class
End Class
