' Supplies the property-editor converters for a parking area. CalcTypeConverter works like the
' other area converters: its constructor loads the parking-specific parallel arrays of type IDs
' and names from HMapVerkTypes, GetStandardValues lists the names, ConvertFrom maps a name to its
' ID and ConvertTo maps an ID to its name. The other three converters only offer fixed drop-down
' lists (restriction names, yes/no and single letters) and leave conversion to StringConverter.
Imports HMapVerkDB
Imports System.ComponentModel
Imports System.Globalization

Partial Public Class HMapObjects

    Partial Public Class HMapVerkParkplatzFlaeche
        Inherits HMapObjects.HMapVerkBase


        ''' <summary>
        ''' TypeConverter FLAECHE
        ''' </summary>
        Private Class CalcTypeConverter
            Inherits StringConverter

            Public Sub New()
                ' pID and pArr must stay index-aligned, because the lookups read pArr(i) for each
                ' index of pID.
                pID = HMapVerkTypes.pVerkTypeDefIDsPPL
                pArr = HMapVerkTypes.pVerkTypeDefNamesPPL
            End Sub

            ''' <summary>
            ''' True makes the property grid show a drop-down. Because GetStandardValuesExclusive is
            ''' not overridden, text typed outside the list is still accepted.
            ''' </summary>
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

                    ' A name not in pArr yields -1. For example, hand-typed text that is not one
                    ' of the listed names converts to -1.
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

                    ' Matching on text means an ID given as an Integer or as a String finds the
                    ' same entry.
                    If pID(i).ToString = CType(value, String) Then
                        retArrKey = pArr(i)
                        bool = True
                        Exit For
                    End If

                Next

                ' With no matching ID, the base class renders the value as text rather than
                ' failing.
                If Not bool Then retArrKey = CStr(MyBase.ConvertTo(context, culture, value, destinationType))

                Return (retArrKey)

            End Function


        End Class

        ''' <summary>
        ''' Offers a fixed list of parking restriction names. A selection stays the plain string
        ''' shown in the list.
        ''' </summary>
        Private Class CalcTypeConverter_BESCHRAENKUNG
            Inherits StringConverter

            Public Sub New()

            End Sub

            Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                GetStandardValues = New StandardValuesCollection(pArr)
            End Function

            ''' <summary>
            ''' Field initializers run before the empty constructor body, so the list is ready by
            ''' the first GetStandardValues call.
            ''' </summary>
            Private pArr() As String = {"Behindertenparkplatz", "Ladetätigkeit", "PKW", "LKW", "Busse"}

        End Class

        ''' <summary>
        ''' Limits the drop-down to the two texts JA and NEIN, which StringConverter keeps as
        ''' strings.
        ''' </summary>
        Private Class CalcTypeConverter_JA_NEIN
            Inherits StringConverter

            Public Sub New()

            End Sub

            Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                GetStandardValues = New StandardValuesCollection(pArr)
            End Function

            Private pArr() As String = {"JA", "NEIN"}

        End Class

        Private Class CalcTypeConverter_TYP
            Inherits StringConverter

            Public Sub New()

            End Sub

            Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                GetStandardValues = New StandardValuesCollection(pArr)
            End Function

            ''' <summary>
            ''' Holds the 26 letters A to Z as Char values, so the standard values offered are
            ''' Chars, not Strings.
            ''' </summary>
            Private pArr() As Char = "ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray

        End Class

    End Class

End Class
