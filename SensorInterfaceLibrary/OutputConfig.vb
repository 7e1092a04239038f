''' <summary>
''' Configuration of a single sensor output
''' </summary>
<Serializable()>
Public Structure OutputConfig
    Public HighCO2 As Integer
    Public LowCO2 As Integer
    Public HighVoltage As Double
    Public LowVoltage As Double
    Public PulsePeriod As Double
    Public LongPulse As Double
    Public ShortPulse As Double
    Public MutePeriod As UShort
    Public Kind As OutputType
    Public Inversed As Boolean

    ''' <summary>
    ''' Numbered from 1, so a default OutputConfig has Kind 0, which matches none of the three named
    ''' kinds.
    ''' </summary>
    Public Enum OutputType
        Analog = 1
        Digital = 2
        PWM = 3
    End Enum
End Structure
