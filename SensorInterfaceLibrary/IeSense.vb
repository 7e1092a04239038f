''' <summary>
''' Reads and writes a sensor's meter control, fraction, ABC settings and five output configurations
''' in device RAM through the bridge. Poll reads meter control, the ABC block and the current
''' fraction at the same addresses IK22PWM uses, then calls Update_Outputs. Update_Outputs reads
''' blocks at 80, 96, 112, 128 and the flag block at 0, and rebuilds Output1 to Output5 from them.
''' Save_Output checks one OutputConfig, scales its voltages and CO2 range against &amp;H3FFF, and
''' writes them to the addresses Update_Outputs decodes. It also sets analog and relay-inverse bits
''' in bytes 7 and 6 of the flag block.
''' </summary>
Public Class IeSense
    Inherits SensorWorker

    Public StaticFracValue As Byte
    Public DynamicFrac As Boolean
    Public Frac As Boolean
    Public CurrentFrac As Byte

    Public MeterControl As Byte 'Stores the global meter control.

    Public Output1 As OutputConfig
    Public Output2 As OutputConfig
    Public Output3 As OutputConfig
    Public Output4 As OutputConfig
    Public Output5 As OutputConfig

    Public ABCTarget As Integer
    Public TimeSinceLast As Integer
    Public ABCInterval As Integer

    Public Sub New(ByRef Bridge As ComLibrary.CommonInterface)
        MyBase.New(Bridge)
    End Sub

    Public Sub SaveFrac(ByVal iStaticFrac As Byte, ByVal iFrac As Boolean, ByVal iDynFrac As Boolean)
        ' Uses the same bit rule as IK22PWM: a set bit 4 or 8 means off, so turning a flag off
        ' adds its bit and turning it on subtracts it. The fields must therefore hold the last
        ' polled state.
        If Not Frac = iFrac Then
            If Frac Then
                MeterControl += 4
            Else
                MeterControl -= 4
            End If
            Frac = iFrac
        End If
        If Not DynamicFrac = iDynFrac Then
            If DynamicFrac Then
                MeterControl += 8
            Else
                MeterControl -= 8
            End If
            DynamicFrac = iDynFrac
        End If

        Dim Data() As Byte = New Byte() {MeterControl}
        TheBridge.SendData(62, ComLibrary.CommonInterface.Location.RAM, Data)
        Data = New Byte() {iStaticFrac}
        TheBridge.SendData(74, ComLibrary.CommonInterface.Location.RAM, Data)


    End Sub


    Public Sub SaveABC(ByVal Target As Integer, ByVal iTimeSinceLast As Integer, ByVal Interval As Integer)

        ' Sends the low two bytes high byte first. On a little-endian machine, Interval 1000
        ' (&H03E8) is sent as {&H03, &HE8}.
        Dim TempData() As Byte = BitConverter.GetBytes(Interval)
        Dim Data(1) As Byte
        Data(0) = TempData(1)
        Data(1) = TempData(0)
        TheBridge.SendData(64, ComLibrary.CommonInterface.Location.RAM, Data)

        TempData = BitConverter.GetBytes(iTimeSinceLast)
        Data(0) = TempData(1)
        Data(1) = TempData(0)
        TheBridge.SendData(68, ComLibrary.CommonInterface.Location.RAM, Data)

        Dim Args As New TaskCompleteEventArgs("SaveABC")
        CompleteEventRaiser(Me, Args)
    End Sub


    Public Overrides Sub Poll()
        MyBase.Poll()
        Dim MeterControl As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        ' Retries are unbounded, so Poll does not return until every read succeeds.
        Do Until MeterControl.Code = ComLibrary.Response.ECode.Success
            MeterControl = TheBridge.GetData(62, ComLibrary.CommonInterface.Location.RAM, 1) 'Read Meter control
        Loop

        Dim ABC As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until ABC.Code = ComLibrary.Response.ECode.Success
            ABC = TheBridge.GetData(64, ComLibrary.CommonInterface.Location.RAM, 0) 'Read ABC config
        Loop

        Dim FracRes As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until FracRes.Code = ComLibrary.Response.ECode.Success
            FracRes = TheBridge.GetData(20, ComLibrary.CommonInterface.Location.RAM, 1) 'Read current fraction
        Loop

        'Poll Meter Control
        Me.MeterControl = MeterControl.Bytes(0)
        If (Me.MeterControl And 4) <> 0 Then Me.Frac = False Else Me.Frac = True
        If (Me.MeterControl And 8) <> 0 Then Me.DynamicFrac = False Else Me.DynamicFrac = True

        'Poll Current Fraction
        Me.CurrentFrac = FracRes.Bytes(0)
        ' Offset 10 of the block at 64 is address 74, where SaveFrac writes the static fraction.
        Me.StaticFracValue = ABC.Bytes(10)

        'Read ABC config
        Me.ABCTarget = 0
        Me.ABCInterval = (ABC.Bytes(0) * 256) + ABC.Bytes(1)
        ' Offsets 4 and 5 are address 68, where SaveABC writes the time since last, high byte
        ' first.
        Me.TimeSinceLast = (ABC.Bytes(4) * 256) + ABC.Bytes(5)

        'Read all outputs
        Update_Outputs()

        Dim Args As New TaskCompleteEventArgs("Poll")
        CompleteEventRaiser(Me, Args)
    End Sub
    Sub Save_Output(ByVal oOutputConfig As OutputConfig, ByVal Output As Integer)
        ' And binds tighter than Or, so the mute period range of 0 to 10000 is checked only for
        ' output 2. The CO2 order and the 0 to 10 V voltage limits are checked for every output. A
        ' failure raises OutOfRange and writes nothing.
        If (Output = 2) And ((oOutputConfig.MutePeriod < 0) Or (oOutputConfig.MutePeriod > 10000)) Or (oOutputConfig.HighCO2 < oOutputConfig.LowCO2) Or (oOutputConfig.HighVoltage > 10) Or (oOutputConfig.HighVoltage < 0) Or (oOutputConfig.LowVoltage > 10) Or (oOutputConfig.LowVoltage < 0) Then
            Dim Arge As New TaskErrorEventArgs("Save_Output", TaskErrorEventArgs.TaskErrorEnum.OutOfRange)
            FailedEventRaiser(Me, Arge)
            Exit Sub
        End If
        Dim TempByte() As Byte = New Byte(1) {}
        Dim Volt0, Volt10 As UInt16
        Dim CO0(), CMute(), TempCOAmp() As Byte
        'Values for voltage DAC
        If oOutputConfig.LowVoltage = 0 Then
            Volt0 = 0
        Else
            ' Scales 0 to 10 V onto 0 to &H3FFF. For example, 2 V gives 3276.6, which is rounded
            ' to 3277 when stored in the UInt16.
            Volt0 = oOutputConfig.LowVoltage / 10 * &H3FFF
        End If

        If oOutputConfig.HighVoltage = 0 Then
            ' A high voltage of 0 is treated as full scale, the same as 10 V.
            Volt10 = &H3FFF
        Else
            Volt10 = oOutputConfig.HighVoltage / 10 * &H3FFF
        End If

        'Convert mute period
        TempByte = BitConverter.GetBytes(oOutputConfig.MutePeriod)
        ' Sends the low two bytes high byte first, matching how Update_Outputs reads the mute
        ' period back.
        CMute = New Byte() {TempByte(1), TempByte(0)}
        'Values for CO2 DAC
        TempByte = BitConverter.GetBytes(oOutputConfig.LowCO2)
        CO0 = New Byte() {TempByte(1), TempByte(0)}

        TempCOAmp = New Byte(1) {}
        ' Analog outputs keep the two zero bytes created above. Output 1 is the exception: in its
        ' Case it replaces them with HighCO2 itself.
        If oOutputConfig.Kind = OutputConfig.OutputType.Analog Then
        Else
            ' The digital span is the CO2 range scaled by &H3FFF / Volt10, so Update_Outputs
            ' recovers HighCO2 as Span * Volt10 / 16383 + LowCO2. For example, LowCO2 400, HighCO2
            ' 2000 and HighVoltage 5 give Volt10 8192 and a span of 1600 * 16383 / 8192 = 3199.8,
            ' sent as 3200. If the device holds the same Volt10, that reads back as about 2000.1.
            ' Volt10 here always comes from HighVoltage, for every output.
            TempByte = BitConverter.GetBytes(CUShort(((oOutputConfig.HighCO2 - oOutputConfig.LowCO2) * (&H3FFF)) / Volt10))
            TempCOAmp = New Byte() {TempByte(1), TempByte(0)}
        End If

        'Convert voltage DAC 0v
        TempByte = BitConverter.GetBytes(Volt0)
        Dim TempVoltage0() As Byte = New Byte() {TempByte(1), TempByte(0)}

        'Convert voltage DAC 10v
        TempByte = BitConverter.GetBytes(Volt10)
        Dim TempVoltage10() As Byte = New Byte() {TempByte(1), TempByte(0)}

        ' Each case writes to the addresses Update_Outputs reads for that output. Only output 1
        ' writes the voltage registers (90 low, 88 high), and output 5 sets no flag bit. Any other
        ' output number writes nothing but still raises the completion event.
        Select Case Output
            Case 2
                TheBridge.SendData(94, ComLibrary.CommonInterface.Location.RAM, CO0)
                TheBridge.SendData(96, ComLibrary.CommonInterface.Location.RAM, TempCOAmp)
                TheBridge.SendData(140, ComLibrary.CommonInterface.Location.RAM, CMute)

                ' This flag is read back from byte 7, bit 1 of the block at address 0 in
                ' Update_Outputs.
                If oOutputConfig.Kind = OutputConfig.OutputType.Analog Then
                    SetBit(7, 1, True) '1 is analog enabled - 0 digital
                Else
                    SetBit(7, 1, False)
                End If
            Case 1
                If oOutputConfig.Kind = OutputConfig.OutputType.Analog Then
                    ' For an analog output 1, HighCO2 itself is stored at 84 instead of a span.
                    ' Update_Outputs reads it back directly when bit 0 of byte 7 is set.
                    TempByte = BitConverter.GetBytes(CUShort(oOutputConfig.HighCO2))
                    TempCOAmp = New Byte() {TempByte(1), TempByte(0)}
                    SetBit(7, 0, True)
                Else
                    SetBit(7, 0, False)
                End If
                TheBridge.SendData(82, ComLibrary.CommonInterface.Location.RAM, CO0)
                TheBridge.SendData(84, ComLibrary.CommonInterface.Location.RAM, TempCOAmp)

                TheBridge.SendData(90, ComLibrary.CommonInterface.Location.RAM, TempVoltage0)
                TheBridge.SendData(88, ComLibrary.CommonInterface.Location.RAM, TempVoltage10)
            Case 3
                TheBridge.SendData(108, ComLibrary.CommonInterface.Location.RAM, TempCOAmp)
                TheBridge.SendData(106, ComLibrary.CommonInterface.Location.RAM, CO0)
                ' The relay bit holds the negation of Inversed, and Update_Outputs negates it
                ' again when reading, so the flag round-trips.
                SetBit(6, 2, Not oOutputConfig.Inversed) 'Inverse is a 0
            Case 4
                TheBridge.SendData(120, ComLibrary.CommonInterface.Location.RAM, TempCOAmp)
                TheBridge.SendData(118, ComLibrary.CommonInterface.Location.RAM, CO0)
                SetBit(6, 3, Not oOutputConfig.Inversed) 'Inverse is a 0
            Case 5
                TheBridge.SendData(132, ComLibrary.CommonInterface.Location.RAM, TempCOAmp)
                TheBridge.SendData(130, ComLibrary.CommonInterface.Location.RAM, CO0)
        End Select

        Dim Args As New TaskCompleteEventArgs("Save_Output")
        CompleteEventRaiser(Me, Args) 'Fire Complete event

    End Sub

    ''' <summary>
    ''' Reads five RAM blocks, retrying each without limit, and rebuilds each OutputConfig from
    ''' them. Offset n of the block at 80 is address 80 + n, and likewise for the other blocks. An
    ''' exception inside the Try is swallowed, so outputs not yet assigned keep their earlier
    ''' values.
    ''' </summary>
    Sub Update_Outputs()

        Try

            Dim ImageO1 As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
            Do Until ImageO1.Code = ComLibrary.Response.ECode.Success
                ImageO1 = TheBridge.GetData(80, ComLibrary.CommonInterface.Location.RAM, 0)
            Loop

            Dim ImageO2 As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
            Do Until ImageO2.Code = ComLibrary.Response.ECode.Success
                ImageO2 = TheBridge.GetData(96, ComLibrary.CommonInterface.Location.RAM, 0)
            Loop

            Dim ImageO3 As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
            Do Until ImageO3.Code = ComLibrary.Response.ECode.Success
                ImageO3 = TheBridge.GetData(112, ComLibrary.CommonInterface.Location.RAM, 0)
            Loop

            Dim ImageO4 As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
            Do Until ImageO4.Code = ComLibrary.Response.ECode.Success
                ImageO4 = TheBridge.GetData(128, ComLibrary.CommonInterface.Location.RAM, 0)
            Loop

            Dim ImageO5 As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
            Do Until ImageO5.Code = ComLibrary.Response.ECode.Success
                ' The block at 0 holds flag bytes 6 and 7, which Save_Output sets through SetBit.
                ImageO5 = TheBridge.GetData(0, ComLibrary.CommonInterface.Location.RAM, 0)
            Loop

            'Output 1 CO2
            Output1.LowCO2 = GetInteger(ImageO1.Bytes, 2)

            ' Offsets 4 and 8 are addresses 84 and 88: the output 1 span and full-scale voltage
            ' that Save_Output writes.
            Dim Span As Integer = GetUInteger(ImageO1.Bytes, 4)
            Dim Volt10 As Integer = GetUInteger(ImageO1.Bytes, 8)

            ' Reverses the digital span scaling. For example, Span 1600 with Volt10 16383 gives
            ' LowCO2 + 1600.
            Output1.HighCO2 = (Span * Volt10) / 16383 + Output1.LowCO2

            'Read Analog or Digital
            If GetBit(ImageO5.Bytes, 7, 0) Then
                Output1.Kind = OutputConfig.OutputType.Analog
                ' An analog output 1 keeps HighCO2 itself at 84, so this replaces the span result
                ' above.
                Output1.HighCO2 = GetUInteger(ImageO1.Bytes, 4)
            Else
                Output1.Kind = OutputConfig.OutputType.Digital
            End If

            'Read Digital or Analog
            If GetBit(ImageO5.Bytes, 7, 1) Then
                Output2.Kind = OutputConfig.OutputType.Analog
            Else
                Output2.Kind = OutputConfig.OutputType.Digital
            End If

            'Read Relay Inverse
            Output4.Inversed = Not GetBit(ImageO5.Bytes, 6, 3)
            Output3.Inversed = Not GetBit(ImageO5.Bytes, 6, 2)

            'READ Output 2 Mute Period
            ' Offset 12 of the block at 128 is address 140, the output 2 mute period.
            Output2.MutePeriod = GetUInteger(ImageO4.Bytes, 12)

            'Voltage settings - Output 1
            Output1.HighVoltage = ((GetInteger(ImageO1.Bytes, 8) / 16383) * 10)
            ' Raw DAC values at 88 and 90 map back to volts as raw / 16383 * 10. For example, 8192
            ' gives about 5.0003 V.
            Output1.LowVoltage = ((GetInteger(ImageO1.Bytes, 10) / 16383) * 10)

            ' Output 2's low CO2 is at offset 14 of the block at 80, which is address 94. Its span
            ' at 96 and full-scale voltage at 100 come from the next block.
            Output2.LowCO2 = GetInteger(ImageO1.Bytes, 14)
            Volt10 = GetUInteger(ImageO2.Bytes, 4)
            Span = GetUInteger(ImageO2.Bytes, 0)
            Output2.HighCO2 = (Span * Volt10) / 16383 + Output2.LowCO2

            ' Outputs 3 to 5 follow the same pattern, with low CO2, span and full-scale voltage at
            ' 106/108/112, 118/120/124 and 130/132/136.
            Output3.LowCO2 = GetInteger(ImageO2.Bytes, 10)
            Span = GetUInteger(ImageO2.Bytes, 12)
            Volt10 = GetUInteger(ImageO3.Bytes, 0)
            Output3.HighCO2 = (Span * Volt10) / 16383 + Output3.LowCO2

            Output4.LowCO2 = GetInteger(ImageO3.Bytes, 6)
            Span = GetUInteger(ImageO3.Bytes, 8)
            Volt10 = GetUInteger(ImageO3.Bytes, 12)
            Output4.HighCO2 = (Span * Volt10) / 16383 + Output4.LowCO2

            Output5.LowCO2 = GetInteger(ImageO4.Bytes, 2)
            Span = GetUInteger(ImageO4.Bytes, 4)
            Volt10 = GetUInteger(ImageO4.Bytes, 8)
            Output5.HighCO2 = (Span * Volt10) / 16383 + Output5.LowCO2
        Catch ex As Exception
        End Try

    End Sub

End Class
