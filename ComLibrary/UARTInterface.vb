Option Explicit On

Imports System.IO.Ports
Imports System.Management
Imports System.Threading
Imports ComLibrary.Response

''' <summary>
''' Serial implementation. Packets start with 0xFE, then a command byte, the address high byte
''' first, and a count. A CRC-16 is appended low byte first.
''' </summary>
Public Class UARTInterface
    Implements CommonInterface

#Region "Class Variables"
    Dim _baudRate As String = String.Empty
    Dim _parity As String = String.Empty
    Dim _stopBits As String = String.Empty
    Dim _dataBits As String = String.Empty
    Public _portName As String = String.Empty
    Private _connectionStatus As Boolean = False
    Dim comPort As New System.IO.Ports.SerialPort


#End Region

    ''' <summary>
    ''' The defaults give 9600 baud, 8 data bits, no parity and 1 stop bit. They are parsed only in
    ''' Connect, so they must be valid integers or names of the StopBits and Parity enums.
    ''' </summary>
    Public Sub New()
        _baudRate = "9600"
        _parity = "None"
        _stopBits = "1"
        _dataBits = "8"
    End Sub

    ReadOnly Property Connected() As Boolean
        Get
            Return _connectionStatus
        End Get
    End Property

    ''' <summary>
    ''' Returns the names of WMI serial ports whose InstanceName starts with FTDIBUS. If the query
    ''' fails, it shows a message box and returns whatever was collected, possibly an empty list.
    ''' </summary>
    Function AutoSense()
        Dim search As ManagementObjectSearcher
        Dim searchCollection As ManagementObjectCollection
        Dim prop As ManagementObject
        Dim SerialPorts As New List(Of String)

        Try
            'NOTE:
            'The following query does not work in Vista Home Premium.
            'Connect to WMI, query for PortName & InstanceName where the Instance is like FTDIBUS.
            search = New ManagementObjectSearcher("root\WMI", "SELECT InstanceName, PortName FROM MSSerial_PortName")
            searchCollection = search.Get()

            For Each prop In searchCollection

                If prop.GetPropertyValue("InstanceName").ToString.StartsWith("FTDIBUS") Then

                    SerialPorts.Add(CType(prop.GetPropertyValue("PortName"), String))

                End If

            Next

        Catch ex As Exception
            'NOTE: This most often occurs because the driver is NOT installed!
            MsgBox("WMI Search Failed. Please select a port.")
        End Try

        Return SerialPorts
    End Function

    ''' <summary>
    ''' Reopens the port with the current settings, so _portName must be set first. Any exception
    ''' returns False and leaves Connected unchanged.
    ''' </summary>
    Function Connect() As Boolean Implements CommonInterface.Connect
        Try
            If comPort.IsOpen Then comPort.Close()
            comPort.BaudRate = Integer.Parse(_baudRate)
            comPort.DataBits = Integer.Parse(_dataBits)
            comPort.StopBits = CType(System.Enum.Parse(GetType(System.IO.Ports.StopBits), _stopBits), System.IO.Ports.StopBits)
            comPort.Parity = CType(System.Enum.Parse(GetType(System.IO.Ports.Parity), _parity), System.IO.Ports.Parity)
            comPort.PortName = _portName
            comPort.Open()
            Me._connectionStatus = True
            Return True
        Catch opEx As Exception
            Return False
        End Try
    End Function

    Sub Disconnect() Implements CommonInterface.Disconnect
        If comPort.IsOpen = True Then
            comPort.Close()
            Me._connectionStatus = False
        End If
    End Sub

