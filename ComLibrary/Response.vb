''' <summary>
''' Result of a transfer. Bytes holds data only on a successful GetData; otherwise it is Nothing.
''' </summary>
Public Class Response

    Public Code As ECode
    Public Bytes() As Byte

    Public Sub New(Optional ByVal ErrorCode As ECode = ECode.NoResponse, _
        Optional ByVal ReponseBytes() As Byte = Nothing)

        Code = ErrorCode
        Bytes = ReponseBytes

    End Sub

    Public Enum ECode
        NoResponse
        NoBridge
        GeneralError
        SensorBusy
        Success
        BadChecksum
        ' Start values that callers give a Response before their read's retry loop.
        Null
        OK
        Error_
        ' Another name for Success: a read that returned its data.
        Data = Success
    End Enum

End Class
