Imports System.IO

''' <summary>
''' Puts a transport on a stand-in: the sensor program behind a pty (stubs/serial-sensor.sh), or
''' the bridge stand-in with a copy of an image. Each stand-in starts from a fresh image.
''' </summary>
Public Class SensorLine
    Implements IDisposable

    ''' <summary>
    ''' Root is found once, when the type is first used, and the image path and the serial script
    ''' path are built from it.
    ''' </summary>
    Public Shared ReadOnly Root As String = FindRoot()
    Public ReadOnly Transport As CommonInterface
    Public ReadOnly ImageCopy As String
    ''' <summary>
    ''' Set only on the serial branch; it stays Nothing for the bridge, which is why Dispose checks
    ''' it before killing.
    ''' </summary>
    Private ReadOnly Socat As Process

    Shared Sub New()
        ' Backup\<serial> and the log debug files go to the working directory.
        Dim work As String = Path.Combine(Path.GetTempPath(), "sensor-tests-" & Process.GetCurrentProcess().Id)
        ' The folder name carries the process id, so two test runs at once get separate folders.
        ' CurrentDirectory is process-wide, so every test in this run shares this one folder.
        Directory.CreateDirectory(work)
        Environment.CurrentDirectory = work
    End Sub

    Private Shared Function FindRoot() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the assembly folder one parent at a time until a folder holding
        ' Sensors.slnx turns up. TrimEnd removes a trailing separator so that GetDirectoryName
        ' returns the parent and not the same folder.
        Do Until File.Exists(Path.Combine(folder, "Sensors.slnx"))
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return folder
    End Function

    Public Shared Function Image(ByVal name As String) As String
        ' Only builds the path, so a wrong image name shows up as a failed File.Copy in the
        ' constructor.
        Return Path.Combine(Root, "stubs", "Sensor", "images", name & ".img")
    End Function

    ''' <summary>A serial line to a sensor playing the image, or the bridge stand-in with bridge True.</summary>
    Public Sub New(ByVal imageName As String, Optional ByVal bridge As Boolean = False)
        ImageCopy = Path.GetTempFileName()
        ' GetTempFileName has already created an empty file, so the copy must overwrite it. The
        ' test then works on this copy alone.
        File.Copy(Image(imageName), ImageCopy, True)
        If bridge Then
            ' The image copy's path is set in a process-wide variable before the bridge is created
            ' and connected, and it stays set afterwards.
            Environment.SetEnvironmentVariable("SENSOR_IMAGE", ImageCopy)
            Dim b As New BridgeI
            ' Every AddBridgeEvent makes that bridge the active one. The constructor then waits
            ' until SetBridgeID is not empty.
            AddHandler b.AddBridgeEvent, Sub(info) b.Set_Active_Bridge(info)
            b.Connect()
            Transport = b
            WaitFor(Function() b.SetBridgeID <> "")
        Else
            Dim pty As String = ImageCopy & ".pty"
            ' The script is passed the pty path and the image copy as two space-separated
            ' arguments.
            Socat = Process.Start("bash", Path.Combine(Root, "stubs", "serial-sensor.sh") & " " & pty & " " & ImageCopy)
            ' Connecting before the script has created the pty would find no port, hence the wait.
            WaitFor(Function() File.Exists(pty))
            Dim uart As New UARTInterface
            uart._portName = pty
            ' A failed connect fails the test right here, before any test code runs.
            Assert.True(uart.Connect())
            Transport = uart
        End If
    End Sub

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10)
        Dim until As Date = Now.AddSeconds(seconds)
        ' The condition is checked before the deadline, so a condition already true returns at
        ' once. Otherwise it is polled every 20 ms; with the default 10 seconds that is about 500
        ' checks before TimeoutException.
        Do Until condition()
            If Now > until Then Throw New TimeoutException()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Public Function Read(ByVal address As Integer, ByVal from As CommonInterface.Location, ByVal count As Integer) As Byte()
        ' Forwards to the transport and keeps only the Bytes of the result.
        Return Transport.GetData(address, from, count).Bytes
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disconnects the transport first, then stops the script if it is still running.
        Transport.Disconnect()
        If Socat IsNot Nothing AndAlso Not Socat.HasExited Then Socat.Kill()
    End Sub
End Class

''' <summary>Collects the events that a worker or the dispatcher raises.</summary>
Public Class Events
    ''' <summary>
    ''' Completed gets e.Task names, Failed gets the whole event args, and Updates gets
    ''' PercentComplete rounded by CInt.
    ''' </summary>
    Public ReadOnly Completed As New List(Of String)
    Public ReadOnly Failed As New List(Of TaskErrorEventArgs)
    Public ReadOnly Updates As New List(Of Integer)

    ''' <summary>
    ''' Neither constructor unsubscribes, so the collector keeps receiving events for as long as its
    ''' source raises them.
    ''' </summary>
    Public Sub New(ByVal worker As SensorWorker)
        AddHandler worker.TaskCompleted, Sub(s, e) SyncLockAdd(Completed, e.Task)
        AddHandler worker.TaskFailure, Sub(s, e) SyncLockAdd(Failed, e)
        AddHandler worker.TaskUpdate, Sub(s, e) SyncLockAdd(Updates, CInt(e.PercentComplete))
    End Sub

    Public Sub New(ByVal dispatcher As ThreadDispatcher)
        AddHandler dispatcher.TaskCompleted, Sub(s, e) SyncLockAdd(Completed, e.Task)
        AddHandler dispatcher.TaskFailure, Sub(s, e) SyncLockAdd(Failed, e)
        AddHandler dispatcher.TaskUpdate, Sub(s, e) SyncLockAdd(Updates, CInt(e.PercentComplete))
    End Sub

    Public Shared Function Join(ByVal ParamArray values() As Object) As String
        ' Each value's ToString is joined with commas, so Join(False, True, 100) gives
        ' "False,True,100". The asserts compare whole rows of settings this way.
        Return String.Join(",", values)
    End Function

    Private Shared Sub SyncLockAdd(Of T)(ByVal list As List(Of T), ByVal item As T)
        ' Locking on the list itself serializes handlers raised on different threads.
        SyncLock list
            list.Add(item)
        End SyncLock
    End Sub
End Class
