Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports SerialNET
Imports Xunit

''' <summary>
''' Makes form1 as Main does, behind SerialNET's licence check, and plays the meter by appending
''' its frame to the port's file in the Win32 stand-in's folder every 100 ms. Message boxes are
''' closed as they open, and their texts kept in Messages.
''' </summary>
Public NotInheritable Class Meter
    Implements IDisposable

    Public Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "torvatra-tests")
    Public Const LogFile As String = "/my documents/log.txt"
    Public ReadOnly Form As torvatra.form1
    Public ReadOnly Messages As New List(Of String)
    Public Ticks As Integer = 0
    Private m_frame As Byte()
    Private m_com As Integer = 1
    Private m_playing As Boolean = True
    Private ReadOnly m_lock As New Object
    Private ReadOnly m_closer As New System.Windows.Forms.Timer

    Public Sub New(Optional frame As String = "00 02 00 D7 F1 DF 50 00")
        Directory.CreateDirectory(Folder)
        Directory.CreateDirectory("/my documents")
        Environment.SetEnvironmentVariable("SERIALNET_PORTS", Folder)
        File.WriteAllBytes(Path.Combine(Folder, "COM1"), New Byte() {})
        File.WriteAllBytes(Path.Combine(Folder, "COM2"), New Byte() {})
        SetLicensed(True)
        Send(frame)
        Dim player As New Thread(AddressOf Play)
        player.IsBackground = True
        player.Start()
        AddHandler m_closer.Tick, AddressOf CloseMessageBoxes
        m_closer.Interval = 100
        m_closer.Start()
        Form = New torvatra.form1()
        AddHandler Form.Timer1.Tick, Sub(s, e) Ticks += 1
        Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sets the state that a valid key leaves in SerialNET's License.
    ''' </summary>
    Public Shared Sub SetLicensed(licensed As Boolean)
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static
        For Each name As String In {"m_license_key_valid", "m_standard", "m_pro"}
            GetType(License).GetField(name, flags).SetValue(Nothing, licensed)
        Next
    End Sub

    ''' <summary>
    ''' The frame the meter sends from now on, as hex bytes; Nothing sends nothing.
    ''' </summary>
    Public Sub Send(frame As String, Optional comPort As Integer = 1)
        SyncLock m_lock
            m_com = comPort
            If frame Is Nothing Then
                m_frame = Nothing
            Else
                m_frame = frame.Split(" "c).Select(Function(b) Convert.ToByte(b, 16)).ToArray()
            End If
        End SyncLock
    End Sub

    Private Sub Play()
        While m_playing
            SyncLock m_lock
                If m_frame IsNot Nothing Then
                    Using s As New FileStream(Path.Combine(Folder, "COM" & m_com), FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                        s.Write(m_frame, 0, m_frame.Length)
                    End Using
                End If
            End SyncLock
            Thread.Sleep(100)
        End While
    End Sub

    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Dim text As FieldInfo = open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                Messages.Add(CStr(text.GetValue(open)))
                open.Close()
            End If
        Next
    End Sub

    Public Function Pump(until As Func(Of Boolean), Optional seconds As Integer = 15) As Boolean
        Dim deadline As DateTime = Now.AddSeconds(seconds)
        While Not until() AndAlso Now < deadline
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return until()
    End Function

    ''' <summary>
    ''' Waits until Timer1 has ticked n more times.
    ''' </summary>
    Public Sub Tick(Optional n As Integer = 1)
        Dim target As Integer = Ticks + n
        Assert.True(Pump(Function() Ticks >= target), "no tick")
    End Sub

    ''' <summary>
    ''' Sets the rate to 350 ms through the Rate panel, then clicks start.
    ''' </summary>
    Public Sub Start()
        Form.MenuItem1.PerformClick()
        Form.TextBox2.Text = "350"
        Form.ComboBox2.SelectedIndex = 0
        Form.Button1.PerformClick()
        Form.Button2.PerformClick()
    End Sub

    ''' <summary>
    ''' A private field of form1, such as objPort or DataList.
    ''' </summary>
    Public Function Field(name As String) As Object
        Return GetType(torvatra.form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    Public ReadOnly Property Port As Port
        Get
            Return CType(Field("_objPort"), Port)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        m_playing = False
        m_closer.Stop()
        Form.Timer1.Enabled = False ' Timer1 outlives the window, which the program's end would stop
        If Not Form.IsDisposed Then
            Form.Close()
            Form.Dispose()
        End If
    End Sub
End Class
