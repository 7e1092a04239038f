''' <summary>
''' Runs the base poll and then raises a "Poll" completion event, and DK22 passes its worker to the
''' SensorData base.
''' </summary>
Public Class IK22
    Inherits SensorWorker

    Public Sub New(ByRef Bridge As ComLibrary.CommonInterface)
        MyBase.New(Bridge)

    End Sub

    Public Overrides Sub Poll()
        MyBase.Poll()


        Dim Args As New TaskCompleteEventArgs("Poll")
        CompleteEventRaiser(Me, Args)
    End Sub


End Class


Public Class DK22
    Inherits SensorData

    Public Sub New(ByRef SensorInterface As SensorWorker)
        MyBase.New(SensorInterface)

    End Sub

End Class
