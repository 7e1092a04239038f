' Drives a USB-to-I2C bridge through the USB2IIC component to read and write EEPROM or RAM on one
' I2C device. When a bridge arrives, AddBridgeEvent is raised with its version string.
' Set_Active_Bridge powers the bridge, sets its speed and stores its ID in SetBridgeID, which
' SendData and GetData then use together with DeviceID. Both build a command byte, a two-byte
' address and a one-byte additive checksum, lock on the Bridge object, and retry until a reply
' passes CheckSum. Connect must run before any transfer, since every operation goes through
' Bridge.
Imports USB2IIC
Imports ComLibrary.Response
Imports System.Threading

Public Class BridgeI
    Implements CommonInterface

    ''' <summary>
    ''' Created by Connect and cleared by Disconnect. WithEvents ties its connect and disconnect
    ''' events to the handlers below, and SendData and GetData both lock on this object.
    ''' </summary>
    Dim WithEvents Bridge As USB2IICcom_EXE
    Public Event BridgeConnected(ByVal BridgeID As String, ByVal Str As String)
    Public Event AddBridgeEvent(ByVal bridgeInfo As BridgeInfo)
    Public Event RemoveBridgeEvent(ByVal BridgeID As String)
    Public Event ShowError(ByVal Message As String)
    ''' <summary>
    ''' ID of the bridge chosen in Set_Active_Bridge; every transfer addresses this bridge.
    ''' </summary>
    Public SetBridgeID As String
    ''' <summary>
    ''' I2C device address for every transfer. It is narrowed to Byte on each call, so a value above
    ''' 255 throws an overflow exception.
    ''' </summary>
    Public DeviceID As Integer = &H7F

    ''' <summary>
    ''' Separate from CommonInterface.Location; SendData and GetData take the interface's enum, not
    ''' this one.
    ''' </summary>
    Public Enum Location
        EEPROM = 0
        RAM = 1
    End Enum

#Region "UI"

    Public Sub OnBridgeConnect(ByVal BridgeID As String, ByVal Str As String) _
     Handles Bridge.BridgeConnected

        Dim Status As Object
        Dim Version As String = ""
        Dim errCnt As Byte = 0
        ' Makes up to five version queries: errCnt reaches 5 after the fifth failure and ends the
        ' loop. The transfer is aborted after each query, and Version is cleared on failure, so a
        ' bridge that never answers is listed with an empty version.
        Do
            Status = Bridge.GetBridgeVersion(BridgeID, Version)
            Bridge.AbortTransfer()
            If Status = 34 Then Exit Do
            Version = ""
            errCnt += 1
        Loop While errCnt <= 4

        Dim BridgeInfo As BridgeInfo = New BridgeInfo(BridgeID, Version.ToString)
        RaiseEvent AddBridgeEvent(BridgeInfo)

    End Sub

    Public Sub OnBridgeDisconnect(ByVal BridgeID As String) _
     Handles Bridge.BridgeDisconnected

        RaiseEvent RemoveBridgeEvent(BridgeID)

    End Sub

    ''' <summary>
    ''' Errors from SetPower and SetSpeed are only reported through ShowError. The ID is stored and
    ''' True is returned either way.
    ''' </summary>
    Public Function Set_Active_Bridge(ByVal BridgeObj As BridgeInfo) As Object
        Dim Status As Object
        Dim I2CSpeed As Integer = 32
        Dim Power As Integer = 1

        Status = Bridge.SetPower(BridgeObj.BridgeID, Power)
        If Status <> 34 Then
            ErrorMsg(Status)
        End If

        Status = Bridge.SetSpeed(BridgeObj.BridgeID, I2CSpeed)
        If Status <> 34 Then
            ErrorMsg(Status)
        End If

        Me.SetBridgeID = BridgeObj.BridgeID
        Return True
    End Function

    Private Sub Restart_I2C()
        Dim Status As Object
        Dim BridgeID As String = ""

        If GetActiveBridge(BridgeID) Then
            'Reset the I2C
            Status = Bridge.ResetBridge(BridgeID)

            If Status = 34 Then Exit Sub
            ErrorMsg(Status)
        End If
    End Sub

    ''' <summary>
    ''' Disconnect must come first, because Connect does nothing while Bridge is still set.
    ''' </summary>
    Private Sub Restart_Driver()
        Disconnect()
        Thread.Sleep(300)
        Connect()
    End Sub

#End Region

