Namespace torvatra
Partial Public Class form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ToolBarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(form1))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.Button2 = New System.Windows.Forms.Button
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ComboBox2 = New System.Windows.Forms.ComboBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.ImageList2 = New System.Windows.Forms.ImageList
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.ToolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem4)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem9)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem11)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Rate"
        '
        'MenuItem4
        '
        Me.MenuItem4.MenuItems.Add(Me.MenuItem8)
        Me.MenuItem4.MenuItems.Add(Me.MenuItem7)
        Me.MenuItem4.Text = "Log"
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "Start"
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "Clear"
        '
        'MenuItem9
        '
        Me.MenuItem9.MenuItems.Add(Me.MenuItem2)
        Me.MenuItem9.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem9.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem9.MenuItems.Add(Me.MenuItem5)
        Me.MenuItem9.Text = "Port"
        '
        'MenuItem2
        '
        Me.MenuItem2.Checked = True
        Me.MenuItem2.Text = "RTS"
        '
        'MenuItem3
        '
        Me.MenuItem3.Checked = True
        Me.MenuItem3.Text = "DTR"
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "-"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "ComPort"
        '
        'MenuItem11
        '
        Me.MenuItem11.Text = "Help"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(6, 171)
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(231, 22)
        Me.TextBox1.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(101, 189)
        Me.Label1.Size = New System.Drawing.Size(20, 20)
        Me.Label1.Text = "1"
        Me.Label1.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(126, 189)
        Me.Label2.Size = New System.Drawing.Size(17, 20)
        Me.Label2.Text = "2"
        Me.Label2.Visible = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(150, 190)
        Me.Label3.Size = New System.Drawing.Size(20, 20)
        Me.Label3.Text = "3"
        Me.Label3.Visible = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(178, 191)
        Me.Label4.Size = New System.Drawing.Size(20, 20)
        Me.Label4.Text = "4"
        Me.Label4.Visible = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(125, 176)
        Me.Label5.Size = New System.Drawing.Size(20, 20)
        Me.Label5.Text = "a"
        Me.Label5.Visible = False
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(158, 176)
        Me.Label6.Size = New System.Drawing.Size(20, 20)
        Me.Label6.Text = "b"
        Me.Label6.Visible = False
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(185, 171)
        Me.Label7.Size = New System.Drawing.Size(20, 20)
        Me.Label7.Text = "c"
        Me.Label7.Visible = False
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(214, 173)
        Me.Label8.Size = New System.Drawing.Size(20, 20)
        Me.Label8.Text = "d"
        Me.Label8.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(92, 250)
        Me.Button2.Size = New System.Drawing.Size(53, 20)
        Me.Button2.Text = "start"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(7, 250)
        Me.Label16.Size = New System.Drawing.Size(59, 20)
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Arial Narrow", 36.0!, System.Drawing.FontStyle.Italic)
        Me.Label17.ForeColor = System.Drawing.Color.Red
        Me.Label17.Location = New System.Drawing.Point(43, 197)
        Me.Label17.Size = New System.Drawing.Size(148, 52)
        Me.Label17.Text = "-123.4"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label13.ForeColor = System.Drawing.Color.Red
        Me.Label13.Location = New System.Drawing.Point(3, 222)
        Me.Label13.Size = New System.Drawing.Size(43, 20)
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label14.ForeColor = System.Drawing.Color.Red
        Me.Label14.Location = New System.Drawing.Point(191, 226)
        Me.Label14.Size = New System.Drawing.Size(47, 20)
        '
        'ListBox1
        '
        Me.ListBox1.Items.Add("DC V")
        Me.ListBox1.Items.Add("AC V")
        Me.ListBox1.Items.Add("DC uA")
        Me.ListBox1.Items.Add("DC mA")
        Me.ListBox1.Items.Add("DC A")
        Me.ListBox1.Items.Add("AC uA")
        Me.ListBox1.Items.Add("AC mA")
        Me.ListBox1.Items.Add("AC A")
        Me.ListBox1.Items.Add("OHM")
        Me.ListBox1.Items.Add("CAP")
        Me.ListBox1.Items.Add("HZ")
        Me.ListBox1.Items.Add("Net HZ")
        Me.ListBox1.Items.Add("Amp Hz")
        Me.ListBox1.Items.Add("Duty")
        Me.ListBox1.Items.Add("Net Duty")
        Me.ListBox1.Items.Add("Amp Duty")
        Me.ListBox1.Items.Add("Width")
        Me.ListBox1.Items.Add("Net Width")
        Me.ListBox1.Items.Add("Amp Width")
        Me.ListBox1.Items.Add("Diode")
        Me.ListBox1.Items.Add("CONT")
        Me.ListBox1.Items.Add("HFE")
        Me.ListBox1.Items.Add("LOGIC")
        Me.ListBox1.Items.Add("DBM")
        Me.ListBox1.Items.Add("EF")
        Me.ListBox1.Items.Add("TEMP")
        Me.ListBox1.Location = New System.Drawing.Point(11, 193)
        Me.ListBox1.Size = New System.Drawing.Size(79, 30)
        Me.ListBox1.Visible = False
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(154, 250)
        Me.Label9.Size = New System.Drawing.Size(79, 20)
        Me.Label9.Text = "Interval"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Arial Narrow", 9.75!, System.Drawing.FontStyle.Regular)
        Me.Label15.ForeColor = System.Drawing.Color.Red
        Me.Label15.Location = New System.Drawing.Point(176, 4)
        Me.Label15.Size = New System.Drawing.Size(58, 20)
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ComboBox1
        '
        Me.ComboBox1.Items.Add("COM 0")
        Me.ComboBox1.Items.Add("COM 1")
        Me.ComboBox1.Items.Add("COM 2")
        Me.ComboBox1.Items.Add("COM 3")
        Me.ComboBox1.Items.Add("COM 4")
        Me.ComboBox1.Items.Add("COM 5")
        Me.ComboBox1.Items.Add("COM 6")
        Me.ComboBox1.Items.Add("COM 7")
        Me.ComboBox1.Items.Add("COM 8")
        Me.ComboBox1.Items.Add("COM 9")
        Me.ComboBox1.Location = New System.Drawing.Point(117, 200)
        Me.ComboBox1.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.LightGray
        Me.Panel1.Controls.Add(Me.ComboBox2)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.TextBox2)
        Me.Panel1.Controls.Add(Me.Label20)
        Me.Panel1.Location = New System.Drawing.Point(5, 2)
        Me.Panel1.Size = New System.Drawing.Size(234, 151)
        Me.Panel1.Visible = False
        '
        'ComboBox2
        '
        Me.ComboBox2.Items.Add("milliseconds")
        Me.ComboBox2.Items.Add("seconds")
        Me.ComboBox2.Items.Add("minutes")
        Me.ComboBox2.Items.Add("hours")
        Me.ComboBox2.Location = New System.Drawing.Point(124, 41)
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(97, 120)
        Me.Button1.Size = New System.Drawing.Size(40, 20)
        Me.Button1.Text = "OK"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(25, 41)
        Me.TextBox2.MaxLength = 10
        Me.TextBox2.Size = New System.Drawing.Size(52, 22)
        Me.TextBox2.Text = ""
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(2, 10)
        Me.Label20.Size = New System.Drawing.Size(219, 20)
        Me.Label20.Text = "Enter interval (400ms min)"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(40, 31)
        Me.PictureBox1.Size = New System.Drawing.Size(200, 100)
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label10.Location = New System.Drawing.Point(1, 108)
        Me.Label10.Size = New System.Drawing.Size(36, 20)
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label11.Location = New System.Drawing.Point(1, 73)
        Me.Label11.Size = New System.Drawing.Size(36, 20)
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label12.Location = New System.Drawing.Point(1, 37)
        Me.Label12.Size = New System.Drawing.Size(36, 20)
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(34, 138)
        Me.Label21.Size = New System.Drawing.Size(34, 20)
        Me.Label21.Text = "1"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(77, 138)
        Me.Label22.Size = New System.Drawing.Size(34, 20)
        Me.Label22.Text = "2"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(120, 138)
        Me.Label23.Size = New System.Drawing.Size(34, 20)
        Me.Label23.Text = "3"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(162, 138)
        Me.Label24.Size = New System.Drawing.Size(34, 20)
        Me.Label24.Text = "4"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(206, 138)
        Me.Label25.Size = New System.Drawing.Size(34, 20)
        Me.Label25.Text = "5"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label26
        '
        Me.Label26.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Italic)
        Me.Label26.Location = New System.Drawing.Point(79, 153)
        Me.Label26.Size = New System.Drawing.Size(113, 16)
        Me.Label26.Text = "seconds"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(99, 6)
        Me.Button3.Size = New System.Drawing.Size(70, 20)
        Me.Button3.Text = "Clr Graph"
        '
        'ImageList1
        '
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList1.ImageSize = New System.Drawing.Size(200, 100)
        '
        'ImageList2
        '
        Me.ImageList2.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.ImageList2.ImageSize = New System.Drawing.Size(16, 16)
        '
        'ToolBar1
        '
        Me.ToolBar1.Buttons.Add(Me.ToolBarButton2)
        Me.ToolBar1.Buttons.Add(Me.ToolBarButton1)
        Me.ToolBar1.ImageList = Me.ImageList2
        '
        'ToolBarButton2
        '
        Me.ToolBarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.ImageIndex = 0
        '
        'Form1
        '
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Text = "TORVATRA"

    End Sub

End Class
End Namespace
