' Reads and writes a sensor's EEPROM and RAM registers through a ComLibrary bridge, and downloads
' and parses the logs stored in its memory. Poll fills the public fields from the same registers
' that the Set, Update and Save_LED methods write, using the same big-endian layouts and the same
' 2000-01-01 01:00 time base as SyncTime. GetLogs zeroes the byte at EEPROM 516 and copies 12-byte
' records from 0x210 into LogBuffer until one starts with 0xF0. It then restores that byte to 12
' and calls ParseLogs, which turns the buffer into Log objects in Logs. Most operations report
' through the inherited complete, failed and progress event raisers, and the log clear and
' download methods refuse to run while Jumper is True.
Imports System.Threading
Imports System.IO
Imports System.Text

Public Class IK33
    Inherits SensorWorker
    'Some of these flags and variables need to go in some null space rater than global space??
    Public Temp As Double
    Public RH As Double
    Public ABC As Integer
    ''' <summary>
    ''' Poll does not set this flag, and nothing in this class changes it. ClearLogs, QuickClearLogs
    ''' and GetLogs raise a RemoveJumper failure instead of running while it is True.
    ''' </summary>
    Public Jumper As Boolean = False
    Public SecTime As Double
    Public Time As DateTime
    ''' <summary>
    ''' Three-byte big-endian count from EEPROM 176 to 178, the same bytes SetSleepPeriod writes.
    ''' </summary>
    Public LogPeriod As Integer
    Public WarmupPeriod As Integer
    Public TempHigh As Int16
    Public TempLow As Int16
    Public CO2High As Int16
    Public HeartBeat As Byte
    Public HeartEnabled As Boolean
    Public PumpPeriod As Byte
    Public PumpEnabled As Boolean
    Public MeterConfig As UInt16
    Public LEDOne As SensorInterfaceLibrary.LEDOutput
    Public LEDTwo As SensorInterfaceLibrary.LEDOutput
    Public LEDThree As SensorInterfaceLibrary.LEDOutput
    Public LEDFour As SensorInterfaceLibrary.LEDOutput
    Public Analog1 As Double
    Public VBatt As Double

    ''' <summary>
    ''' Raw 12-byte records that GetLogs collects in memory order and ParseLogs later reads. It is
    ''' cleared at the start of each download.
    ''' </summary>
    Private LogBuffer As New List(Of Byte())
    ''' <summary>
    ''' Parsed sessions. ParseLogs replaces the contents only when LogBuffer is non-empty, so an
    ''' empty download leaves the previous logs in place.
    ''' </summary>
    Public Logs As New List(Of Log)

    Public Sub New(ByRef Bridge As ComLibrary.CommonInterface)
        MyBase.New(Bridge)
    End Sub

    ''' <summary>
    ''' Reads back what IK33's own setters write, high byte first, then raises the "Poll"
    ''' completion. Temp, RH, Jumper, Analog1, VBatt and MeterConfig have no register here and stay
    ''' as they are.
    ''' </summary>
    Public Overrides Sub Poll()
        MyBase.Poll()

        ' ABC lives in two bytes at EEPROM 64, the layout SetABC writes.
        ABC = GetInteger(ReadBlock(64, ComLibrary.CommonInterface.Location.EEPROM, 2), 0)
        Dim Bits() As Byte = ReadBlock(6, ComLibrary.CommonInterface.Location.EEPROM, 1)
        ' A set bit means off, as UpdateHeart and UpdatePump write it.
        HeartEnabled = Not GetBit(Bits, 0, 0)
        PumpEnabled = Not GetBit(Bits, 0, 1)

        ' Registers 160 to 175.
        Dim Alarms() As Byte = ReadBlock(160, ComLibrary.CommonInterface.Location.EEPROM, 0)
        HeartBeat = Alarms(2)
        PumpPeriod = Alarms(3)
        TempLow = GetInteger(Alarms, 4)
        TempHigh = GetInteger(Alarms, 6)
        CO2High = GetInteger(Alarms, 12)

        ' Registers 176 to 199: the log period and the four LEDs.
        Dim Settings() As Byte = ReadBlock(176, ComLibrary.CommonInterface.Location.EEPROM, 0).Concat(ReadBlock(192, ComLibrary.CommonInterface.Location.EEPROM, 8)).ToArray()
        ' Big-endian across three bytes: 00 0E 10 gives 0*65536 + 14*256 + 16 = 3600, the bytes
        ' SetSleepPeriod sends for 3600.
        LogPeriod = Settings(0) * 65536 + Settings(1) * 256 + Settings(2)
        ' The offsets 4, 9, 14 and 19 are the addresses 180, 185, 190 and 195 less 176. They line
        ' up only while the first read returns the 16 bytes up to 191, because LED three crosses
        ' into the second read.
        LEDOne = ReadLED(Settings, 180 - 176)
        LEDTwo = ReadLED(Settings, 185 - 176)
        LEDThree = ReadLED(Settings, 190 - 176)
        LEDFour = ReadLED(Settings, 195 - 176)

        WarmupPeriod = ReadBlock(572, ComLibrary.CommonInterface.Location.EEPROM, 1)(0)

        ' The seconds that SyncTime writes, counted from the same base date.
        Dim Clock() As Byte = ReadBlock(101, ComLibrary.CommonInterface.Location.RAM, 4)
        ' Double literals keep the arithmetic in floating point, so a top byte of 128 or more
        ' cannot overflow Integer. For example, 00 01 51 80 gives 86400 seconds, one day after the
        ' base.
        SecTime = Clock(0) * 16777216.0 + Clock(1) * 65536.0 + Clock(2) * 256.0 + Clock(3)
        Time = New DateTime(2000, 1, 1, 1, 0, 0).AddSeconds(SecTime)

        Dim evntComplete As New TaskCompleteEventArgs("Poll")
        CompleteEventRaiser(Me, evntComplete)
    End Sub

    Private Function ReadBlock(ByVal Address As Integer, ByVal From As ComLibrary.CommonInterface.Location, ByVal NumBytes As Integer) As Byte()
        Dim response As New ComLibrary.Response
        ' Retries with no delay and no limit until the bridge reports Success, so a sensor that
        ' never answers holds the caller here.
        Do Until response.Code = ComLibrary.Response.ECode.Success
            response = TheBridge.GetData(Address, From, NumBytes)
        Loop
        Return response.Bytes
    End Function

    ''' <summary>
    ''' The inverse of Save_LED: shape and input, then low and high CO2, multiplied back by 10 on
    ''' the BLG models where Save_LED divides by 10.
    ''' </summary>
    Private Function ReadLED(ByVal Bytes() As Byte, ByVal Offset As Integer) As LEDOutput
        Dim LED As New LEDOutput
        ' The first byte packs the shape in the high nibble and the input in the low nibble,
        ' matching GShape * 16 + SInput in Save_LED.
        LED.GShape = GetHighNibble(Bytes(Offset))
        LED.SInput = GetLowNibble(Bytes(Offset))
        LED.LowCO2 = GetInteger(Bytes, Offset + 1)
        LED.HighCO2 = GetInteger(Bytes, Offset + 3)
        If (_MeterID = ThreadDispatcher.SensorType.K33BLG Or _MeterID = ThreadDispatcher.SensorType.K33BLGNEW) And LED.SInput = LEDOutput.Input.CO2 Then
            LED.LowCO2 *= 10
            LED.HighCO2 *= 10
        End If
        Return LED
    End Function

    Public Sub Save_LED(ByRef LEDNum As Integer, ByRef oLEDOutput As LEDOutput)
        Try
            Dim intarr(1) As Byte
            Dim outarr(4) As Byte

            ' On BLG models with a CO2 input the thresholds are stored in tens: a LowCO2 of 4000
            ' becomes 400 and is sent as 01 90.
            If (_MeterID = ThreadDispatcher.SensorType.K33BLG Or _MeterID = ThreadDispatcher.SensorType.K33BLGNEW) And oLEDOutput.SInput = LEDOutput.Input.CO2 Then
                ' CShort rounds the quotient and fails on values beyond 16 bits, which lands in
                ' the Catch. On a little-endian machine index 1 of the BitConverter bytes is the
                ' high byte, so it goes first.
                intarr = BitConverter.GetBytes(CShort(oLEDOutput.LowCO2 / 10))
                outarr(1) = intarr(1)
                outarr(2) = intarr(0)

                intarr = BitConverter.GetBytes(CShort(oLEDOutput.HighCO2 / 10))
                outarr(3) = intarr(1)
                outarr(4) = intarr(0)
            Else
                intarr = BitConverter.GetBytes(CShort(oLEDOutput.LowCO2))
                outarr(1) = intarr(1)
                outarr(2) = intarr(0)

                intarr = BitConverter.GetBytes(CShort(oLEDOutput.HighCO2))
                outarr(3) = intarr(1)
                outarr(4) = intarr(0)
            End If

            ' A shape of 2 and an input of 1 give 2*16 + 1 = 33, or 0x21.
            outarr(0) = (oLEDOutput.GShape * 16) + oLEDOutput.SInput

            ' Each LED owns five bytes starting at 180, 185, 190 and 195. An LEDNum outside 1 to 4
            ' sends nothing but still raises the completion.
            Select Case LEDNum
                Case 1
                    TheBridge.SendData(180, ComLibrary.CommonInterface.Location.EEPROM, outarr)
                Case 2
                    TheBridge.SendData(185, ComLibrary.CommonInterface.Location.EEPROM, outarr)
                Case 3
                    ' LED three goes out in two writes, 190 to 191 and then 192 to 194, splitting
                    ' at 192, the address where Poll starts its second read.
                    TheBridge.SendData(190, ComLibrary.CommonInterface.Location.EEPROM, outarr.Take(2).ToArray())
                    TheBridge.SendData(192, ComLibrary.CommonInterface.Location.EEPROM, outarr.Skip(2).ToArray())
                Case 4
                    TheBridge.SendData(195, ComLibrary.CommonInterface.Location.EEPROM, outarr)
            End Select

            Dim evntComplete As New TaskCompleteEventArgs("Save_LED")
            CompleteEventRaiser(Me, evntComplete)
        Catch ex As Exception
            ' Usually a threshold or nibble too large for its field.
            FailedEventRaiser(Me, New TaskErrorEventArgs("Save_LED", TaskErrorEventArgs.TaskErrorEnum.OutOfRange))
        End Try


    End Sub

    Public Sub ClearLogs()
        ' Poll runs first but leaves Jumper unchanged, so the check below uses the field's current
        ' value.
        Poll()

        If Not Jumper Then
            Dim outarr() As Byte = {0}

            SyncLock TheBridge
                ' Zero goes to 516 before the erase and 12 is restored after it. GetLogs does the
                ' same around its download, and its log text calls this byte the record size.
                TheBridge.SendData(516, ComLibrary.CommonInterface.Location.EEPROM, outarr)
            End SyncLock

            Thread.Sleep(50)

            outarr = {255, 255, 255, 255, 255, 255, 255, 255, _
                      255, 255, 255, 255, 255, 255, 255, 255}

            Dim StartMemPos As Integer = &H210

            ' Fills 0x210 through 0xFF0F with 0xFF, sixteen bytes per write. The last block starts
            ' at 0xFF00, where the percent rounds to 100.
            For i = StartMemPos To &HFF0F Step 16
                ' Example: i = &H8000 (32768) reports 50 percent.
                Dim percent As Integer = CInt((i - StartMemPos) / 64767 * 100)
                Dim evntnew As New TaskProgressUpdateEventArgs("ClearLogs", percent)
                UpdateEventRaiser(Me, evntnew)
                ' Each block takes the bridge lock on its own, so other code that locks TheBridge
                ' can run between blocks.
                SyncLock TheBridge
                    TheBridge.SendData(i, ComLibrary.CommonInterface.Location.EEPROM, outarr)
                End SyncLock
                Thread.Sleep(5)
            Next

            outarr = {12}

            Dim outarr2() As Byte = {50}

            SyncLock TheBridge
                TheBridge.SendData(516, ComLibrary.CommonInterface.Location.EEPROM, outarr)
                ' This is a command byte written to RAM location 96. TestReading uses the same
                ' location.
                TheBridge.SendData(96, ComLibrary.CommonInterface.Location.RAM, outarr2)
            End SyncLock

            Dim evntComplete As New TaskCompleteEventArgs("ClearLogs")
            CompleteEventRaiser(Me, evntComplete)
        Else
            Dim evntFail As New TaskErrorEventArgs("ClearLogs", TaskErrorEventArgs.TaskErrorEnum.RemoveJumper)
            FailedEventRaiser(Me, evntFail)
        End If
    End Sub

    Public Sub QuickClearLogs()
        ' Same register sequence as ClearLogs, but without the Poll and without erasing memory. It
        ' reports its completion under the name ClearLogs.
        If Not Jumper Then
            Dim outarr() As Byte = {0}

            SyncLock TheBridge
                TheBridge.SendData(516, ComLibrary.CommonInterface.Location.EEPROM, outarr)
            End SyncLock

            Thread.Sleep(50)


            outarr = {12}

            Dim outarr2() As Byte = {50}

            SyncLock TheBridge
                TheBridge.SendData(516, ComLibrary.CommonInterface.Location.EEPROM, outarr)
                TheBridge.SendData(96, ComLibrary.CommonInterface.Location.RAM, outarr2)
            End SyncLock

            Dim evntComplete As New TaskCompleteEventArgs("ClearLogs")
            CompleteEventRaiser(Me, evntComplete)
        Else
            Dim evntFail As New TaskErrorEventArgs("ClearLogs", TaskErrorEventArgs.TaskErrorEnum.RemoveJumper)
            FailedEventRaiser(Me, evntFail)
        End If
    End Sub

    Public Sub GetLogs(ByVal Debug As Boolean)
        Dim strOutput As String = ""

        Poll()

        If Not Jumper Then
            ' The buffer starts empty for each download, so records from an earlier run are not
            ' parsed again.
            LogBuffer.Clear()
            Dim response As New ComLibrary.Response

            While response.Code <> ComLibrary.Response.ECode.Success
                ' The bytes read from 512 go only into the debug text; nothing else uses them.
                response = TheBridge.GetData(512, ComLibrary.CommonInterface.Location.EEPROM, 0)
            End While

            strOutput = "Current Logging Parameters: " & ByteToHex(response.Bytes) & vbCrLf

            strOutput += "Starting log file download. " + Date.Now.ToString + vbCrLf

            Dim outarr() As Byte = {0}

            ' Unlike in ClearLogs, the writes to 516 here do not take the bridge lock.
            TheBridge.SendData(516, ComLibrary.CommonInterface.Location.EEPROM, outarr)

            strOutput += Date.Now.ToString + ": Log Record Size set to 0" + vbCrLf


            Dim StartMemPos As Integer = &H210

            ' Records sit 12 bytes apart from 0x210, and each read is retried until it succeeds.
            ' Progress uses the same 64767-byte span as ClearLogs.
            For i = StartMemPos To &HFF0F Step 12
                Dim percent As Integer = CInt((i - StartMemPos) / 64767 * 100)
                Dim evntnew As New TaskProgressUpdateEventArgs("GetLogs", percent)
                UpdateEventRaiser(Me, evntnew)

                response = New ComLibrary.Response
                While response.Code <> ComLibrary.Response.ECode.Success

                    response = TheBridge.GetData(i, ComLibrary.CommonInterface.Location.EEPROM, 12)

                End While

                strOutput += Date.Now.ToString + ": " + "Current Memory Postition-" & i.ToString & " Bytes: " & ByteToHex(response.Bytes) & vbCrLf

                ' A first byte of 0xF0 marks the end of the data. That record is not buffered and
                ' the loop stops; otherwise reading goes on until the address passes 0xFF0F.
                If response.Bytes(0) = &HF0 Then
                    strOutput += Date.Now.ToString + ": Last record found. Ending log download" + vbCrLf
                    Exit For
                Else
                    LogBuffer.Add(response.Bytes)
                End If
            Next

            outarr = {12}

            TheBridge.SendData(516, ComLibrary.CommonInterface.Location.EEPROM, outarr)

            strOutput += Date.Now.ToString + ": Setting Log Record Size back to 12 bytes" + vbCrLf


            strOutput += Date.Now.ToString + ": Starting Log Parser" + vbCrLf

            ' ParseLogs raises the GetLogs completion, so a successful download ends with that
            ' event rather than one raised here.
            ParseLogs(Debug)

        Else
            strOutput += "Jumper Present. Aborting"
            Dim evntFail As New TaskErrorEventArgs("GetLogs", TaskErrorEventArgs.TaskErrorEnum.RemoveJumper)
            FailedEventRaiser(Me, evntFail)
        End If

        ' The text is written to LogDownloadDebug.txt in the current directory, replacing any
        ' earlier file, even when the jumper check aborted the download.
        If Debug Then
            Dim dbWriter As New StreamWriter("LogDownloadDebug.txt")
            dbWriter.Write(strOutput)
            dbWriter.Close()
        End If

    End Sub

    Private Function ByteToHex(ByVal comByte As Byte()) As String
        ' Each byte becomes two hex digits plus a space, and the whole string is then uppercased:
        ' {10, 240} gives 0A F0 with a trailing space.
        Dim builder As New StringBuilder(comByte.Length * 3)
        For Each data As Byte In comByte
            builder.Append(Convert.ToString(data, 16).PadLeft(2, "0"c).PadRight(3, " "c))
        Next
        Return builder.ToString().ToUpper()
    End Function



    Public Sub ParseLogs(ByVal Debug As Boolean)
        Dim strOutput As String = ""
        strOutput = strOutput & "Starting log file parsing. " + Date.Now.ToString + vbCrLf

        ' CLog holds the session being built while the records are read in order.
        If LogBuffer.Count > 0 Then
            Logs.Clear()
            strOutput = strOutput & Date.Now.ToString + ": Log count is greater than zero, logs cleared." + vbCrLf
            Dim CLog As Log = Nothing
            For Each record As Byte() In LogBuffer
                Try
                    strOutput = strOutput & Date.Now.ToString + ": Starting Record-" + ByteToHex(record) + vbCrLf

                    ' A 0x30 record starts a session, with its time in bytes 2 to 5 as big-endian
                    ' seconds from the base. A session still open with records is kept; one with
                    ' no records is dropped.
                    If record(0) = &H30 Then
                        strOutput = strOutput & Date.Now.ToString + ": Start Record Found" & vbCrLf

                        Dim secs As Double = record(2) * 16777216.0 + record(3) * 65536.0 + record(4) * 256.0 + record(5)
                        Dim StartDate As New DateTime(2000, 1, 1, 1, 0, 0)

                        If CLog IsNot Nothing AndAlso CLog.Count > 0 Then
                            Logs.Add(CLog)
                        End If

                        CLog = New Log(StartDate.AddSeconds(secs))
                        CLog.Serial = Serial

                    ElseIf record(0) = &H0 Then
                        ' A 0x00 data record carries CO2 in bytes 2 to 3, temperature in 4 to 5,
                        ' humidity in 6 to 7 and the time in 8 to 11, all big-endian.
                        Dim bytes(1) As Byte
                        bytes(0) = record(3)
                        bytes(1) = record(2)

                        ' The swap makes record(2) the high byte on a little-endian machine: 01 F4
                        ' reads as 500, and becomes 5000 on BLG models.
                        Dim CO2 As Integer = BitConverter.ToInt16(bytes, 0)

                        If _MeterID = ThreadDispatcher.SensorType.K33BLG Or _MeterID = ThreadDispatcher.SensorType.K33BLGNEW Then
                            CO2 = CO2 * 10
                        End If


                        ' Multiplying by 16 twice shifts by one byte, and the result is in
                        ' hundredths: 09 C4 gives 2500, so 25.00. These locals shadow the Temp and
                        ' RH fields, which stay unchanged.
                        Dim Temp As Double = ((record(4) * &H10) * &H10 + record(5)) / 100
                        Dim RH As Double = ((record(6) * &H10) * &H10 + record(7)) / 100
                        Dim secs As Double = record(8) * 16777216.0 + record(9) * 65536.0 + record(10) * 256.0 + record(11)
                        Dim RecordDate As New DateTime(2000, 1, 1, 1, 0, 0)
                        RecordDate = RecordDate.AddSeconds(secs)

                        ' A data record with no start record before it opens a session dated at
                        ' that record.
                        If CLog Is Nothing Then
                            CLog = New Log(RecordDate)
                            CLog.Serial = Serial
                        End If


                        CLog.AddRecord(CO2, Temp, RH, RecordDate, False)

                    ElseIf record(0) = &H40 Then
                        ' A 0x40 record ends the session, with its time in bytes 2 to 5, and moves
                        ' it to Logs. Any data after it opens a fresh session.
                        Dim secs As Double = record(2) * 16777216.0 + record(3) * 65536.0 + record(4) * 256.0 + record(5)
                        Dim StartDate As New DateTime(2000, 1, 1, 1, 0, 0)

                        If CLog IsNot Nothing Then
                            CLog.SetEndDate(StartDate.AddSeconds(secs))
                        End If

                        strOutput = strOutput & Date.Now.ToString + ": Log Complete " & vbCrLf & CLog.ToCSV & vbCrLf
                        Logs.Add(CLog)
                        CLog = Nothing

                    ElseIf record(0) = &H20 Then
                        strOutput = strOutput & Date.Now.ToString + ": Powerup Record Found" + vbCrLf
                        ' A power-up record closes an open session that has data and ends it at
                        ' its last record's time. A session with no records stays open.
                        If CLog IsNot Nothing AndAlso CLog.Count > 0 Then
                            CLog.SetEndDate(CLog.Records(CLog.Count - 1).Timestamp)
                            Logs.Add(CLog)
                            strOutput = strOutput & Date.Now.ToString + ": Log Imcomplete: " & vbCrLf & CLog.ToCSV & vbCrLf
                            CLog = Nothing
                        End If

                    Else
                        strOutput = strOutput & Date.Now.ToString + ": Unexpected record type-" + ByteToHex(record) + vbCrLf
                    End If

                    strOutput = strOutput + Date.Now.ToString + ": Next Record" + vbCrLf

                Catch ex As Exception
                    ' A record that throws is noted and skipped, and parsing goes on with the next
                    ' one.
                    strOutput = strOutput + Date.Now.ToString + ": UnexpectedError-" + ByteToHex(record) + vbCrLf
                    Thread.Sleep(10)
                End Try
            Next

            ' A session still open at the end is kept, without an end date, if it has records.
            If CLog IsNot Nothing AndAlso CLog.Count > 0 Then
                Logs.Add(CLog)
            End If


        End If

        If Debug Then
            Dim dbWriter As New StreamWriter("LogParseDebug.txt")
            dbWriter.Write(strOutput)
            dbWriter.Close()
        End If

        ' Raised under the name GetLogs even when the buffer was empty.
        Dim evntComplete As New TaskCompleteEventArgs("GetLogs")
        CompleteEventRaiser(Me, evntComplete)

    End Sub

    Public Sub SetABC(ByVal ABCVal As Integer)
        Dim intarr(1) As Byte
        Dim outarr(1) As Byte

        ' Only the two low bytes of the four from GetBytes are sent, high first. So 180 becomes 00
        ' B4, and anything above 65535 loses its upper bytes.
        intarr = BitConverter.GetBytes(ABCVal)

        outarr(0) = intarr(1)
        outarr(1) = intarr(0)

        TheBridge.SendData(64, ComLibrary.CommonInterface.Location.EEPROM, outarr)

        Dim evntComplete As New TaskCompleteEventArgs("SetABC")
        CompleteEventRaiser(Me, evntComplete)

    End Sub

    Public Sub TestReading()
        Dim outarr() As Byte = {53}

        ' Sends 53 to the RAM command byte at 96 and raises no event.
        TheBridge.SendData(96, ComLibrary.CommonInterface.Location.RAM, outarr)

    End Sub

    Public Sub UpdateHeart(ByVal Enabled As Boolean, ByVal Length As Byte)
        SetBit(6, 0, Not Enabled)

        Dim outarr(0) As Byte
        outarr(0) = Length

        ' Length goes to 162, which Poll reads back as HeartBeat. Unlike most setters here, this
        ' raises no completion event.
        TheBridge.SendData(162, ComLibrary.CommonInterface.Location.EEPROM, outarr)

    End Sub

    Public Sub UpdatePump(ByVal Enabled As Boolean, ByVal Length As Byte)
        ' The pump uses bit 1 of byte 6, and its length goes to 163, which Poll reads back as
        ' PumpPeriod.
        SetBit(6, 1, Not Enabled)

        Dim outarr(0) As Byte
        outarr(0) = Length

        TheBridge.SendData(163, ComLibrary.CommonInterface.Location.EEPROM, outarr)

    End Sub

    Public Sub SyncTime()
        ' Seconds since 2000-01-01 01:00 local time, rounded by CInt and sent big-endian to RAM
        ' 101. One day after the base gives 00 01 51 80.
        Dim span As TimeSpan = DateTime.Now - New DateTime(2000, 1, 1, 1, 0, 0)
        Dim arr() As Byte = BitConverter.GetBytes(CInt(span.TotalSeconds))

        Dim outarr(3) As Byte
        outarr(0) = arr(3)
        outarr(1) = arr(2)
        outarr(2) = arr(1)
        outarr(3) = arr(0)

        TheBridge.SendData(101, ComLibrary.CommonInterface.Location.RAM, outarr)

        Dim evntComplete As New TaskCompleteEventArgs("SyncTime")
        CompleteEventRaiser(Me, evntComplete)

    End Sub

    Public Sub SetSleepPeriod(ByVal SleepVal As Integer)
        Dim intarr(1) As Byte
        Dim outarr(2) As Byte

        ' The three low bytes are sent high first, so 3600 goes out as 00 0E 10 and anything above
        ' 24 bits is dropped.
        intarr = BitConverter.GetBytes(SleepVal)

        outarr(0) = intarr(2)
        outarr(1) = intarr(1)
        outarr(2) = intarr(0)

        TheBridge.SendData(176, ComLibrary.CommonInterface.Location.EEPROM, outarr)

        Dim evntComplete As New TaskCompleteEventArgs("SetSleepPeriod")
        CompleteEventRaiser(Me, evntComplete)
    End Sub

    Public Sub SetWarmUpPeriod(ByVal Delay As Byte)
        Dim outarr() As Byte = {Delay}

        ' One byte at 572, which Poll reads back as WarmupPeriod.
        TheBridge.SendData(572, ComLibrary.CommonInterface.Location.EEPROM, outarr)

        Dim evntComplete As New TaskCompleteEventArgs("SetWarmUpPeriod")
        CompleteEventRaiser(Me, evntComplete)
    End Sub

    Public Sub SetAlarms(ByVal CO2_High As Int16, ByVal Temp_High As Int16, ByVal Temp_Low As Int16)
        Dim intarr() As Byte
        Dim outarr(1) As Byte

        ' Each threshold goes high byte first to its own address (164, 166 and 172), where Poll
        ' reads TempLow, TempHigh and CO2High. For example, -100 is sent as FF 9C.
        intarr = BitConverter.GetBytes(Temp_Low)
        outarr(0) = intarr(1)
        outarr(1) = intarr(0)

        TheBridge.SendData(164, ComLibrary.CommonInterface.Location.EEPROM, outarr)

        intarr = BitConverter.GetBytes(Temp_High)
        outarr(0) = intarr(1)
        outarr(1) = intarr(0)

        TheBridge.SendData(166, ComLibrary.CommonInterface.Location.EEPROM, outarr)

        intarr = BitConverter.GetBytes(CO2_High)
        outarr(0) = intarr(1)
        outarr(1) = intarr(0)

        TheBridge.SendData(172, ComLibrary.CommonInterface.Location.EEPROM, outarr)

        Dim evntComplete As New TaskCompleteEventArgs("SetAlarms")
        CompleteEventRaiser(Me, evntComplete)

    End Sub

End Class
