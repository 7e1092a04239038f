''' <summary>
''' Stores Jobs and Task information for the Job Dispatcher
''' </summary>
Public Class TaskAttributes
    ''' <summary>
    ''' Must exactly match a public method name on the detected sensor class. The dispatcher looks
    ''' it up by reflection and raises TaskNotValid when nothing matches.
    ''' </summary>
    Private _TasktoComplete As String
    ''' <summary>
    ''' Passed as the argument list to MethodInfo.Invoke, so its length and element types must match
    ''' the target method's parameters.
    ''' </summary>
    Private _ValuetoWrite() As Object
    ''' <summary>
    ''' Stores/Returns the task to be completed
    ''' </summary> 
    ''' <value>The name of the Task to be completed</value>
    ''' <returns>The Task to be completed</returns>
    Public Property TaskToComplete() As String
        Get
            Return _TasktoComplete
        End Get
        Set(ByVal value As String)
            _TasktoComplete = value
        End Set
    End Property
    ''' <summary>
    ''' Stores/Returns the value to be Written In the form of an object array.
    ''' </summary>
    ''' <value>The value or array to be written  in the form of an object array</value>
    ''' <returns>The value or array</returns>
    Public Property Value() As Object()
        Get
            Return _ValuetoWrite
        End Get
        Set(ByVal value As Object())
            _ValuetoWrite = value
        End Set
    End Property
    ''' <summary>
    ''' A task and value have to be passed to construct this class
    ''' </summary> 
    ''' <param name="TaskToComplete">The name of the Task to be completed</param>
    ''' <param name="Value">The value(s) to be written as an object array</param> 
    Public Sub New(ByVal TaskToComplete As String, Optional ByVal Value As Object = Nothing)
        ' Value must be an Object array or Nothing, because it is converted implicitly to Object()
        ' and anything else fails that conversion at run time.
        _TasktoComplete = TaskToComplete
        _ValuetoWrite = Value
    End Sub
End Class
