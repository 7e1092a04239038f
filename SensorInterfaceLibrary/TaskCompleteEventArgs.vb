''' <summary>
''' Carries the name of a finished task, such as "Poll" or "SaveABC", which the dispatcher forwards
''' unchanged before clearing its current job.
''' </summary>
Public Class TaskCompleteEventArgs : Inherits EventArgs
    Private _Task As String
    Public ReadOnly Property Task() As String
        Get
            Return _Task
        End Get
    End Property
    Public Sub New(ByVal Task As String)
        _Task = Task
    End Sub
End Class