#Region "Commands"

    Public Function SendData(ByVal Address As Integer, ByVal From As CommonInterface.Location, ByVal Bytes() As Byte) As Object Implements ComLibrary.CommonInterface.SendData
        Const I2C_Write_EEPROM = &H30
        Const I2C_Write_RAM = &H10
        Dim Status As Object, Data() As Byte, Returned As Array

        Dim [Continue] As Boolean = False
        Dim NumBytes As Integer
        ' Three header bytes plus the data; AddCheckSum later appends one more byte.
        Dim CommandBytes(Bytes.Length + 2) As Byte

        ' A 16-byte write is encoded as count 0. For example, 4 bytes to EEPROM give 0x30 + 4 =
        ' 0x34.
        If Bytes.Length = 16 Then NumBytes = 0 Else NumBytes = Bytes.Length
        If From = CommonInterface.Location.EEPROM Then CommandBytes(0) = CType(I2C_Write_EEPROM + NumBytes, Byte) _
         Else If From = CommonInterface.Location.RAM Then CommandBytes(0) = CType(I2C_Write_RAM + NumBytes, Byte)

        ' Only the low 16 bits of Address are sent, high byte first on a little-endian machine, so
        ' 0x1234 becomes 0x12, 0x34.
        Data = BitConverter.GetBytes(Address)
        CommandBytes(1) = Data(1)
        CommandBytes(2) = Data(0)

        For Index As Integer = 0 To Bytes.Length - 1

            CommandBytes(Index + 3) = Bytes(Index)

        Next

        AddCheckSum(CommandBytes)

        Dim BridgeID As String = ""
        Dim DeviceID As Byte = CType(Me.DeviceID, Byte)
        If Not GetActiveBridge(BridgeID) Then
            Return False
        End If

        ' Retries for up to 5 seconds, as UARTInterface.SendData does. Success needs the 3-byte
        ' reply to pass CheckSum and start with 0x11 or 0x31.
        Dim reference = Now
        ' Continue Do leaves the SyncLock, so the lock is released between attempts. Failure
        ' returns a Boolean and success returns a Response, so callers must test the result's
        ' type.
        Do While [Continue] = False And Now() - reference < TimeSpan.FromSeconds(5)

            SyncLock Bridge

                Status = Bridge.SendIICdata(BridgeID, DeviceID, CommandBytes)
                If Status <> 34 Then
                    Thread.Sleep(20)
                    Continue Do
                End If

                Thread.Sleep(20)
                Returned = Nothing
                Status = Bridge.ReadIICdata(BridgeID, DeviceID, 3, Returned)

                If Status = 34 Then
                    If CheckSum(Returned) AndAlso (Returned(0) = &H11 Or Returned(0) = &H31) Then
                        Return New Response(Response.ECode.Success)
                    End If
                End If
            End SyncLock

        Loop
        'indicate total failure
        Return False
    End Function

    ''' <summary>
    ''' NumBytes 0 or 16 means a 16-byte read, encoded as 0 in the command byte. The reply is
    ''' NumBytes + 2 bytes: a leading byte, the data, then the checksum.
    ''' </summary>
    Public Function GetData(ByVal Address As Integer, ByVal From As CommonInterface.Location, Optional ByVal NumBytes As Integer = 0) As Response Implements ComLibrary.CommonInterface.GetData
        Const I2C_Read_EEPROM = &H40
        Const I2C_Read_RAM = &H20

        Dim BridgeID As String = ""
        Dim DeviceID As Byte = CType(Me.DeviceID, Byte)
        If Not GetActiveBridge(BridgeID) Then Return New Response(Response.ECode.NoBridge)

        Dim Data() As Byte

        ' Command byte, two address bytes, then a checksum. Reading 4 bytes of RAM gives command
        ' 0x24, and the reply is 6 bytes with the data in positions 1 to 4.
        Dim CommandBytes(2) As Byte
        If NumBytes = 16 Then NumBytes = 0
        If From = CommonInterface.Location.EEPROM Then CommandBytes(0) = CType(I2C_Read_EEPROM + NumBytes, Byte) _
        Else If From = CommonInterface.Location.RAM Then CommandBytes(0) = CType(I2C_Read_RAM + NumBytes, Byte)
        Data = BitConverter.GetBytes(Address)
        CommandBytes(1) = Data(1)
        CommandBytes(2) = Data(0)
        AddCheckSum(CommandBytes)

        Dim Status As Object = Nothing
        Dim Rets As Array = Nothing
        Dim CheckSumStatus As Object

        ' The read command is sent up to 10 times, 20 ms apart, until status 34. After that come up
        ' to 10 reads, each with at most two attempts, until the checksum matches.
        SyncLock Bridge

            'Send read command
            Dim sends As Integer = 0
            Do While Status <> 34 And sends < 10

                Status = Bridge.SendIICdata(BridgeID, DeviceID, CommandBytes)
                Thread.Sleep(20)
                sends += 1

            Loop
            If Status <> 34 Then Return New Response(Response.ECode.GeneralError)

            ' Restores the real count after the command byte used 0 for 16, so 18 bytes are read.
            If NumBytes = 0 Then NumBytes = 16

            Status = 0
            CheckSumStatus = False
            Dim numerrors As Integer = 0
            Do While CheckSumStatus <> True And numerrors < 10

                Dim attempts As Integer = 0

                Do While Status <> 34 And attempts < 2

                    Status = Bridge.ReadIICdata(BridgeID, DeviceID, NumBytes + 2, Rets)
                    If Status <> 34 Then Thread.Sleep(20)

                    attempts += 1

                Loop

                ' A pass whose reads all failed has no reply to check.
                CheckSumStatus = Status = 34 AndAlso CheckSum(Rets)
                If CheckSumStatus = False Then Thread.Sleep(20)
                Status = 0
                numerrors += 1

            Loop

        End SyncLock

        If CheckSumStatus = True Then

            ' A leading byte equal to a bare read command value is treated as an error reply, even
            ' when the checksum matched.
            If Rets(0) = &H20 Or Rets(0) = &H40 Then Return New Response(Response.ECode.GeneralError)

            Dim DataBytes(NumBytes - 1) As Byte

            For count As Integer = 1 To NumBytes Step 1
                DataBytes(count - 1) = Rets(count)
            Next

            Return New Response(Response.ECode.Success, DataBytes)
        Else
            Return New Response(Response.ECode.BadChecksum)
        End If

    End Function

    ''' <summary>
    ''' Copies SetBridgeID into the ByRef argument and returns True in every case, even when no
    ''' bridge has been selected.
    ''' </summary>
    Private Function GetActiveBridge(ByRef BridgeID As String) As Boolean
        BridgeID = Me.SetBridgeID
        Return True
    End Function

    ''' <summary>
    ''' Turns a bridge status code into text through GetStatusMsg and raises ShowError. Status 7
    ''' also aborts the pending transfer.
    ''' </summary>
    Private Sub ErrorMsg(ByVal r As Integer)
        Dim Msg As String = Bridge.GetStatusMsg(r)
        RaiseEvent ShowError(Msg)
        If r = 7 Then Bridge.AbortTransfer()
    End Sub

