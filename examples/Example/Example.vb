''' <summary>
''' Runs the parts together the way a program that uses them would.
''' Example PORT JOB[:ARG,ARG...] ...  PORT is a serial port path, or "bridge" for the USB2IIC bridge.
''' Example graph FILE                 shows a log saved as CSV.
''' A structure argument is written as Field=Value/Field=Value, e.g. Kind=Analog/LowCO2=400.
''' </summary>
Module Example
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to this bridge's add, remove and error
    ''' events.
    ''' </summary>
    Dim WithEvents Bridge As BridgeI
    ''' <summary>
    ''' Main waits on this after Connect, and BridgeAdded sets it once the first bridge is made
    ''' active.
    ''' </summary>
    Dim BridgeSelected As New Threading.ManualResetEvent(False)
    Dim WithEvents Dispatcher As ThreadDispatcher

    Function Main(ByVal args() As String) As Integer
        ' The GraphForm constructor shows the ViewLog window, and Application.Run then runs the
        ' message loop on that open form.
        If args(0) = "graph" Then
            Dim graph As New GraphTools.GraphForm(New Log(IO.File.ReadAllText(args(1))))
            Application.Run(Application.OpenForms("ViewLog"))
            Return 0
        End If

        Dim transport As CommonInterface
        If args(0) = "bridge" Then
            Bridge = New BridgeI
            Bridge.Connect()
            ' This blocks until BridgeAdded sets the event.
            BridgeSelected.WaitOne()
            transport = Bridge
        Else
            Dim uart As New UARTInterface
            uart._portName = args(0)
            If Not uart.Connect() Then
                Console.WriteLine("Cannot open " & args(0))
                Return 1
            End If
            transport = uart
        End If

        Dispatcher = New ThreadDispatcher(transport)
        Dim worker As SensorWorker = Dispatcher._SensorInterface
        Console.WriteLine("Sensor: " & Dispatcher.MeterID.ToString & ", serial " & worker.Serial)
        Dispatcher.Start()
        ' Each job after the port is NAME or NAME:ARG,ARG. For example, "SaveABC:400,0,300" finds
        ' SaveABC on the worker's type and converts each value to that parameter's type. An
        ' unknown name passes the values on as strings.
        For Each job As String In args.Skip(1)
            Dim name As String = job.Split(":"c)(0)
            Dim values() As String = If(job.Contains(":"), job.Substring(name.Length + 1).Split(","c), New String() {})
            Dim method = worker.GetType().GetMethod(name)
            ' With no values, the upper bound is -1, which gives an empty array.
            Dim arguments(values.Length - 1) As Object
            For i As Integer = 0 To values.Length - 1
                arguments(i) = If(method Is Nothing, values(i), ConvertArgument(values(i), method.GetParameters()(i).ParameterType))
            Next
            Dispatcher.AddJob(New TaskAttributes(name, arguments))
        Next
        ' The loop checks every 200 ms and stops only when the queue is empty and the dispatcher
        ' is not busy.
        Do
            Threading.Thread.Sleep(200)
        Loop While Dispatcher.JobCount > 0 OrElse Dispatcher.Busy

        ' Structure fields print as Name=Value pairs, each List(Of Log) is written out as
        ' Serial-n.csv files, and every other field goes through CStr.
        For Each field In worker.GetType().GetFields()
            Dim value As Object = field.GetValue(worker)
            If field.FieldType.IsValueType AndAlso Not field.FieldType.IsPrimitive AndAlso Not field.FieldType.IsEnum AndAlso field.FieldType IsNot GetType(Date) Then
                Console.WriteLine(field.Name & ": " & String.Join(", ", field.FieldType.GetFields().Select(Function(f) f.Name & "=" & CStr(f.GetValue(value)))))
            ElseIf TypeOf value Is List(Of Log) Then
                Dim logs As List(Of Log) = value
                For n As Integer = 1 To logs.Count
                    ' An empty log's ToCSV returns "False", so that text is what ends up in the
                    ' file.
                    IO.File.WriteAllText(worker.Serial & "-" & n & ".csv", logs(n - 1).ToCSV())
                    Console.WriteLine(field.Name & " " & n & ": " & logs(n - 1).ToString() & ", written to " & worker.Serial & "-" & n & ".csv")
                Next
            Else
                Console.WriteLine(field.Name & ": " & CStr(value))
            End If
        Next
        Dispatcher.StopTasks(True)
        transport.Disconnect()
        Return 0
    End Function

    ''' <summary>
    ''' A ByRef parameter is unwrapped to its element type first. A structure is built from
    ''' Field=Value pairs split on "/", with each value converted recursively. For example,
    ''' "Kind=Analog/LowCO2=400" sets Kind through Enum.Parse and LowCO2 through ChangeType.
    ''' </summary>
    Function ConvertArgument(ByVal text As String, ByVal type As Type) As Object
        If type.IsByRef Then type = type.GetElementType()
        If type.IsEnum Then Return [Enum].Parse(type, text)
        If type.IsPrimitive OrElse type Is GetType(String) Then Return Convert.ChangeType(text, type, Globalization.CultureInfo.InvariantCulture)
        ' The structure is kept boxed, so SetValue changes the same copy that is returned.
        Dim value As ValueType = Activator.CreateInstance(type)
        For Each pair As String In text.Split("/"c)
            Dim field = type.GetField(pair.Split("="c)(0))
            field.SetValue(value, ConvertArgument(pair.Split("="c)(1), field.FieldType))
        Next
        Return value
    End Function

    Sub BridgeAdded(ByVal info As BridgeInfo) Handles Bridge.AddBridgeEvent
        Console.WriteLine("AddBridgeEvent: " & info.ToString())
        ' WaitOne(0) tests the event without blocking, so only the first bridge added becomes
        ' active.
        If BridgeSelected.WaitOne(0) Then Return
        Bridge.Set_Active_Bridge(info)
        BridgeSelected.Set()
    End Sub

    Sub BridgeRemoved(ByVal id As String) Handles Bridge.RemoveBridgeEvent
        Console.WriteLine("RemoveBridgeEvent: " & id)
    End Sub

    Sub BridgeError(ByVal message As String) Handles Bridge.ShowError
        Console.WriteLine("ShowError: " & message)
    End Sub

    Sub Completed(ByVal sender As Object, ByVal e As TaskCompleteEventArgs) Handles Dispatcher.TaskCompleted
        If e.Task <> "Poll" Then Console.WriteLine("TaskCompleted: " & e.Task)
    End Sub

    Sub Updated(ByVal sender As Object, ByVal e As TaskProgressUpdateEventArgs) Handles Dispatcher.TaskUpdate
        Console.WriteLine("TaskUpdate: " & e.Task & " " & CStr(e.PercentComplete) & "%")
    End Sub

    Sub Failed(ByVal sender As Object, ByVal e As TaskErrorEventArgs) Handles Dispatcher.TaskFailure
        Console.WriteLine("TaskFailure: " & CStr(e.Task) & " " & e.TaskError.ToString())
    End Sub
End Module
