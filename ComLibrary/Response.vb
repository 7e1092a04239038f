''' <summary>
''' Result of a transfer: an ECode status plus, for successful reads, the data bytes. With no
''' arguments it holds NoResponse and no bytes.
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
    End Enum

End Class
