Public Class TaskProgressUpdateEventArgs : Inherits EventArgs
    'Use Progress Changed() in the primary form to Update a progress bar Update = e.PercentComplete
    Private _PercentComplete As Integer
    ''' <summary>
    ''' Task name supplied by the raiser. The dispatcher forwards these args unchanged from the
    ''' sensor worker.
    ''' </summary>
    Private _Task As String
    ''' <summary>
    ''' Returns the percentage of completeness
    ''' </summary>
    ''' <returns>Returns an integer 1-100%</returns>
    Public ReadOnly Property PercentComplete()
        Get
            ' PercentComplete has no declared type, so it returns Object. The value is stored
            ' unchecked, so any 1-100 range depends on the code that raises it.
            Return _PercentComplete
        End Get
    End Property
    ''' <summary>
    ''' The name of the Task 
    ''' </summary>
    ''' <returns>Name of the Task</returns>
    Public ReadOnly Property Task() As String
        Get
            Return _Task
        End Get
    End Property
    ''' <summary>
    ''' Passes information about the Percentage Complete
    ''' </summary>
    ''' <param name="Task">The name of the task</param>
    ''' <param name="PercentComplete">The percentage complete</param>
    Sub New(ByVal Task As String, ByVal PercentComplete As Integer)
        _PercentComplete = PercentComplete
        _Task = Task
    End Sub
End Class
