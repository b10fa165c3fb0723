Module M_CPPConversion
    ''' <summary>
    ''' Groups: optional width "length", optional "precision" after a dot, one-letter "type";
    ''' "%2.3f" gives length 2, precision 3.
    ''' </summary>
    Const _format_string As String = "\%(?<length>\d+)?(\.?(?<precision>\d+)?)(?<type>\w)"
    Public Function getNumberValueFormatted(ByVal SourceValue As Object, ByVal FormatStr As String) As String
        ''' Returns the .NET numeric format specifier that matches a format string in the style of C printf.
        ''' <param name="SourceValue">Returned as text when the format string is not recognized.</param>
        ''' <param name="FormatStr">A string format similar with the C printf but with no parameter. (eg.: %d, %4d, %.3f, %0.3f, %2.3f)</param>
        ''' <returns>Throws an ArgumentException if the string format is not supported.</returns>
        Dim ret As String = SourceValue.ToString()

        Dim regExp As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(_format_string, Global.System.Text.RegularExpressions.RegexOptions.Compiled Or Global.System.Text.RegularExpressions.RegexOptions.CultureInvariant Or Global.System.Text.RegularExpressions.RegexOptions.IgnoreCase Or Global.System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace)
        ' Maps "lf" to "f"; otherwise the one-letter type group would capture "l".
        Dim m As Text.RegularExpressions.Match = regExp.Match(FormatStr.Replace("lf", "f"))
        Dim desiredType As String = String.Empty
        ' Default when the read group is absent; f and e use 6, as printf does.
        Dim desiredDefaultPrecisionOrLength As Integer = 1
        Dim propertyName As String = "precision"
        If m.Success Then
            Select Case m.Groups("type").Value
                Case "d", "i", "n", "u", "o", _
                    "D", "I", "N", "U", "O"
                    desiredType = "D"
                    ' Integers use the width as digit count: "%4d" gives "D4"; others use
                    ' precision: "%.3f" gives "N3".
                    propertyName = "length"
                Case "x", "X" : desiredType = "X"
                Case "f", "F" : desiredType = "N" : desiredDefaultPrecisionOrLength = 6
                Case "e", "E" : desiredType = "E" : desiredDefaultPrecisionOrLength = 6
                Case "s", "S"
                    Throw New ArgumentException("String type format string not supported", "format")
                Case Else : Return ret
            End Select
            If m.Groups(propertyName).Success Then
                desiredDefaultPrecisionOrLength = Integer.Parse(m.Groups(propertyName).Value)
            End If
            ret = String.Format("{0}{1}", desiredType, desiredDefaultPrecisionOrLength)
        Else
        End If

        Return ret
    End Function

End Module
