' Reads and writes a sensor's RAM and EEPROM through a shared CommonInterface bridge, and serves
' as the base for sensor-specific workers. Construction reads identity bytes, backs the EEPROM up
' to a file named by the serial number, then reads the I2C address. Backup must come after the
' identity read because both its file name and its read range depend on Serial and _MeterID. Poll
' refreshes CO2 and ErrorCode, while Restore and Calibrate write to the sensor and report
' completion through TaskCompleted. The byte helpers decode big-endian words, bits and nibbles,
' and convert between bytes and the space-separated hex text kept in backup files.
Imports System
Imports System.IO
Imports System.Net
Imports System.Text
Imports ComLibrary.CommonInterface.Location
Imports ComLibrary

Public MustInherit Class SensorWorker

#Region "Fields"
    ''' <summary>
    ''' Poll locks on this object, so other code that locks the same bridge can't interleave its
    ''' traffic with Poll's two reads.
    ''' </summary>
    Protected TheBridge As CommonInterface
    Public Event TaskCompleted(sender As Object, e As TaskCompleteEventArgs)
    Public Event TaskUpdate(sender As Object, e As TaskProgressUpdateEventArgs)
    Public Event TaskFailure(sender As Object, e As TaskErrorEventArgs)
    ''' <summary>
    ''' Updated by Poll from the signed 16-bit big-endian word at offset 8 of the RAM read at
    ''' location 0.
    ''' </summary>
    Public CO2 As Integer
    Public ErrorCode As Byte
    ''' <summary>
    ''' Four bytes rendered as hyphen-separated hex, such as "01-23-45-67", and also used as the
    ''' backup file name.
    ''' </summary>
    Public Serial As String
    ''' <summary>
    ''' Decimal text of EEPROM byte 0, such as "104" for 0x68; SetI2CAddress writes to the same
    ''' location.
    ''' </summary>
    Public I2CAddress As String
    ''' <summary>
    ''' A 24-bit big-endian value compared against ThreadDispatcher.SensorType to choose read ranges
    ''' and command locations.
    ''' </summary>
    Protected _MeterID As ThreadDispatcher.SensorType
#End Region

