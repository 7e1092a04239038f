''' <summary>
''' Checks that a sensor Log survives being written as CSV and parsed back. Sample builds the
''' two-reading log that the graph tests also use. FConvert changes the unit that temperatures are
''' read and written in, and a flag in the CSV tells a rebuilt log which unit it holds. Further
''' cases cover a culture that writes a decimal comma, and an empty log whose CSV cannot be rebuilt.
''' </summary>
Public Class LogTests

    Public Shared Function Sample() As Log
        Dim log As New Log(New Date(2016, 1, 2, 7, 51, 44))
        log.Serial = "00-00-81-01"
        log.AddRecord(420, 25.5, 50, New Date(2016, 1, 2, 7, 51, 44))
        log.AddRecord(430, 20, 40.5, New Date(2016, 1, 2, 7, 52, 44))
        log.SetEndDate(New Date(2016, 1, 2, 7, 53, 44))
        Return log
    End Function

    <Fact>
    Public Sub Log_RoundTripsThroughCSV_InCelsius_AndConvertedToFahrenheit()
        Dim log As Log = Sample()
        Dim copy As New Log(log.ToCSV())
        Assert.True(copy.TempIsC)
        Assert.Equal(log.ToString(), copy.ToString())
        Assert.Equal(log.ToCSV(), copy.ToCSV())
        ' The second CSV line holds serial, start, end and True, matching TempIsC on the rebuilt
        ' copy.
        Assert.Equal("00-00-81-01," & log.StartTime.ToString() & "," & New Date(2016, 1, 2, 7, 53, 44).ToString() & ",True", log.ToCSV().Split({vbCrLf}, StringSplitOptions.None)(1))
        Assert.Equal(New Date(2016, 1, 2, 7, 52, 44).ToString() & ",430,""20"",""40.5""", copy.Records(1).ToCSV())

        log.FConvert = True
        Assert.Equal(77.9, log.Records(0).Temp, 3)
        Dim fahrenheit As New Log(log.ToCSV())
        Assert.False(fahrenheit.TempIsC)
        ' Converted, the first record's line holds 77.9, and TempIsC reads False on the rebuilt
        ' log.
        Assert.Equal(log.StartTime.ToString() & ",420,""77.9"",""50""", log.ToCSV().Split({vbCrLf}, StringSplitOptions.None)(3))
        ' Stored in Fahrenheit, a record reads back in Celsius.
        Assert.Equal(25.5, fahrenheit.Records(0).Temp, 3)
        ' Temp converts back to Celsius, but ToString prints the stored 77.9.
        Assert.Equal(log.StartTime.ToString() & ": CO2: 420 Temp: 77.9 RH: 50", fahrenheit.Records(0).ToString())
        ' Written again unconverted, the Fahrenheit log says so.
        Assert.Equal(25.5, New Log(fahrenheit.ToCSV()).Records(0).Temp, 3)
    End Sub

    <Fact>
    Public Sub Log_RoundTripsThroughCSV_WhereTheCultureWritesADecimalComma()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim copy As New Log(Sample().ToCSV())
            Assert.Equal(New Object() {25.5, 50.0}, {copy.Records(0).Temp, copy.Records(0).RH})
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub EmptyLog_HasNoCSV_ThatALogCanBeRebuiltFrom()
        Dim empty As New Log(Now)
        Assert.Equal(0, empty.Count)
        ' An empty log writes only False, which the CSV constructor rejects by throwing.
        Assert.Equal("False", empty.ToCSV())
        Assert.Throws(Of Exception)(Function() New Log(empty.ToCSV()))
    End Sub
End Class
