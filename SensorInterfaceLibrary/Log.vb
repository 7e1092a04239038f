''' <summary>
''' Holds timestamped CO2, temperature and humidity records together with a serial and start and
''' stop times, and round-trips them through CSV text. ToCSV writes three header lines and one line
''' per Record, and the String constructor parses that layout back, restoring the storage unit from
''' the TempInC field. Setting FConvert passes the Fahrenheit flag to records stored in Celsius.
''' Each Record applies its flag when reading Temp or writing its CSV line.
''' </summary>
Public Class Log
    Public StartTime As Date
    Private StopTime As Date
    Public Serial As String

    Private _Records As New List(Of Record)
    Private mStoredInC As Boolean = True
    Private mFConvert As Boolean = False

    ''' <summary>
    ''' Create a new log, in case you aren't loading data off the sensor
    ''' </summary>
    ''' <param name="Timestamp">TimeStamp of the start of the log</param>
    Public Sub New(ByVal Timestamp As Date)
        StartTime = Timestamp
    End Sub

    Public ReadOnly Property TempIsC As Boolean
        Get
            Return mStoredInC
        End Get
    End Property


    ''' <summary>
    ''' Rebuild a log from CSV
    ''' </summary>
    Public Sub New(ByVal File As String)
        mFConvert = FConvert
        ' ToCSV returns False when there are no records, which becomes the string "False", so such
        ' text is rejected here.
        If File = "False" Then Throw New Exception("Bad file.")
        Dim sFile() As String = File.Split(New String() {vbCrLf}, StringSplitOptions.None)
        ' Index 0 holds the column names and index 1 the values, and readings start at index 3.
        Dim sHeader() As String = sFile(1).Split(",")

        StartTime = Date.Parse(sHeader(1))
        StopTime = Date.Parse(sHeader(2))
        ' A header with only three fields keeps the Celsius default. This must be set before the
        ' loop, because AddRecord stamps each record with mStoredInC.
        If sHeader.Length > 3 Then mStoredInC = Boolean.Parse(sHeader(3))
        Serial = sHeader(0)

        For i As Integer = 3 To sFile.Count - 1
            ' Only commas outside the quotes split, so a decimal comma stays in its field.
            Dim sReading() As String = System.Text.RegularExpressions.Regex.Split(sFile(i), ",(?=(?:[^""]*""[^""]*"")*[^""]*$)")
            For i2 As Integer = 0 To sReading.Length - 1
                sReading(i2) = sReading(i2).Replace("""", "")
            Next

            ' CO2, temperature and RH arrive as strings and are converted implicitly to the
            ' parameter types, and the date is parsed with the current culture.
            AddRecord(sReading(1), sReading(2), sReading(3), Date.Parse(sReading(0)))
        Next
    End Sub

    Public Property FConvert As Boolean
        Get
            Return mFConvert
        End Get
        Set(ByVal value As Boolean)
            mFConvert = value
            ' Records stored in Fahrenheit keep FConvert False, which makes their Temp return
            ' Celsius.
            If mStoredInC Then
                For Each Reading As Record In _Records
                    Reading.FConvert = mFConvert
                Next
            End If
        End Set
    End Property

    Public Sub AddRecord(ByVal CO2 As Integer, ByVal Temp As Double, ByVal RH As Double, ByVal TimeStamp As Date, Optional ByVal FConvert As Boolean = False)
        ' Each new record takes the FConvert argument, not the log's current FConvert setting.
        Dim toAdd As New Record(TimeStamp, CO2, Temp, RH, FConvert, mStoredInC)
        _Records.Add(toAdd)
    End Sub

    Public ReadOnly Property Records() As List(Of Record)
        Get
            Return _Records
        End Get
    End Property

    Public Sub SetEndDate(ByVal TimeStamp As Date)
        StopTime = TimeStamp
    End Sub

    Public Overrides Function ToString() As String
        Return Serial & " - " & StartTime.ToString & " - " & StopTime.ToString & " :" & Records.Count & " data points"
    End Function

    Public ReadOnly Property Count
        Get
            Return Records.Count
        End Get
    End Property

    Public Function ToCSV() As String
        ' These are the three lines the CSV constructor skips. TempInC is True only for records
        ' stored in Celsius and written unconverted: converted output and records stored in
        ' Fahrenheit are written in Fahrenheit.
        Dim returnString As String = "SensorID,StartTime,StopTime,TempInC" & vbCrLf & Serial & "," & StartTime.ToString & "," & StopTime.ToString & "," & (mStoredInC And Not mFConvert).ToString & vbCrLf & "Timestamp,CO2,Temp,RH"
        If Records.Count > 0 Then
            For Each Reading As Record In Records
                returnString &= vbCrLf & Reading.ToCSV()
            Next
            Return returnString
        Else
            Return False
        End If
    End Function

End Class


Public Class Record
    Private _CO2 As Integer
    Private _Temp As Double
    Private _RH As Double
    Private _Timestamp As Date
    Private _StoredinC As Boolean
    Private mFConvert As Boolean
    Public Property FConvert() As Boolean
        Get
            Return mFConvert
        End Get
        Set(ByVal value As Boolean)
            mFConvert = value
        End Set
    End Property

    Public Sub New(ByVal Timestamp As Date, ByVal CO2 As Integer, ByVal Temp As Double, ByVal RH As Double, Optional ByVal FConvert As Boolean = False, Optional ByVal StoredinC As Boolean = True)
        _CO2 = CO2
        _Temp = Temp
        _RH = RH
        _Timestamp = Timestamp
        _StoredinC = StoredinC
        mFConvert = FConvert
    End Sub

    Public ReadOnly Property Timestamp() As DateTime
        Get
            Return _Timestamp
        End Get
    End Property

    Public ReadOnly Property CO2()
        Get
            Return _CO2
        End Get
    End Property

    Public ReadOnly Property Temp()
        Get
            ' Converts only when the requested unit and the stored unit differ. For example, a
            ' stored Celsius 20 with FConvert gives 68, and a stored Fahrenheit 68 without
            ' FConvert gives 20.
            If mFConvert And _StoredinC Then
                Return (_Temp * 9 / 5) + 32
            ElseIf Not mFConvert And Not _StoredinC Then
                Return ((_Temp - 32) * 5 / 9)
            Else
                Return _Temp
            End If
        End Get
    End Property

    Public ReadOnly Property RH()
        Get
            Return _RH
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Shows the stored temperature without any unit conversion.
        Return _Timestamp.ToString & ": CO2: " & _CO2 & " Temp: " & _Temp & " RH: " & _RH
    End Function

    Public Function ToCSV() As String
        ' With FConvert set, the stored value is written converted from Celsius to Fahrenheit, so
        ' 20 becomes 68. Otherwise the stored value is written unchanged.
        If mFConvert Then
            Return _Timestamp.ToString & "," & _CO2 & ",""" & (_Temp * 9 / 5) + 32 & """,""" & _RH & """"
        Else
            Return _Timestamp.ToString & "," & _CO2 & ",""" & _Temp & """,""" & _RH & """"
        End If

    End Function
End Class
