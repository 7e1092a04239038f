' IK30 reads and writes a sensor's settings through the CommonInterface bridge it receives,
' keeping the decoded values in public fields. Poll reads EEPROM byte 62, an EEPROM block at 64
' and RAM byte 20, and derives the fraction flags and ABC timing from them. It then calls
' Update_Outputs, which fills the four OutputConfig fields from the blocks at 80, 96 and 112 and
' from EEPROM byte 7. The save methods write 16-bit values high byte first to the addresses that
' Poll and Update_Outputs read. Every read here retries without limit until the bridge reports
' Success.
Imports ComLibrary
Imports System.Text

Public Class IK30
    Inherits SensorWorker


    Public StaticFracValue As Byte
    Public DynamicFrac As Boolean
    Public Frac As Boolean
    ''' <summary>
    ''' Taken from RAM byte 20 during Poll.
    ''' </summary>
    Public CurrentFrac As Byte
    ''' <summary>
    ''' This is the copy of EEPROM byte 62. If bit value 4 is clear, Frac is True, and if bit value
    ''' 8 is clear, DynamicFrac is True.
    ''' </summary>
    Public MeterControl As Byte
    Public Output1 As OutputConfig
    Public Output2 As OutputConfig
    Public Output3 As OutputConfig
    Public Output4 As OutputConfig
    Public ABCTarget As Integer
    ''' <summary>
    ''' Poll fills this and ABCInterval from the EEPROM block at 64, read high byte first.
    ''' </summary>
    Public TimeSinceLast As Integer
    Public ABCInterval As Integer

    Public Sub New(ByRef Bridge As CommonInterface)
        MyBase.New(Bridge)
    End Sub

    ''' <summary>
    ''' Frac and DynamicFrac must still match the bits in MeterControl from the last Poll or
    ''' SaveFrac, because the bits are flipped by adding or subtracting rather than by masking.
    ''' </summary>
    Public Sub SaveFrac(ByVal iStaticFrac As Byte, ByVal iFrac As Boolean, ByVal iDynFrac As Boolean)
        ' A True flag means the bit is clear, so adding 4 sets it. For example, MeterControl 0
        ' with Frac True and iFrac False becomes 4.
        If Frac <> iFrac Then
            If Frac Then
                MeterControl = MeterControl + 4
            Else
                MeterControl = MeterControl - 4
            End If
            Frac = iFrac
        End If
        If DynamicFrac <> iDynFrac Then
            If DynamicFrac Then
                MeterControl = MeterControl + 8
            Else
                MeterControl = MeterControl - 8
            End If
            DynamicFrac = iDynFrac
        End If
        TheBridge.SendData(62, CommonInterface.Location.EEPROM, New Byte() {MeterControl})
        ' Poll reads this value back as byte 10 of the block at 64, which is EEPROM address 74.
        TheBridge.SendData(74, CommonInterface.Location.EEPROM, New Byte() {iStaticFrac})
    End Sub

    Public Sub SaveABC(ByVal Target As Integer, ByVal iTimeSinceLast As Integer, ByVal Interval As Integer)

        ' Frequency saving
        Dim iout() As Byte = BitConverter.GetBytes(Interval)
        ' BitConverter gives the low byte first on little-endian hosts, so swapping bytes 0 and 1
        ' sends the value high byte first. Interval 300 (&H012C) is sent as {&H01, &H2C}, and any
        ' bits above 16 are dropped.
        Dim oout(1) As Byte
        oout(0) = iout(1)
        oout(1) = iout(0)
        TheBridge.SendData(64, CommonInterface.Location.EEPROM, oout)

        iout = BitConverter.GetBytes(iTimeSinceLast)
        oout(0) = iout(1)
        oout(1) = iout(0)
        ' Address 68 is offset 4 of the block that Poll reads at 64.
        TheBridge.SendData(68, CommonInterface.Location.EEPROM, oout)

        CompleteEventRaiser(Me, New TaskCompleteEventArgs("SaveABC"))


    End Sub
    Public Overrides Sub Poll()
        MyBase.Poll()


        Dim Settings As Response = New Response(Response.ECode.NoResponse, Nothing)
        ' Each read loops until it succeeds, so an unresponsive bridge keeps Poll from returning.
        While Settings.Code <> Response.ECode.Success
            Settings = TheBridge.GetData(62, CommonInterface.Location.EEPROM, 1)
        End While


        Dim Settings2 As Response = New Response(Response.ECode.NoResponse, Nothing)
        While Settings2.Code <> Response.ECode.Success
            Settings2 = TheBridge.GetData(64, CommonInterface.Location.EEPROM, 0)
        End While


        Dim Settings3 As Response = New Response(Response.ECode.NoResponse, Nothing)
        While Settings3.Code <> Response.ECode.Success
            Settings3 = TheBridge.GetData(20, CommonInterface.Location.RAM, 1)
        End While

        MeterControl = Settings.Bytes(0)


        ' A nonzero And result converts to True.
        If MeterControl And 4 Then
            Frac = False
        Else
            Frac = True
        End If
        If MeterControl And 8 Then
            DynamicFrac = False
        Else
            DynamicFrac = True
        End If


        CurrentFrac = Settings3.Bytes(0)
        StaticFracValue = Settings2.Bytes(10)


        ABCTarget = 0
        ' Bytes 1 and 44 give 1*256+44 = 300.
        ABCInterval = (Settings2.Bytes(0) * 256) + Settings2.Bytes(1)
        TimeSinceLast = (Settings2.Bytes(4) * 256) + Settings2.Bytes(5)
        ' Update_Outputs does its own reads before this event is raised.
        Update_Outputs()
        CompleteEventRaiser(Me, New TaskCompleteEventArgs("Poll"))
    End Sub


    Public Sub Save_Output(ByVal oOutputConfig As OutputConfig, ByVal Output As Integer)
        Dim b() As Byte
        ' Output 1 spans 0 to 10 V, and every other output spans 0 to 5 V.
        Dim FullScale As Integer = If(Output = 1, 10, 5)
        ' If any check fails, only the failure event is raised and nothing is written.
        If oOutputConfig.HighCO2 < oOutputConfig.LowCO2 Or oOutputConfig.HighVoltage > FullScale Or oOutputConfig.HighVoltage < 0 Or oOutputConfig.LowVoltage > FullScale Or oOutputConfig.LowVoltage < 0 Then
            FailedEventRaiser(Me, New TaskErrorEventArgs("Save_Output", TaskErrorEventArgs.TaskErrorEnum.OutOfRange))
            Exit Sub
        End If
        Dim LV As UShort, HV As UShort, LVV() As Byte, HVV() As Byte, HCV() As Byte, LCV() As Byte
        If Output = 1 Then
            If oOutputConfig.LowVoltage = 0 Then
                LV = &H0
            Else
                ' The voltage is scaled so that full scale is 1024 counts. For example, 2.5 V on a
                ' 5 V output gives 2.5/5*1024 = 512.
                LV = (((oOutputConfig.LowVoltage) / 10 * 1024))
            End If

            If oOutputConfig.HighVoltage = 0 Then
                ' A high voltage of 0 is stored as full scale rather than as zero counts.
                HV = 1024
            Else
                HV = (((oOutputConfig.HighVoltage) / 10 * 1024))
            End If


        Else
            If oOutputConfig.LowVoltage = 0 Then
                LV = &H0
            Else
                LV = (((oOutputConfig.LowVoltage) / 5 * 1024))
            End If

            If oOutputConfig.HighVoltage = 0 Then
                HV = 1024
            Else
                HV = (((oOutputConfig.HighVoltage) / 5 * 1024))
            End If

        End If
        b = BitConverter.GetBytes(oOutputConfig.LowCO2)

        LCV = {b(1), b(0)}

        ' The high CO2 value is stored as an offset above the low value, so 400 and 2000 store
        ' 1600. Update_Outputs adds the low value back.
        b = BitConverter.GetBytes(CUShort(oOutputConfig.HighCO2 - oOutputConfig.LowCO2))
        HCV = {b(1), b(0)}

        b = BitConverter.GetBytes(LV)
        LVV = {b(1), b(0)}

        b = BitConverter.GetBytes(HV)
        HVV = {b(1), b(0)}
        Select Case Output
            Case 2
                TheBridge.SendData(94, CommonInterface.Location.EEPROM, LCV)
                TheBridge.SendData(96, CommonInterface.Location.EEPROM, HCV)
                TheBridge.SendData(102, CommonInterface.Location.EEPROM, LVV)
                TheBridge.SendData(100, CommonInterface.Location.EEPROM, HVV)

                ' Bit 1 of EEPROM byte 7 is the bit that Update_Outputs reads for Output2's kind.
                ' In that read, set means Analog.
                If oOutputConfig.Kind = OutputConfig.OutputType.Digital Then
                    SetBit(7, 1, False)

                Else
                    SetBit(7, 1, True)


                End If

            Case 1
                TheBridge.SendData(82, CommonInterface.Location.EEPROM, LCV)
                TheBridge.SendData(84, CommonInterface.Location.EEPROM, HCV)
                TheBridge.SendData(90, CommonInterface.Location.EEPROM, LVV)
                TheBridge.SendData(88, CommonInterface.Location.EEPROM, HVV)

                If oOutputConfig.Kind = OutputConfig.OutputType.Digital Then
                    SetBit(7, 0, False)
                Else
                    SetBit(7, 0, True)
                End If


            ' Outputs 3 and 4 write only their CO2 pair, with no voltage or kind.
            Case 3
                TheBridge.SendData(108, CommonInterface.Location.EEPROM, HCV)
                TheBridge.SendData(106, CommonInterface.Location.EEPROM, LCV)


            Case 4
                TheBridge.SendData(120, CommonInterface.Location.EEPROM, HCV)
                TheBridge.SendData(118, CommonInterface.Location.EEPROM, LCV)


        End Select


        ' This event is raised for any Output number, including numbers outside 1 to 4, where
        ' nothing is written.
        CompleteEventRaiser(Me, New TaskCompleteEventArgs("Save_Output"))


    End Sub
    Public Sub Update_Outputs()



        ' Offsets in these blocks match the write addresses. For example, alloutput offset 2 is
        ' 82, output2 offset 4 is 100, and output34 offset 6 is 118.
        Dim alloutput As Response = New Response(Response.ECode.NoResponse, Nothing)
        While alloutput.Code <> Response.ECode.Success
            alloutput = TheBridge.GetData(80, CommonInterface.Location.EEPROM, 0)
        End While
        Dim output2 As Response = New Response(Response.ECode.NoResponse, Nothing)
        While output2.Code <> Response.ECode.Success
            output2 = TheBridge.GetData(96, CommonInterface.Location.EEPROM, 0)
        End While

        Dim output34 As Response = New Response(Response.ECode.NoResponse, Nothing)
        While output34.Code <> Response.ECode.Success
            output34 = TheBridge.GetData(112, CommonInterface.Location.EEPROM, 0)
        End While

        Dim bins As Response = New Response(Response.ECode.NoResponse, Nothing)
        While bins.Code <> Response.ECode.Success
            bins = TheBridge.GetData(7, CommonInterface.Location.EEPROM, 1)
        End While

        ' A clear bit 0 means Digital, which matches Save_Output passing False for Digital on
        ' output 1.
        If Not GetBit(bins.Bytes, 0, 0) Then Output1.Kind = OutputConfig.OutputType.Digital Else Output1.Kind = OutputConfig.OutputType.Analog


        If GetBit(bins.Bytes, 0, 1) Then Me.Output2.Kind = OutputConfig.OutputType.Analog Else Me.Output2.Kind = OutputConfig.OutputType.Digital

        Output1.LowCO2 = GetInteger(alloutput.Bytes, 2)
        Output1.HighCO2 = GetInteger(alloutput.Bytes, 4) + Output1.LowCO2
        ' This undoes Save_Output's scaling, so 512 counts reads back as 512/1024*10 = 5 V.
        Output1.LowVoltage = GetInteger(alloutput.Bytes, 10) / 1024 * 10
        Output1.HighVoltage = GetInteger(alloutput.Bytes, 8) / 1024 * 10
        Me.Output2.LowCO2 = GetInteger(alloutput.Bytes, 14)
        Me.Output2.HighCO2 = GetInteger(output2.Bytes, 0) + Me.Output2.LowCO2
        Me.Output2.HighVoltage = GetInteger(output2.Bytes, 4) / 1024 * 5
        Me.Output2.LowVoltage = GetInteger(output2.Bytes, 6) / 1024 * 5

        ' Only the CO2 values are read for Outputs 3 and 4. Their Kind and voltages keep whatever
        ' they already held.
        Output3.LowCO2 = GetInteger(output2.Bytes, 10)
        Output3.HighCO2 = GetInteger(output2.Bytes, 12) + Output3.LowCO2
        Output4.LowCO2 = GetInteger(output34.Bytes, 6)
        Output4.HighCO2 = GetInteger(output34.Bytes, 8) + Output4.LowCO2

    End Sub
End Class
