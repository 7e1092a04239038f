Imports System.IO
Imports System.Reflection
Imports ComLibrary.CommonInterface.Location
Imports Shape = SensorInterfaceLibrary.LEDOutput.Shape
Imports Input = SensorInterfaceLibrary.LEDOutput.Input

Public Class K33Tests
    ' The K33 clock counts seconds from here; the image's log starts 0x1E1A3000 seconds later.
    Private Shared ReadOnly Base As New DateTime(2000, 1, 1, 1, 0, 0)
    Private Shared ReadOnly LogStart As Date = Base.AddSeconds(&H1E1A3000)

    ''' <summary>
    ''' Assert.Equal on these only passes if LEDOutput compares by its fields.
    ''' </summary>
    Private Shared Function LED(ByVal shape As Shape, ByVal input As Input, ByVal low As Integer, ByVal high As Integer) As LEDOutput
        Return New LEDOutput With {.GShape = shape, .SInput = input, .LowCO2 = low, .HighCO2 = high}
    End Function

    ''' <summary>
    ''' Builds a 12-byte log record: a reading (type 0) has CO2 big-endian in bytes 2–3 and the
    ''' clock in 8–11; other types have the type in byte 0 and the clock in 2–5.
    ''' </summary>
    Private Shared Function Record(ByVal type As Byte, ByVal co2 As Integer, ByVal seconds As Integer) As Byte()
        ' The clock is seconds after Base; Reverse puts BitConverter's little-endian bytes into
        ' big-endian order.
        Dim clock() As Byte = BitConverter.GetBytes(&H1E1A3000 + seconds).Reverse().ToArray()
        If type <> 0 Then Return {type, 0, clock(0), clock(1), clock(2), clock(3), 0, 0, 0, 0, 0, 0}
        Return {0, 0, CByte(co2 \ 256), CByte(co2 Mod 256), 9, &HC4, &H13, &H88, clock(0), clock(1), clock(2), clock(3)}
    End Function

    <Fact>
    Public Sub K33_SettersWriteWhereTheySay_AndPollReadsThemBack()
        Using line As New SensorLine("K33BLG")
            Dim worker As New IK33(line.Transport)
            Dim events As New Events(worker)
            worker.Poll()
            ' Events.Join joins its arguments with commas, so the string lists the polled settings
            ' in order.
            Assert.Equal("300,5,True,10,False,10,40,1000,3600,30", Events.Join(worker.ABC, worker.HeartBeat, worker.HeartEnabled, worker.PumpPeriod, worker.PumpEnabled, worker.TempLow, worker.TempHigh, worker.CO2High, worker.LogPeriod, worker.WarmupPeriod))
            Assert.Equal(LogStart.AddSeconds(7200), worker.Time)
            Assert.Equal({LED(Shape.One, Input.CO2, 400, 800), LED(Shape.Two, Input.CO2, 800, 1000), LED(Shape.Three, Input.Temp, 100, 200), LED(Shape.Four, Input.Temp, 0, 30)},
                         {worker.LEDOne, worker.LEDTwo, worker.LEDThree, worker.LEDFour})

            ' Each setter writes to the image; the second Poll below reads the values back.
            worker.SetABC(400)
            worker.SetAlarms(1200, 35, 5)
            worker.SetSleepPeriod(70000)
            worker.SetWarmUpPeriod(45)
            worker.UpdateHeart(False, 9)
            worker.UpdatePump(True, 20)
            Dim leds() As LEDOutput = {LED(Shape.Two, Input.CO2, 500, 900), LED(Shape.One, Input.CO2, 700, 1100), LED(Shape.Three, Input.CO2, 900, 1500), LED(Shape.Four, Input.Temp, 15, 35)}
            For n As Integer = 1 To 4
                worker.Save_LED(n, leds(n - 1))
            Next
            ' BLG models keep CO2 thresholds divided by 10; LED 3 goes in two writes.
            Assert.Equal(New Byte() {&H10, 0, 50, 0, 90}, line.Read(180, EEPROM, 5))
            ' From 190, LED 3's 900 and 1500 are stored as 90 and 150, then LED 4 follows with its
            ' temperature limits 15 and 35 undivided.
            Assert.Equal(New Byte() {&H20, 0, 90, 0, 150, &H31, 0, 15, 0, 35}, line.Read(190, EEPROM, 10))
            worker.TestReading()
            ' TestReading is checked through RAM byte 96, which it sets to 53.
            Assert.Equal(New Byte() {53}, line.Read(96, RAM, 1))
            worker.SyncTime()
            ' Now is taken right after SyncTime, so the clock read back must lie within a few
            ' seconds of it.
            Dim synced As Date = Now
            worker.Poll()

            Assert.Equal("400,9,False,20,True,5,35,1200,70000,45", Events.Join(worker.ABC, worker.HeartBeat, worker.HeartEnabled, worker.PumpPeriod, worker.PumpEnabled, worker.TempLow, worker.TempHigh, worker.CO2High, worker.LogPeriod, worker.WarmupPeriod))
            Assert.Equal(leds, {worker.LEDOne, worker.LEDTwo, worker.LEDThree, worker.LEDFour})
            Assert.InRange(worker.Time, synced.AddSeconds(-2), synced.AddSeconds(1))
            ' Completed has one entry per reported call; UpdateHeart, UpdatePump and TestReading
            ' add none.
            Assert.Equal(New String() {"Poll", "SetABC", "SetAlarms", "SetSleepPeriod", "SetWarmUpPeriod", "Save_LED", "Save_LED", "Save_LED", "Save_LED", "SyncTime", "Poll"}, events.Completed)

            ' A threshold too large to send fails the save.
            worker.Save_LED(1, LED(Shape.One, Input.Temp, 0, 40000))
            ' 40000 does not fit the stored threshold, so Save_LED reports OutOfRange through
            ' Failed.
            Assert.Equal("Save_LED", events.Failed.Single().Task)
            Assert.Equal(TaskErrorEventArgs.TaskErrorEnum.OutOfRange, events.Failed.Single().TaskError)
        End Using
    End Sub

    <Fact>
    Public Sub GetLogs_GivesTheImagesSessions_AndWritesItsDebugFiles()
        Using line As New SensorLine("K33BLG", bridge:=True)
            Dim worker As New IK33(line.Transport)
            Dim events As New Events(worker)
            ' GetLogs polls first, as the Completed order shows, then downloads and parses the log
            ' memory into sessions.
            worker.GetLogs(True)
            Assert.Equal(New String() {"Poll", "GetLogs"}, events.Completed)
            Assert.Equal(0, events.Updates.First())
            Assert.Equal(2, worker.Logs.Count)
            Dim first As Log = worker.Logs(0), second As Log = worker.Logs(1)
            Assert.Equal(LogStart, first.StartTime)
            Assert.Equal("00-00-81-01 - " & LogStart.ToString() & " - " & LogStart.AddSeconds(180).ToString() & " :3 data points", first.ToString())
            Assert.Equal("420,430,440", Events.Join(first.Records.Select(Function(r) r.CO2).ToArray()))
            Assert.Equal("25,25.1,25.2", Events.Join(first.Records.Select(Function(r) r.Temp).ToArray()))
            Assert.Equal("50,50.1,50.2", Events.Join(first.Records.Select(Function(r) r.RH).ToArray()))
            Assert.Equal(LogStart.AddSeconds(60), first.Records(1).Timestamp)
            ' The session after the power-up record has no start and no end record.
            Assert.Equal(LogStart.AddSeconds(3600), second.StartTime)
            Assert.Equal("500,510", Events.Join(second.Records.Select(Function(r) r.CO2).ToArray()))
            Assert.Equal(New Byte() {12}, line.Read(516, EEPROM, 1))
            Assert.Contains("Last record found", File.ReadAllText("LogDownloadDebug.txt"))
            Assert.Contains("Powerup Record Found", File.ReadAllText("LogParseDebug.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub ParseLogs_OpensSessionsAtReadingsOrStarts_AndSkipsUnknownAndShortRecords()
        Using line As New SensorLine("K33BLG")
            ' Six records from 0x210, 12 bytes apart, overwrite the image's log before the worker
            ' reads it.
            Dim records()() As Byte = {Record(0, 60, 100), Record(&H30, 0, 200), Record(&H55, 0, 0), Record(0, 61, 210), Record(&H40, 0, 300), Record(&HF0, 0, 0)}
            For i As Integer = 0 To records.Length - 1
                line.Transport.SendData(&H210 + 12 * i, EEPROM, records(i))
            Next
            Dim worker As New IK33(line.Transport)
            worker.GetLogs(True)
            ' The first reading opens a session at its own time, +100 s; the 0x30 record opens the
            ' next at +200 s, which the later reading joins; stored 60 and 61 read back as 600 and
            ' 610.
            Assert.Equal(2, worker.Logs.Count)
            Assert.Equal(LogStart.AddSeconds(100), worker.Logs(0).StartTime)
            Assert.Equal("600", Events.Join(worker.Logs(0).Records.Select(Function(r) r.CO2).ToArray()))
            Assert.Equal(LogStart.AddSeconds(200), worker.Logs(1).StartTime)
            Assert.Equal("610", Events.Join(worker.Logs(1).Records.Select(Function(r) r.CO2).ToArray()))
            Assert.Contains("Unexpected record type-55 ", File.ReadAllText("LogParseDebug.txt"))

            ' LogBuffer holds the raw records; a 3-byte one is added to see how ParseLogs treats a
            ' record shorter than 12 bytes.
            Dim buffer As List(Of Byte()) = GetType(IK33).GetField("LogBuffer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(worker)
            buffer.Add(New Byte() {0, 0, 1})
            worker.ParseLogs(True)
            Assert.Equal(2, worker.Logs.Count)
            ' The short record is logged as UnexpectedError with its bytes in hex and adds no
            ' session.
            Assert.Contains("UnexpectedError-00 00 01 ", File.ReadAllText("LogParseDebug.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub ClearLogs_WipesTheLogMemory_AndBothClearsRefuseWhileTheJumperIsSet()
        Using line As New SensorLine("K33BLG")
            Dim worker As New IK33(line.Transport)
            Dim events As New Events(worker)
            Dim log As Byte() = line.Read(&H210, EEPROM, 16)
            ' The first 16 log bytes and a 7 written at EEPROM 516 let the refused clears be shown
            ' to change nothing.
            line.Transport.SendData(516, EEPROM, New Byte() {7})
            worker.Jumper = True
            worker.ClearLogs()
            worker.QuickClearLogs()
            ' With Jumper set, each clear raises Failed with RemoveJumper; both report under the
            ' name ClearLogs.
            Assert.Equal("ClearLogs RemoveJumper,ClearLogs RemoveJumper", Events.Join(events.Failed.Select(Function(e) e.Task & " " & e.TaskError.ToString()).ToArray()))
            Assert.Equal(log, line.Read(&H210, EEPROM, 16))
            Assert.Equal(New Byte() {7}, line.Read(516, EEPROM, 1))

            worker.Jumper = False
            ' QuickClearLogs sets EEPROM 516 to 12 and RAM 96 to 50, and leaves the log bytes as
            ' they were.
            worker.QuickClearLogs()
            Assert.Equal(New Byte() {12}, line.Read(516, EEPROM, 1))
            Assert.Equal(New Byte() {50}, line.Read(96, RAM, 1))
            Assert.Equal(log, line.Read(&H210, EEPROM, 16))

            worker.ClearLogs()
            ' ClearLogs fills log memory with 0xFF, seen at 0x210 and 0xFF00, writes 0 at 0xFF10,
            ' and reports progress from 0 to 100.
            Assert.Equal(Enumerable.Repeat(CByte(255), 16), line.Read(&H210, EEPROM, 16))
            Assert.Equal(Enumerable.Repeat(CByte(255), 16), line.Read(&HFF00, EEPROM, 16))
            Assert.Equal(New Byte() {0}, line.Read(&HFF10, EEPROM, 1))
            Assert.Equal(0, events.Updates.First())
            Assert.Equal(100, events.Updates.Last())
            ' Each successful clear, quick or full, is reported as ClearLogs after a Poll; the
            ' refused ones add no entries.
            Assert.Equal(New String() {"Poll", "ClearLogs", "Poll", "ClearLogs"}, events.Completed)
        End Using
    End Sub
End Class
