''' <summary>
''' Passes information about a task which completed unsucessfully
''' </summary>
Public Class TaskErrorEventArgs : Inherits EventArgs
    Private _Task As String
    Private _TaskError As TaskErrorEnum
    ''' <summary>
    ''' Describes the error
    ''' </summary>
    ''' <returns>The Error that occured while trying to complete the task</returns>
    Public ReadOnly Property TaskError()
        Get
            ' The property has no declared type, so this enum reaches callers boxed as Object and
            ' must be cast back to TaskErrorEnum.
            Return _TaskError
        End Get
    End Property
    ''' <summary>
    ''' Returns the task which suffered the error 
    ''' </summary>
    ''' <returns>The task name</returns>
    Public ReadOnly Property Task()
        Get
            Return _Task
        End Get
    End Property
    ''' <param name="Task">The task that was being completed when the error occured</param>
    ''' <param name="TaskError">The Error that occured while trying to complete the task</param>
    Public Sub New(ByVal Task As String, ByVal TaskError As TaskErrorEnum)
        _Task = Task
        _TaskError = TaskError
    End Sub
    ''' <summary>
    ''' Values are numbered explicitly. OutOfRange is raised by Save_Output's range check and by a
    ''' failed Save_LED, TaskNotValid by the dispatcher when the method lookup fails, and
    ''' IncorrectValueType by the dispatcher when a job's values do not fit its method or make it
    ''' throw.
    ''' </summary>
    Public Enum TaskErrorEnum
        IncorrectValueType = 0
        RemoveJumper = 1
        TaskNotValid = 2
        OutOfRange = 3
    End Enum
End Class
