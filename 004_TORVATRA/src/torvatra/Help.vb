Namespace torvatra
''' <summary>
''' Tells what the menus and buttons of form1 do.
''' </summary>
Public Class Help
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        Dim TextBox1 As New TextBox
        TextBox1.Multiline = True
        TextBox1.ReadOnly = True
        TextBox1.ScrollBars = ScrollBars.Vertical
        TextBox1.Dock = DockStyle.Fill
        TextBox1.Text = "start/stop: polls the meter on the chosen port and shows each reading." & vbCrLf & _
            "Clr Graph: clears the graph, its scale and its time axis." & vbCrLf & _
            "Rate: sets the polling interval (350 ms at least); it applies at the next start." & vbCrLf & _
            "Log > Start/Stop: writes each reading to \my documents\log.txt." & vbCrLf & _
            "Log > Clear: deletes the log file." & vbCrLf & _
            "Port > RTS, DTR: the lines set at the next start." & vbCrLf & _
            "Port > ComPort: picks the port, COM 0 to COM 9." & vbCrLf & _
            "Exit button: closes the port and ends the program."
        Me.Controls.Add(TextBox1)
        Me.Text = "Help"
    End Sub
End Class
End Namespace
