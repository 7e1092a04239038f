Imports System.IO
Imports ComLibrary.CommonInterface.Location

Public Class ComLibraryTests

    <Fact>
    Public Sub Bridge_ReportsItsBridges_MovesBytes_AndReportsErrors()
        ' Each list records, in order, what one BridgeI event raises, for the checks below.
        Dim added As New List(Of BridgeInfo), removed As New List(Of String), errors As New List(Of String)
        ' SENSOR_IMAGE points the bridge at a temp copy of the K30 image, so writes stay in the
        ' copy and moving the file later makes the bridge disappear.
        Environment.SetEnvironmentVariable("SENSOR_IMAGE", Path.GetTempFileName())
        File.Copy(SensorLine.Image("K30"), Environment.GetEnvironmentVariable("SENSOR_IMAGE"), True)
        Dim bridge As New BridgeI
        AddHandler bridge.AddBridgeEvent, Sub(info) added.Add(info)
        AddHandler bridge.RemoveBridgeEvent, Sub(id) removed.Add(id)
        AddHandler bridge.ShowError, Sub(message) errors.Add(message)
        ' Connect succeeds once; a second call while already connected is expected to return
        ' False.
        Assert.True(bridge.Connect())
        Assert.False(bridge.Connect())
        ' AddBridgeEvent arrives asynchronously, so the test waits for the first report before
        ' reading added(0).
        SensorLine.WaitFor(Function() added.Count = 1)
        Assert.Equal("USB2IIC-STAND-IN  Version: 1.0 (stand-in)", added(0).ToString())

        ' Choosing a bridge that was never reported makes ShowError fire; two messages exist
        ' afterwards, the first mentioning no bridge.
        bridge.Set_Active_Bridge(New BridgeInfo("USB2IIC-OTHER", ""))
        Assert.Equal(2, errors.Count)
        Assert.Contains("No bridge", errors(0))

        bridge.Set_Active_Bridge(added(0))
        Assert.Equal(2, errors.Count)
        Assert.Equal(New Byte() {0, 0, &H30, 1, 0, 0, &H24}, bridge.GetData(40, RAM, 7).Bytes)
        Dim block0 As Response = bridge.GetData(0, EEPROM)
        Assert.Equal(Response.ECode.Success, block0.Code)
        Assert.Equal(16, block0.Bytes.Length)
        Assert.Equal(&H68, block0.Bytes(0))

        Dim block As Byte() = Enumerable.Range(1, 16).Select(Function(i) CByte(i)).ToArray()
        Assert.Equal(Response.ECode.Success, bridge.SendData(&H300, EEPROM, block).Code)
        ' A length of 0 reads the same 16 bytes as an explicit 16, and with no length GetData also
        ' returns one 16-byte block.
        Assert.Equal(block, bridge.GetData(&H300, EEPROM, 0).Bytes)
        Assert.Equal(block, bridge.GetData(&H300, EEPROM, 16).Bytes)
        bridge.SendData(&H120, RAM, New Byte() {9, 8, 7})
        Assert.Equal(New Byte() {9, 8, 7}, bridge.GetData(&H120, RAM, 3).Bytes)
        ' RAM and EEPROM are separate spaces: the RAM write at 0x120 leaves EEPROM 0x120 zero.
        Assert.Equal(New Byte() {0, 0, 0}, bridge.GetData(&H120, EEPROM, 3).Bytes)

        ' Moving the image away makes the bridge vanish, which raises RemoveBridgeEvent with its
        ' name.
        File.Move(Environment.GetEnvironmentVariable("SENSOR_IMAGE"), Environment.GetEnvironmentVariable("SENSOR_IMAGE") & ".away")
        SensorLine.WaitFor(Function() removed.Count = 1)
        Assert.Equal("USB2IIC-STAND-IN", removed(0))
        ' Without the bridge, a write gives up after 5 seconds and a read after 10 sends.
        Dim write As Task(Of Object) = Task.Run(Function() bridge.SendData(&H300, EEPROM, block))
        ' Both calls run at once on pool tasks, so one 15-second wait covers both limits.
        Dim read As Task(Of Response) = Task.Run(Function() bridge.GetData(&H300, EEPROM, 0))
        Assert.True(Task.WaitAll({write, read}, 15000))
        ' SendData is typed Object: here it returns False, while GetData still returns a Response
        ' carrying GeneralError.
        Assert.Equal(False, write.Result)
        Assert.Equal(Response.ECode.GeneralError, read.Result.Code)
        bridge.Disconnect()
    End Sub

    <Fact>
    Public Sub Uart_ConnectsReadsAndWrites_AndRefusesAMissingPort()
        ' The SensorLine gives a UART transport already connected to a K30 image; Using disposes
        ' it at the end.
        Using line As New SensorLine("K30")
            Dim uart As UARTInterface = line.Transport
            Assert.True(uart.Connected)
            Assert.Equal(New Byte() {0, 0, &H30, 1, 0, 0, &H24}, uart.GetData(40, RAM, 7).Bytes)
            Assert.Equal(16, uart.GetData(0, EEPROM).Bytes.Length)
            Assert.Equal(Response.ECode.Success, uart.SendData(&H300, EEPROM, New Byte() {1, 2, 3, 4}).Code)
            Assert.Equal(New Byte() {1, 2, 3, 4}, uart.GetData(&H300, EEPROM, 4).Bytes)
            Assert.Equal(New Byte() {0, 0, 0, 0}, uart.GetData(&H300, RAM, 4).Bytes)
            uart.Disconnect()
            Assert.False(uart.Connected)
            ' After Disconnect a read reports NoBridge in its Code instead of throwing.
            Assert.Equal(Response.ECode.NoBridge, uart.GetData(40, RAM, 7).Code)
        End Using

        ' A device that never answers: the write fails after 5 seconds.
        Dim silent As String = Path.GetTempFileName() & ".pty"
        ' socat makes a pseudo-terminal linked at the temp path whose other end discards every
        ' byte, so writes go out but nothing ever replies.
        Dim sink As Process = Process.Start("socat", "pty,raw,echo=0,link=" & silent & " SYSTEM:""cat >/dev/null""")
        Try
            ' The link exists only once socat has set up the pty, so connecting waits for it.
            SensorLine.WaitFor(Function() File.Exists(silent))
            Dim mute As New UARTInterface With {._portName = silent}
            Assert.True(mute.Connect())
            Assert.Equal(False, mute.SendData(&H300, EEPROM, New Byte() {1}))
            mute.Disconnect()
        Finally
            sink.Kill()
        End Try

        Dim missing As New UARTInterface
        missing._portName = "/nonexistent/tty"
        ' A port path that does not exist makes Connect return False and leaves Connected False.
        Assert.False(missing.Connect())
        Assert.False(missing.Connected)
    End Sub

    <Fact>
    Public Sub Uart_AutoSense_ListsTheFtdiPorts_AndShowsItsMessageWithoutThem()
        ' A machine with an FTDI port and another serial port.
        Dim sysfs As String = Path.Combine(Path.GetTempPath(), "sysfs-" & Guid.NewGuid().ToString())
        ' Each entry is a tty name and its driver; the tree links class/tty/<name>/device/driver
        ' to drivers/<driver> under the root given in SYSFS_ROOT.
        For Each port In {"ttyUSB0 ftdi_sio", "ttyACM0 cdc_acm"}.Select(Function(p) p.Split(" "c))
            Directory.CreateDirectory(Path.Combine(sysfs, "class", "tty", port(0), "device"))
            Directory.CreateDirectory(Path.Combine(sysfs, "drivers", port(1)))
            Process.Start("ln", "-s " & Path.Combine(sysfs, "drivers", port(1)) & " " & Path.Combine(sysfs, "class", "tty", port(0), "device", "driver")).WaitForExit()
        Next
        ' The message box is closed as soon as it shows.
        Dim closer As New Windows.Forms.Timer With {.Interval = 300}
        Dim buttons As String = Nothing
        AddHandler closer.Tick, Sub()
                                    ' buttons keeps the control texts of the last open form, so it
                                    ' stays Nothing unless some form was shown.
                                    For Each form As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList()
                                        buttons = String.Join(" ", form.Controls.Cast(Of Windows.Forms.Control)().Select(Function(c) c.Text))
                                        form.Close()
                                    Next
                                End Sub
        ' A Windows Forms timer ticks only while messages are pumped, which a modal message box
        ' does.
        closer.Start()
        Try
            Environment.SetEnvironmentVariable("SYSFS_ROOT", sysfs)
            ' Only ttyUSB0, whose driver is ftdi_sio, is listed, as its /dev path.
            Assert.Equal({"/dev/ttyUSB0"}, New UARTInterface().AutoSense())
            Assert.Null(buttons)

            ' With no ports under a missing root, AutoSense shows a message box whose controls
            ' read OK and returns an empty list.
            Environment.SetEnvironmentVariable("SYSFS_ROOT", Path.Combine(sysfs, "missing"))
            Dim ports As List(Of String) = New UARTInterface().AutoSense()
            Assert.Equal("OK", buttons)
            Assert.Empty(ports)
        Finally
            closer.Stop()
            Environment.SetEnvironmentVariable("SYSFS_ROOT", Nothing)
            Directory.Delete(sysfs, True)
        End Try
    End Sub
End Class