#End Region

#Region "Helper Methods"

    Public Function Connect() As Boolean Implements ComLibrary.CommonInterface.Connect
        If Not Bridge Is Nothing Then Return False
        Bridge = New USB2IICcom_EXE
        Bridge.InitUSB2IIC(System.Diagnostics.Process.GetCurrentProcess.Id)
        Return True
    End Function

    Public Sub Disconnect() Implements ComLibrary.CommonInterface.Disconnect
        ' Dropping the WithEvents reference unhooks the event handlers. GetTotalMemory(True)
        ' forces a full garbage collection before returning.
        Bridge = Nothing
        GC.GetTotalMemory(True)
    End Sub

    ''' <summary>
    ''' Sums every byte except the last modulo 256 and compares the result with the last byte. A
    ''' last byte of 0xFF is accepted whatever the sum, and an empty array throws.
    ''' </summary>
    Private Function CheckSum(ByRef Bytes() As Byte) As Object
        Dim Total As Integer, CheckSumVal As Byte
        Dim RecCheckSumVal As Byte = Bytes(Bytes.Length - 1)
        CheckSumVal = 0
        For i = 0 To Bytes.Length - 2

            Total += Bytes(i)

        Next

        CheckSumVal = Total Mod 256

        If CheckSumVal = RecCheckSumVal Or RecCheckSumVal = &HFF Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' ByRef is needed because ReDim Preserve replaces the array with one a byte longer. For
    ''' example, 0x34, 0x12 and 0x34 sum to 0x7A, which becomes the new last byte.
    ''' </summary>
    Private Sub AddCheckSum(ByRef Bytes() As Byte)
        Dim Total As Integer, CheckSumVal As Byte
        ReDim Preserve Bytes(Bytes.Length)
        CheckSumVal = 0
        For i = 0 To Bytes.Length - 2
            Total += Bytes(i)
        Next
        CheckSumVal = Total Mod 256
        Bytes(Bytes.Length - 1) = CheckSumVal
    End Sub

#End Region

End Class
