''' <summary>
''' Groups two integer CO2 thresholds with one input source and one shape, each chosen from the
''' nested enums.
''' </summary>
Public Structure LEDOutput
    Public HighCO2 As Integer
    Public LowCO2 As Integer
    Public GShape As Shape
    Public SInput As Input

    Public Enum Input
        CO2
        Temp
        RH
        MR
        AnIn4
    End Enum

    Public Enum Shape
        One
        Two
        Three
        Four
    End Enum
End Structure
