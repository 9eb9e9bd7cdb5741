' Polls a serial-connected meter on a timer and decodes each 9-byte frame into a mode, a unit, a
' sign and four digits, which it shows on labels. It can also append each reading to a text log
' and plot the recent history. Button2 opens the port and calls getFirst for an immediate reading,
' then Timer1_Tick repeats the same decoding every Interval ms. Both feed the shared
' TimeList/DataList pair, the hiVal/lowVal plot range and the logging flags. drawGraph rescales
' the time-axis labels and invalidates the picture box, whose Paint handler plots DataList against
' hiVal/lowVal. Decoded values pass between stages through label text, so later stages read labels
' set earlier in the same decode.
Imports System.IO
Imports SerialNET
Namespace torvatra
Public Class form1

    ''' <summary>
    ''' Entry point: runs the message loop on a new form until it closes or Application.Exit is
    ''' called.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New form1())
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Bits of frame byte 1, lowest bit first, rebuilt on each decode and used to build the unit
    ''' text in Label14.
    ''' </summary>
    Dim P2 As BitArray = New BitArray(8, False)
    ''' <summary>
    ''' Bits of frame byte 2; they add dBm and the n/u prefixes to the unit text that P2 built.
    ''' </summary>
    Dim P3 As BitArray = New BitArray(8, False)
    ''' <summary>
    ''' Bits of frame byte 7: bit 3 makes the reading negative, bit 2 shows "~" and bit 5 shows
    ''' "BAT!". The array persists between ticks, so the sign test reads the last frame whose byte 7
    ''' was decoded.
    ''' </summary>
    Dim P8 As BitArray = New BitArray(8, False)
    ''' <summary>
    ''' Poll period in ms, set by Button1_Click. It is copied to Timer1 only when Button2 starts
    ''' polling, and it also decides how often drawGraph runs.
    ''' </summary>
    Dim Interval As Long = 1000
    ''' <summary>
    ''' True while logging is switched on with MenuItem8; every decoded reading is then passed to
    ''' the log-writing block.
    ''' </summary>
    Dim logFlag As Boolean = False
    ''' <summary>
    ''' Last continuity state written to the log in CONT mode: True after a Close line and False
    ''' after an Open line. It starts False, so an Open is logged only after a Close has been.
    ''' </summary>
    Dim LOGICflag As Boolean = False
    Dim fw As StreamWriter
    Dim myTime As String
    ''' <summary>
    ''' TimeList and DataList are parallel lists. Each decode appends one timestamp and one value
    ''' string, and trimming removes the same count from both, so index i of one matches index i of
    ''' the other.
    ''' </summary>
    Dim TimeList As New ArrayList
    Dim DataList As New ArrayList
    ''' <summary>
    ''' Ticks since the last drawGraph call; reset to 0 when it reaches 5 and when history is
    ''' cleared.
    ''' </summary>
    Dim graphCount As Integer = 0
    ''' <summary>
    ''' Current vertical plot range: widened as readings fall outside it and fixed at -1..1 in CONT
    ''' and LOGIC modes. Paint maps lowVal to the bottom row and hiVal to the top row.
    ''' </summary>
    Dim hiVal, lowVal As Single
    ''' <summary>
    ''' Mode text of the previous frame; a change makes Timer1_Tick clear history and the plot
    ''' range.
    ''' </summary>
    Dim prevMode As String = ""
    ''' <summary>
    ''' Set once the log file passes 3000 bytes; the next logging tick then stops polling. It is
    ''' cleared only when logging is started again with MenuItem8.
    ''' </summary>
    Dim sendData As Boolean = False