#Region "Methods"

    ''' <summary>
    ''' Expects a reply of NumBytes + 5 bytes whose byte 1 echoes 0x44 or 0x46. For 16 bytes, the
    ''' reply is 21 bytes with data at 3 through 18.
    ''' </summary>
    Function GetData(ByVal Address As Integer, ByVal From As CommonInterface.Location, Optional ByVal NumBytes As Integer = Nothing) As Response Implements CommonInterface.GetData
        If NumBytes = 0 Then NumBytes = 16
        'Prepare receive buffer
        Dim ReceivedBytes As Byte()
        ReDim ReceivedBytes(NumBytes + 4)
        Dim success As Boolean = False

        'Package address
        Dim CommandBytes As Byte()
        Dim addressBytes() As Byte
        ReDim CommandBytes(4)
        CommandBytes(0) = &HFE

        'Package read command
        If From = CommonInterface.Location.EEPROM Then
            CommandBytes(1) = &H46
        ElseIf From = CommonInterface.Location.RAM Then
            CommandBytes(1) = &H44
        End If

        addressBytes = BitConverter.GetBytes(Address)
        CommandBytes(2) = addressBytes(1)
        CommandBytes(3) = addressBytes(0)
        ' The count must fit in a byte, so values above 255 throw an overflow exception here.
        CommandBytes(4) = CType(NumBytes, Byte)

        'Add CRC
        AddCheckSum(CommandBytes)

        'Check for port
        If Not comPort.IsOpen Then
            Return New Response(Response.ECode.NoBridge)
        End If

        ' Retries until a reply passes. Each attempt waits about 90 ms for the full reply before
        ' resending, and there is no limit on attempts.
        Do While Not success
            ' GetData and SendData both lock on Me, so transfers on one instance never interleave
            ' on the port.
            SyncLock Me
                'Clear buffer
                comPort.DiscardInBuffer()

                'Transmit Command
                comPort.Write(CommandBytes, 0, CommandBytes.Length)

                'Wait until we receive proper amount of data within specificed time
                Dim timeStart = Now
                Dim timeout As Boolean = False

                Do Until comPort.BytesToRead >= NumBytes + 5
                    Thread.Sleep(5)
                    Dim elapsedTime = Now() - timeStart
                    If elapsedTime > TimeSpan.FromMilliseconds(90) Then
                        timeout = True
                        Exit Do
                    End If
                Loop

                'Regardless of whether the port is still processing or not, go ahead and get the data and throw it away
                If Not timeout Then
                    comPort.Read(ReceivedBytes, 0, NumBytes + 5)

                    'Check for error in packet
                    If (ReceivedBytes(1) <> &H44 And ReceivedBytes(1) <> &H46) Or Not ValidatePacket(ReceivedBytes) Then
                        Thread.Sleep(5)
                        ' The GoTo leaves the SyncLock, releasing the lock before the next
                        ' attempt.
                        GoTo Loop_End
                    End If
                    Exit Do
                End If
            End SyncLock
Loop_End:
            'Keep trying to send until we get a valid response
        Loop

        'Check For NACK
        Dim Rets() As Byte = Nothing
        Dim Status As Object = True

        Rets = ReceivedBytes

        If Status = True Then

            'Error Trapping
            If Rets(1) <> &H44 And Rets(1) <> &H46 Then Return New Response(Response.ECode.GeneralError)
            Dim DataBytes(NumBytes - 1) As Byte

            ' Data is copied from reply bytes 3 through NumBytes + 2.
            For count As Integer = 3 To NumBytes + 2 Step 1
                DataBytes(count - 3) = Rets(count)
            Next

            Return New Response(Response.ECode.Success, DataBytes)

            'Failed checksum
        Else
            Return New Response(Response.ECode.BadChecksum)
        End If
    End Function

    ''' <summary>
    ''' The packet is 0xFE, then 0x43 for EEPROM or 0x41 for RAM, the address, the count, the data
    ''' and a 2-byte CRC. Four data bytes give an 11-byte packet.
    ''' </summary>
    Function SendData(ByVal Address As Integer, ByVal From As CommonInterface.Location, ByVal Bytes() As Byte) As Object Implements CommonInterface.SendData

        Dim addressBytes() As Byte
        Dim success As Boolean = False
        Dim CommandBytes() As Byte
        ReDim CommandBytes(Bytes.Length + 4)
        Dim NumBytes As Integer = Bytes.Length
        Dim index As Integer

        'Add Command
        CommandBytes(0) = &HFE

        'Add Mailbox Write flag
        If From = CommonInterface.Location.EEPROM Then
            CommandBytes(1) = &H43
        ElseIf From = CommonInterface.Location.RAM Then
            CommandBytes(1) = &H41 'option 'a'
        End If

        'Add address
        addressBytes = BitConverter.GetBytes(Address)
        CommandBytes(2) = addressBytes(1)
        CommandBytes(3) = addressBytes(0)

        'Add number to be written
        CommandBytes(4) = CType(NumBytes, Byte)

        'Add bytes
        index = 0
        For index = 0 To Bytes.Length - 1
            CommandBytes(index + 5) = Bytes(index)
        Next

        'Add CRC
        AddCheckSum(CommandBytes)

        'check for port
        If Not comPort.IsOpen Then
            Return False
        End If

        'Timeout after certain length of time
        Dim reference = Now
        ' Retries for up to 5 seconds. Each attempt waits up to 100 ms for a 3-byte reply whose
        ' byte 1 echoes 0x41 or 0x43. A timed-out attempt also sleeps 200 ms while holding the
        ' lock.
        Do While Not success And Now() - reference < TimeSpan.FromSeconds(5)

            SyncLock Me
                comPort.DiscardInBuffer()

                'Transmit Command
                comPort.Write(CommandBytes, 0, CommandBytes.Length)

                'Wait Until All Bytes Have Been Transmitted
                Do Until comPort.BytesToWrite <= 0
                    Thread.Sleep(10)
                Loop

                Dim responseBytes(2) As Byte

                'Wait until we receive all three bytes of response but always within specified time
                Dim timeStart = Now
                Dim timeout As Boolean = False

                Do Until comPort.BytesToRead >= 3
                    Thread.Sleep(10)
                    Dim elapsedTime = Now() - timeStart
                    If elapsedTime > TimeSpan.FromMilliseconds(100) Then
                        timeout = True
                        Exit Do
                    End If
                Loop

                'Regardless of whether the port is still processing or not, go ahead and get the data and throw it away
                If Not timeout Then
                    comPort.Read(responseBytes, 0, 3)
                    ' Check for NACK
                    If (responseBytes(1) <> &H41 And responseBytes(1) <> &H43) Then
                        Thread.Sleep(20)
                        GoTo Loop_End
                    Else
                        'If this all worked, we were successful, and thus can exit the Do loop...
                        Return New Response(Response.ECode.Success)
                    End If
                End If
                Thread.Sleep(200)
            End SyncLock
