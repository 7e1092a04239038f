''' <summary>
''' Object contains both OutputConfig and its hardware position
''' </summary>
<Serializable()>
Public Structure OutputConfigSerializable
    ''' <summary>
    ''' OutputConfig is a structure, so this field holds a copy; to change it, edit a copy and
    ''' assign it back.
    ''' </summary>
    Public Output As OutputConfig
    Public Position As Integer
End Structure
