Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports ComLibrary.CommonInterface.Location

Public Class SensorWorkerTests

    <Fact>
    Public Sub Poll_ReadsCO2AndTheErrorByte_AndSensorDataShowsThem()
        Using line As New SensorLine("K22LO")
            Dim worker As New IK22(line.Transport)
            Dim events As New Events(worker)
            ' RAM byte 30 holds the error byte that Poll reads as ErrorCode.
            line.Transport.SendData(30, RAM, New Byte() {&H40})
            worker.Poll()
            Assert.Equal(450, worker.CO2)
            Assert.Equal(&H40, worker.ErrorCode)
            Assert.Equal(New String() {"Poll"}, events.Completed)
            ' DK22 takes its values from the worker; ErrorCode becomes decimal text, 0x40 giving
            ' "64".
            Dim data As New DK22(worker)
            Assert.Equal(450, data.CO2)
            Assert.Equal("00-00-22-01", data.Seial)
            Assert.Equal("64", data.ErrorCode)
        End Using
    End Sub

    <Fact>
    Public Sub Backup_KeepsTheFirst_AndRestoreWritesItBack_AndSendsItsReport()
        ' Removing the backup first lets the worker's constructor write it afresh.
        File.Delete("Backup/00-00-22-01")
        Using line As New SensorLine("K22LO")
            Dim worker As New IK22(line.Transport)
            ' I2CAddress is EEPROM byte 0 as decimal text: 0x68 gives "104".
            Assert.Equal("104", worker.I2CAddress)
            Dim first As String() = File.ReadAllLines("Backup/00-00-22-01")
            ' The backup holds one line per 16-byte EEPROM block, each byte as two hex digits and
            ' a space.
            Assert.Equal(New String() {"68 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 ", "01 02 03 04 00 00 00 00 00 00 00 00 00 00 00 00 "}, first)

            line.Transport.SendData(16, EEPROM, New Byte() {9, 9})
            worker.Backup()
            ' Backup leaves an existing file alone, so the 9, 9 written at 16 do not reach it.
            Assert.Equal(first, File.ReadAllLines("Backup/00-00-22-01"))

            ' The report goes through http_proxy to a listener here.
            Dim listener As New TcpListener(IPAddress.Loopback, 0)
            listener.Start()
            Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port)
            Dim request = listener.AcceptTcpClientAsync().ContinueWith(
                Function(client)
                    Dim reader As New StreamReader(client.Result.GetStream())
                    Dim firstLine As String = reader.ReadLine()
                    Dim answer As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Length: 0" & vbCrLf & vbCrLf)
                    client.Result.GetStream().Write(answer, 0, answer.Length)
                    client.Result.Close()
                    Return firstLine
                End Function)
            Dim events As New Events(worker)
            ' Restore writes the backed-up bytes back over the 9, 9 and sends a report whose
            ' message includes 01 02 03 04 in hex.
            worker.Restore()
            listener.Stop()
            Assert.Equal(New String() {"Restore"}, events.Completed)
            Assert.Equal(New Byte() {1, 2, 3, 4}, line.Read(16, EEPROM, 4))
            Assert.True(request.Wait(5000))
            ' Through a proxy the request line carries the absolute URL, which is what is checked
            ' here.
            Assert.StartsWith("GET http://www.sensor-reports.example/error_report.php?message=Current+EEPROM+data", request.Result)
            Assert.Contains(WebUtility.UrlEncode("01 02 03 04 00"), request.Result)
        End Using
    End Sub

    <Fact>
    Public Sub SetI2CAddress_AndSetFirmwareChecksum_WriteTheEEPROM()
        Using line As New SensorLine("K22LO")
            Dim worker As New IK22(line.Transport)
            worker.SetI2CAddress(&H22)
            Assert.Equal(New Byte() {&H22}, line.Read(0, EEPROM, 1))
            ' 256 does not fit in a byte, so SetI2CAddress throws OverflowException.
            Assert.Throws(Of OverflowException)(Sub() worker.SetI2CAddress(256))

            ' ByteToHex writes each byte as two uppercase hex digits and a space.
            Assert.Equal("7C 06 ", worker.ByteToHex(New Byte() {&H7C, 6}))
            ' SetFirmwareChecksum accepts that spaced form and writes the bytes at EEPROM 0x4E.
            worker.SetFirmwareChecksum(worker.ByteToHex(New Byte() {&H7C, 6}))
            Assert.Equal(New Byte() {&H7C, 6}, line.Read(&H4E, EEPROM, 2))
            ' An odd length decodes to two zero bytes.
            worker.SetFirmwareChecksum("7C0")
            Assert.Equal(New Byte() {0, 0}, line.Read(&H4E, EEPROM, 2))
        End Using
    End Sub

    <Fact>
    Public Sub Calibrate_SendsAirOrTheOtherCommand_AtEachFamilysAddress()
        ' Each family's calibration command lands at its own RAM address: K30 at 103, K33ICB at
        ' 50, K33BLG at 66.
        For Each sensor In {New Object() {"K30", 103}, New Object() {"K33ICB", 50}, New Object() {"K33BLG", 66}}
            Using line As New SensorLine(sensor(0))
                Dim worker As SensorWorker = If(sensor(0) = "K30", New IK30(line.Transport), If(sensor(0) = "K33ICB", CType(New IK33ICB(line.Transport), SensorWorker), New IK33(line.Transport)))
                Dim events As New Events(worker)
                ' Air writes 0x7C 0x06 and Nitrogen 0x7C 0x07 at the same address.
                worker.Calibrate("Air")
                Assert.Equal(New Byte() {&H7C, 6}, line.Read(sensor(1), RAM, 2))
                worker.Calibrate("Nitrogen")
                Assert.Equal(New Byte() {&H7C, 7}, line.Read(sensor(1), RAM, 2))
                Assert.Equal(New String() {"Calibrate", "Calibrate"}, events.Completed)
            End Using
        Next
    End Sub
End Class
