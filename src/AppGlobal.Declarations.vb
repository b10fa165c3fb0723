' Declarations of AppGlobal that the first commit's files use but that none of them holds.
' Types, names and values follow the code that uses them.
Partial Public Class AppGlobal

    ''' <summary>
    ''' How an inserted symbol is rotated (Type2Block.AutoRotate, read from the AutoRotate
    ''' configuration file as "Blockname;AutoRotate;Winkel"; 0 is the symbol default).
    ''' </summary>
    Public Enum HMapAutoRotates As Integer
        ''' <summary>keeps the rotation given at insert</summary>
        Normal = 0
        ''' <summary>rotation 0</summary>
        Null = 1
        ''' <summary>upright to the current view</summary>
        [Global] = 2
        ''' <summary>along the curve at the insertion point</summary>
        LocalBlock = 3
        ''' <summary>as the block reference at the insertion point</summary>
        LocalBlock_CLine = 4
    End Enum

    ''' <summary>Heights of the panels of the HMap palette form.</summary>
    Public Class AppFormPanHeights
        ''' <summary>Expanded height of the draw/edit panel, as laid out by the designer.</summary>
        Public ActualHeight As Integer
    End Class

    ''' <summary>Panel heights, taken when the HMap tab loads.</summary>
    Public Shared AppFormPanHeight As New AppFormPanHeights

End Class
