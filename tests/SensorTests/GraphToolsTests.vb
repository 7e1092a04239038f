Imports System.Reflection
Imports System.Windows.Forms
Imports GraphTools
Imports ZedGraph

Public Class GraphToolsTests

    ''' <summary>
    ''' Reads the private GraphForm field named with a leading underscore before the given name.
    ''' </summary>
    Private Shared Function Part(Of T)(ByVal graph As GraphForm, ByVal name As String) As T
        Return GetType(GraphForm).GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(graph)
    End Function

    ''' <summary>
    ''' Searches the whole control tree; Single fails the test if the name is missing or repeated.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return form.Controls.Find(name, True).Single()
    End Function

    ''' <summary>
    ''' Invokes the protected OnMouseMove of the graph control by reflection, so the view reacts as
    ''' to a real pointer at that point.
    ''' </summary>
    Private Shared Sub MoveMouse(ByVal view As ViewLog, ByVal point As Drawing.PointF)
        GetType(Control).GetMethod("OnMouseMove", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Find(Of ZedGraphControl)(view, "Graph"), {New MouseEventArgs(MouseButtons.None, 0, CInt(point.X), CInt(point.Y), 0)})
    End Sub

    <Fact>
    Public Sub GraphForm_ShowsTheLog_ItsPoints_ItsCursor_AndTheTitleTyped()
        Dim log As Log = LogTests.Sample()
        ' FConvert makes temperatures read in Fahrenheit: 25.5 °C gives 25.5 × 9 / 5 + 32 = 77.9.
        log.FConvert = True
        Dim graph As New GraphForm(log)
        Dim view As ViewLog = Part(Of ViewLog)(graph, "GraphWindow")
        Try
            ' DoEvents runs pending messages before the pane is inspected.
            Application.DoEvents()
            Dim pane As GraphPane = Find(Of ZedGraphControl)(view, "Graph").GraphPane
            Assert.Equal({"CO2", "Temp", "RH"}, pane.CurveList.Select(Function(c) c.Label.Text))
            Assert.Equal({"CO2 (ppm)", "Temp (F)", "RH (%)"}, {pane.YAxis.Title.Text, pane.Y2AxisList(1).Title.Text, pane.Y2AxisList(2).Title.Text})
            ' Each curve has its own axis: CO2 on Y, Temp and RH on Y2 axes 1 and 2.
            Assert.Equal({0, 1, 2}, pane.CurveList.Select(Function(c) c.YAxisIndex))
            Assert.Equal(77.9, pane.CurveList(1).Points(0).Y, 3)
            Assert.Equal(log.ToCSV(), Find(Of TextBox)(view, "TextBox1").Text)

            Assert.True(pane.CurveList.All(Function(c) CType(c, LineItem).Symbol.IsVisible))
            Find(Of CheckBox)(view, "ch_showpoints").Checked = False
            Assert.True(pane.CurveList.All(Function(c) Not CType(c, LineItem).Symbol.IsVisible))
            Find(Of CheckBox)(view, "ch_showpoints").Checked = True
            Assert.True(pane.CurveList.All(Function(c) CType(c, LineItem).Symbol.IsVisible))

            ' The mouse over the second CO2 reading.
            Dim reading As Drawing.PointF = pane.GeneralTransform(pane.CurveList(0).Points(1).X, 430, CoordType.AxisXYScale)
            MoveMouse(view, reading)
            ' The regex leaves the last digit of the seconds and of the CO2 open, since pixel
            ' rounding moves them slightly.
            Assert.Matches("^Jan-02 07:52:4\d  CO2: 43\d ppm$", Find(Of StatusStrip)(view, "StatusStrip1").Items(0).Text)
            ' The cursor line is fetched by its tag; it shows only when chk_show_line is checked
            ' and the mouse moves again.
            Dim cursorLine As LineObj = pane.GraphObjList("cursorLine")
            Find(Of CheckBox)(view, "chk_show_line").Checked = True
            MoveMouse(view, reading)
            Assert.True(cursorLine.IsVisible)
            ' Its X is a fraction of the chart width: the pointer's offset from the chart's left
            ' edge divided by that width.
            Assert.Equal((reading.X - pane.Chart.Rect.Left) / pane.Chart.Rect.Width, cursorLine.Location.X, 1)
            Dim ends As Drawing.PointF() = {cursorLine.Location.TransformTopLeft(pane), cursorLine.Location.TransformBottomRight(pane)}
            Assert.All(ends, Sub(p) Assert.InRange(p.X, pane.Chart.Rect.Left, pane.Chart.Rect.Right))
            ' Its ends span the chart from top to bottom, within one pixel.
            Assert.Equal(pane.Chart.Rect.Bottom, ends.Max(Function(p) p.Y), 1.0)
            Assert.Equal(pane.Chart.Rect.Top, ends.Min(Function(p) p.Y), 1.0)
            Find(Of CheckBox)(view, "chk_show_line").Checked = False
            Assert.False(cursorLine.IsVisible)

            ' The view's Button1 shows this title window; the window's own Button1 applies the
            ' typed title and hides it.
            Dim titleWindow As Customize = Part(Of Customize)(graph, "TitleWindow")
            Find(Of Button)(view, "Button1").PerformClick()
            Assert.True(titleWindow.Visible)
            Find(Of TextBox)(titleWindow, "TextBox2").Text = "Office"
            Find(Of Button)(titleWindow, "Button1").PerformClick()
            Assert.Equal("Office", pane.Title.Text)
            Assert.False(titleWindow.Visible)
            ' Closed with its close button, the window opens again.
            Find(Of Button)(view, "Button1").PerformClick()
            titleWindow.Close()
            Find(Of Button)(view, "Button1").PerformClick()
            Assert.True(Part(Of Customize)(graph, "TitleWindow").Visible)
            Part(Of Customize)(graph, "TitleWindow").Close()
        Finally
            view.Close()
        End Try

        ' A log with no records shows an empty graph.
        Dim empty As ViewLog = Part(Of ViewLog)(New GraphForm(New Log(Now)), "GraphWindow")
        ' Even a log with no records gives one curve, holding zero points.
        Assert.Equal(0, Find(Of ZedGraphControl)(empty, "Graph").GraphPane.CurveList(0).Points.Count)
        empty.Close()
    End Sub

    <Fact>
    Public Sub SaveWindow_WritesAJpegOfTheTypedSize()
        Dim graph As New GraphForm(LogTests.Sample())
        Dim view As ViewLog = Part(Of ViewLog)(graph, "GraphWindow")
        ' btn_save on the view shows this size window.
        Dim saveWindow As Save = Part(Of Save)(graph, "SaveWindow")
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "graph-" & Guid.NewGuid().ToString() & ".jpg")
        ' Answers the file dialog as a user would: types the name and presses its Save button.
        Dim answer As New Timer With {.Interval = 300}
        AddHandler answer.Tick, Sub()
                                    ' The timer keeps ticking until a form titled Save As is open,
                                    ' then stops so the dialog is answered once.
                                    Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "Save As")
                                    If dialog Is Nothing Then Return
                                    answer.Stop()
                                    Dim controls As New List(Of Control) From {dialog}
                                    ' A breadth-first walk: the list grows while it is read, so it
                                    ' ends holding every nested control of the dialog.
                                    For i As Integer = 0 To Integer.MaxValue
                                        If i = controls.Count Then Exit For
                                        controls.AddRange(controls(i).Controls.Cast(Of Control)())
                                    Next
                                    ' The name box is the one editable ComboBox of exactly that
                                    ' type; derived combo types are excluded.
                                    controls.OfType(Of ComboBox)().Single(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                    controls.OfType(Of Button)().Single(Function(c) c.Text = "Save").PerformClick()
                                End Sub
        Try
            Find(Of Button)(view, "btn_save").PerformClick()
            Assert.True(saveWindow.Visible)
            Find(Of TextBox)(saveWindow, "TextBox2").Text = "200"
            ' The timer starts before the clicks because the file dialog is modal and PerformClick
            ' does not return until it closes; the timer still ticks because the dialog pumps
            ' messages.
            answer.Start()
            ' An empty width leaves the window open to mend it.
            Find(Of Button)(saveWindow, "Button1").PerformClick()
            Assert.True(saveWindow.Visible)
            Find(Of TextBox)(saveWindow, "TextBox1").Text = "320"
            ' With both sizes typed, the click opens the file dialog, which the timer answers, and
            ' the window hides.
            Find(Of Button)(saveWindow, "Button1").PerformClick()
            answer.Stop()
            Assert.False(saveWindow.Visible)
            Using image As Drawing.Image = Drawing.Image.FromFile(file)
                Assert.Equal(Drawing.Imaging.ImageFormat.Jpeg, image.RawFormat)
                Assert.Equal(New Drawing.Size(320, 200), image.Size)
            End Using
        Finally
            view.Close()
        End Try
    End Sub
End Class
