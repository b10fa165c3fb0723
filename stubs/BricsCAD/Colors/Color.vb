' Stand-in for the BricsCAD .NET API (Teigha.Colors: Color, ColorMethod): the host can't be had here.
Namespace Teigha.Colors

    ''' <summary>How an entity colour is given.</summary>
    Public Enum ColorMethod As Byte
        ByLayer = 192
        ByBlock = 193
        ByColor = 194
        ByAci = 195
        ''' <summary>
        ''' The library's ColorMethod also has ByPen (196), LayerOff (198) and LayerFrozen (199);
        ''' this stub has none of them, so code that names those members does not build against it.
        ''' </summary>
        Foreground = 197
        None = 200
    End Enum

    ''' <summary>An entity colour: by layer, by block, an AutoCAD colour index (ACI 1..255) or a true colour.</summary>
    Public NotInheritable Class Color
        Private ReadOnly pMethod As ColorMethod
        Private ReadOnly pIndex As Short
        Private ReadOnly pRgb As System.Drawing.Color

        Private Sub New(method As ColorMethod, index As Short, rgb As System.Drawing.Color)
            pMethod = method
            pIndex = index
            pRgb = rgb
        End Sub

        Public Shared Function FromRgb(red As Byte, green As Byte, blue As Byte) As Color
            Return New Color(ColorMethod.ByColor, 0, System.Drawing.Color.FromArgb(red, green, blue))
        End Function

        Public Shared Function FromColor(value As System.Drawing.Color) As Color
            Return FromRgb(value.R, value.G, value.B)
        End Function

        ''' <summary>ByLayer is index 256, ByBlock index 0; ByAci takes 1..255 (0 and 256 turn into ByBlock/ByLayer).</summary>
        Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
            Select Case colorMethod
                Case ColorMethod.ByLayer
                    Return New Color(ColorMethod.ByLayer, 256, AciToRgb(7))
                Case ColorMethod.ByBlock
                    Return New Color(ColorMethod.ByBlock, 0, AciToRgb(7))
                Case ColorMethod.ByAci
                    If colorIndex = 0 Then Return FromColorIndex(ColorMethod.ByBlock, 0)
                    If colorIndex = 256 Then Return FromColorIndex(ColorMethod.ByLayer, 256)
                    If colorIndex < 0 OrElse colorIndex > 256 Then Throw New ArgumentOutOfRangeException(NameOf(colorIndex), colorIndex, "ACI 0..256 expected")
                    Return New Color(ColorMethod.ByAci, colorIndex, AciToRgb(colorIndex))
                Case ColorMethod.Foreground
                    Return New Color(ColorMethod.Foreground, 7, AciToRgb(7))
                Case Else
                    Throw New ArgumentException("FromColorIndex takes ByLayer, ByBlock, ByAci or Foreground", NameOf(colorMethod))
            End Select
        End Function

        Public ReadOnly Property ColorMethod As ColorMethod
            Get
                Return pMethod
            End Get
        End Property

        ''' <summary>The colour index; for a true colour the nearest ACI colour.</summary>
        Public ReadOnly Property ColorIndex As Short
            Get
                If pMethod = ColorMethod.ByColor Then Return NearestAci(pRgb)
                Return pIndex
            End Get
        End Property

        ''' <summary>The RGB value (an ACI colour's palette value).</summary>
        Public ReadOnly Property ColorValue As System.Drawing.Color
            Get
                Return pRgb
            End Get
        End Property

        Public ReadOnly Property IsByLayer As Boolean
            Get
                Return pMethod = ColorMethod.ByLayer
            End Get
        End Property

        Public ReadOnly Property IsByBlock As Boolean
            Get
                Return pMethod = ColorMethod.ByBlock
            End Get
        End Property

        Public ReadOnly Property IsByAci As Boolean
            Get
                Return pMethod = ColorMethod.ByAci
            End Get
        End Property

        ''' <summary>The RGB value of an ACI colour (1..255) from the standard ACI palette:
        ''' 1..9 named colours, 10..249 24 hues in 15 degree steps with 5 shades, full and half saturated,
        ''' 250..255 greys.</summary>
        Friend Shared Function AciToRgb(index As Integer) As System.Drawing.Color
            Select Case index
                Case 1 : Return System.Drawing.Color.FromArgb(255, 0, 0)
                Case 2 : Return System.Drawing.Color.FromArgb(255, 255, 0)
                Case 3 : Return System.Drawing.Color.FromArgb(0, 255, 0)
                Case 4 : Return System.Drawing.Color.FromArgb(0, 255, 255)
                Case 5 : Return System.Drawing.Color.FromArgb(0, 0, 255)
                Case 6 : Return System.Drawing.Color.FromArgb(255, 0, 255)
                Case 7 : Return System.Drawing.Color.FromArgb(255, 255, 255)
                Case 8 : Return System.Drawing.Color.FromArgb(128, 128, 128)
                Case 9 : Return System.Drawing.Color.FromArgb(192, 192, 192)
                Case 250 To 255
                    Dim g As Integer = CInt(Math.Round(51 + (index - 250) * 40.8))
                    Return System.Drawing.Color.FromArgb(g, g, g)
                Case 10 To 249
                    Dim hue As Double = (index \ 10 - 1) * 15.0
                    Dim shade As Integer = index Mod 10
                    Dim level As Double = {255, 204, 153, 127, 76}(shade \ 2)
                    Dim low As Double = If(shade Mod 2 = 1, Math.Floor(level / 2), 0)
                    Dim sector As Integer = CInt(Math.Floor(hue / 60)), f As Double = hue / 60 - sector
                    Dim r, g, b As Double
                    Select Case sector
                        Case 0 : r = 1 : g = f : b = 0
                        Case 1 : r = 1 - f : g = 1 : b = 0
                        Case 2 : r = 0 : g = 1 : b = f
                        Case 3 : r = 0 : g = 1 - f : b = 1
                        Case 4 : r = f : g = 0 : b = 1
                        Case Else : r = 1 : g = 0 : b = 1 - f
                    End Select
                    Dim ch = Function(c As Double) CInt(Math.Floor(low + (level - low) * c))
                    Return System.Drawing.Color.FromArgb(ch(r), ch(g), ch(b))
                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(index), index, "ACI 1..255 expected")
            End Select
        End Function

        ''' <summary>The ACI colour (1..255) closest to an RGB value.</summary>
        Private Shared Function NearestAci(rgb As System.Drawing.Color) As Short
            Dim best As Short = 7, bestDist As Integer = Integer.MaxValue
            For i As Short = 1 To 255
                Dim c As System.Drawing.Color = AciToRgb(i)
                Dim d As Integer = (CInt(c.R) - rgb.R) ^ 2 + (CInt(c.G) - rgb.G) ^ 2 + (CInt(c.B) - rgb.B) ^ 2
                If d < bestDist Then best = i : bestDist = d
            Next
            Return best
        End Function

        Public Shared Operator =(a As Color, b As Color) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As Color, b As Color) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o As Color = TryCast(obj, Color)
            If o Is Nothing OrElse o.pMethod <> pMethod Then Return False
            If pMethod = ColorMethod.ByColor Then Return o.pRgb.ToArgb() = pRgb.ToArgb()
            Return o.pIndex = pIndex
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return (CInt(pMethod) << 24) Xor If(pMethod = ColorMethod.ByColor, pRgb.ToArgb() And &HFFFFFF, CInt(pIndex))
        End Function

        ''' <summary>BYLAYER, BYBLOCK, the index of an ACI colour or "r,g,b" of a true colour.</summary>
        Public Overrides Function ToString() As String
            Select Case pMethod
                Case ColorMethod.ByLayer : Return "BYLAYER"
                Case ColorMethod.ByBlock : Return "BYBLOCK"
                Case ColorMethod.ByColor : Return pRgb.R & "," & pRgb.G & "," & pRgb.B
                Case Else : Return pIndex.ToString()
            End Select
        End Function
    End Class

End Namespace
