''' <summary>
''' Contains all the sensor data
''' </summary>
Public Class SensorData
    ''' <summary>
    ''' The real sensor interface that holds to the methods
    ''' </summary>
    ''' <remarks>Also holds the properties</remarks>
    Protected WithEvents _SensorInterface As SensorWorker
    ''' <summary>
    ''' Keeps a reference to the worker rather than copies, so each property below returns whatever
    ''' the worker holds from its latest poll.
    ''' </summary>
    Public Sub New(ByRef SensorInterface As SensorWorker)
        _SensorInterface = SensorInterface
    End Sub
    ''' <summary>
    ''' Returns the CO2 [PPM] of the Sensor
    ''' </summary>
    Public ReadOnly Property CO2() As Integer
        Get
            Return _SensorInterface.CO2
        End Get
    End Property
    ''' <summary>
    ''' Returns the Sensor's S/n
    ''' </summary>
    Public ReadOnly Property Seial() As String
        Get
            Return _SensorInterface.Serial
        End Get
    End Property
    ''' <summary>
    ''' Returns the Error code
    ''' </summary>
    ''' <returns>Error Code</returns>
    Public ReadOnly Property ErrorCode() As String
        Get
            Return _SensorInterface.ErrorCode
        End Get
    End Property
End Class
