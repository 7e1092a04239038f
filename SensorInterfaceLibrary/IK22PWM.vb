''' <summary>
''' Mirrors a device's meter control, fraction and ABC settings in public fields and writes them
''' back to device RAM through the bridge. Poll reads address 62 (meter control), the block at 64
''' (ABC settings and static fraction) and address 20 (current fraction), and decodes them into the
''' fields. SaveFrac and SaveABC write to the same addresses, so SaveFrac depends on the bit state
''' Poll decoded.
''' </summary>
Public Class IK22PWM
    Inherits SensorWorker

    Public StaticFracValue As Byte
    Public DynamicFrac As Boolean
    Public Frac As Boolean
    Public CurrentFrac As Byte
    Public MeterControl As Byte
    Public ABCTarget As Integer
    Public TimeSinceLast As Integer
    Public ABCInterval As Integer

    Public Sub New(ByRef Bridge As ComLibrary.CommonInterface)
        MyBase.New(Bridge)
    End Sub
    ''' <summary>
    ''' A set bit 4 or bit 8 means off. MeterControl, Frac and DynamicFrac must come from the last
    ''' Poll or SaveFrac, or the Byte can overflow or change another bit.
    ''' </summary>
    Public Sub SaveFrac(ByVal iStaticFrac As Byte, ByVal iFrac As Boolean, ByVal iDynFrac As Boolean)
        ' A flag changes its bit only when the requested state differs, so the mask moves by
        ' exactly 4 or 8. For example, with MeterControl 0 and Frac True, SaveFrac(x, False, True)
        ' adds 4 and gives 4, which means the fraction is off.
        If Not Frac = iFrac Then
            If Frac Then
                MeterControl += 4
            Else
                MeterControl -= 4
            End If
            Frac = iFrac
        End If
        If Not DynamicFrac = iDynFrac Then
            If DynamicFrac Then
                MeterControl += 8
            Else
                MeterControl -= 8
            End If
            DynamicFrac = iDynFrac
        End If

        Dim Data() As Byte = New Byte() {MeterControl}
        TheBridge.SendData(62, ComLibrary.CommonInterface.Location.RAM, Data)
        Data = New Byte() {iStaticFrac}
        ' Address 74 is offset 10 of the block Poll reads at 64, which is where StaticFracValue
        ' comes from.
        TheBridge.SendData(74, ComLibrary.CommonInterface.Location.RAM, Data)


    End Sub


    Public Sub SaveABC(ByVal Target As Integer, ByVal iTimeSinceLast As Integer, ByVal Interval As Integer)

        ' Keeps only the low two bytes and sends them high byte first. On a little-endian machine
        ' Interval 300 gives {&H2C, &H01, 0, 0} and is sent as {&H01, &H2C}, and values above
        ' 65535 lose their upper bytes.
        Dim TempData() As Byte = BitConverter.GetBytes(Interval)
        Dim Data(1) As Byte
        Data(0) = TempData(1)
        Data(1) = TempData(0)
        TheBridge.SendData(64, ComLibrary.CommonInterface.Location.RAM, Data)

        TempData = BitConverter.GetBytes(iTimeSinceLast)
        Data(0) = TempData(1)
        Data(1) = TempData(0)
        TheBridge.SendData(68, ComLibrary.CommonInterface.Location.RAM, Data)

        Dim Args As New TaskCompleteEventArgs("SaveABC")
        CompleteEventRaiser(Me, Args)
    End Sub

    Public Overrides Sub Poll()
        MyBase.Poll()

        Dim MeterControl As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        ' Each read is retried with no limit until it succeeds, so Poll blocks for as long as the
        ' device does not answer.
        Do Until MeterControl.Code = ComLibrary.Response.ECode.Success
            MeterControl = TheBridge.GetData(62, ComLibrary.CommonInterface.Location.RAM, 1) 'Read Meter control
        Loop

        Dim ABC As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until ABC.Code = ComLibrary.Response.ECode.Success
            ABC = TheBridge.GetData(64, ComLibrary.CommonInterface.Location.RAM, 0) 'Read ABC config
        Loop

        Dim FracRes As ComLibrary.Response = New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until FracRes.Code = ComLibrary.Response.ECode.Success
            FracRes = TheBridge.GetData(20, ComLibrary.CommonInterface.Location.RAM, 1) 'Read current fraction
        Loop

        'Poll Meter Control
        Me.MeterControl = MeterControl.Bytes(0)
        If (Me.MeterControl And 4) <> 0 Then Me.Frac = False Else Me.Frac = True
        If (Me.MeterControl And 8) <> 0 Then Me.DynamicFrac = False Else Me.DynamicFrac = True

        'Poll Current Fraction
        Me.CurrentFrac = FracRes.Bytes(0)
        Me.StaticFracValue = ABC.Bytes(10)

        'Read ABC config
        Me.ABCTarget = 0
        ' Rebuilds the high-first pairs SaveABC writes at 64 and 68, which are offsets 0 and 4 of
        ' this block. For example, bytes 1 and 44 give 300.
        Me.ABCInterval = (ABC.Bytes(0) * 256) + ABC.Bytes(1)
        Me.TimeSinceLast = (ABC.Bytes(4) * 256) + ABC.Bytes(5)

        Dim Args As New TaskCompleteEventArgs("Poll")
        CompleteEventRaiser(Me, Args)
    End Sub

End Class
