' Stand-in for the BricsCAD .NET API (Teigha.Colors.Transparency): the host can't be had here.
Namespace Teigha.Colors

    ''' <summary>A transparency given by alpha: 0 is fully transparent, 255 opaque.</summary>
    Public Structure Transparency
        Private ReadOnly pAlpha As Byte

        Public Sub New(alpha As Byte)
            pAlpha = alpha
        End Sub

    End Structure

End Namespace
