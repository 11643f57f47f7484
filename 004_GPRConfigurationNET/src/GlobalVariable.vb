''' <summary>
''' Drawing styles of the plan views: 0 hides an item, 1 draws it filled (its picture), 2 dashed (its
''' outline). A grid style of 0 draws no axes.
''' </summary>
Public Module GlobalVariable
    Public Enum DrawingStyleEnum
        DrawFilled = 1
        DrawDashed = 2
    End Enum

    Public Enum GridDrawingStyleEnum
        Disabled = 0
    End Enum
End Module
