''' <summary>
''' Provides connectivity to a single K33 ICB sensor.
''' </summary>
Public Class IK33ICB : Inherits SensorWorker

    ''' <summary>
    ''' Gives the static Frac value
    ''' </summary>
    Public StaticFracValue As Byte
    ''' <summary>
    ''' Dynamic Frac Sense ON if TRUE
    ''' </summary>
    Public DynamicFrac As Boolean
    ''' <summary>
    ''' Frac sense on
    ''' </summary>
    Public Frac As Boolean
    ''' <summary>
    ''' Current in use Static Frac value
    ''' </summary>
    Public CurrentFrac As Byte
    ''' <summary>
    ''' Output configuration for output 1
    ''' </summary>
    Public Output1 As OutputConfig
    ''' <summary>
    ''' Output configuration for output 2
    ''' </summary>
    Public Output2 As OutputConfig
    ''' <summary>
    ''' Meter controls gives the state for Cals and FRAC
    ''' </summary>
    Public MeterControl As Byte
    ''' <summary>
    ''' ABC Limit in PPM
    ''' </summary>
    Public ABCLimit As Integer
    ''' <summary>
    ''' ABC Time in HR
    ''' </summary>
    Public ABCTime As Integer
    ''' <summary>
    ''' ABC Interval in Hr
    ''' </summary>
    Public ABCInterval As Integer
    Public ABCSample As Object

    Public Sub New(ByRef Bridge As ComLibrary.CommonInterface)
        MyBase.New(Bridge)
    End Sub
    ''' <summary>
    ''' Saves the Frac Sense
    ''' </summary>
    ''' <param name="iStaticFrac">The static frac value</param>
    ''' <param name="iFrac">Frac sense True or False</param>
    ''' <param name="iDynFrac">Dynamic Frac Sense True or False</param>
    Public Sub SaveFrac(ByVal iStaticFrac As Byte, ByVal iFrac As Boolean, ByVal iDynFrac As Boolean)
        ' Bits 4 and 8 of MeterControl are inverted: a set bit means Frac or dynamic Frac is off
        ' (see Poll). A bit is added only when switching off and subtracted only when switching
        ' on, so Frac, DynamicFrac and MeterControl must all come from the same Poll or SaveFrac.
        Dim CtrlData(0), StaticFracByte(0) As Byte
        If (Frac <> iFrac) Then
            If Frac = True Then MeterControl += 4 Else MeterControl -= 4
            Frac = iFrac
        End If
        If (DynamicFrac <> iDynFrac) Then
            If DynamicFrac = True Then MeterControl += 8 Else MeterControl -= 8
            DynamicFrac = iDynFrac
        End If
        CtrlData(0) = MeterControl
        TheBridge.SendData(&H3E, ComLibrary.CommonInterface.Location.EEPROM, CtrlData)
        StaticFracByte(0) = iStaticFrac
        ' Register &H4A is offset 10 of the &H40 block, the byte Poll reads back as
        ' StaticFracValue.
        TheBridge.SendData(&H4A, ComLibrary.CommonInterface.Location.EEPROM, StaticFracByte)
    End Sub
    ''' <summary>
    ''' Saves the ABC settings 
    ''' </summary>
    ''' <param name="Sample">Target ABC level</param>
    ''' <param name="Time">Time in seconds for ABC to run</param>
    ''' <param name="Interval">Time in Hrs for the ABC to check</param>
    ''' <param name="Limit">Maximum change allowed from the one calibration to the next</param>
    Public Sub SaveABC(ByVal Sample As Short, ByVal Time As Short, ByVal Interval As Short, ByVal Limit As Short)
        ' The sensor takes 16-bit values high byte first, while BitConverter gives little-endian
        ' bytes on a little-endian host, so each pair is swapped. Example: Interval 300 = &H012C
        ' is sent as {&H01, &H2C}.
        Dim TempData() As Byte = BitConverter.GetBytes(Interval)
        Dim TempArray(1) As Byte
        TempArray(0) = TempData(1)
        TempArray(1) = TempData(0)
        ' Addresses follow the block Poll reads from &H40: offset 0 interval, 2 limit, 4 time, 6
        ' sample.
        TheBridge.SendData(&H40, ComLibrary.CommonInterface.Location.EEPROM, TempArray)
        TempData = BitConverter.GetBytes(Time)
        TempArray(0) = TempData(1)
        TempArray(1) = TempData(0)
        TheBridge.SendData(&H44, ComLibrary.CommonInterface.Location.EEPROM, TempArray)
        TempData = BitConverter.GetBytes(Sample)
        TempArray(0) = TempData(1)
        TempArray(1) = TempData(0)
        TheBridge.SendData(&H46, ComLibrary.CommonInterface.Location.EEPROM, TempArray)
        TempData = BitConverter.GetBytes(Limit)
        TempArray(0) = TempData(1)
        TempArray(1) = TempData(0)
        TheBridge.SendData(&H42, ComLibrary.CommonInterface.Location.EEPROM, TempArray)
        Dim eventargs As New TaskCompleteEventArgs("SaveABC")
        CompleteEventRaiser(Me, eventargs)
    End Sub

    ''' <summary>
    ''' Each read below retries with no limit or delay until it succeeds, so an unanswering sensor
    ''' holds the polling thread here.
    ''' </summary>
    Public Overrides Sub Poll()
        MyBase.Poll()
        Dim CtrlPack As New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until CtrlPack.Code = ComLibrary.Response.ECode.Success
            CtrlPack = TheBridge.GetData(&H3E, ComLibrary.CommonInterface.Location.EEPROM, 1)
        Loop
        Dim ReadPack As New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until ReadPack.Code = ComLibrary.Response.ECode.Success
            ReadPack = TheBridge.GetData(&H8, ComLibrary.CommonInterface.Location.RAM, 2)
        Loop
        Dim ABCPack As New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until ABCPack.Code = ComLibrary.Response.ECode.Success
            ABCPack = TheBridge.GetData(&H40, ComLibrary.CommonInterface.Location.EEPROM, 0)
        Loop
        Dim OpReadPack As New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until OpReadPack.Code = ComLibrary.Response.ECode.Success
            OpReadPack = TheBridge.GetData(&H14, ComLibrary.CommonInterface.Location.RAM, 1)
        Loop

        ' A set bit means the feature is off, the same inversion SaveFrac relies on.
        MeterControl = CtrlPack.Bytes(0)
        If (MeterControl And 4) Then Frac = False Else Frac = True
        If (MeterControl And 8) Then DynamicFrac = False Else DynamicFrac = True
        ' The CO2 register is big-endian in units of 10 ppm. For example, bytes {&H00, &H2A} give
        ' 42 * 10 = 420 ppm.
        Dim tempbytes() As Byte = {ReadPack.Bytes(1), ReadPack.Bytes(0)}
        CO2 = BitConverter.ToInt16(tempbytes, 0) * 10
        CurrentFrac = OpReadPack.Bytes(0)
        StaticFracValue = ABCPack.Bytes(10)
        ' Refreshes Output1 and Output2 on every poll, adding four more retried reads.
        Update_Outputs()
        ABCInterval = GetInteger(ABCPack.Bytes, 0)
        ABCLimit = GetInteger(ABCPack.Bytes, 2)
        ABCSample = GetInteger(ABCPack.Bytes, 6)
        ABCTime = GetInteger(ABCPack.Bytes, 4)
        ' Every poll raises a completion named "Poll", so dispatcher listeners receive one roughly
        ' each second.
        Dim eventargs As New TaskCompleteEventArgs("Poll")
        CompleteEventRaiser(Me, eventargs)
    End Sub
    ''' <summary>
    ''' Updates the Output Properties
    ''' </summary>
    Public Sub Update_Outputs()
        Dim resp1 As New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until resp1.Code = ComLibrary.Response.ECode.Success
            resp1 = TheBridge.GetData(&H50, ComLibrary.CommonInterface.Location.EEPROM, 0)  'read output 1
        Loop
        Dim resp2 As New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until resp2.Code = ComLibrary.Response.ECode.Success
            resp2 = TheBridge.GetData(&H60, ComLibrary.CommonInterface.Location.EEPROM, 0)  'read output 2
        Loop
        Dim resp3 As New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until resp3.Code = ComLibrary.Response.ECode.Success
            resp3 = TheBridge.GetData(&H70, ComLibrary.CommonInterface.Location.EEPROM, 0)
        Loop
        Dim resp4 As New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until resp4.Code = ComLibrary.Response.ECode.Success
            resp4 = TheBridge.GetData(7, ComLibrary.CommonInterface.Location.EEPROM, 1)  'read output logic
        Loop

        'Read Output 1
        If GetBit(resp4.Bytes, 0, 0) = False Then Output1.Kind = OutputConfig.OutputType.Digital Else Output1.Kind = OutputConfig.OutputType.PWM

        ' Register 7 holds output logic. Bit 0 set means Output1 is PWM, clear means digital. Bit
        ' 1 set means Output2 is analog, clear means digital. Save_Output writes the same bits.
        If GetBit(resp4.Bytes, 0, 1) = True Then Output2.Kind = OutputConfig.OutputType.Analog Else Output2.Kind = OutputConfig.OutputType.Digital

        ' CO2 limits are stored in 10 ppm units, with the high limit as a span above the low. Raw
        ' 40 and 160 give LowCO2 400 and HighCO2 2000.
        Output1.LowCO2 = GetInteger(resp1.Bytes, 2) * 10
        Output1.HighCO2 = GetInteger(resp1.Bytes, 4) * 10 + Output1.LowCO2
        ' Pulse times are stored in half units, so they are halved here and doubled again by
        ' Save_Output.
        Output1.PulsePeriod = GetInteger(resp1.Bytes, 12) / 2
        If Output1.Kind = OutputConfig.OutputType.PWM Then 'read pwm parameters
            Output1.LongPulse = GetInteger(resp1.Bytes, 8) / 2
            Output1.ShortPulse = GetInteger(resp1.Bytes, 10) / 2
        Else
            ' Offsets 8 and 10 hold either pulse lengths or voltages, depending on the output
            ' type. Voltages are 14-bit fractions of 5 V: raw 16383 is 5 V and raw 8192 is about
            ' 2.5 V.
            Output1.LowVoltage = GetInteger(resp1.Bytes, 10) / 16383 * 5     'read analog parameters
            Output1.HighVoltage = GetInteger(resp1.Bytes, 8) / 16383 * 5
        End If
        ' The Output2 block at &H60 uses offsets 0 (low CO2), 2 (span), 6 (high voltage) and 8
        ' (low voltage), matching the writes in Save_Output.
        Output2.LowCO2 = GetInteger(resp2.Bytes, 0) * 10
        Output2.HighCO2 = GetInteger(resp2.Bytes, 2) * 10 + Output2.LowCO2
        Output2.HighVoltage = GetInteger(resp2.Bytes, 6) / 16383 * 5
        Output2.LowVoltage = GetInteger(resp2.Bytes, 8) / 16383 * 5
    End Sub
    ''' <summary>
    ''' Saves the Output configuration input
    ''' </summary>
    ''' <param name="oOutputConfig">The Selected Objects Output Config</param>
    ''' <param name="Output">Output to be changed</param>
    Public Sub Save_Output(ByVal oOutputConfig As OutputConfig, ByVal Output As Integer)
        ' And binds tighter than Or, so the pulse checks apply only to output 1. The CO2 order
        ' check and the 0-5 V voltage checks apply to any output. On failure nothing is written.
        If Output = 1 And (oOutputConfig.PulsePeriod < 0 Or oOutputConfig.LongPulse < 0 Or
           oOutputConfig.ShortPulse < 0 Or oOutputConfig.ShortPulse > oOutputConfig.LongPulse Or
           oOutputConfig.PulsePeriod < oOutputConfig.LongPulse) Or
           oOutputConfig.HighCO2 < oOutputConfig.LowCO2 Or
           oOutputConfig.HighVoltage > 5 Or
           oOutputConfig.HighVoltage < 0 Or
           oOutputConfig.LowVoltage > 5 Or
           oOutputConfig.LowVoltage < 0 Then
            Dim eventargs As New TaskErrorEventArgs("Save_Output", TaskErrorEventArgs.TaskErrorEnum.OutOfRange)
            FailedEventRaiser(Me, eventargs)
        Else
            Dim tempdata(1) As Byte
            Dim SamplePoint As UInt16
            Dim HighV As UInt16
            Dim pulseperiod(), LowCO2(), HighCO2(), longP(), shortP() As Byte
            ' Digital outputs and zero voltages get fixed values: 0 for low and full scale 16383
            ' for high. For example, 2.5 V gives 8191.5, which CType rounds to even, giving 8192.
            If oOutputConfig.LowVoltage = 0 Or oOutputConfig.Kind = OutputConfig.OutputType.Digital Then SamplePoint = 0 Else SamplePoint = CType(oOutputConfig.LowVoltage / 5 * 16383, UInt16)
            If oOutputConfig.HighVoltage = 0 Or oOutputConfig.Kind = OutputConfig.OutputType.Digital Then HighV = 1 * 16383 Else HighV = CType(oOutputConfig.HighVoltage / 5 * 16383, UInt16)
            ' A PulsePeriod of 10 is sent as 20 = {&H00, &H14}, high byte first.
            tempdata = BitConverter.GetBytes(CType(oOutputConfig.PulsePeriod * 2, UInt16))
            pulseperiod = {tempdata(1), tempdata(0)}
            tempdata = BitConverter.GetBytes(CType(oOutputConfig.LowCO2 / 10, Short))
            LowCO2 = {tempdata(1), tempdata(0)}
            ' The high limit is sent as a span in 10 ppm units. LowCO2 400 and HighCO2 2000 are
            ' sent as 40 and 160.
            tempdata = BitConverter.GetBytes(CType((oOutputConfig.HighCO2 - oOutputConfig.LowCO2) / 10, Short))
            HighCO2 = {tempdata(1), tempdata(0)}
            ' For PWM, the same two 16-bit slots carry the short and long pulse lengths instead of
            ' the voltages computed above.
            If oOutputConfig.Kind = OutputConfig.OutputType.PWM Then 'PWM
                SamplePoint = CType(oOutputConfig.ShortPulse * 2, UInt16)
                HighV = CType(oOutputConfig.LongPulse * 2, UInt16)
            End If
            tempdata = BitConverter.GetBytes(SamplePoint)
            shortP = {tempdata(1), tempdata(0)}
            tempdata = BitConverter.GetBytes(HighV)
            longP = {tempdata(1), tempdata(0)}
            ' Output values other than 1 or 2 pass validation, send nothing and still raise
            ' completion.
            Select Case Output
                Case 1
                    ' Addresses are the &H50 block plus the offsets Update_Outputs decodes: 2 low
                    ' CO2, 4 span, 8 long/high, 10 short/low, 12 pulse period.
                    TheBridge.SendData(&H52, ComLibrary.CommonInterface.Location.EEPROM, LowCO2)
                    TheBridge.SendData(&H54, ComLibrary.CommonInterface.Location.EEPROM, HighCO2)
                    If oOutputConfig.Kind = OutputConfig.OutputType.Digital Then SetBit(7, 0, False) Else SetBit(7, 0, True)
                    TheBridge.SendData(&H5A, ComLibrary.CommonInterface.Location.EEPROM, shortP)
                    TheBridge.SendData(&H58, ComLibrary.CommonInterface.Location.EEPROM, longP)
                    TheBridge.SendData(&H5C, ComLibrary.CommonInterface.Location.EEPROM, pulseperiod)
                ' Output 2 has no pulse period register.
                Case 2
                    If oOutputConfig.Kind = OutputConfig.OutputType.Digital Then SetBit(7, 1, False) Else SetBit(7, 1, True)
                    TheBridge.SendData(&H60, ComLibrary.CommonInterface.Location.EEPROM, LowCO2)
                    TheBridge.SendData(&H62, ComLibrary.CommonInterface.Location.EEPROM, HighCO2)
                    TheBridge.SendData(&H68, ComLibrary.CommonInterface.Location.EEPROM, shortP)
                    TheBridge.SendData(&H66, ComLibrary.CommonInterface.Location.EEPROM, longP)
            End Select
            Dim eventargs As New TaskCompleteEventArgs("Save_Output")
            CompleteEventRaiser(Me, eventargs)
        End If
    End Sub
End Class