#Region "serial Code"
    Private WithEvents objPort As Port
    ''' <summary>
    ''' Creates the license and the port before anything touches the port. objPort must exist before
    ''' ComboBox1.SelectedIndex is set, because that raises ComboBox1_SelectedIndexChanged, which
    ''' disables the port and assigns its ComPort.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objLicense As New License()
        objLicense.LicenseKey = "YOUR-SERIALNET-LICENSE-KEY"
        objPort = New Port()
        Label9.Text = "1 sec"
        objPort.Parent = Me
        ComboBox1.SelectedIndex = 1
    End Sub
    ''' <summary>
    ''' Toggles polling. Start applies fixed line settings (4800 baud, no parity, one stop bit, a
    ''' 256 buffer) and takes DTR and RTS from the MenuItem3 and MenuItem2 check marks. It then
    ''' enables the port, takes one reading via getFirst and arms the timer. Stop disables port and
    ''' timer and also switches logging off. Any exception goes to a message box, after the button
    ''' text has already changed.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            If Button2.Text = "start" Then
                Button2.Text = "stop"
                ' The combo box index is passed straight through as the port number.
                objPort.ComPort = ComboBox1.SelectedIndex
                objPort.BaudRate = 4800
                objPort.Parity = Parity.None
                objPort.StopBits = StopBits.One
                objPort.BufferSize = 256
                objPort.DTR = MenuItem3.Checked
                objPort.RTS = MenuItem2.Checked
                objPort.Enabled = True
                ' Reading before the timer starts puts a value on screen at once; the first tick
                ' only comes after a full Interval.
                getFirst()
                Timer1.Interval = Interval
                Timer1.Enabled = True
            Else

                Button2.Text = "start"
                objPort.Enabled = False
                Timer1.Enabled = False
                logFlag = False
                MenuItem8.Text = "Start"
                Label15.Text = ""
            End If

        Catch err As Exception
            MsgBox(err.Message, 0, "start/stop")
        End Try
    End Sub

    ''' <summary>
    ''' One polling cycle: read a frame, decode it into the labels, append it to history, log it if
    ''' logging is on, update the plot range and sometimes rescale the time axis. Each stage sits in
    ''' its own Try with an empty Catch, so a failure leaves older label values for the later stages
    ''' instead of ending the tick.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim strDataIn As String
        ' Purge drops whatever was buffered between ticks, so the 9 characters read next come from
        ' the current transmission.
        objPort.Purge()
        ' Waits up to 5000 ms for 9 characters; Nothing means none arrived in time, and the tick
        ' ends with every label left as it was.
        strDataIn = objPort.Read(9, 5000)
        If strDataIn = Nothing Then
            TextBox1.Text = "Timeout. Wrong comPort?"
            Exit Sub
        End If
        ' The 9 characters become bytes; decoding uses positions 0..7, and position 8 is only
        ' reached by the shift below.
        Dim bytData() As Byte = Port.StringToByteArray(strDataIn)


        Dim j As Integer
        TextBox1.Text = ""
        ' Resync: a first byte above 26 is taken to mean the frame started one byte late, so bytes
        ' 1..8 move down to 0..7. A first byte of exactly 26 is neither shifted nor decoded, so
        ' such a tick only clears TextBox1.
        If Int(bytData(0)) > 26 Then
            For j = 0 To 7
                bytData(j) = bytData(j + 1)
            Next
        End If
        If Int(bytData(0)) < 26 Then

            Try

                Dim thisValue As Integer
                Dim i As Integer = 0
                ' Walks bytes 0..7 once, echoing each one in hex to TextBox1, and routes each
                ' position to its own decoder. Byte 1 must come before byte 2, because byte 2's
                ' flags add to the unit text that byte 1 sets.
                Do
                    TextBox1.Text &= Hex(bytData(i)).ToString & " "

                    Select Case i
                        Case 0
                            ' Byte 0 indexes ListBox1's items for the mode name. An index beyond
                            ' the list throws, and the empty Catch then skips the rest of this
                            ' frame's bytes.
                            Label16.Text = ListBox1.Items(Int(bytData(i)))
                            ' A mode change clears history, axis labels and the picture box, since
                            ' they belong to the old mode. Clearing Label11 makes the range step
                            ' below re-seed hiVal/lowVal from the next value.
                            If Label16.Text <> prevMode Then
                                prevMode = Label16.Text
                                TimeList.Clear()
                                DataList.Clear()
                                graphCount = 0
                                Label26.Text = "Time"
                                Label21.Text = ""
                                Label22.Text = ""
                                Label23.Text = ""
                                Label24.Text = ""
                                Label25.Text = ""
                                Label10.Text = ""
                                Label11.Text = ""
                                Label12.Text = ""
                                PictureBox1.Image = ImageList1.Images(0)
                            End If
                        Case 1
                            ' Splits the byte into bits by repeated Mod 2 and \ 2, lowest bit
                            ' first. For example, 3 sets P2(0) and P2(1), which the lines below
                            ' turn into "m" and then "mV".
                            thisValue = Int(bytData(i))
                            Dim n As Integer
                            For n = 0 To 7
                                P2(n) = False
                            Next
                            Dim k As Integer = 0
                            ' Bits above the byte's highest set bit keep the False written by the
                            ' loop just before, so each decode starts from a clean array.
                            While thisValue >= 1
                                If thisValue Mod 2 <> 0 Then
                                    P2(k) = True
                                Else
                                    P2(k) = False
                                End If
                                k += 1
                                thisValue = thisValue \ 2
                            End While
                            Label14.Text = ""
                            ' Order matters: bit 3 replaces the text with "F", M and K are
                            ' prefixed, and Ohm and Hz are appended. So 0x50, with bits 4 and 6
                            ' set, gives "MOhm".
                            If P2(0) = True Then Label14.Text = "m"
                            If P2(1) = True Then Label14.Text &= "V"
                            If P2(2) = True Then Label14.Text &= "A"
                            ' "F" replaces rather than appends, so any "m", "V" or "A" from bits 0
                            ' to 2 is dropped when bit 3 is set.
                            If P2(3) = True Then Label14.Text = "F"
                            If P2(4) = True Then Label14.Text = "M" & Label14.Text
                            If P2(5) = True Then Label14.Text = "K" & Label14.Text
                            If P2(6) = True Then Label14.Text &= "Ohm"
                            If P2(7) = True Then Label14.Text &= "Hz"
                        Case 2
                            thisValue = Int(bytData(i))
                            Dim m As Integer
                            For m = 0 To 7
                                P3(m) = False
                            Next
                            Dim k As Integer = 0
                            While thisValue >= 1
                                If thisValue Mod 2 <> 0 Then
                                    P3(k) = True
                                Else
                                    P3(k) = False
                                End If
                                k += 1
                                thisValue = thisValue \ 2
                            End While
                            ' Builds on the unit text left by byte 1; bit 7 together with "V"
                            ' gives "uV".
                            If P3(5) = True Then Label14.Text &= "dBm"
                            If P3(6) = True Then Label14.Text = "n" & Label14.Text
                            If P3(7) = True Then Label14.Text = "u" & Label14.Text
                        Case 3
                            ' Bytes 3 to 6 are stored as hex text in Label4, Label3, Label2 and
                            ' Label1, so the digit lookup below reads them in reverse byte order.
                            Label4.Text = Hex(bytData(i)).ToString.ToUpper
                        Case 4
                            Label3.Text = Hex(bytData(i)).ToString.ToUpper
                        Case 5
                            Label2.Text = Hex(bytData(i)).ToString.ToUpper
                        Case 6
                            Label1.Text = Hex(bytData(i)).ToString.ToUpper
                        Case 7
                            thisValue = Int(bytData(i))
                            Dim n As Integer
                            For n = 0 To 7

                                P8(n) = False

                            Next
                            Dim k As Integer = 0
                            While thisValue >= 1
                                If thisValue Mod 2 <> 0 Then
                                    P8(k) = True

                                Else
                                    P8(k) = False

                                End If
                                k += 1
                                thisValue = thisValue \ 2
                            End While
                            Label13.Text = ""
                            If P8(2) = True Then Label13.Text = "~"
                            ' Bit 5 sets or clears the battery warning. While logging is on, the
                            ' logging block later in this tick overwrites Label15 with "LOGGING".
                            If P8(5) = True Then Label15.Text = "BAT!" Else Label15.Text = ""
                    End Select
                    i += 1
                Loop While i <= 7
                ' The number shown is the position this sample will take once it is appended
                ' below.
                TextBox1.Text &= "#" & (DataList.Count + 1).ToString

            Catch ex As Exception

            End Try

            Try
                ' Leading digit from Label1 (byte 6). In every pair the second code is the first
                ' plus 8, and both give the same digit, because this position never shows a point.
                ' Unknown codes blank the digit.
                Select Case Label1.Text
                    Case "D7", "DF"
                        Label5.Text = "0"
                    Case "50", "58"
                        Label5.Text = "1"
                    Case "B5", "BD"
                        Label5.Text = "2"
                    Case "F1", "F9"
                        Label5.Text = "3"
                    Case "72", "7A"
                        Label5.Text = "4"
                    Case "E3", "EB"
                        Label5.Text = "5"
                    Case "E7", "EF"
                        Label5.Text = "6"
                    Case "51", "59"
                        Label5.Text = "7"
                    Case "F7", "FF"
                        Label5.Text = "8"
                    Case "F3", "FB"
                        Label5.Text = "9"
                    Case Else
                        Label5.Text = ""

                End Select


                ' Same codes for the other three digits, but here the +8 variant prefixes "." so
                ' the decimal point falls before this digit. For example, Label1 "50", Label2
                ' "B5", Label3 "F9" and Label4 "E3" give 1, 2, .3 and 5, a reading of "12.35".
                Select Case Label2.Text
                    Case "D7"
                        Label6.Text = "0"
                    Case "DF"
                        Label6.Text = ".0"
                    Case "50"
                        Label6.Text = "1"
                    Case "58"
                        Label6.Text = ".1"
                    Case "B5"
                        Label6.Text = "2"
                    Case "BD"
                        Label6.Text = ".2"
                    Case "F1"
                        Label6.Text = "3"
                    Case "F9"
                        Label6.Text = ".3"
                    Case "72"
                        Label6.Text = "4"
                    Case "7A"
                        Label6.Text = ".4"
                    Case "E3"
                        Label6.Text = "5"
                    Case "EB"
                        Label6.Text = ".5"
                    Case "E7"
                        Label6.Text = "6"
                    Case "EF"
                        Label6.Text = ".6"
                    Case "51"
                        Label6.Text = "7"
                    Case "59"
                        Label6.Text = ".7"
                    Case "F7"
                        Label6.Text = "8"
                    Case "FF"
                        Label6.Text = ".8"
                    Case "F3"
                        Label6.Text = "9"
                    Case "FB"
                        Label6.Text = ".9"
                    Case Else
                        Label6.Text = ""
                End Select


                Select Case Label3.Text
                    Case "D7"
                        Label7.Text = "0"
                    Case "DF"
                        Label7.Text = ".0"
                    Case "50"
                        Label7.Text = "1"
                    Case "58"
                        Label7.Text = ".1"
                    Case "B5"
                        Label7.Text = "2"
                    Case "BD"
                        Label7.Text = ".2"
                    Case "F1"
                        Label7.Text = "3"
                    Case "F9"
                        Label7.Text = ".3"
                    Case "72"
                        Label7.Text = "4"
                    Case "7A"
                        Label7.Text = ".4"
                    Case "E3"
                        Label7.Text = "5"
                    Case "EB"
                        Label7.Text = ".5"
                    Case "E7"
                        Label7.Text = "6"
                    Case "EF"
                        Label7.Text = ".6"
                    Case "51"
                        Label7.Text = "7"
                    Case "59"
                        Label7.Text = ".7"
                    Case "F7"
                        Label7.Text = "8"
                    Case "FF"
                        Label7.Text = ".8"
                    Case "F3"
                        Label7.Text = "9"
                    Case "FB"
                        Label7.Text = ".9"
                    Case Else
                        Label7.Text = ""
                End Select


                Select Case Label4.Text
                    Case "D7"
                        Label8.Text = "0"
                    Case "DF"
                        Label8.Text = ".0"
                    Case "50"
                        Label8.Text = "1"
                    Case "58"
                        Label8.Text = ".1"
                    Case "B5"
                        Label8.Text = "2"
                    Case "BD"
                        Label8.Text = ".2"
                    Case "F1"
                        Label8.Text = "3"
                    Case "F9"
                        Label8.Text = ".3"
                    Case "72"
                        Label8.Text = "4"
                    Case "7A"
                        Label8.Text = ".4"
                    Case "E3"
                        Label8.Text = "5"
                    Case "EB"
                        Label8.Text = ".5"
                    Case "E7"
                        Label8.Text = "6"
                    Case "EF"
                        Label8.Text = ".6"
                    Case "51"
                        Label8.Text = "7"
                    Case "59"
                        Label8.Text = ".7"
                    Case "F7"
                        Label8.Text = "8"
                    Case "FF"
                        Label8.Text = ".8"
                    Case "F3"
                        Label8.Text = "9"
                    Case "FB"
                        Label8.Text = ".9"
                    Case Else
                        Label8.Text = ""
                End Select
                ' In LOGIC mode only Label2 is checked: "86" gives LO and anything else HI. In
                ' other modes "37" and "66" in Label2 replace the number with "Open" and "Shrt";
                ' otherwise P8 bit 3 prefixes a minus sign to the four digit labels joined in
                ' order.
                If Label16.Text = "LOGIC" Then
                    If Label2.Text = "86" Then
                        Label17.Text = "LO"
                    Else
                        Label17.Text = "HI"
                    End If
                Else
                    If Label2.Text = "37" Then
                        Label17.Text = "Open"
                    ElseIf Label2.Text = "66" Then
                        Label17.Text = "Shrt"
                    ElseIf P8(3) Then
                        Label17.Text = "-" & Label5.Text & Label6.Text & Label7.Text & Label8.Text
                    Else
                        Label17.Text = Label5.Text & Label6.Text & Label7.Text & Label8.Text
                    End If
                End If
            Catch ex As Exception

            End Try

            Try
                ' Text states are stored as "0" or "1" so the plot treats every mode numerically.
                ' Numeric readings are kept as label text and converted with Val when drawn.
                TimeList.Add(Now)
                If Label17.Text = "LO" Or Label17.Text = "Open" Then
                    DataList.Add("0")
                ElseIf Label17.Text = "HI" Or Label17.Text = "Shrt" Then
                    DataList.Add("1")
                Else
                    DataList.Add(Label17.Text)
                End If
                ' Keeps at most 2000 samples: at 2001 the oldest 400 are dropped from both lists
                ' together, leaving 1601.
                If DataList.Count > 2000 Then
                    DataList.RemoveRange(0, 400)
                    TimeList.RemoveRange(0, 400)
                End If
            Catch ex As Exception

            End Try
            ' If an earlier tick found the log over 3000 bytes, this tick stops polling and
            ' logging as the Stop button does and shows a message instead of writing. Otherwise
            ' the reading is appended and the file size is checked, so any stop comes on the
            ' following logging tick.
            If logFlag Then
                Label15.Text = "LOGGING"
                If sendData Then
                    Button2.Text = "start"
                    objPort.Enabled = False
                    Timer1.Enabled = False
                    logFlag = False
                    MenuItem8.Text = "Start"
                    Label15.Text = ""
                    MsgBox("Upgrade for full logging features", 0, "meter-tools.example")

                Else
                    Try
                        ' In CONT mode only changes are logged: Open only after a logged Close and
                        ' Close only after a logged Open, with LOGICflag holding the last state
                        ' written. Every other mode writes one line per tick.
                        If Label16.Text = "CONT" Then
                            If LOGICflag And Label17.Text = "Open" Then
                                ' Opening in append mode and closing after each line puts every
                                ' line on disk without holding the file open between ticks.
                                fw = New StreamWriter("\my documents\log.txt", True)
                                ' "hh" is a 12-hour clock, and the format has no AM/PM marker.
                                myTime = Format(Now, "hh:mm:ss")
                                fw.WriteLine(myTime & ",Open")
                                fw.Close()
                                LOGICflag = False
                            End If
                            If Not LOGICflag And Label17.Text = "Shrt" Then
                                fw = New StreamWriter("\my documents\log.txt", True)
                                myTime = Format(Now, "hh:mm:ss")
                                fw.WriteLine(myTime & ",Close")
                                fw.Close()
                                LOGICflag = True
                            End If
                        Else

                            ' Other modes write the reading exactly as displayed, including LO/HI,
                            ' Open/Shrt text and any minus sign.
                            fw = New StreamWriter("\my documents\log.txt", True)
                            myTime = Format(Now, "hh:mm:ss")
                            fw.WriteLine(myTime & "," & Label17.Text)
                            fw.Close()
                        End If

                    Catch ex As Exception
                        MsgBox("log error")

                    End Try
                End If

                Try
                    ' A missing file leaves sendData unchanged.
                    Dim fwi As New FileInfo("\my documents\log.txt")
                    If fwi.Exists Then
                        If fwi.Length > 3000 Then
                            sendData = True
                        End If
                    End If
                Catch err As Exception
                    MsgBox(err.Message, 0, "Trial")
                End Try
            End If
            ' Label11 empty means no range yet. The first value gets bounds 10% either side of
            ' itself, or ±0.01 when it is zero, so 5 gives 5.5/4.5. Later values outside the range
            ' move only the bound they pass, to 10% beyond the value, and Label11 shows the
            ' midpoint. With 4.5..5.5, a reading of 7 makes hiVal 7.7 and the middle label 6.1.
            If Label16.Text <> "CONT" And Label16.Text <> "LOGIC" Then
                Try
                    If Label11.Text = "" Then
                        If Val(Label17.Text) = 0 Then
                            hiVal = 0.01
                            lowVal = -0.01
                        Else
                            If Val(Label17.Text) < 0 Then

                                ' For a negative value, multiplying by 0.9 moves toward zero, so
                                ' the upper bound still lies above it: -5 gives -4.5, and the
                                ' matching lower bound below gives -5.5.
                                hiVal = Val(Label17.Text) * 0.9
                            Else
                                hiVal = Val(Label17.Text) * 1.1
                            End If
                            If Val(Label17.Text) > 0 Then
                                lowVal = Val(Label17.Text) * 0.9
                            Else
                                lowVal = Val(Label17.Text) * 1.1
                            End If
                        End If
                        Label12.Text = hiVal.ToString("0.0")
                        Label10.Text = lowVal.ToString("0.0")
                        Label11.Text = Val(Label17.Text).ToString("0.0")

                    End If

                    If Val(Label17.Text) > hiVal Then
                        If Val(Label17.Text) < 0 Then
                            hiVal = Val(Label17.Text) * 0.9 'full warp
                        Else
                            hiVal = Val(Label17.Text) * 1.1 'full warp
                        End If

                        Label12.Text = hiVal.ToString("0.0")
                        Label11.Text = ((hiVal + lowVal) / 2).ToString("0.0")
                    ElseIf Val(Label17.Text) < lowVal Then
                        If Val(Label17.Text) < 0 Then
                            lowVal = Val(Label17.Text) * 1.1 'full warp
                        Else
                            lowVal = Val(Label17.Text) * 0.9 'full warp
                        End If

                        Label10.Text = lowVal.ToString("0.0")
                        Label11.Text = ((hiVal + lowVal) / 2).ToString("0.0")

                    End If
                Catch ex As Exception
                End Try
            Else
                ' Two-state modes use a fixed -1..1 range, so stored "0" plots at mid height and
                ' "1" at the top.
                hiVal = 1.0
                lowVal = -1.0
                Label10.Text = "-1"
                Label12.Text = "1"
                Label11.Text = "0"
            End If
            ' Throttles axis rescaling to every fifth tick, for example every 5 s at a 1 s
            ' interval. Once the interval exceeds 5000 ms it happens every tick.
            graphCount += 1
            If Interval > 5000 Then
                graphCount = 0
                drawGraph()
            ElseIf graphCount > 4 Then
                graphCount = 0
                drawGraph()
            End If


        End If
    End Sub
    ''' <summary>
    ''' Relabels the five time-axis ticks from the span between TimeList(1) and the second-to-last
    ''' sample, then invalidates the picture box so Paint redraws. Nothing changes until that span
    ''' passes 25 s.
    ''' </summary>
    Private Sub drawGraph()
        If TimeList.Count > 1 Then
            Dim tload1, tload2 As DateTime
            Dim tspan1 As TimeSpan
            Dim tTime As Single
            tload1 = TimeList(TimeList.Count - 2)
            tload2 = TimeList(1)


            tspan1 = tload1.Subtract(tload2)

            myTime = Format(Now, "hh:mm:ss")

            ' The span is shown in hours above 9999 s, in minutes above 999 s and in whole seconds
            ' otherwise. Each lower tick is the one above minus a fifth of the top value, so 100 s
            ' gives 100, 80, 60, 40, 20, and 3600 s gives 60.0 down to 12.0 minutes.
            If tspan1.TotalSeconds > 25 Then
                Try
                    If tspan1.TotalSeconds > 9999 Then
                        ' Two divisions by 60 turn seconds into hours; 14400 s gives 4.0.
                        tTime = tspan1.TotalSeconds / 60
                        tTime = tTime / 60
                        Label25.Text = tTime.ToString("0.0")
                        ' The label text is converted back to numbers implicitly, so the rounded
                        ' "0.0" text, not the exact span, feeds the lower ticks.
                        Label24.Text = (Label25.Text - (Label25.Text / 5)).ToString("0.0")
                        Label23.Text = (Label24.Text - (Label25.Text / 5)).ToString("0.0")
                        Label22.Text = (Label23.Text - (Label25.Text / 5)).ToString("0.0")
                        Label21.Text = (Label22.Text - (Label25.Text / 5)).ToString("0.0")
                        Label26.Text = "Hours"
                        PictureBox1.Invalidate()

                    ElseIf tspan1.TotalSeconds > 999 Then
                        tTime = tspan1.TotalSeconds / 60
                        Label25.Text = tTime.ToString("0.0")
                        Label24.Text = (Label25.Text - (Label25.Text / 5)).ToString("0.0")
                        Label23.Text = (Label24.Text - (Label25.Text / 5)).ToString("0.0")
                        Label22.Text = (Label23.Text - (Label25.Text / 5)).ToString("0.0")
                        Label21.Text = (Label22.Text - (Label25.Text / 5)).ToString("0.0")
                        Label26.Text = "Minutes"
                        PictureBox1.Invalidate()
                    Else
                        tTime = tspan1.TotalSeconds
                        Label25.Text = Int(tTime)
                        Label24.Text = Int(Label25.Text - (Label25.Text / 5))
                        Label23.Text = Int(Label24.Text - (Label25.Text / 5))
                        Label22.Text = Int(Label23.Text - (Label25.Text / 5))
                        Label21.Text = Int(Label22.Text - (Label25.Text / 5))
                        Label26.Text = "Seconds"
                        PictureBox1.Invalidate()
                    End If
                Catch ex As Exception

                End Try

            End If

        End If

    End Sub

#End Region


    ''' <summary>
    ''' Plots DataList into a 200×100 bitmap, then copies it onto the control. Each value maps to y
    ''' = 100 - Int((v - lowVal)/(hiVal - lowVal)*100), putting lowVal on row 100 and hiVal on row
    ''' 0. With -1..1, a value of 0 lands on row 50. Fewer than two samples draw nothing.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        If DataList.Count > 1 Then
            Dim x As Integer
            Dim points As Point()
            Dim tmp As Double
            Try

                ' An upper bound of 200 gives 201 points, indices 0 to 200: room for the starting
                ' point plus 200 sampled ones.
                ReDim points(200)
                Dim myBrush As SolidBrush = New SolidBrush(Color.Black)
                Dim myPen As System.Drawing.Pen
                myPen = New System.Drawing.Pen(Color.Black)
                Dim xx As Integer
                Dim yy As Integer
                ' A zero-width range would divide by zero, so the point is placed at a fixed
                ' height instead.
                If (hiVal - lowVal) * 100 = 0 Then
                    yy = 50
                Else
                    yy = 100 - Int((((Val(DataList(0)) - lowVal) / (hiVal - lowVal)) * 100))
                End If
                xx = 1
                points(0) = New Point(xx, yy)
                ' Below 200 samples every one is drawn, spread evenly by x = Round(200 * i /
                ' (Count - 1)). With 5 samples they fall at 50, 100, 150 and 200 after the first
                ' at 1.
                If DataList.Count < 200 Then
                    For x = 1 To DataList.Count - 1
                        If (hiVal - lowVal) * 100 = 0 Then
                            yy = 50
                        Else
                            yy = 100 - Int((Val(DataList(x)) - lowVal) / (hiVal - lowVal) * 100)
                        End If

                        tmp = x / (DataList.Count - 1)
                        xx = Math.Round(200 * tmp)
                        points(x) = New Point(xx, yy)
                    Next
                    Dim bmp As Bitmap
                    bmp = New Bitmap(200, 100)
                    Dim g As Graphics
                    g = Graphics.FromImage(bmp)
                    g.Clear(Color.Wheat)
                    For x = 0 To DataList.Count - 1
                        ' Each point is marked with a 1×1 ellipse and joined by a line to the
                        ' point before it.
                        g.FillEllipse(myBrush, points(x).X, points(x).Y, 1, 1)
                        If x > 0 Then
                            g.DrawLine(myPen, points(x - 1).X, points(x - 1).Y, points(x).X, points(x).Y)

                        End If

                    Next
                    myBrush.Dispose()
                    myPen.Dispose()
                    g.Dispose()
                    e.Graphics.DrawImage(bmp, 0, 0)
                    bmp.Dispose()
                Else
                    ' From 200 samples on, 200 are picked at evenly spaced indices Round((Count -
                    ' 1) * 0.005 * x) for x = 1..200. With 401 samples, x = 100 takes index 200;
                    ' point 0 still comes from DataList(0).
                    Dim dd As Double
                    dd = 0.005
                    For x = 1 To 200
                        tmp = (DataList.Count - 1) * dd
                        tmp = Math.Round(tmp)
                        If (hiVal - lowVal) * 100 = 0 Then
                            yy = 0
                        Else
                            yy = 100 - Int((Val(DataList(tmp)) - lowVal) / (hiVal - lowVal) * 100)
                        End If


                        xx = x
                        points(x) = New Point(xx, yy)
                        dd = dd + 0.005
                    Next
                    Dim bmp As Bitmap
                    bmp = New Bitmap(200, 100)
                    Dim g As Graphics
                    g = Graphics.FromImage(bmp)
                    g.Clear(Color.Wheat)
                    ' All 201 slots are drawn here, since every index 0..200 was filled.
                    For x = 0 To points.Length - 1
                        g.FillEllipse(myBrush, points(x).X, points(x).Y, 1, 1)
                        If x > 0 Then
                            g.DrawLine(myPen, points(x - 1).X, points(x - 1).Y, points(x).X, points(x).Y)

                        End If

                    Next
                    myBrush.Dispose()
                    myPen.Dispose()
                    g.Dispose()
                    e.Graphics.DrawImage(bmp, 0, 0)
                    bmp.Dispose()
                End If


            Catch err As Exception
            End Try


        End If

    End Sub
    ''' <summary>
    ''' First reading after Start, decoded as in Timer1_Tick but without the mode-change reset, the
    ''' 2000-sample trim, the log-size check or a graph update. The digit lookup and the history
    ''' append are not inside a Try, so an exception there reaches Button2_Click's handler.
    ''' </summary>
    Private Sub getFirst()
        Dim strDataIn As String
        objPort.Purge()
        strDataIn = objPort.Read(9, 5000)
        If strDataIn = Nothing Then
            TextBox1.Text = "Timeout. Wrong comPort?"
            Exit Sub
        End If
        Dim bytData() As Byte = Port.StringToByteArray(strDataIn)


        Dim j As Integer
        TextBox1.Text = ""
        If Int(bytData(0)) > 26 Then
            For j = 0 To 7
                bytData(j) = bytData(j + 1)
            Next
        End If
        If Int(bytData(0)) < 26 Then

            Try

                Dim thisValue As Integer
                Dim i As Integer = 0
                Do
                    TextBox1.Text &= Hex(bytData(i)).ToString & " "

                    Select Case i
                        Case 0
                            Label16.Text = ListBox1.Items(Int(bytData(i)))
                            ' Recording the mode here stops the first tick from treating it as a
                            ' change and clearing the sample just added.
                            prevMode = Label16.Text
                        Case 1
                            thisValue = Int(bytData(i))
                            Dim n As Integer
                            For n = 0 To 7
                                P2(n) = False
                            Next
                            Dim k As Integer = 0
                            While thisValue >= 1
                                If thisValue Mod 2 <> 0 Then
                                    P2(k) = True
                                Else
                                    P2(k) = False
                                End If
                                k += 1
                                thisValue = thisValue \ 2
                            End While
                            Label14.Text = ""
                            If P2(0) = True Then Label14.Text = "m"
                            If P2(1) = True Then Label14.Text &= "V"
                            If P2(2) = True Then Label14.Text &= "A"
                            If P2(3) = True Then Label14.Text = "F"
                            If P2(4) = True Then Label14.Text = "M" & Label14.Text
                            If P2(5) = True Then Label14.Text = "K" & Label14.Text
                            If P2(6) = True Then Label14.Text = Label14.Text & "Ohm"
                            If P2(7) = True Then Label14.Text = Label14.Text & "Hz"
                        Case 2
                            thisValue = Int(bytData(i))
                            Dim m As Integer
                            For m = 0 To 7
                                P3(m) = False
                            Next
                            Dim k As Integer = 0
                            While thisValue >= 1
                                If thisValue Mod 2 <> 0 Then
                                    P3(k) = True
                                Else
                                    P3(k) = False
                                End If
                                k += 1
                                thisValue = thisValue \ 2
                            End While
                            If P3(5) = True Then Label14.Text = Label14.Text & "dBm"
                            If P3(6) = True Then Label14.Text = "n" & Label14.Text
                            If P3(7) = True Then Label14.Text = "u" & Label14.Text
                        Case 3
                            Label4.Text = Hex(bytData(i)).ToString.ToUpper
                        Case 4
                            Label3.Text = Hex(bytData(i)).ToString.ToUpper
                        Case 5
                            Label2.Text = Hex(bytData(i)).ToString.ToUpper
                        Case 6
                            Label1.Text = Hex(bytData(i)).ToString.ToUpper
                        Case 7
                            thisValue = Int(bytData(i))
                            Dim n As Integer
                            For n = 0 To 7

                                P8(n) = False

                            Next
                            Dim k As Integer = 0
                            While thisValue >= 1
                                If thisValue Mod 2 <> 0 Then
                                    P8(k) = True

                                Else
                                    P8(k) = False

                                End If
                                k += 1
                                thisValue = thisValue \ 2
                            End While
                            Label13.Text = ""
                            If P8(2) = True Then Label13.Text = "~"
                            If P8(5) = True Then Label15.Text = "BAT!" Else Label15.Text = ""
                    End Select
                    i += 1
                Loop While i <= 7


            Catch ex As Exception

            End Try
            Select Case Label1.Text
                Case "D7", "DF"
                    Label5.Text = "0"
                Case "50", "58"
                    Label5.Text = "1"
                Case "B5", "BD"
                    Label5.Text = "2"
                Case "F1", "F9"
                    Label5.Text = "3"
                Case "72", "7A"
                    Label5.Text = "4"
                Case "E3", "EB"
                    Label5.Text = "5"
                Case "E7", "EF"
                    Label5.Text = "6"
                Case "51", "59"
                    Label5.Text = "7"
                Case "F7", "FF"
                    Label5.Text = "8"
                Case "F3", "FB"
                    Label5.Text = "9"
                Case Else
                    Label5.Text = ""

            End Select


            Select Case Label2.Text
                Case "D7"
                    Label6.Text = "0"
                Case "DF"
                    Label6.Text = ".0"
                Case "50"
                    Label6.Text = "1"
                Case "58"
                    Label6.Text = ".1"
                Case "B5"
                    Label6.Text = "2"
                Case "BD"
                    Label6.Text = ".2"
                Case "F1"
                    Label6.Text = "3"
                Case "F9"
                    Label6.Text = ".3"
                Case "72"
                    Label6.Text = "4"
                Case "7A"
                    Label6.Text = ".4"
                Case "E3"
                    Label6.Text = "5"
                Case "EB"
                    Label6.Text = ".5"
                Case "E7"
                    Label6.Text = "6"
                Case "EF"
                    Label6.Text = ".6"
                Case "51"
                    Label6.Text = "7"
                Case "59"
                    Label6.Text = ".7"
                Case "F7"
                    Label6.Text = "8"
                Case "FF"
                    Label6.Text = ".8"
                Case "F3"
                    Label6.Text = "9"
                Case "FB"
                    Label6.Text = ".9"
                Case Else
                    Label6.Text = ""
            End Select


            Select Case Label3.Text
                Case "D7"
                    Label7.Text = "0"
                Case "DF"
                    Label7.Text = ".0"
                Case "50"
                    Label7.Text = "1"
                Case "58"
                    Label7.Text = ".1"
                Case "B5"
                    Label7.Text = "2"
                Case "BD"
                    Label7.Text = ".2"
                Case "F1"
                    Label7.Text = "3"
                Case "F9"
                    Label7.Text = ".3"
                Case "72"
                    Label7.Text = "4"
                Case "7A"
                    Label7.Text = ".4"
                Case "E3"
                    Label7.Text = "5"
                Case "EB"
                    Label7.Text = ".5"
                Case "E7"
                    Label7.Text = "6"
                Case "EF"
                    Label7.Text = ".6"
                Case "51"
                    Label7.Text = "7"
                Case "59"
                    Label7.Text = ".7"
                Case "F7"
                    Label7.Text = "8"
                Case "FF"
                    Label7.Text = ".8"
                Case "F3"
                    Label7.Text = "9"
                Case "FB"
                    Label7.Text = ".9"
                Case Else
                    Label7.Text = ""
            End Select


            Select Case Label4.Text
                Case "D7"
                    Label8.Text = "0"
                Case "DF"
                    Label8.Text = ".0"
                Case "50"
                    Label8.Text = "1"
                Case "58"
                    Label8.Text = ".1"
                Case "B5"
                    Label8.Text = "2"
                Case "BD"
                    Label8.Text = ".2"
                Case "F1"
                    Label8.Text = "3"
                Case "F9"
                    Label8.Text = ".3"
                Case "72"
                    Label8.Text = "4"
                Case "7A"
                    Label8.Text = ".4"
                Case "E3"
                    Label8.Text = "5"
                Case "EB"
                    Label8.Text = ".5"
                Case "E7"
                    Label8.Text = "6"
                Case "EF"
                    Label8.Text = ".6"
                Case "51"
                    Label8.Text = "7"
                Case "59"
                    Label8.Text = ".7"
                Case "F7"
                    Label8.Text = "8"
                Case "FF"
                    Label8.Text = ".8"
                Case "F3"
                    Label8.Text = "9"
                Case "FB"
                    Label8.Text = ".9"
                Case Else
                    Label8.Text = ""
            End Select
            If Label16.Text = "LOGIC" Then
                If Label2.Text = "86" Then
                    Label17.Text = "LO"
                Else
                    Label17.Text = "HI"
                End If
            Else
                If Label2.Text = "37" Then
                    Label17.Text = "Open"
                ElseIf Label2.Text = "66" Then
                    Label17.Text = "Shrt"
                ElseIf P8(3) Then
                    Label17.Text = "-" & Label5.Text & Label6.Text & Label7.Text & Label8.Text
                Else
                    Label17.Text = Label5.Text & Label6.Text & Label7.Text & Label8.Text
                End If
            End If
            TimeList.Add(Now)
            If Label17.Text = "LO" Or Label17.Text = "Open" Then
                DataList.Add("0")
            ElseIf Label17.Text = "HI" Or Label17.Text = "Shrt" Then
                DataList.Add("1")
            ElseIf Double.IsNaN(Val(Label17.Text)) Then
                DataList.Add("0")
            Else
                DataList.Add(Label17.Text)
            End If

            ' Same logging rules as Timer1_Tick, except the CONT transition lines are written in
            ' lower case.
            If logFlag Then
                Label15.Text = "LOGGING"
                Try
                    If Label16.Text = "CONT" Then
                        If LOGICflag And Label17.Text = "Open" Then
                            fw = New StreamWriter("\my documents\log.txt", True)
                            myTime = Format(Now, "hh:mm:ss")
                            fw.WriteLine(myTime & ",open")
                            fw.Close()
                            LOGICflag = False
                        End If
                        If Not LOGICflag And Label17.Text = "Shrt" Then
                            fw = New StreamWriter("\my documents\log.txt", True)
                            myTime = Format(Now, "hh:mm:ss")
                            fw.WriteLine(myTime & ",close")
                            fw.Close()
                            LOGICflag = True
                        End If

                    Else

                        fw = New StreamWriter("\my documents\log.txt", True)
                        myTime = Format(Now, "hh:mm:ss")
                        fw.WriteLine(myTime & "," & Label17.Text)
                        fw.Close()
                    End If

                Catch ex As Exception
                    MsgBox("log error")

                End Try
            End If
            ' Seeds or widens the plot range as Timer1_Tick does. Label11 is cleared only by a
            ' mode change or Button3, so a restart in the same mode keeps the earlier range.
            If Label16.Text <> "CONT" And Label16.Text <> "LOGIC" Then
                Try
                    If Label11.Text = "" Then
                        If Val(Label17.Text) = 0 Then
                            hiVal = 0.01
                            lowVal = -0.01
                        Else
                            If Val(Label17.Text) < 0 Then

                                hiVal = Val(Label17.Text) * 0.9
                            Else
                                hiVal = Val(Label17.Text) * 1.1
                            End If
                            If Val(Label17.Text) > 0 Then
                                lowVal = Val(Label17.Text) * 0.9
                            Else
                                lowVal = Val(Label17.Text) * 1.1
                            End If
                        End If
                        Label12.Text = hiVal.ToString("0.0")
                        Label10.Text = lowVal.ToString("0.0")
                        Label11.Text = Val(Label17.Text).ToString("0.0")

                    End If

                    If Val(Label17.Text) > hiVal Then
                        If Val(Label17.Text) < 0 Then
                            hiVal = Val(Label17.Text) * 0.9 'full warp
                        Else
                            hiVal = Val(Label17.Text) * 1.1 'full warp
                        End If

                        Label12.Text = hiVal.ToString("0.0")
                        Label11.Text = ((hiVal + lowVal) / 2).ToString("0.0")
                    ElseIf Val(Label17.Text) < lowVal Then
                        If Val(Label17.Text) < 0 Then
                            lowVal = Val(Label17.Text) * 1.1 'full warp
                        Else
                            lowVal = Val(Label17.Text) * 0.9 'full warp
                        End If

                        Label10.Text = lowVal.ToString("0.0")
                        Label11.Text = ((hiVal + lowVal) / 2).ToString("0.0")

                    End If
                Catch ex As Exception
                End Try
            Else
                hiVal = 1.0
                lowVal = -1.0
                Label10.Text = "-1"
                Label12.Text = "1"
                Label11.Text = "0"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Converts the entered number and unit into Interval in milliseconds. Empty or non-numeric
    ''' text counts as 1.
    ''' Int truncates fractions, so 2.5 seconds gives 2000. The new value takes effect only at the
    ''' next Start, when Button2_Click copies it into the timer.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Not IsNumeric(TextBox2.Text) Then TextBox2.Text = "1"
        Select Case ComboBox2.SelectedIndex
            Case 0
                ' TextBox2.Text is compared and truncated through implicit conversion. In
                ' milliseconds, anything below 350 becomes 350: 200 gives 350 and 1200.9 gives
                ' 1200.
                If TextBox2.Text >= 350 Then Interval = Int(TextBox2.Text) Else Interval = 350
                Label9.Text = Interval & " mSecs"
            Case 1
                ' For seconds, minutes and hours, values below 1 fall back to one unit; 3 minutes
                ' gives 180000 ms.
                If TextBox2.Text >= 1 Then Interval = Int(TextBox2.Text) * 1000 Else Interval = 1000
                Label9.Text = (Interval / 1000) & " secs"
            Case 2
                If TextBox2.Text >= 1 Then Interval = Int(TextBox2.Text) * 60000 Else Interval = 60000
                Label9.Text = (Interval / 60000) & " mins"
            Case 3
                If TextBox2.Text >= 1 Then Interval = Int(TextBox2.Text) * 3600000 Else Interval = 3600000
                Label9.Text = (Interval / 3600000) & " hrs"
            Case Else
                Interval = 1000
                ' With no unit selected, the interval returns to 1 s and the label shows just
                ' 1000.
                Label9.Text = Interval
        End Select
        ' Hides the soft keyboard and the settings panel; polling stays stopped until Start is
        ' pressed.
        InputPanel1.Enabled = False
        Panel1.Visible = False
        Panel1.SendToBack()
    End Sub

    ''' <summary>
    ''' Opens the interval panel with the soft keyboard and stops polling, so the new Interval is
    ''' applied at the next Start. Unlike the Stop button, logging is left on. The unit list starts
    ''' at index 1, seconds.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Panel1.Visible = True
        Panel1.BringToFront()
        InputPanel1.Enabled = True
        TextBox2.Focus()
        Button2.Text = "start"
        objPort.Enabled = False
        Timer1.Enabled = False
        ComboBox2.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Toggles logging. Starting clears sendData so the size limit is checked afresh, but the log
    ''' is not truncated. With a file already over the limit, one more line is written and the
    ''' following logging tick stops polling again.
    ''' </summary>
    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        If MenuItem8.Text = "Start" Then
            MenuItem8.Text = "Stop"
            logFlag = True
            Label15.Text = "LOGGING"
            sendData = False
        Else
            MenuItem8.Text = "Start"
            logFlag = False
            Label15.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Removes the log; the size check then finds no file until logging creates a new one.
    ''' </summary>
    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        ' Delete the file if it exists. 
        If System.IO.File.Exists("\my documents\log.txt") = True Then
            System.IO.File.Delete("\my documents\log.txt")
        End If
    End Sub

    ''' <summary>
    ''' Clears history and the axis and range labels, the same reset a mode change does. An empty
    ''' Label11 makes the next numeric reading re-seed hiVal/lowVal.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        TimeList.Clear()
        DataList.Clear()
        graphCount = 0
        Label26.Text = "Time"
        Label21.Text = ""
        Label22.Text = ""
        Label23.Text = ""
        Label24.Text = ""
        Label25.Text = ""
        Label10.Text = ""
        Label11.Text = ""
        Label12.Text = ""
        PictureBox1.Image = ImageList1.Images(0)
    End Sub

    ''' <summary>
    ''' Releases the port when the form closes.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        objPort.Dispose()
    End Sub

    ''' <summary>
    ''' Any toolbar button releases the port and ends the application.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        objPort.Dispose()
        Application.Exit()

    End Sub


    ''' <summary>
    ''' Toggles the RTS check mark; it reaches the port only at the next Start in Button2_Click.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        If MenuItem2.Checked Then MenuItem2.Checked = False Else MenuItem2.Checked = True
    End Sub

    ''' <summary>
    ''' Toggles the DTR check mark, which is likewise applied only at the next Start.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        If MenuItem3.Checked Then MenuItem3.Checked = False Else MenuItem3.Checked = True
    End Sub

    ''' <summary>
    ''' Shows the port selector; choosing an entry hides it again.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        ComboBox1.BringToFront()
        ComboBox1.Visible = True
    End Sub

    ''' <summary>
    ''' Also raised by Form1_Load. Stops polling and logging first, then assigns the new index as
    ''' the port number. If that assignment throws, the selector stays visible.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Button2.Text = "start"
        objPort.Enabled = False
        Timer1.Enabled = False
        logFlag = False
        MenuItem8.Text = "Start"
        Label15.Text = ""
        Try
            objPort.ComPort = ComboBox1.SelectedIndex
            ComboBox1.Visible = False
            ComboBox1.SendToBack()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a new Help form without blocking this one; each click creates another.
    ''' </summary>
    Private Sub MenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        Dim x As New Help
        x.Show()
    End Sub
End Class
End Namespace
