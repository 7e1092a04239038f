Imports System.Threading
Imports System.Reflection
''' <summary>
''' Dispatches commands provided by his implementation and 
''' ensures thread safety
''' </summary>
Public Class ThreadDispatcher
    ''' <summary>
    ''' This first worker thread is never started. LookforWork creates a new Thread for each job
    ''' because a Thread object cannot be restarted, and until then Busy reports False.
    ''' </summary>
    Dim _WorkerThread As New Thread(AddressOf DoWork),
    _SearcherThread As New Thread(AddressOf LookforWork),
    _PollingThread As New Thread(AddressOf PollSensor)
    ''' <summary>
    ''' Enqueue and Dequeue run under SyncLock Me, while Count is read without the lock.
    ''' </summary>
    Dim _JobQueue As New Queue(Of TaskAttributes)
    Dim _CurrentJob As TaskAttributes
    Dim _oSensorType As Type
    Dim _oSensorObject As Object
    Public WithEvents _SensorInterface As SensorWorker

    ''' <summary>
    ''' Determines whether the dispatcher has to loop 
    ''' </summary>
    Dim _RunningStatus As Boolean
    Dim TheBridge As ComLibrary.CommonInterface
    Event TaskCompleted(ByVal sender As Object, ByVal e As TaskCompleteEventArgs)
    Event TaskUpdate(ByVal sender As Object, ByVal e As TaskProgressUpdateEventArgs)
    Event TaskFailure(ByVal sender As Object, ByVal e As TaskErrorEventArgs)


    ''' <summary>
    ''' Defines the supported sensor types
    ''' </summary> 
    Public Enum SensorType
        K22OC = &H2C
        K22PWM = 41
        K22LO = 54
        K22OTH = 105
        K30 = &H24
        K33ICB = &H50
        K33BLG = 81
        K33ELG = 85
        eSense = &H4F
        K33ELGNEW = 93
        K33BLGNEW = 106
        eSenseOld = 98
        K30V2 = 102
        K33ICBV2 = &H6E
        K30FS = 127
    End Enum
    Public MeterID As SensorType
    Dim _Serial As Long
    Dim _I2CAddress As Byte
    Dim _MeterID As Integer
    ''' <summary>
    ''' Returns the number of jobs in the que.
    ''' </summary>
    ''' <value>Number of Jobs</value>
    ''' <returns>Number of Jobs</returns>
    ReadOnly Property JobCount() As Integer
        Get
            Return _JobQueue.Count
        End Get
    End Property
    ''' <summary>
    '''  Determines whether the thread is active
    ''' </summary>
    ''' <returns>Returns TRUE if thread is active</returns>
    ReadOnly Property Busy() As Boolean
        Get
            Return _WorkerThread.IsAlive
        End Get
    End Property


    ''' <summary>
    ''' Identification runs on its own thread so a silent sensor can be abandoned. The full 5 s wait
    ''' is always spent, and if identification is still running it is aborted and the constructor
    ''' throws.
    ''' </summary>
    Public Sub New(ByRef Bridge As ComLibrary.CommonInterface)

        _RunningStatus = True
        TheBridge = Bridge
        Dim IdentifySensorThread As New Thread(AddressOf IdentifySensor)
        IdentifySensorThread.Start()
        Thread.Sleep(5000)
        If IdentifySensorThread.IsAlive = True Then
            IdentifySensorThread.Abort()
            Throw New Exception("Sensor Failed to Initalize. Please ensure connection.")
        End If
        ' An ID that is not one of the listed cases has no worker, and the constructor throws.
        MeterID = _MeterID
        Select Case _MeterID
            Case SensorType.K22LO
                _SensorInterface = New IK22(TheBridge)
                _oSensorType = GetType(IK22)
            Case SensorType.K22OC
                _SensorInterface = New IK22(TheBridge)
                _oSensorType = GetType(IK22)
            Case SensorType.K22PWM
                _SensorInterface = New IK22PWM(TheBridge)
                _oSensorType = GetType(IK22PWM)
            Case SensorType.K22OTH
                _SensorInterface = New IK22PWM(TheBridge)
                _oSensorType = GetType(IK22PWM)
            Case SensorType.K30
                _SensorInterface = New IK30(TheBridge)
                _oSensorType = GetType(IK30)
            Case SensorType.K30FS
                _SensorInterface = New IK30(TheBridge)
                _oSensorType = GetType(IK30)
            Case SensorType.K30V2
                _SensorInterface = New IK30(TheBridge)
                _oSensorType = GetType(IK30)
            Case SensorType.K33BLG
                _SensorInterface = New IK33(TheBridge)
                _oSensorType = GetType(IK33)
            Case SensorType.K33ELG
                _SensorInterface = New IK33(TheBridge)
                _oSensorType = GetType(IK33)
            Case SensorType.K33ELGNEW
                _SensorInterface = New IK33(TheBridge)
                _oSensorType = GetType(IK33)
            Case SensorType.K33BLGNEW
                _SensorInterface = New IK33(TheBridge)
                _oSensorType = GetType(IK33)
            Case SensorType.K33ICB
                _SensorInterface = New IK33ICB(TheBridge)
                _oSensorType = GetType(IK33ICB)
            Case SensorType.eSense
                _SensorInterface = New IeSense(TheBridge)
                _oSensorType = GetType(IeSense)
            Case SensorType.eSenseOld
                _SensorInterface = New IeSense(TheBridge)
                _oSensorType = GetType(IeSense)
            Case SensorType.K33ICBV2
                _SensorInterface = New IK33ICB(TheBridge)
                _oSensorType = GetType(IK33ICB)
            Case Else
                Throw New Exception("Sensor type " & _MeterID & " is not supported.")
        End Select

    End Sub
    Private Sub IdentifySensor()
        Dim InfoPacket As New ComLibrary.Response(ComLibrary.Response.ECode.NoResponse, Nothing)
        Do Until InfoPacket.Code = ComLibrary.Response.ECode.Success
            InfoPacket = TheBridge.GetData(32, ComLibrary.CommonInterface.Location.RAM, 0)
        Loop
        ' Bytes 8-11 form a big-endian serial, so {0, 1, 0, 2} gives 65538.
        _Serial = InfoPacket.Bytes(8) * 256 ^ 3 + InfoPacket.Bytes(9) * 256 ^ 2 + InfoPacket.Bytes(10) * 256 + InfoPacket.Bytes(11)
        _I2CAddress = InfoPacket.Bytes(0)
        ' Bytes 12-14 form a big-endian meter ID, so {0, 0, &H50} gives 80, K33ICB.
        _MeterID = InfoPacket.Bytes(12) * 256 ^ 2 + InfoPacket.Bytes(13) * 256 + InfoPacket.Bytes(14)
    End Sub
    ''' <summary>
    ''' Adds a job to the JobQueue
    ''' </summary>
    ''' <param name="Job">Task to be added. Make sure the task name and value are correct. Valid tasks can be found in the sensor classes library.</param>
    Public Sub AddJob(ByRef Job As TaskAttributes)
        ' Takes the same lock LookforWork uses to dequeue.
        SyncLock Me
            _JobQueue.Enqueue(Job)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Starts the thread dispatcher which will try to gain control over the port and pass commands to the thread
    ''' </summary>
    Public Sub Start()
        ' Threads that StopTasks ended are replaced, while a second call during a run throws
        ' ThreadStateException.
        If Not _SearcherThread.IsAlive Then _SearcherThread = New Thread(AddressOf LookforWork)
        If Not _PollingThread.IsAlive Then _PollingThread = New Thread(AddressOf PollSensor)
        _RunningStatus = True
        _SearcherThread.Start()
        _PollingThread.Start()
    End Sub
    ''' <summary>
    ''' Stops the thread and waits for the current task to finish
    ''' </summary>
    Public Sub StopTasks(ByVal GracefulStop As Boolean)
        ' Only the flag is set. Both loops see it on their next pass, so each Join can wait for a
        ' full poll plus its sleep. The worker thread is not joined.
        SyncLock Me
            _RunningStatus = False
        End SyncLock
        _SearcherThread.Join()
        _PollingThread.Join()
    End Sub
    ''' <summary>
    ''' Kills the thread and clears the Job Que. Use if the UI needs to terminate
    ''' </summary>
    Public Sub ForceStop()
        ' Abort can stop a job between two SendData calls, leaving a setting partly written on the
        ' sensor.
        If _WorkerThread.IsAlive Then _WorkerThread.Abort()
        If _SearcherThread.IsAlive Then _SearcherThread.Abort()
        If _PollingThread.IsAlive Then _PollingThread.Abort()
        SyncLock Me
            _JobQueue.Clear()
            _CurrentJob = Nothing
        End SyncLock
    End Sub
    ''' <summary>
    ''' A method that continuously Polls the sensor
    ''' </summary>
    Private Sub PollSensor()
        ' Poll runs before the flag check, so one more poll happens after StopTasks.
        While True
            _SensorInterface.Poll()
            If _RunningStatus = False Then Exit Sub
            Thread.Sleep(1000)
        End While
    End Sub
    ''' <summary>
    ''' A method that looks for the next task
    ''' </summary>
    Private Sub LookforWork()
        Dim Job As TaskAttributes
        While True
            ' A job ends only when its sensor method raises TaskCompleted or TaskFailure, or when
            ' DoWork rejects or fails it. Until then no further job starts.
            If _CurrentJob Is Nothing And _JobQueue.Count > 0 And _WorkerThread.IsAlive = False Then
                SyncLock Me
                    ' This is the only place that dequeues, so the unlocked Count check above
                    ' still holds here.
                    _CurrentJob = _JobQueue.Dequeue
                    Job = _CurrentJob
                End SyncLock
                ' The job is handed to DoWork, since a "Poll" completion may clear _CurrentJob
                ' before DoWork reads it.
                _WorkerThread = New Thread(AddressOf DoWork)
                _WorkerThread.Start(Job)
            End If
            If _RunningStatus = False Then Exit Sub
            Thread.Sleep(50)
        End While

    End Sub
    ''' <summary>
    ''' A method that performs the work passed to it by LookForWork. No need to call this method.
    ''' </summary>
    Private Sub DoWork(ByVal Job As TaskAttributes)
        ' GetMethod matches a public method by exact, case-sensitive name, and an overloaded name
        ' throws AmbiguousMatchException.
        Dim Task As MethodInfo = _oSensorType.GetMethod(Job.TaskToComplete)
        If Task IsNot Nothing And Job IsNot Nothing Then
            ' The casts keep the same object, and Invoke dispatches on its runtime type. Values
            ' that do not fit the method, or make it throw, fail the job.
            Try
            Select Case MeterID
                Case SensorType.K22LO
                    Task.Invoke(CType(_SensorInterface, IK22), Job.Value)
                Case SensorType.K22OC
                    Task.Invoke(CType(_SensorInterface, IK22), Job.Value)
                Case SensorType.K22OTH
                    Task.Invoke(CType(_SensorInterface, IK22PWM), Job.Value)
                Case SensorType.K22PWM
                    Task.Invoke(CType(_SensorInterface, IK22PWM), Job.Value)
                Case SensorType.K30
                    Task.Invoke(CType(_SensorInterface, IK30), Job.Value)
                Case SensorType.K30FS
                    Task.Invoke(CType(_SensorInterface, IK30), Job.Value)
                Case SensorType.K30V2
                    Task.Invoke(CType(_SensorInterface, IK30), Job.Value)
                Case SensorType.K33BLG
                    Task.Invoke(CType(_SensorInterface, IK33), Job.Value)
                Case SensorType.K33ELG
                    Task.Invoke(CType(_SensorInterface, IK33), Job.Value)
                Case SensorType.K33ICB
                    Task.Invoke(CType(_SensorInterface, IK33ICB), Job.Value)
                Case SensorType.K33ICBV2
                    Task.Invoke(CType(_SensorInterface, IK33ICB), Job.Value)
                Case SensorType.eSense
                    Task.Invoke(CType(_SensorInterface, IeSense), Job.Value)
                Case SensorType.eSenseOld
                    Task.Invoke(CType(_SensorInterface, IeSense), Job.Value)
                Case SensorType.K33BLGNEW
                    Task.Invoke(CType(_SensorInterface, IK33), Job.Value)
                Case SensorType.K33ELGNEW
                    Task.Invoke(CType(_SensorInterface, IK33), Job.Value)
            End Select
            Catch ex As Exception When Not TypeOf ex Is ThreadAbortException
                RaiseEvent TaskFailure(Me, New TaskErrorEventArgs(Job.TaskToComplete, TaskErrorEventArgs.TaskErrorEnum.IncorrectValueType))
                _CurrentJob = Nothing
            End Try
        Else
            ' Unknown task names are reported as TaskNotValid and the slot is cleared so the next
            ' job can start.
            Dim eventargs As New TaskErrorEventArgs(Job.TaskToComplete, TaskErrorEventArgs.TaskErrorEnum.TaskNotValid)
            RaiseEvent TaskFailure(Me, eventargs)
            _CurrentJob = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Runs on the thread that raised the sensor event, usually the worker or polling thread, so UI
    ''' subscribers must marshal calls. Every completion, including each "Poll", clears the current
    ''' job.
    ''' </summary>
    Private Sub TaskCompletedEventHdlr(ByVal sender As Object, ByVal e As TaskCompleteEventArgs) Handles _SensorInterface.TaskCompleted
        RaiseEvent TaskCompleted(Me, e)
        SyncLock Me
            _CurrentJob = Nothing
        End SyncLock
    End Sub
    Private Sub TaskUpdateEventHdlr(ByVal sender As Object, ByVal e As TaskProgressUpdateEventArgs) Handles _SensorInterface.TaskUpdate
        RaiseEvent TaskUpdate(Me, e)
    End Sub
    Private Sub TaskErrorEventHdlr(ByVal sender As Object, ByVal e As TaskErrorEventArgs) Handles _SensorInterface.TaskFailure
        ' A failure also clears the current job, so the next queued job can start.
        RaiseEvent TaskFailure(Me, e)
        SyncLock Me
            _CurrentJob = Nothing
        End SyncLock
    End Sub
End Class
