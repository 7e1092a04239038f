Imports System.Reflection
Imports System.Threading

Public Class DispatcherTests

    ''' <summary>
    ''' Reads a private Thread field of ThreadDispatcher by name through reflection, so the tests
    ''' can check that its threads have ended.
    ''' </summary>
    Private Shared Function ThreadOf(ByVal dispatcher As ThreadDispatcher, ByVal name As String) As Thread
        Return GetType(ThreadDispatcher).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dispatcher)
    End Function

    <Fact>
    Public Sub Dispatcher_IdentifiesTheSensor_AndPicksTheWorkerForEachMeterIdGroup()
        ' Each image name maps to the worker type the dispatcher should create for its meter ID.
        Dim expected As New Dictionary(Of String, Type) From {
            {"K22LO", GetType(IK22)}, {"K22PWM", GetType(IK22PWM)}, {"K30", GetType(IK30)},
            {"K33BLG", GetType(IK33)}, {"K33ICB", GetType(IK33ICB)}, {"eSense", GetType(IeSense)}}
        For Each pair In expected
            Using line As New SensorLine(pair.Key)
                Dim dispatcher As New ThreadDispatcher(line.Transport)
                ' Constructing the dispatcher identifies the sensor; MeterID prints as the image
                ' name and Serial is the four RAM bytes at 40 in BitConverter's dash-separated
                ' hex.
                Assert.Equal(pair.Key, dispatcher.MeterID.ToString())
                Assert.IsType(pair.Value, dispatcher._SensorInterface)
                Assert.Equal(BitConverter.ToString(line.Read(40, CommonInterface.Location.RAM, 4)), dispatcher._SensorInterface.Serial)
            End Using
        Next
        ' A meter ID that no worker serves.
        Using line As New SensorLine("K22LO", bridge:=True)
            ' Writing 0x7E into RAM byte 46 gives a meter ID that no worker takes, so the
            ' constructor throws.
            line.Transport.SendData(46, CommonInterface.Location.RAM, New Byte() {&H7E})
            Assert.Throws(Of Exception)(Function() New ThreadDispatcher(line.Transport))
        End Using
    End Sub

    <Fact>
    Public Sub Dispatcher_RunsQueuedJobs_RejectsUnknownTasks_AndStops()
        Using line As New SensorLine("K30", bridge:=True)
            Dim dispatcher As New ThreadDispatcher(line.Transport)
            Dim events As New Events(dispatcher)
            dispatcher.AddJob(New TaskAttributes("SaveABC", New Object() {0, 12, 250}))
            dispatcher.AddJob(New TaskAttributes("NoSuchTask"))
            dispatcher.AddJob(New TaskAttributes("SaveABC", New Object() {0}))
            ' Queued before Start, the jobs only wait: all three are counted and Busy is False.
            Assert.Equal(3, dispatcher.JobCount)
            Assert.False(dispatcher.Busy)

            dispatcher.Start()
            Try
            ' Failures arrive in queue order: the unknown name first, then the SaveABC with one
            ' value.
            SensorLine.WaitFor(Function() events.Failed.Count = 2)
            Assert.Equal("NoSuchTask", events.Failed(0).Task)
            Assert.Equal(TaskErrorEventArgs.TaskErrorEnum.TaskNotValid, events.Failed(0).TaskError)
            ' Values that do not fit the method fail the job.
            Assert.Equal("SaveABC", events.Failed(1).Task)
            Assert.Equal(TaskErrorEventArgs.TaskErrorEnum.IncorrectValueType, events.Failed(1).TaskError)
            Dim worker As IK30 = dispatcher._SensorInterface
            ' The valid SaveABC {0, 12, 250} shows on the worker as TimeSinceLast 12 and
            ' ABCInterval 250.
            SensorLine.WaitFor(Function() worker.ABCInterval = 250 AndAlso worker.TimeSinceLast = 12)
            Assert.Contains("SaveABC", events.Completed)
            Assert.Equal(0, dispatcher.JobCount)
            Finally
                ' StopTasks(True) in Finally ends both dispatcher threads even after a failed
                ' assertion; the reflection checks below confirm it.
                dispatcher.StopTasks(True)
            End Try
            Assert.False(ThreadOf(dispatcher, "_SearcherThread").IsAlive)
            Assert.False(ThreadOf(dispatcher, "_PollingThread").IsAlive)
        End Using
    End Sub

    <Fact>
    Public Sub Dispatcher_GoesOnAfterAK33JobThatRaisesNothing_AndForceStopClearsTheQueue()
        Using line As New SensorLine("K33BLG")
            Dim dispatcher As New ThreadDispatcher(line.Transport)
            Dim events As New Events(dispatcher)
            ' UpdateHeart completes on a K33 without raising Completed, so the wait is on the
            ' later SetWarmUpPeriod.
            dispatcher.AddJob(New TaskAttributes("UpdateHeart", New Object() {False, CByte(9)}))
            dispatcher.AddJob(New TaskAttributes("SetWarmUpPeriod", New Object() {CByte(45)}))
            dispatcher.Start()
            SensorLine.WaitFor(Function() events.Completed.Contains("SetWarmUpPeriod"), 20)
            ' EEPROM byte 162 holding 9 shows that UpdateHeart still ran.
            Assert.Equal(New Byte() {9}, line.Read(162, CommonInterface.Location.EEPROM, 1))

            dispatcher.AddJob(New TaskAttributes("SetWarmUpPeriod", New Object() {CByte(46)}))
            dispatcher.AddJob(New TaskAttributes("SetWarmUpPeriod", New Object() {CByte(47)}))
            ' ForceStop empties the queue at once, so JobCount is 0 straight away; the threads end
            ' later, hence the wait.
            dispatcher.ForceStop()
            Assert.Equal(0, dispatcher.JobCount)
            SensorLine.WaitFor(Function() Not ThreadOf(dispatcher, "_PollingThread").IsAlive AndAlso Not ThreadOf(dispatcher, "_SearcherThread").IsAlive)
        End Using
    End Sub
End Class