#Region "Methods"
    Public Sub New(ByRef Bridge As CommonInterface)
        TheBridge = Bridge
        Dim Response As New Response(Nothing, Nothing)

        ' set serial number
        Do While Response.Code <> ComLibrary.Response.ECode.Success
            ' Each bridge read in this class is repeated until it reports Success, with no attempt
            ' limit.
            Response = TheBridge.GetData(32, RAM, 0)
        Loop
        Serial = BitConverter.ToString(Response.Bytes, 8, 4)
        ' Example: bytes 0x01, 0x02 and 0x03 give 65536 + 512 + 3 = 66051.
        _MeterID = CInt(Response.Bytes(12) * 2 ^ 16 + Response.Bytes(13) * 2 ^ 8 + Response.Bytes(14))

        ' backup the sensor EEPROM
        Backup()

        ' set I2C address
        Response = New Response(Nothing, Nothing)
        Do While Response.Code <> ComLibrary.Response.ECode.Success
            Response = TheBridge.GetData(0, EEPROM, 0)
        Loop
        I2CAddress = CStr(Response.Bytes(0))

    End Sub

    ''' <summary>
    ''' Overridable so other sensor layouts can read more; both reads are taken under the bridge
    ''' lock and decoded after it is released.
    ''' </summary>
    Public Overridable Sub Poll()
        Dim Response1 As New Response(Nothing, Nothing)
        Dim Response2 As New Response(Nothing, Nothing)

        SyncLock TheBridge
            Do While Response1.Code <> ComLibrary.Response.ECode.Success
                Response1 = TheBridge.GetData(0, RAM, 0)
            Loop
            Do While Response2.Code <> ComLibrary.Response.ECode.Success
                Response2 = TheBridge.GetData(16, RAM, 0)
            Loop
        End SyncLock

        CO2 = GetInteger(Response1.Bytes, 8)
        ErrorCode = Response2.Bytes(14)
    End Sub

    ''' <summary>
    ''' Events can be raised only by the class that declares them, so derived workers go through
    ''' these protected wrappers.
    ''' </summary>
    Protected Sub CompleteEventRaiser(ByVal sender As Object, ByVal e As TaskCompleteEventArgs)
        RaiseEvent TaskCompleted(sender, e)
    End Sub

    Protected Sub UpdateEventRaiser(ByVal sender As Object, ByVal e As TaskProgressUpdateEventArgs)
        RaiseEvent TaskUpdate(sender, e)
    End Sub

    Protected Sub FailedEventRaiser(ByVal sender As Object, ByVal e As TaskErrorEventArgs)
        RaiseEvent TaskFailure(sender, e)
    End Sub

    Protected Function GetInteger(ByRef Bytes() As Byte, ByRef Offset As Integer) As Short
        ' Swaps the two bytes because BitConverter reads in machine order. On a little-endian
        ' machine, bytes 0x01 and 0x90 at Offset give 0x0190 = 400.
        Return BitConverter.ToInt16(New Byte(1) {Bytes(Offset + 1), Bytes(Offset)}, 0)
    End Function

    Protected Function GetUInteger(ByRef Bytes() As Byte, ByRef Offset As Integer) As UShort
        Return BitConverter.ToUInt16(New Byte(1) {Bytes(Offset + 1), Bytes(Offset)}, 0)
    End Function

    Protected Function GetHighNibble(ByRef oByte As Byte) As Byte
        ' For 0xA7 this returns 0x0A, and GetLowNibble returns 0x07.
        Return oByte >> 4
    End Function

    Protected Function GetLowNibble(ByRef oByte As Byte) As Byte
        Return oByte And &HF
    End Function

    ''' <summary>
    ''' Read-modify-write of one EEPROM byte that sends only when the bit changes. Example: byte
    ''' 0x05 with BitPosition 2 and NewPosition False gives 0x05 And 4 nonzero, so 0x05 Xor 4 = 0x01
    ''' is written; a bit already clear sends nothing.
    ''' </summary>
    Protected Sub SetBit(Location As Integer, BitPosition As Integer, NewPosition As Boolean)
        Dim Response As New Response(Nothing, Nothing)
        Dim Data(0) As Byte
        Do While Response.Code <> ComLibrary.Response.ECode.Success
            Response = TheBridge.GetData(Location, EEPROM, 1)
        Loop
        If ((CLng(Response.Bytes(0)) And CLng(Math.Pow(2, BitPosition))) <> 0) And (NewPosition = False) Then
            Data(0) = Response.Bytes(0) Xor CLng(Math.Pow(2, BitPosition))
            TheBridge.SendData(Location, EEPROM, Data)
        ElseIf ((CLng(Response.Bytes(0)) And CLng(Math.Pow(2, BitPosition))) = 0) And (NewPosition = True) Then
            Data(0) = Response.Bytes(0) Or CLng(Math.Pow(2, BitPosition))
            TheBridge.SendData(Location, EEPROM, Data)
        End If
    End Sub

    Protected Function GetBit(Bytes() As Byte, Offset As Integer, BitPosition As Integer) As Boolean
        ' A nonzero masked value maps to True: for 0x05, bits 0 and 2 are True and bit 1 is False.
        Return CBool(CLng(Bytes(Offset)) And CLng(Math.Pow(2, BitPosition)))
    End Function


    ''' <summary>
    ''' Writes only when no file exists for this serial under the relative Backup folder, so the
    ''' first EEPROM image saved is kept. Needs Serial and _MeterID already set.
    ''' </summary>
    Public Sub Backup()
        'Create backup folder
        If Not Directory.Exists("Backup") Then
            Directory.CreateDirectory("Backup")
        End If

        'If the serial number hasn't been backed up before
        If Not File.Exists(Path.Combine("Backup", Serial)) Then
            ' Create a file to write to.
            Dim sw As StreamWriter = New StreamWriter(Path.Combine("Backup", Serial))
            Dim Response As Response
            Dim Location As Integer = 0

            'K33 ELG stream reads more data
            If _MeterID = ThreadDispatcher.SensorType.K33BLG Or _
                _MeterID = ThreadDispatcher.SensorType.K33BLGNEW Or _
                _MeterID = ThreadDispatcher.SensorType.K33ELG Or _
                _MeterID = ThreadDispatcher.SensorType.K33ELGNEW Then

                ' Steps by 0x10 from 0 through 0x210, reading 34 blocks and writing one hex line
                ' each.
                Location = 0
                ' line address
                Do While Location <= &H210
                    Response = New Response(Nothing, Nothing)
                    Do While Response.Code <> ComLibrary.Response.ECode.Success
                        Response = TheBridge.GetData(Location, EEPROM, 0)
                    Loop
                    sw.WriteLine(ByteToHex(Response.Bytes))
                    'column address
                    Location = Location + &H10
                Loop
            Else
                ' A limit of 21 allows only locations 0 and 16, so two lines are written; the next
                ' step, 32, ends the loop.
                Location = 0
                ' line address
                Do While Location <= 21
                    Response = New Response(Nothing, Nothing)
                    Do While Response.Code <> ComLibrary.Response.ECode.Success
                        Response = TheBridge.GetData(Location, EEPROM, 0)
                    Loop
                    sw.WriteLine(ByteToHex(Response.Bytes))
                    'column address
                    Location = Location + &H10
                Loop
            End If

            sw.Close()
        End If
    End Sub

    ''' <summary>
    ''' Collects the current EEPROM over 0 to 0x210 for the report, then writes each backup line
    ''' back in file order, line k going to location 16 times k. With no backup file, only the
    ''' current data is reported. The report is then sent and TaskCompleted is raised with
    ''' "Restore".
    ''' </summary>
    Public Sub Restore()
        Dim msg As String = "Current EEPROM data" & vbNewLine
        Dim Location As Integer = 0

        Do While Location <= &H210
            Dim Response As New Response(Nothing, Nothing)
            Do While Response.Code <> ComLibrary.Response.ECode.Success
                Response = TheBridge.GetData(Location, EEPROM, 0)
            Loop
            msg += vbNewLine & ByteToHex(Response.Bytes)
            'column address
            Location = Location + &H10
        Loop
        msg += "Backed up EEPROM data:" & vbNewLine
        If File.Exists(Path.Combine("Backup", Serial)) Then
            Dim sr As System.IO.StreamReader = New System.IO.StreamReader(Path.Combine("Backup", Serial))
            Dim line As String
            Dim column As Integer = 0

            Do While sr.Peek() <> -1
                line = sr.ReadLine
                ' HexToByte reverses ByteToHex, so each line writes back the bytes it was made
                ' from.
                TheBridge.SendData(column, EEPROM, HexToByte(line))
                msg += vbNewLine & line
                column += &H10
            Loop

            sr.Close()
        End If

        SendData(msg)

        ' raise the completed event to indicate most recent task complete
        Dim Args As New TaskCompleteEventArgs("Restore")
        CompleteEventRaiser(Me, Args)
    End Sub

    ''' <summary>
    ''' Sends the URL-encoded text as a query parameter of an HTTP GET to a fixed address. Any
    ''' exception is swallowed, so a failed report never stops the caller.
    ''' </summary>
    Public Sub SendData(ByVal message As String)
        Try
            Dim request = DirectCast(WebRequest.Create("http://www.sensor-reports.example/error_report.php?message=" & WebUtility.UrlEncode(message)), HttpWebRequest)

            request.GetResponse().Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Parity is checked before spaces are removed. A 16-byte ByteToHex line is 48 characters,
    ''' which is even, and becomes 32 digits and then 16 bytes. An odd length, such as the
    ''' 3-character form of one byte, returns two zero bytes.
    ''' </summary>
    Public Function HexToByte(ByVal msg As String) As Byte()
        If (msg.Length Mod 2) = 0 Then
            Dim b As Byte()
            Dim newmsg As String = msg.Replace(" ", "")
            b = New Byte(newmsg.Length / 2 - 1) {}

            For i As Integer = 0 To newmsg.Length - 1 Step 2
                b(i / 2) = Convert.ToByte(newmsg.Substring(i, 2), 16)
            Next

            Return b
        Else
            Return New Byte(1) {0, 0}
        End If
    End Function

    ''' <summary>
    ''' Each byte becomes two uppercase hex digits plus a trailing space, so {0x0A, 0xFF} gives "0A
    ''' FF "; capacity is reserved at three characters per byte.
    ''' </summary>
    Public Function ByteToHex(ByVal comByte As Byte()) As String
        Dim builder As New StringBuilder(comByte.Length * 3)

        For Each data As Byte In comByte
            builder.Append(Convert.ToString(data, 16).PadLeft(2, "0"c).PadRight(3, " "c))
        Next

        Return builder.ToString().ToUpper()
    End Function

    ''' <summary>
    ''' Writes the parsed bytes starting at EEPROM location 0x4E, without checking their count.
    ''' </summary>
    Public Sub SetFirmwareChecksum(ByVal hexString As String)
        Dim Data As Byte() = HexToByte(hexString)
        TheBridge.SendData(&H4E, EEPROM, Data)
    End Sub

    Public Sub SetI2CAddress(ByVal address As Integer)
        Dim Data(0) As Byte
        ' Convert.ToByte throws OverflowException outside 0 to 255, before anything is sent.
        Data(0) = Convert.ToByte(address)
        TheBridge.SendData(&H0, EEPROM, Data)
    End Sub

    ''' <summary>
    ''' Only the exact string "Air" selects a second byte of 0x06; any other value selects 0x07.
    ''' Both commands start with 0x7C. The RAM location depends on the sensor type: 103 for the K30,
    ''' K22 and eSense group, 50 for the K33ICB types, and 66 for all others. TaskCompleted is
    ''' raised right after sending, without reading any result.
    ''' </summary>
    Public Sub Calibrate(ByVal AirSource As String)
        If AirSource = "Air" Then
            If _MeterID = ThreadDispatcher.SensorType.K30 Or _
                _MeterID = ThreadDispatcher.SensorType.K30FS Or _
                _MeterID = ThreadDispatcher.SensorType.eSense Or _
                _MeterID = ThreadDispatcher.SensorType.eSenseOld Or _
                _MeterID = ThreadDispatcher.SensorType.K30V2 Or _
                _MeterID = ThreadDispatcher.SensorType.K22LO Or _
                _MeterID = ThreadDispatcher.SensorType.K22OC Or _
                _MeterID = ThreadDispatcher.SensorType.K22PWM Then
                ' calibrate ambient with K30/K22 command
                Dim Data(1) As Byte
                Data(0) = &H7C
                Data(1) = &H6
                TheBridge.SendData(103, RAM, Data)
            ElseIf _MeterID = ThreadDispatcher.SensorType.K33ICB Or _
                _MeterID = ThreadDispatcher.SensorType.K33ICBV2 Then

                ' calibrate ambient with K33ICB command
                Dim Data(1) As Byte
                Data(0) = &H7C
                Data(1) = &H6
                TheBridge.SendData(50, RAM, Data)
            Else
                ' calibrate ambient with K33 command
                Dim Data(1) As Byte
                Data(0) = &H7C
                Data(1) = &H6
                TheBridge.SendData(66, RAM, Data)
            End If
        Else
            If _MeterID = ThreadDispatcher.SensorType.K30 Or _
                _MeterID = ThreadDispatcher.SensorType.K30FS Or _
                _MeterID = ThreadDispatcher.SensorType.eSense Or _
                _MeterID = ThreadDispatcher.SensorType.eSenseOld Or _
                _MeterID = ThreadDispatcher.SensorType.K30V2 Or _
                _MeterID = ThreadDispatcher.SensorType.K22LO Or _
                _MeterID = ThreadDispatcher.SensorType.K22OC Or _
                _MeterID = ThreadDispatcher.SensorType.K22PWM Then
                ' calibrate with K30/K22 command
                Dim Data(1) As Byte
                Data(0) = &H7C
                Data(1) = &H7
                TheBridge.SendData(103, RAM, Data)
            ElseIf _MeterID = ThreadDispatcher.SensorType.K33ICB Or _
                _MeterID = ThreadDispatcher.SensorType.K33ICBV2 Then
                ' calibrate with K33ICB command
                Dim Data(1) As Byte
                Data(0) = &H7C
                Data(1) = &H7
                TheBridge.SendData(50, RAM, Data)
            Else
                ' calibrate with K33 command
                Dim Data(1) As Byte
                Data(0) = &H7C
                Data(1) = &H7
                TheBridge.SendData(66, RAM, Data)
            End If
        End If
        ' raise the completed event to indicate most recent task complete
        Dim Args As New TaskCompleteEventArgs("Calibrate")
        CompleteEventRaiser(Me, Args)
    End Sub

#End Region

End Class
