' The maker's string helpers (TORTERIO.TORTERIOTools.TORTERIOString), written from their callers.
Namespace TORTERIO.TORTERIOTools

    Public Module TORTERIOString

        ''' <summary>
        ''' Part number Index of Text split at Separator, counted from 0; a negative index counts
        ''' from the end (-1 is the last part). Text without the separator is its own only part.
        ''' An index beyond the parts, or Nothing as text, gives "". Examples: ("a;b;c", 1, ";")
        ''' gives "b", ("C:\x\y.dwg", -1, "\") gives "y.dwg".
        ''' </summary>
        Public Function TORTERIO_StringPart(ByVal Text As String, Optional ByVal Index As Integer = 0,
                                            Optional ByVal Separator As String = ";") As String
            If Text Is Nothing Then Return ""
            If String.IsNullOrEmpty(Separator) Then Return If(Index = 0 OrElse Index = -1, Text, "")
            Dim parts() As String = Text.Split(New String() {Separator}, StringSplitOptions.None)
            Dim i As Integer = If(Index < 0, parts.Length + Index, Index)
            If i < 0 OrElse i >= parts.Length Then Return ""
            Return parts(i)
        End Function

        ''' <summary>
        ''' The Index-th text enclosed by StartDelim and EndDelim, counted from 0 (negative from
        ''' the end): each StartDelim opens a part that ends at the next EndDelim, or at the end of
        ''' the text if none follows. "" if there is no such part. IgnoreCase compares the
        ''' delimiters without regard to case. Examples: ("Walls (12)", 0, "(", ")") gives "12",
        ''' ("A{x}{y}", 1, "{", "}") gives "y", ("C:\S\AB.DWG", -1, "\", ".DWG") gives "AB".
        ''' </summary>
        Public Function TORTERIO_StringPart2(ByVal Text As String, ByVal Index As Integer,
                                             ByVal StartDelim As String, ByVal EndDelim As String,
                                             Optional ByVal IgnoreCase As Boolean = False) As String
            If String.IsNullOrEmpty(Text) OrElse String.IsNullOrEmpty(StartDelim) Then Return ""
            Dim cmp As StringComparison = If(IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            Dim parts As New List(Of String)
            Dim pos As Integer = Text.IndexOf(StartDelim, 0, cmp)
            While pos >= 0
                Dim contentStart As Integer = pos + StartDelim.Length
                Dim nextStart As Integer = Text.IndexOf(StartDelim, contentStart, cmp)
                Dim contentEnd As Integer = If(nextStart < 0, Text.Length, nextStart)
                If Not String.IsNullOrEmpty(EndDelim) Then
                    Dim e As Integer = Text.IndexOf(EndDelim, contentStart, cmp)
                    If e >= 0 AndAlso e < contentEnd Then contentEnd = e
                End If
                parts.Add(Text.Substring(contentStart, contentEnd - contentStart))
                pos = nextStart
            End While
            Dim i As Integer = If(Index < 0, parts.Count + Index, Index)
            If i < 0 OrElse i >= parts.Count Then Return ""
            Return parts(i)
        End Function

        ''' <summary>How often Search occurs in Text (non-overlapping); 0 for empty input.</summary>
        Public Function TORTERIO_CharCount(ByVal Text As String, ByVal Search As String) As Integer
            If String.IsNullOrEmpty(Text) OrElse String.IsNullOrEmpty(Search) Then Return 0
            Dim n As Integer = 0
            Dim pos As Integer = Text.IndexOf(Search, StringComparison.Ordinal)
            While pos >= 0
                n += 1
                pos = Text.IndexOf(Search, pos + Search.Length, StringComparison.Ordinal)
            End While
            Return n
        End Function

    End Module

End Namespace
