Imports System.IO
Imports Xunit

Public Class WindowTests
    <Fact>
    Public Sub StartsAndStopsPolling()
        Using meter As New Meter()
            Dim form As torvatra.form1 = meter.Form
            meter.Start()
            Assert.Equal("stop", form.Button2.Text)
            Assert.True(meter.Port.Enabled)
            Assert.Equal(1, meter.Port.ComPort)
            Assert.Equal(4800, meter.Port.BaudRate)
            Assert.Equal("1.030", form.Label17.Text) ' read at once
            Assert.Equal(350, form.Timer1.Interval)
            meter.Tick()
            Assert.Equal("0 2 0 D7 F1 DF 50 0 #2", form.TextBox1.Text)

            form.MenuItem8.PerformClick()
            form.Button2.PerformClick()
            Assert.Equal("start", form.Button2.Text)
            Assert.False(meter.Port.Enabled)
            Assert.False(form.Timer1.Enabled)
            Assert.Equal("Start", form.MenuItem8.Text) ' logging ended
        End Using
    End Sub

    <Fact>
    Public Sub DecodesEachFrame()
        Using meter As New Meter()
            Dim form As torvatra.form1 = meter.Form
            meter.Start()
            Dim shows As Func(Of String, String) =
                Function(frame)
                    meter.Send(frame)
                    meter.Tick()
                    Return String.Join("|", form.Label16.Text, form.Label17.Text, form.Label14.Text, form.Label13.Text, form.Label15.Text)
                End Function

            Assert.Equal("DC V|1.030|V||", shows("00 02 00 D7 F1 DF 50 00"))
            Assert.StartsWith("0 2 0 D7 F1 DF 50 0 #", form.TextBox1.Text)
            ' minus, AC and low battery
            Assert.Equal("AC V|-10.30|mV|~|BAT!", shows("01 03 00 D7 F9 D7 50 2C"))
            Assert.Equal("OHM|2.345|KOhm||", shows("08 60 00 E3 72 F9 B5 00"))
            Assert.Equal("DC uA|6789|uA||", shows("02 04 80 F3 F7 51 E7 00"))
            ' a frame that starts one byte late is shifted back
            Assert.Equal("CAP|1.030|nF||", shows("FF 09 08 40 D7 F1 DF 50 00"))
            Assert.Equal("CONT|Open|||", shows("14 00 00 D7 D7 37 D7 00"))
            Assert.Equal("CONT|Shrt|||", shows("14 00 00 D7 D7 66 D7 00"))
            Assert.Equal("LOGIC|LO|||", shows("16 00 00 D7 D7 86 D7 00"))
            Assert.Equal("LOGIC|HI|||", shows("16 00 00 D7 D7 D7 D7 00"))

            meter.Send(Nothing)
            Assert.True(meter.Pump(Function() form.TextBox1.Text = "Timeout. Wrong comPort?"))
        End Using
    End Sub

    <Fact>
    Public Sub KeepsTheHistoryScalesItAndLabelsTheTimeAxis()
        Using meter As New Meter()
            Dim form As torvatra.form1 = meter.Form
            Dim data As ArrayList = CType(meter.Field("DataList"), ArrayList)
            Dim times As ArrayList = CType(meter.Field("TimeList"), ArrayList)
            meter.Start()
            meter.Tick()
            Assert.Equal({"1.030", "1.030"}, data.Cast(Of String)())
            Assert.Equal(2, times.Count)
            Assert.Equal({"1.1", "1.0", "0.9"}, {form.Label12.Text, form.Label11.Text, form.Label10.Text})

            ' a reading above the scale moves its top only
            meter.Send("00 02 00 D7 F1 DF F1 00")
            meter.Tick()
            Assert.Equal("3.030", form.Label17.Text)
            Assert.Equal({"3.3", "2.1", "0.9"}, {form.Label12.Text, form.Label11.Text, form.Label10.Text})

            ' the time axis, from the second reading to the one before last
            For Each span In {New With {.Seconds = 100, .Unit = "Seconds", .Labels = "20 40 60 80 100"},
                              New With {.Seconds = 1200, .Unit = "Minutes", .Labels = "4.0 8.0 12.0 16.0 20.0"},
                              New With {.Seconds = 36000, .Unit = "Hours", .Labels = "2.0 4.0 6.0 8.0 10.0"}}
                Dim redrawn As Boolean = False
                For i As Integer = 1 To 5 ' the graph is redrawn every 5th tick
                    times(1) = CDate(times(times.Count - 1)).AddSeconds(-span.Seconds)
                    meter.Tick()
                    redrawn = redrawn Or form.Label26.Text = span.Unit
                Next
                Assert.True(redrawn, span.Unit)
                Assert.Equal(span.Labels, String.Join(" ", form.Label21.Text, form.Label22.Text, form.Label23.Text, form.Label24.Text, form.Label25.Text))
            Next

            ' past 2000 readings the oldest 400 go
            For i As Integer = data.Count To 1999
                data.Add("1")
                times.Add(Now)
            Next
            meter.Tick()
            Assert.Equal(1601, data.Count)
            Assert.Equal(1601, times.Count)

            ' a new mode starts a new history and scale
            meter.Send("01 02 00 D7 F1 DF 50 00")
            meter.Tick()
            Assert.Equal("AC V", form.Label16.Text)
            Assert.Equal(1, data.Count)
            Assert.Equal("Time", form.Label26.Text)
            Assert.Equal({"1.1", "1.0", "0.9"}, {form.Label12.Text, form.Label11.Text, form.Label10.Text})
        End Using
    End Sub

    <Fact>
    Public Sub SetsTheRateFromThePanel()
        Using meter As New Meter()
            Dim form As torvatra.form1 = meter.Form
            meter.Start()
            form.MenuItem1.PerformClick()
            Assert.True(form.Panel1.Visible)
            Assert.Equal("start", form.Button2.Text) ' polling stops while the panel is open
            Assert.False(form.Timer1.Enabled)
            Assert.Equal("seconds", form.ComboBox2.Text)

            Dim rate As Func(Of String, Integer, String) =
                Function(number, unit)
                    form.MenuItem1.PerformClick()
                    form.TextBox2.Text = number
                    form.ComboBox2.SelectedIndex = unit
                    form.Button1.PerformClick()
                    Return form.Label9.Text
                End Function
            Assert.Equal("350 mSecs", rate("200", 0))
            Assert.Equal("500 mSecs", rate("500", 0))
            Assert.Equal("3 mins", rate("3", 2))
            Assert.Equal("1 hrs", rate("1", 3))
            Assert.Equal("1 secs", rate("abc", 1))
            Assert.Equal("2 secs", rate("2.5", 1))
            Assert.False(form.Panel1.Visible)
            form.Button2.PerformClick()
            Assert.Equal(2000, form.Timer1.Interval)
        End Using
    End Sub

    <Fact>
    Public Sub LogsEachReadingAndStopsTheTrialPast3000Bytes()
        File.Delete(Meter.LogFile)
        Using meter As New Meter()
            Dim form As torvatra.form1 = meter.Form
            meter.Start()
            form.MenuItem8.PerformClick()
            Assert.Equal("Stop", form.MenuItem8.Text)
            meter.Tick(2)
            Dim lines As String() = File.ReadAllLines(Meter.LogFile)
            Assert.Equal(2, lines.Length)
            Assert.Matches("^\d\d:\d\d:\d\d,1\.030$", lines(0))
            Assert.Equal("LOGGING", form.Label15.Text)

            ' CONT writes only changes of state, starting from the first short
            File.Delete(Meter.LogFile)
            For Each state In {"37", "66", "66", "37", "37"}
                meter.Send("14 00 00 D7 D7 " & state & " D7 00")
                meter.Tick()
            Next
            lines = File.ReadAllLines(Meter.LogFile)
            Assert.Equal({"Close", "Open"}, lines.Select(Function(l) l.Split(","c)(1)))

            ' the trial: one more line past 3000 bytes, then polling and logging stop
            File.WriteAllText(Meter.LogFile, New String("x"c, 2990) & vbCrLf)
            meter.Send("00 02 00 D7 F1 DF 50 00")
            Assert.True(meter.Pump(Function() meter.Messages.Count > 0))
            Assert.Equal({"Upgrade for full logging features"}, meter.Messages)
            Assert.Equal("start", form.Button2.Text)
            Assert.False(form.Timer1.Enabled)
            Assert.Equal("Start", form.MenuItem8.Text)
            Assert.Equal(2, File.ReadAllLines(Meter.LogFile).Length)
        End Using
    End Sub

    <Fact>
    Public Sub ClearDeletesTheLog()
        Directory.CreateDirectory("/my documents")
        File.WriteAllText(Meter.LogFile, "01:02:03,1.030" & vbCrLf)
        Using meter As New Meter()
            meter.Form.MenuItem7.PerformClick()
            Assert.False(File.Exists(Meter.LogFile))
        End Using
    End Sub

    <Fact>
    Public Sub ClrGraphClearsHistoryScaleAndTime()
        Using meter As New Meter()
            Dim form As torvatra.form1 = meter.Form
            meter.Start()
            meter.Tick()
            form.Button3.PerformClick()
            Assert.Equal(0, CType(meter.Field("DataList"), ArrayList).Count)
            Assert.Equal(0, CType(meter.Field("TimeList"), ArrayList).Count)
            Assert.Equal({"", "", "", "Time"}, {form.Label10.Text, form.Label11.Text, form.Label21.Text, form.Label26.Text})
            meter.Tick()
            Assert.EndsWith("#1", form.TextBox1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PicksThePortAndSetsItsLinesAtStart()
        Using meter As New Meter()
            Dim form As torvatra.form1 = meter.Form
            form.MenuItem5.PerformClick()
            Assert.True(form.ComboBox1.Visible)
            form.ComboBox1.SelectedIndex = 2
            Assert.False(form.ComboBox1.Visible)
            form.MenuItem2.PerformClick() ' RTS off
            Assert.False(form.MenuItem2.Checked)

            meter.Send("00 02 00 D7 F1 DF 50 00", 2)
            meter.Start()
            Assert.Equal(2, meter.Port.ComPort)
            Assert.Equal("1.030", form.Label17.Text)
            Assert.False(meter.Port.CTS) ' the loopback's CTS follows RTS
            Assert.True(meter.Port.DSR) ' and DSR follows DTR
        End Using
    End Sub

    <Fact>
    Public Sub HelpOpensItsWindow()
        Using meter As New Meter()
            meter.Form.MenuItem11.PerformClick()
            Dim help As Form = Application.OpenForms.OfType(Of torvatra.Help)().Single()
            Assert.True(help.Visible)
            help.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ExitAndClosingReleaseThePort()
        Using meter As New Meter()
            meter.Start()
            Dim port As SerialNET.Port = meter.Port
            meter.Form.Close()
            Assert.False(port.Enabled)
        End Using
        Using meter As New Meter()
            meter.Start()
            Dim port As SerialNET.Port = meter.Port
            Dim click As Reflection.MethodInfo = GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            click.Invoke(meter.Form.ToolBar1, {New ToolBarButtonClickEventArgs(meter.Form.ToolBarButton1)})
            Assert.False(port.Enabled)
            Assert.True(meter.Form.IsDisposed OrElse Not meter.Form.Visible)
        End Using
    End Sub
End Class