Loop_End:
        Loop

        'indicate total failure;
        Return False

    End Function

    ''' <summary>
    ''' The well-known Modbus CRC-16: initial value 0xFFFF and reflected polynomial 0xA001, computed
    ''' over the first mNum bytes.
    ''' </summary>
    Private Function CRC16(ByVal MB_aray() As Byte, ByVal mNum As Integer) As Long
        Dim Message_CRC As Long = 0
        Dim WORD_CRC As UInt32
        Dim Test_CRC As UInt32
        Dim testNum As Long
        Dim bitnum As Integer
        WORD_CRC = &HFFFFUI

        testNum = 0

        For testNum = 0 To mNum - 1 Step 1
            Test_CRC = WORD_CRC
            WORD_CRC = (Test_CRC Xor MB_aray(CType(testNum, Integer)))
            bitnum = 0
            While bitnum <= 7
                If (WORD_CRC And 1) <> 0 Then
                    WORD_CRC = ((WORD_CRC >> 1) Xor &HA001UI)
                Else
                    WORD_CRC = WORD_CRC >> 1
                End If
                bitnum = bitnum + 1
            End While
        Next
        Return CType(WORD_CRC And &HFFFF, Int64)
    End Function

    Private Function ValidatePacket(ByVal Packet() As Byte) As Boolean
        Dim calculatedChecksum As Integer
        Dim packetChecksum As Integer

        calculatedChecksum = CType(CRC16(Packet, Packet.Length - 2), Integer)
        ' The received CRC is read low byte first, matching the order AddCheckSum writes on a
        ' little-endian machine.
        packetChecksum = BitConverter.ToUInt16(Packet, Packet.Length - 2)

        If calculatedChecksum <> packetChecksum Then
            Return False
        End If

        Return True
    End Function

    Private Sub AddCheckSum(ByRef Packet() As Byte)
        'Append checksum
        Dim extendedPacket() As Byte
        ' The caller's array is replaced by a new one that is two bytes longer. For example, a
        ' 5-byte read command becomes 7 bytes.
        Dim checksum As Byte() = BitConverter.GetBytes(CType(CRC16(Packet, Packet.Length), UShort))
        ReDim extendedPacket(Packet.Length + 1)
        Packet.CopyTo(extendedPacket, 0)
        checksum.CopyTo(extendedPacket, Packet.Length)

        Packet = extendedPacket
    End Sub

#End Region

End Class
