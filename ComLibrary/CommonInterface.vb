''' <summary>
''' Contract shared by the bridge and serial port classes: connect, disconnect, and read or write
''' bytes at an address in EEPROM or RAM.
''' </summary>
Public Interface CommonInterface

    Enum Location
        EEPROM
        RAM
    End Enum

    Function GetData(ByVal Address As Integer, ByVal From As Location, _
     Optional ByVal NumBytes As Integer = 0) As Response

    Function SendData(ByVal Address As Integer, ByVal From As Location, _
     ByVal Bytes() As Byte) As Object

    Function Connect() As Boolean

    Sub Disconnect()

End Interface
