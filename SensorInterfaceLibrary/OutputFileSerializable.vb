''' <summary>
''' Object that is write to file with serialization
''' Contains the type of the sensor as well as a list of outputs
''' </summary>
<Serializable()>
Public Structure OutputFileSerializable
    Public SensorType As ThreadDispatcher.SensorType
    ''' <summary>
    ''' This is Nothing in a new structure, so assign a list before adding outputs.
    ''' </summary>
    Public Outputs As List(Of OutputConfigSerializable)
End Structure
