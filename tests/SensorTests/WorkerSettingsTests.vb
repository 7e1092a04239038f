Imports ComLibrary.CommonInterface.Location
Imports Kind = SensorInterfaceLibrary.OutputConfig.OutputType

''' <summary>Each worker's settings: what its setters write comes back through Poll.</summary>
Public Class WorkerSettingsTests

    Private Shared Function Output(ByVal type As Kind, ByVal low As Integer, ByVal high As Integer, Optional ByVal lowVolts As Double = 0, Optional ByVal highVolts As Double = 0) As OutputConfig
        ' Only the kind, the CO2 limits and the voltages are set, and the voltages default to 0.
        ' Output(0, 700, 900) is therefore kind 0 at 0 to 0 V.
        Return New OutputConfig With {.Kind = type, .LowCO2 = low, .HighCO2 = high, .LowVoltage = lowVolts, .HighVoltage = highVolts}
    End Function

    <Fact>
    Public Sub K22_PollReadsCO2()
        ' This is the only test here that uses the bridge path. The 450 is the CO2 value the K22LO
        ' image yields.
        Using line As New SensorLine("K22LO", bridge:=True)
            Dim worker As New IK22(line.Transport)
            worker.Poll()
            Assert.Equal(450, worker.CO2)
        End Using
    End Sub

    <Fact>
    Public Sub K22PWM_SaveFracAndSaveABC_ComeBackAfterPoll()
        Using line As New SensorLine("K22PWM")
            Dim worker As New IK22PWM(line.Transport)
            Dim events As New Events(worker)
            worker.Poll()
            ' The values read from the image, in order: Frac, DynamicFrac, StaticFracValue,
            ' CurrentFrac, ABCInterval and TimeSinceLast.
            Assert.Equal("False,True,100,40,300,24", Events.Join(worker.Frac, worker.DynamicFrac, worker.StaticFracValue, worker.CurrentFrac, worker.ABCInterval, worker.TimeSinceLast))
            worker.SaveFrac(77, True, False)
            worker.SaveABC(0, 12, 250)
            worker.Poll()
            ' CurrentFrac is not checked after the saves. SaveFrac(77, True, False) comes back as
            ' Frac True, DynamicFrac False and StaticFracValue 77. SaveABC(0, 12, 250) comes back
            ' as ABCInterval 250 and TimeSinceLast 12.
            Assert.Equal("True,False,77,250,12", Events.Join(worker.Frac, worker.DynamicFrac, worker.StaticFracValue, worker.ABCInterval, worker.TimeSinceLast))
            ' SaveFrac adds no entry to Completed; only Poll, SaveABC and Poll appear, in that
            ' order.
            Assert.Equal(New String() {"Poll", "SaveABC", "Poll"}, events.Completed)
        End Using
    End Sub

    <Fact>
    Public Sub K30_SettingsAndOutputs_ComeBackAfterPoll_AndAnOutOfRangeOutputWritesNothing()
        Using line As New SensorLine("K30")
            Dim worker As New IK30(line.Transport)
            Dim events As New Events(worker)
            worker.Poll()
            Assert.Equal("False,True,100,50,300,24", Events.Join(worker.Frac, worker.DynamicFrac, worker.StaticFracValue, worker.CurrentFrac, worker.ABCInterval, worker.TimeSinceLast))
            ' Output 1 starts as analog 400 to 2000 at 0 to 10 V, and output 2 as 300 to 2300 at 0
            ' to 5 V.
            Assert.Equal(Output(Kind.Analog, 400, 2000, 0, 10), worker.Output1)
            Assert.Equal(Output(Kind.Analog, 300, 2300, 0, 5), worker.Output2)

            ' Saved twice before a Poll, the same setting stays as it is.
            worker.SaveFrac(60, True, False)
            worker.SaveFrac(60, True, False)
            worker.SaveABC(0, 12, 250)
            ' Output 1 scales 0-10 V, output 2 0-5 V, onto 0-1024.
            worker.Save_Output(Output(Kind.Digital, 500, 1500, 2.5, 7.5), 1)
            worker.Save_Output(Output(Kind.Analog, 600, 1600, 1.25, 3.75), 2)
            ' Outputs 3 and 4 are given kind 0 and no voltages, and only their CO2 limits are
            ' checked afterwards.
            worker.Save_Output(Output(0, 700, 900), 3)
            worker.Save_Output(Output(0, 1100, 1300), 4)
            worker.Poll()
            Assert.Equal("True,False,60,250,12", Events.Join(worker.Frac, worker.DynamicFrac, worker.StaticFracValue, worker.ABCInterval, worker.TimeSinceLast))
            Assert.Equal(Output(Kind.Digital, 500, 1500, 2.5, 7.5), worker.Output1)
            Assert.Equal(Output(Kind.Analog, 600, 1600, 1.25, 3.75), worker.Output2)
            Assert.Equal({700, 900, 1100, 1300}, {worker.Output3.LowCO2, worker.Output3.HighCO2, worker.Output4.LowCO2, worker.Output4.HighCO2})

            ' These bytes are captured before the failing save so the comparison after it shows
            ' that nothing there changed.
            Dim before As Byte() = line.Read(80, EEPROM, 0)
            ' 11 V lies outside output 1's 0 to 10 V scale. Single also proves that no earlier
            ' call in this test raised a failure.
            worker.Save_Output(Output(Kind.Analog, 500, 1500, 0, 11), 1)
            Assert.Equal(TaskErrorEventArgs.TaskErrorEnum.OutOfRange, events.Failed.Single().TaskError)
            Assert.Equal(before, line.Read(80, EEPROM, 0))
        End Using
    End Sub

    <Fact>
    Public Sub K33ICB_SettingsAndEachOutputKind_ComeBackAfterPoll()
        Using line As New SensorLine("K33ICB")
            Dim worker As New IK33ICB(line.Transport)
            Dim events As New Events(worker)
            worker.Poll()
            ' This worker also reports CO2, and it has four ABC values rather than an interval and
            ' TimeSinceLast.
            Assert.Equal("420,True,False,80,30,180,100,10,40", Events.Join(worker.CO2, worker.Frac, worker.DynamicFrac, worker.StaticFracValue, worker.CurrentFrac, worker.ABCInterval, worker.ABCLimit, worker.ABCTime, worker.ABCSample))
            Assert.Equal(New OutputConfig With {.Kind = Kind.PWM, .LowCO2 = 400, .HighCO2 = 2000, .LongPulse = 8, .ShortPulse = 2, .PulsePeriod = 10}, worker.Output1)

            worker.SaveFrac(70, False, True)
            ' The four arguments come back as ABCSample 45, ABCTime 12, ABCInterval 200 and
            ' ABCLimit 150.
            worker.SaveABC(45, 12, 200, 150)
            worker.Save_Output(Output(Kind.Analog, 0, 1500, 0.5, 2.5), 2)
            worker.Poll()
            Assert.Equal("False,True,70,200,150,12,45", Events.Join(worker.Frac, worker.DynamicFrac, worker.StaticFracValue, worker.ABCInterval, worker.ABCLimit, worker.ABCTime, worker.ABCSample))
            Assert.Equal(Kind.Analog, worker.Output2.Kind)
            Assert.Equal(1500, worker.Output2.HighCO2)
            ' Voltages are compared to 3 decimal places, so a small difference after the round
            ' trip still passes.
            Assert.Equal(2.5, worker.Output2.HighVoltage, 3)
            Assert.Equal(0.5, worker.Output2.LowVoltage, 3)

            worker.Save_Output(New OutputConfig With {.Kind = Kind.PWM, .LowCO2 = 500, .HighCO2 = 1500, .PulsePeriod = 20, .LongPulse = 6, .ShortPulse = 1.5}, 1)
            ' Update_Outputs is used instead of Poll to refresh Output1 after the save.
            worker.Update_Outputs()
            Assert.Equal(New OutputConfig With {.Kind = Kind.PWM, .LowCO2 = 500, .HighCO2 = 1500, .PulsePeriod = 20, .LongPulse = 6, .ShortPulse = 1.5}, worker.Output1)
            ' A digital output takes 0 and full scale for its voltages.
            worker.Save_Output(Output(Kind.Digital, 600, 900, 1, 2), 1)
            worker.Update_Outputs()
            Assert.Equal(Kind.Digital, worker.Output1.Kind)
            ' Asked for 1 to 2 V, the digital output comes back as 0 and 5 V.
            Assert.Equal({0.0, 5.0}, {worker.Output1.LowVoltage, worker.Output1.HighVoltage})

            Dim before As Byte() = line.Read(&H50, EEPROM, 0)
            ' Both this PWM config (long pulse 2, short pulse 3) and 6 V on output 2 are expected
            ' to fail. Both failures are counted, and the bytes read afterwards are unchanged.
            worker.Save_Output(New OutputConfig With {.Kind = Kind.PWM, .LowCO2 = 500, .HighCO2 = 1500, .PulsePeriod = 20, .LongPulse = 2, .ShortPulse = 3}, 1)
            worker.Save_Output(Output(Kind.Analog, 0, 1500, 0, 6), 2)
            Assert.Equal(2, events.Failed.Count)
            Assert.Equal(before, line.Read(&H50, EEPROM, 0))
        End Using
    End Sub

    <Fact>
    Public Sub ESense_SettingsAndFiveOutputs_ComeBackAfterPoll()
        Using line As New SensorLine("eSense")
            Dim worker As New IeSense(line.Transport)
            Dim events As New Events(worker)
            worker.Poll()
            ' The image starts with both Frac flags True, a static value of 90 and ABCInterval
            ' 200.
            Assert.Equal("True,True,90,60,200,48", Events.Join(worker.Frac, worker.DynamicFrac, worker.StaticFracValue, worker.CurrentFrac, worker.ABCInterval, worker.TimeSinceLast))
            Assert.Equal({400, 2000, 800, 1000, 1000, 1500, 1200, 1500, 600, 1500}, {worker.Output1.LowCO2, worker.Output1.HighCO2, worker.Output2.LowCO2, worker.Output2.HighCO2,
                worker.Output3.LowCO2, worker.Output3.HighCO2, worker.Output4.LowCO2, worker.Output4.HighCO2, worker.Output5.LowCO2, worker.Output5.HighCO2})
            Assert.Equal(120, worker.Output2.MutePeriod)
            Assert.False(worker.Output3.Inversed)

            worker.SaveFrac(33, False, False)
            worker.SaveABC(0, 6, 150)
            worker.Save_Output(Output(Kind.Digital, 500, 1500, 0, 5), 1)
            worker.Save_Output(New OutputConfig With {.Kind = Kind.Digital, .LowCO2 = 600, .HighCO2 = 900, .MutePeriod = 300}, 2)
            ' Outputs 3 and 4 set no Kind and no voltages, only their limits and Inversed.
            worker.Save_Output(New OutputConfig With {.LowCO2 = 1000, .HighCO2 = 1400, .Inversed = True}, 3)
            worker.Save_Output(New OutputConfig With {.LowCO2 = 1200, .HighCO2 = 1800, .Inversed = False}, 4)
            worker.Save_Output(Output(0, 700, 1600), 5)
            worker.Poll()
            Assert.Equal("False,False,33,150,6", Events.Join(worker.Frac, worker.DynamicFrac, worker.StaticFracValue, worker.ABCInterval, worker.TimeSinceLast))
            Assert.Equal({500, 1500, 600, 900, 1000, 1400, 1200, 1800, 700, 1600}, {worker.Output1.LowCO2, worker.Output1.HighCO2, worker.Output2.LowCO2, worker.Output2.HighCO2,
                worker.Output3.LowCO2, worker.Output3.HighCO2, worker.Output4.LowCO2, worker.Output4.HighCO2, worker.Output5.LowCO2, worker.Output5.HighCO2})
            Assert.Equal(5.0, worker.Output1.HighVoltage, 3)
            Assert.Equal(300, worker.Output2.MutePeriod)
            ' The output kinds and relay inversion go to EEPROM bytes 7 and 6; Poll reads RAM's.
            Assert.Equal(New Byte() {&H8, &H0}, line.Read(6, EEPROM, 2))
            ' Writing 08 01 straight into RAM 6 and 7, past the worker, changes what
            ' Update_Outputs reads: afterwards Output3 is inversed and Output4 is not.
            line.Transport.SendData(6, RAM, New Byte() {&H8, &H1})
            worker.Save_Output(Output(Kind.Analog, 400, 1800, 0, 10), 1)
            worker.Update_Outputs()
            Assert.True(worker.Output3.Inversed)
            Assert.False(worker.Output4.Inversed)
            Assert.Equal(Kind.Analog, worker.Output1.Kind)
            Assert.Equal(1800, worker.Output1.HighCO2)
            ' After output 1 is saved again, EEPROM 6 and 7 hold the 08 01 placed in RAM and no
            ' longer 08 00.
            Assert.Equal(New Byte() {&H8, &H1}, line.Read(6, EEPROM, 2))

            ' Unlike the earlier tests, this one compares RAM and not EEPROM.
            Dim before As Byte() = line.Read(128, RAM, 0)
            ' A mute period of 20000 is rejected as OutOfRange. Single proves it is the first
            ' failure in this test.
            worker.Save_Output(New OutputConfig With {.LowCO2 = 600, .HighCO2 = 900, .MutePeriod = 20000}, 2)
            Assert.Equal(TaskErrorEventArgs.TaskErrorEnum.OutOfRange, events.Failed.Single().TaskError)
            Assert.Equal(before, line.Read(128, RAM, 0))
        End Using
    End Sub
End Class
