Namespace Stopwatch
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Designer "
    
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MainMenu2 = New System.Windows.Forms.MainMenu
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.lblTIMER1 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.MainMenu3 = New System.Windows.Forms.MainMenu
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.Timer5 = New System.Windows.Forms.Timer
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.Label10 = New System.Windows.Forms.Label
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.CheckBox5 = New System.Windows.Forms.CheckBox
        Me.CheckBox6 = New System.Windows.Forms.CheckBox
        Me.MainMenu4 = New System.Windows.Forms.MainMenu
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MainMenu5 = New System.Windows.Forms.MainMenu
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.MenuItem26 = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.MenuItem22 = New System.Windows.Forms.MenuItem
        Me.MenuItem23 = New System.Windows.Forms.MenuItem
        Me.Timer6 = New System.Windows.Forms.Timer
        Me.Timer7 = New System.Windows.Forms.Timer
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.ComboBox2 = New System.Windows.Forms.ComboBox
        Me.ComboBox3 = New System.Windows.Forms.ComboBox
        Me.ComboBox4 = New System.Windows.Forms.ComboBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.MainMenu6 = New System.Windows.Forms.MainMenu
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem20 = New System.Windows.Forms.MenuItem
        Me.Timer8 = New System.Windows.Forms.Timer
        Me.lblFRAC1 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Timer10 = New System.Windows.Forms.Timer
        Me.Timer9 = New System.Windows.Forms.Timer
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.CheckBox7 = New System.Windows.Forms.CheckBox
        Me.CheckBox8 = New System.Windows.Forms.CheckBox
        Me.MainMenu7 = New System.Windows.Forms.MainMenu
        Me.MenuItem24 = New System.Windows.Forms.MenuItem
        Me.MenuItem25 = New System.Windows.Forms.MenuItem
        Me.Timer2 = New System.Windows.Forms.Timer
        Me.lblTIMER2 = New System.Windows.Forms.Label
        Me.Timer4 = New System.Windows.Forms.Timer
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.Label14 = New System.Windows.Forms.Label
        Me.CheckBox9 = New System.Windows.Forms.CheckBox
        Me.CheckBox10 = New System.Windows.Forms.CheckBox
        Me.CheckBox11 = New System.Windows.Forms.CheckBox
        Me.CheckBox12 = New System.Windows.Forms.CheckBox
        Me.CheckBox13 = New System.Windows.Forms.CheckBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.ComboBox5 = New System.Windows.Forms.ComboBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.MainMenu8 = New System.Windows.Forms.MainMenu
        Me.MenuItem27 = New System.Windows.Forms.MenuItem
        Me.MenuItem28 = New System.Windows.Forms.MenuItem
        Me.Timer11 = New System.Windows.Forms.Timer
        Me.Timer3 = New System.Windows.Forms.Timer
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem2)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Start"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "Stop"
        '
        'MainMenu2
        '
        Me.MainMenu2.MenuItems.Add(Me.MenuItem3)
        Me.MainMenu2.MenuItems.Add(Me.MenuItem4)
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "Lap"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "Stop"
        '
        'lblTIMER1
        '
        Me.lblTIMER1.Font = New System.Drawing.Font("Nina", 19.8!, System.Drawing.FontStyle.Regular)
        Me.lblTIMER1.ForeColor = System.Drawing.Color.White
        Me.lblTIMER1.Location = New System.Drawing.Point(36, 64)
        Me.lblTIMER1.Size = New System.Drawing.Size(92, 48)
        Me.lblTIMER1.Text = "00:00:00"
        Me.lblTIMER1.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'MainMenu3
        '
        Me.MainMenu3.MenuItems.Add(Me.MenuItem5)
        Me.MainMenu3.MenuItems.Add(Me.MenuItem6)
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "Start"
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "Reset"
        '
        'Timer5
        '
        Me.Timer5.Interval = 1000
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.CheckBox2)
        Me.Panel1.Controls.Add(Me.ComboBox1)
        Me.Panel1.Controls.Add(Me.Panel6)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.CheckBox4)
        Me.Panel1.Controls.Add(Me.CheckBox5)
        Me.Panel1.Controls.Add(Me.CheckBox6)
        Me.Panel1.Size = New System.Drawing.Size(176, 192)
        Me.Panel1.Visible = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Nina", 10.8!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(8, 2)
        Me.Label1.Size = New System.Drawing.Size(160, 18)
        Me.Label1.Text = "Select Item && Colour:"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Location = New System.Drawing.Point(42, 96)
        Me.Panel2.Size = New System.Drawing.Size(88, 42)
        '
        'Panel3
        '
        Me.Panel3.Location = New System.Drawing.Point(16, 8)
        Me.Panel3.Size = New System.Drawing.Size(56, 16)
        '
        'CheckBox1
        '
        Me.CheckBox1.Font = New System.Drawing.Font("Nina", 10.2!, System.Drawing.FontStyle.Regular)
        Me.CheckBox1.Location = New System.Drawing.Point(48, 22)
        Me.CheckBox1.Size = New System.Drawing.Size(104, 16)
        Me.CheckBox1.Text = "Font"
        '
        'CheckBox2
        '
        Me.CheckBox2.Font = New System.Drawing.Font("Nina", 10.2!, System.Drawing.FontStyle.Regular)
        Me.CheckBox2.Location = New System.Drawing.Point(48, 40)
        Me.CheckBox2.Size = New System.Drawing.Size(104, 16)
        Me.CheckBox2.Text = "Background"
        '
        'ComboBox1
        '
        Me.ComboBox1.Font = New System.Drawing.Font("Nina", 9.0!, System.Drawing.FontStyle.Regular)
        Me.ComboBox1.Location = New System.Drawing.Point(10, 64)
        Me.ComboBox1.Size = New System.Drawing.Size(152, 26)
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.Yellow
        Me.Panel6.Location = New System.Drawing.Point(4, 60)
        Me.Panel6.Size = New System.Drawing.Size(164, 34)
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Nina", 10.8!, System.Drawing.FontStyle.Bold)
        Me.Label10.Location = New System.Drawing.Point(8, 144)
        Me.Label10.Size = New System.Drawing.Size(128, 16)
        Me.Label10.Text = "Font size:"
        '
        'CheckBox4
        '
        Me.CheckBox4.Font = New System.Drawing.Font("Nina", 10.8!, System.Drawing.FontStyle.Regular)
        Me.CheckBox4.Location = New System.Drawing.Point(18, 160)
        Me.CheckBox4.Size = New System.Drawing.Size(43, 18)
        Me.CheckBox4.Text = "20"
        '
        'CheckBox5
        '
        Me.CheckBox5.Font = New System.Drawing.Font("Nina", 10.8!, System.Drawing.FontStyle.Regular)
        Me.CheckBox5.Location = New System.Drawing.Point(70, 160)
        Me.CheckBox5.Size = New System.Drawing.Size(43, 18)
        Me.CheckBox5.Text = "24"
        '
        'CheckBox6
        '
        Me.CheckBox6.Font = New System.Drawing.Font("Nina", 10.8!, System.Drawing.FontStyle.Regular)
        Me.CheckBox6.Location = New System.Drawing.Point(122, 160)
        Me.CheckBox6.Size = New System.Drawing.Size(43, 18)
        Me.CheckBox6.Text = "26"
        '
        'MainMenu4
        '
        Me.MainMenu4.MenuItems.Add(Me.MenuItem7)
        Me.MainMenu4.MenuItems.Add(Me.MenuItem8)
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "OK"
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "Cancel"
        '
        'MainMenu5
        '
        Me.MainMenu5.MenuItems.Add(Me.MenuItem9)
        Me.MainMenu5.MenuItems.Add(Me.MenuItem10)
        '
        'MenuItem9
        '
        Me.MenuItem9.Text = "Exit"
        '
        'MenuItem10
        '
        Me.MenuItem10.MenuItems.Add(Me.MenuItem11)
        Me.MenuItem10.MenuItems.Add(Me.MenuItem12)
        Me.MenuItem10.MenuItems.Add(Me.MenuItem13)
        Me.MenuItem10.MenuItems.Add(Me.MenuItem15)
        Me.MenuItem10.MenuItems.Add(Me.MenuItem14)
        Me.MenuItem10.MenuItems.Add(Me.MenuItem16)
        Me.MenuItem10.MenuItems.Add(Me.MenuItem26)
        Me.MenuItem10.MenuItems.Add(Me.MenuItem21)
        Me.MenuItem10.Text = "More"
        '
        'MenuItem11
        '
        Me.MenuItem11.Text = "Stopwatch"
        '
        'MenuItem12
        '
        Me.MenuItem12.Text = "Clock"
        '
        'MenuItem13
        '
        Me.MenuItem13.Text = "Alarm"
        '
        'MenuItem15
        '
        Me.MenuItem15.Text = "Countdown"
        '
        'MenuItem14
        '
        Me.MenuItem14.Text = "Metronome"
        '
        'MenuItem16
        '
        Me.MenuItem16.Text = "-"
        '
        'MenuItem26
        '
        Me.MenuItem26.MenuItems.Add(Me.MenuItem18)
        Me.MenuItem26.MenuItems.Add(Me.MenuItem17)
        Me.MenuItem26.Text = "Settings"
        '
        'MenuItem18
        '
        Me.MenuItem18.Text = "Layout"
        '
        'MenuItem17
        '
        Me.MenuItem17.Text = "General"
        '
        'MenuItem21
        '
        Me.MenuItem21.MenuItems.Add(Me.MenuItem22)
        Me.MenuItem21.MenuItems.Add(Me.MenuItem23)
        Me.MenuItem21.Text = "Help"
        '
        'MenuItem22
        '
        Me.MenuItem22.Text = "Info"
        '
        'MenuItem23
        '
        Me.MenuItem23.Text = "Help"
        '
        'Timer6
        '
        Me.Timer6.Interval = 1000
        '
        'Timer7
        '
        Me.Timer7.Interval = 60000
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label2)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.TextBox1)
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Controls.Add(Me.Label5)
        Me.Panel4.Controls.Add(Me.Label6)
        Me.Panel4.Controls.Add(Me.Label7)
        Me.Panel4.Controls.Add(Me.Label8)
        Me.Panel4.Controls.Add(Me.ComboBox2)
        Me.Panel4.Controls.Add(Me.ComboBox3)
        Me.Panel4.Controls.Add(Me.ComboBox4)
        Me.Panel4.Controls.Add(Me.TextBox2)
        Me.Panel4.Controls.Add(Me.CheckBox3)
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Size = New System.Drawing.Size(182, 192)
        Me.Panel4.Visible = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Nina", 10.8!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(8, 0)
        Me.Label2.Size = New System.Drawing.Size(106, 20)
        Me.Label2.Text = "Enter Alarm Time:"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Nina", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Label3.Location = New System.Drawing.Point(8, 18)
        Me.Label3.Size = New System.Drawing.Size(104, 18)
        Me.Label3.Text = "(hours && minutes)"
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Nina", 12.0!, System.Drawing.FontStyle.Bold)
        Me.TextBox1.Location = New System.Drawing.Point(114, 8)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Size = New System.Drawing.Size(56, 22)
        Me.TextBox1.Text = ""
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Nina", 10.8!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(8, 38)
        Me.Label4.Size = New System.Drawing.Size(152, 20)
        Me.Label4.Text = "Enter path to media file:"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Nina", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Label5.Location = New System.Drawing.Point(8, 56)
        Me.Label5.Size = New System.Drawing.Size(72, 16)
        Me.Label5.Text = "SD-Card:"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Nina", 7.8!, System.Drawing.FontStyle.Regular)
        Me.Label6.Location = New System.Drawing.Point(8, 76)
        Me.Label6.Size = New System.Drawing.Size(104, 16)
        Me.Label6.Text = "(MP3, WMA, WMV, ASX)"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Nina", 7.8!, System.Drawing.FontStyle.Regular)
        Me.Label7.Location = New System.Drawing.Point(120, 76)
        Me.Label7.Size = New System.Drawing.Size(56, 16)
        Me.Label7.Text = "(WAV)"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Nina", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Label8.Location = New System.Drawing.Point(96, 56)
        Me.Label8.Size = New System.Drawing.Size(76, 22)
        Me.Label8.Text = "Local Directory:"
        '
        'ComboBox2
        '
        Me.ComboBox2.Location = New System.Drawing.Point(8, 98)
        Me.ComboBox2.Size = New System.Drawing.Size(78, 30)
        '
        'ComboBox3
        '
        Me.ComboBox3.Location = New System.Drawing.Point(90, 98)
        Me.ComboBox3.Size = New System.Drawing.Size(78, 30)
        '
        'ComboBox4
        '
        Me.ComboBox4.Location = New System.Drawing.Point(8, 98)
        Me.ComboBox4.Size = New System.Drawing.Size(78, 30)
        Me.ComboBox4.Visible = False
        '
        'TextBox2
        '
        Me.TextBox2.Font = New System.Drawing.Font("Nina", 12.0!, System.Drawing.FontStyle.Regular)
        Me.TextBox2.Location = New System.Drawing.Point(8, 136)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Size = New System.Drawing.Size(160, 24)
        Me.TextBox2.Text = ""
        '
        'CheckBox3
        '
        Me.CheckBox3.Location = New System.Drawing.Point(8, 162)
        Me.CheckBox3.Size = New System.Drawing.Size(160, 16)
        Me.CheckBox3.Text = "Loop (every 5 minutes)"
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.Yellow
        Me.Panel5.Location = New System.Drawing.Point(2, 92)
        Me.Panel5.Size = New System.Drawing.Size(172, 42)
        '
        'MainMenu6
        '
        Me.MainMenu6.MenuItems.Add(Me.MenuItem19)
        Me.MainMenu6.MenuItems.Add(Me.MenuItem20)
        '
        'MenuItem19
        '
        Me.MenuItem19.Text = "OK"
        '
        'MenuItem20
        '
        Me.MenuItem20.Text = "Cancel"
        '
        'Timer8
        '
        Me.Timer8.Interval = 1000
        '
        'lblFRAC1
        '
        Me.lblFRAC1.Font = New System.Drawing.Font("Nina", 12.0!, System.Drawing.FontStyle.Regular)
        Me.lblFRAC1.ForeColor = System.Drawing.Color.White
        Me.lblFRAC1.Location = New System.Drawing.Point(130, 73)
        Me.lblFRAC1.Size = New System.Drawing.Size(104, 28)
        Me.lblFRAC1.Text = "000"
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Nina", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label9.ForeColor = System.Drawing.Color.LawnGreen
        Me.Label9.Location = New System.Drawing.Point(6, 2)
        Me.Label9.Size = New System.Drawing.Size(10, 14)
        Me.Label9.Text = "•"
        '
        'Timer10
        '
        Me.Timer10.Interval = 333
        '
        'Timer9
        '
        Me.Timer9.Interval = 1000
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.Label11)
        Me.Panel7.Controls.Add(Me.Label13)
        Me.Panel7.Controls.Add(Me.TextBox3)
        Me.Panel7.Controls.Add(Me.Label12)
        Me.Panel7.Controls.Add(Me.CheckBox7)
        Me.Panel7.Controls.Add(Me.CheckBox8)
        Me.Panel7.BackColor = System.Drawing.Color.White
        Me.Panel7.Size = New System.Drawing.Size(176, 192)
        Me.Panel7.Visible = False
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Nina", 10.8!, System.Drawing.FontStyle.Bold)
        Me.Label11.Location = New System.Drawing.Point(12, 8)
        Me.Label11.Size = New System.Drawing.Size(160, 20)
        Me.Label11.Text = "Enter time to countdown:"
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Nina", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Label13.Location = New System.Drawing.Point(12, 28)
        Me.Label13.Size = New System.Drawing.Size(152, 20)
        Me.Label13.Text = "(hours && minutes eg. 0715)"
        '
        'TextBox3
        '
        Me.TextBox3.BackColor = System.Drawing.Color.Yellow
        Me.TextBox3.Location = New System.Drawing.Point(52, 54)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Size = New System.Drawing.Size(56, 22)
        Me.TextBox3.Text = ""
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Nina", 10.8!, System.Drawing.FontStyle.Bold)
        Me.Label12.Location = New System.Drawing.Point(12, 100)
        Me.Label12.Size = New System.Drawing.Size(160, 24)
        Me.Label12.Text = "Action to perform:"
        '
        'CheckBox7
        '
        Me.CheckBox7.Location = New System.Drawing.Point(24, 126)
        Me.CheckBox7.Size = New System.Drawing.Size(136, 24)
        Me.CheckBox7.Text = "Play System Sound"
        '
        'CheckBox8
        '
        Me.CheckBox8.Location = New System.Drawing.Point(24, 150)
        Me.CheckBox8.Size = New System.Drawing.Size(136, 24)
        Me.CheckBox8.Text = "Play Media File"
        '
        'MainMenu7
        '
        Me.MainMenu7.MenuItems.Add(Me.MenuItem24)
        Me.MainMenu7.MenuItems.Add(Me.MenuItem25)
        '
        'MenuItem24
        '
        Me.MenuItem24.Text = "OK"
        '
        'MenuItem25
        '
        Me.MenuItem25.Text = "Cancel"
        '
        'Timer2
        '
        Me.Timer2.Interval = 540000
        '
        'lblTIMER2
        '
        Me.lblTIMER2.Font = New System.Drawing.Font("Nina", 12.0!, System.Drawing.FontStyle.Regular)
        Me.lblTIMER2.ForeColor = System.Drawing.Color.White
        Me.lblTIMER2.Location = New System.Drawing.Point(62, 160)
        Me.lblTIMER2.Size = New System.Drawing.Size(78, 20)
        Me.lblTIMER2.Text = "00:00:00"
        '
        'Timer4
        '
        Me.Timer4.Interval = 1000
        '
        'Panel8
        '
        Me.Panel8.BackColor = System.Drawing.Color.White
        Me.Panel8.Controls.Add(Me.Label14)
        Me.Panel8.Controls.Add(Me.CheckBox9)
        Me.Panel8.Controls.Add(Me.CheckBox10)
        Me.Panel8.Controls.Add(Me.CheckBox11)
        Me.Panel8.Controls.Add(Me.CheckBox12)
        Me.Panel8.Controls.Add(Me.CheckBox13)
        Me.Panel8.Controls.Add(Me.Label15)
        Me.Panel8.Controls.Add(Me.Label16)
        Me.Panel8.Controls.Add(Me.ComboBox5)
        Me.Panel8.Controls.Add(Me.Label17)
        Me.Panel8.Controls.Add(Me.TextBox4)
        Me.Panel8.Controls.Add(Me.Panel9)
        Me.Panel8.Size = New System.Drawing.Size(182, 192)
        Me.Panel8.Visible = False
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Nina", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label14.Location = New System.Drawing.Point(2, 0)
        Me.Label14.Size = New System.Drawing.Size(152, 16)
        Me.Label14.Text = "Set configuration items:"
        '
        'CheckBox9
        '
        Me.CheckBox9.Font = New System.Drawing.Font("Nina", 10.2!, System.Drawing.FontStyle.Regular)
        Me.CheckBox9.Location = New System.Drawing.Point(16, 16)
        Me.CheckBox9.Size = New System.Drawing.Size(150, 16)
        Me.CheckBox9.Text = "Allow suspending by OS"
        '
        'CheckBox10
        '
        Me.CheckBox10.Font = New System.Drawing.Font("Nina", 10.2!, System.Drawing.FontStyle.Regular)
        Me.CheckBox10.Location = New System.Drawing.Point(16, 34)
        Me.CheckBox10.Size = New System.Drawing.Size(150, 16)
        Me.CheckBox10.Text = "Keep backlight on"
        '
        'CheckBox11
        '
        Me.CheckBox11.Font = New System.Drawing.Font("Nina", 10.2!, System.Drawing.FontStyle.Regular)
        Me.CheckBox11.Location = New System.Drawing.Point(16, 52)
        Me.CheckBox11.Size = New System.Drawing.Size(150, 16)
        Me.CheckBox11.Text = "Show second timer"
        '
        'CheckBox12
        '
        Me.CheckBox12.Font = New System.Drawing.Font("Nina", 10.2!, System.Drawing.FontStyle.Regular)
        Me.CheckBox12.Location = New System.Drawing.Point(16, 70)
        Me.CheckBox12.Size = New System.Drawing.Size(150, 16)
        Me.CheckBox12.Text = "Decimal switch - Up Key"
        '
        'CheckBox13
        '
        Me.CheckBox13.Font = New System.Drawing.Font("Nina", 10.2!, System.Drawing.FontStyle.Regular)
        Me.CheckBox13.Location = New System.Drawing.Point(16, 88)
        Me.CheckBox13.Size = New System.Drawing.Size(150, 16)
        Me.CheckBox13.Text = "Power Log"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Nina", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label15.Location = New System.Drawing.Point(2, 104)
        Me.Label15.Size = New System.Drawing.Size(160, 16)
        Me.Label15.Text = "Set Timer Interval:"
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Nina", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Label16.Location = New System.Drawing.Point(2, 128)
        Me.Label16.Size = New System.Drawing.Size(32, 16)
        Me.Label16.Text = "Timer"
        '
        'ComboBox5
        '
        Me.ComboBox5.Font = New System.Drawing.Font("Nina", 10.2!, System.Drawing.FontStyle.Regular)
        Me.ComboBox5.Location = New System.Drawing.Point(38, 122)
        Me.ComboBox5.Size = New System.Drawing.Size(132, 29)
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Nina", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Label17.Location = New System.Drawing.Point(2, 160)
        Me.Label17.Size = New System.Drawing.Size(80, 16)
        Me.Label17.Text = "Milliseconds"
        '
        'TextBox4
        '
        Me.TextBox4.BackColor = System.Drawing.Color.Yellow
        Me.TextBox4.ForeColor = System.Drawing.Color.Black
        Me.TextBox4.Location = New System.Drawing.Point(90, 156)
        Me.TextBox4.Multiline = True
        Me.TextBox4.Size = New System.Drawing.Size(80, 22)
        Me.TextBox4.Text = ""
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.Color.Yellow
        Me.Panel9.Location = New System.Drawing.Point(34, 118)
        Me.Panel9.Size = New System.Drawing.Size(138, 36)
        Me.Panel9.Visible = False
        '
        'MainMenu8
        '
        Me.MainMenu8.MenuItems.Add(Me.MenuItem27)
        Me.MainMenu8.MenuItems.Add(Me.MenuItem28)
        '
        'MenuItem27
        '
        Me.MenuItem27.Text = "OK"
        '
        'MenuItem28
        '
        Me.MenuItem28.Text = "Cancel"
        '
        'Timer11
        '
        Me.Timer11.Interval = 600000
        '
        'Timer3
        '
        Me.Timer3.Interval = 60000
        '
        'Form1
        '
        Me.BackColor = System.Drawing.Color.Black
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.lblTIMER1)
        Me.Controls.Add(Me.lblFRAC1)
        Me.Controls.Add(Me.lblTIMER2)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel8)
        Me.Controls.Add(Me.Panel4)
        Me.Menu = Me.MainMenu1
        Me.Text = "Stopwatch"

    End Sub

#End Region


End Class
End Namespace
