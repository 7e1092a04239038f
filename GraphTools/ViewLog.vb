' Plots a sensor log's CO2, temperature and RH readings against time on a ZedGraph chart and shows
' the same log as CSV text beside it. CO2 uses the left axis, and temperature and RH each get
' their own right-hand axis. Show builds a new GraphPane, installs it on the Graph control and
' then displays the form. The resize, checkbox and mouse handlers all act on that installed pane,
' and they find the cursor line by its "cursorLine" tag. The save and customize buttons do no work
' themselves; they only raise events for the owner to handle.
Imports SensorInterfaceLibrary

''' <summary>
''' Displays logs of the CO2Reader
''' </summary>
''' <remarks></remarks>
Public Class ViewLog

    Public Sub New()
        InitializeComponent()
        ' MouseMoveEvent is ZedGraph's own event, and its handler returns a Boolean, so it is
        ' wired here by hand rather than with Handles.
        AddHandler Graph.MouseMoveEvent, AddressOf Graph_MouseMoveEvent
    End Sub

    Public Sub Show(ByRef CO2Log As Log)
        Dim myPane As New ZedGraph.GraphPane
        With myPane
            .Title.Text = "K33 Log Data"
            .XAxis.Title.Text = "Time"
            .YAxis.Title.Text = "CO2 (ppm)"
            .YAxis.MajorGrid.IsVisible = True

            ' After the frame changes to ChartFraction, the point (0,0) is the chart's top-left
            ' corner, and the left/top alignment keeps the serial label inside that corner.
            Dim t As New ZedGraph.TextObj("Serial: " & CO2Log.Serial, 0, 0, ZedGraph.CoordType.PaneFraction)
            t.Location.AlignH = ZedGraph.AlignH.Left
            t.Location.AlignV = ZedGraph.AlignV.Top
            t.Location.CoordinateFrame = ZedGraph.CoordType.ChartFraction
            .GraphObjList.Add(t)

            Dim CO2_List As New ZedGraph.PointPairList
            Dim RH_List As New ZedGraph.PointPairList
            Dim Temp_List As New ZedGraph.PointPairList
            Dim timestamp As Double

            ' An empty log has no first record, and shows an empty graph.
            If CO2Log.Records.Count > 0 Then timestamp = CO2Log.Records(0).Timestamp.ToOADate

            'first fill the points list
            For Each r In CO2Log.Records
                Dim xTime As Double
                ' XDate is built from whole date parts, so milliseconds are dropped: a reading at
                ' 12:30:45.600 plots at 12:30:45. The XDate converts to a Double that counts days,
                ' which is the value a Date axis expects.
                xTime = New ZedGraph.XDate(r.Timestamp.Year, r.Timestamp.Month, r.Timestamp.Day, _
                                       r.Timestamp.Hour, r.Timestamp.Minute, r.Timestamp.Second)

                ' All three lists take the same X value, so the points for one record line up
                ' vertically across the curves.
                CO2_List.Add(xTime, CDbl(r.CO2))
                RH_List.Add(xTime, CDbl(r.RH))
                Temp_List.Add(xTime, CDbl(r.Temp))
            Next

            Dim myCurve As ZedGraph.LineItem

            myCurve = .AddCurve("CO2", CO2_List, Color.Blue, ZedGraph.SymbolType.Circle)
            myCurve.Symbol.Fill = New ZedGraph.Fill(Color.Blue)
            myCurve.Symbol.Size = 2.0F
            ' The pane already holds one default Y2 axis at index 0. The temperature and RH axes
            ' added later become indexes 1 and 2, so YAxisIndex 1 and 2 depend on the order of the
            ' Add calls below.
            myCurve = .AddCurve("Temp", Temp_List, Color.Red, ZedGraph.SymbolType.Square)
            myCurve.Symbol.Fill = New ZedGraph.Fill(Color.Red)
            myCurve.Symbol.Size = 2.0F
            myCurve.YAxisIndex = 1
            myCurve.IsY2Axis = True
            myCurve = .AddCurve("RH", RH_List, Color.Green, ZedGraph.SymbolType.Diamond)
            myCurve.Symbol.Fill = New ZedGraph.Fill(Color.Green)
            myCurve.Symbol.Size = 2.0F
            myCurve.YAxisIndex = 2
            myCurve.IsY2Axis = True

            'This tells the program to draw the data as date time
            'It uses the start and end limits ot determine the scale
            .XAxis.Type = ZedGraph.AxisType.Date
            .XAxis.Scale.Format = "MMM-dd HH:mm"
            .XAxis.MajorGrid.IsVisible = True

            'Y1Axis (CO2) - define the formatting
            .YAxis.Scale.FontSpec.FontColor = Color.Blue
            .YAxis.Title.FontSpec.FontColor = Color.Blue
            .YAxis.MajorTic.IsOpposite = False
            .YAxis.MinorTic.IsOpposite = False
            .YAxis.Scale.Align = ZedGraph.AlignP.Inside

            'Y2axis (TEMP)
            Dim YAxisTmp As New ZedGraph.Y2Axis("Temp (C)")
            ' Only the axis label changes here; the temperature values are plotted exactly as the
            ' records hold them.
            If CO2Log.TempIsC = False Or CO2Log.FConvert = True Then YAxisTmp.Title.Text = "Temp (F)"

            .Y2AxisList.Add(YAxisTmp)
            YAxisTmp.Scale.FontSpec.FontColor = Color.Red
            YAxisTmp.IsVisible = True
            YAxisTmp.Title.FontSpec.FontColor = Color.Red
            YAxisTmp.Color = Color.Red 'this is the color of the graph frame
            YAxisTmp.MajorTic.IsInside = False
            YAxisTmp.MinorTic.IsInside = False
            YAxisTmp.MajorTic.IsOpposite = False
            YAxisTmp.MinorTic.IsOpposite = False
            YAxisTmp.Scale.Align = ZedGraph.AlignP.Inside


            '3rd Y2axis (RH)
            Dim YAxisRH As New ZedGraph.Y2Axis("RH (%)")
            .Y2AxisList.Add(YAxisRH)
            YAxisRH.IsVisible = True
            YAxisRH.Scale.FontSpec.FontColor = Color.Green
            YAxisRH.Title.FontSpec.FontColor = Color.Green
            YAxisRH.Color = Color.Green
            YAxisRH.MajorTic.IsInside = False
            YAxisRH.MinorTic.IsInside = False
            YAxisRH.MajorTic.IsOpposite = False
            YAxisRH.MinorTic.IsOpposite = False
            YAxisRH.Scale.Align = ZedGraph.AlignP.Inside


            'Cursor line
            Dim myL As ZedGraph.LineObj = New ZedGraph.LineObj(Color.Black, 1.0, 0.0, 1.0, 2.0)
            myL.Location.CoordinateFrame = ZedGraph.CoordType.XChartFractionY2Scale
            myL.Location.Height = 1.0
            myL.IsVisible = True
            myL.Line.Style = Drawing2D.DashStyle.Solid
            myL.Tag = "cursorLine"
            .GraphObjList.Add(myL)

            .Chart.Fill = New ZedGraph.Fill(Color.White, Color.LightGoldenrodYellow, 45.0F)

        End With
        Me.Graph.GraphPane = myPane
        ' Grace is cleared once the pane is installed, so the date axis starts and ends exactly at
        ' the first and last readings. AxisChange then recomputes every scale from the data before
        ' the first draw.
        Me.Graph.GraphPane.XAxis.Scale.MinGrace = 0
        Me.Graph.GraphPane.XAxis.Scale.MaxGrace = 0
        Graph.AxisChange()

        TextBox1.Text = CO2Log.ToCSV
        MyBase.Show()
        ' Changing the height raises Resize, which lays out the graph and buttons for the shown
        ' form.
        Height += 1
    End Sub

    Private Sub ViewLog_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The graph fills the width left beside TextBox1, less 10 pixels. Its height leaves a
        ' strip at the bottom for the controls. For example, a form 600 pixels high gives a graph
        ' 503 pixels high, with the controls' tops at 508.
        Graph.Width = Me.Width - TextBox1.Width - 10
        Graph.Height = Me.Height - 97
        ch_showpoints.Top = Me.Height - 92
        chk_show_line.Top = Me.Height - 92
        btn_save.Top = Me.Height - 92
        Button1.Top = Me.Height - 92
        Graph.AxisChange()
    End Sub

    Private Sub ViewLog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ch_showpoints.Checked = True
    End Sub

    Private Sub ch_showpoints_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ch_showpoints.CheckedChanged
        If ch_showpoints.Checked = False Then
            Dim mycurve As ZedGraph.LineItem
            ' Every curve in this pane is added through AddCurve as a LineItem, so each one fits
            ' this loop variable.
            For Each mycurve In Graph.GraphPane.CurveList
                mycurve.Symbol.IsVisible = False
            Next

        Else
            Dim mycurve As ZedGraph.LineItem
            For Each mycurve In Graph.GraphPane.CurveList
                mycurve.Symbol.IsVisible = True
            Next

        End If
        ' The change to the symbols appears only after the control is redrawn.
        Graph.Refresh()
    End Sub


    ''' <summary>
    ''' The form does not save anything itself; the owner that handles this event does the saving.
    ''' </summary>
    Public Event ShowSaveDialog(ByVal sender As Object, ByVal e As EventArgs)
    Private Sub btn_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_save.Click
        RaiseEvent ShowSaveDialog(sender, e)
    End Sub

    Public Event ShowCustomizeDialog(ByVal sender As Object, ByVal e As EventArgs)
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        RaiseEvent ShowCustomizeDialog(sender, e)
    End Sub

    ''' <summary>
    ''' Shows the time and the CO2 value under the mouse in the status bar and, while Show Line is
    ''' checked, moves the cursor line to the mouse. Returns False so that ZedGraph goes on with its
    ''' own handling.
    ''' </summary>
    Private Function Graph_MouseMoveEvent(ByVal sender As ZedGraph.ZedGraphControl, ByVal e As MouseEventArgs) As Boolean
        Dim mypane As ZedGraph.GraphPane = Graph.GraphPane
        Dim x, y As Double
        ' ReverseTransform turns the mouse pixel into X-axis and left-axis values. Here x is an OA
        ' date in days, and y is on the CO2 scale, which is rounded to whole ppm for the status
        ' text.
        mypane.ReverseTransform(New PointF(e.X, e.Y), x, y)
        ToolStripStatusLabel1.Text = Date.FromOADate(x).ToString("MMM-dd HH:mm:ss") & "  CO2: " & Math.Round(y) & " ppm"

        If chk_show_line.Checked Then
            Dim cursorLine As ZedGraph.LineObj = mypane.GraphObjList("cursorLine")
            ' The line's X is a fraction of the chart's width; its Y spans the Y2 axis's scale, so
            ' that it runs from the bottom of the chart to its top.
            cursorLine.Location.X = (e.X - mypane.Chart.Rect.Left) / mypane.Chart.Rect.Width
            ' This uses the pane's default Y2 axis, the same one the line's coordinate frame
            ' refers to.
            cursorLine.Location.Y = mypane.Y2Axis.Scale.Min
            cursorLine.Location.Height = mypane.Y2Axis.Scale.Max - mypane.Y2Axis.Scale.Min
            cursorLine.IsVisible = True
            Graph.Refresh()
        End If
        Return False
    End Function

    Private Sub chk_show_line_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_show_line.CheckedChanged
        ' Only unchecking does anything here, and it hides the line. After checking, the line
        ' reappears at the next mouse move, which sets it visible.
        Select Case chk_show_line.Checked
            Case False
                Dim mypane As ZedGraph.GraphPane = Graph.GraphPane

                Dim cursorLine As ZedGraph.LineObj = mypane.GraphObjList("cursorLine")

                cursorLine.IsVisible = chk_show_line.Checked
                Graph.Refresh()
        End Select
    End Sub

End Class
