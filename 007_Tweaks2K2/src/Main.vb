''' <summary>
''' The hub: lists the tweak screens (System, Internet) and opens the chosen one, closing itself; each
''' screen's Done opens a new Main. Exit tells the user when a tweak needs a soft reset.
''' </summary>
Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Device key whose CarrierShutdownTimeout and MSShutdownTimeout values Main_Load copies under
    ''' Backup.
    ''' </summary>
    Private Const Splash As String = "SOFTWARE\Microsoft\Splash Screen"
    ''' <summary>
    ''' The program's own HKCU key; a CarrierShutdownTimeout stored here marks the device values as
    ''' already copied.
    ''' </summary>
    Private Const Backup As String = "Software\Tweaks2K2 .NET SP"

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Main))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem2)
        Me.MenuItem1.Text = "Exit"
        Me.MenuItem2.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem4)
        Me.MenuItem2.Text = "Menu"
        Me.MenuItem3.Text = "System"
        Me.MenuItem4.Text = "Internet"
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Size = New System.Drawing.Size(176, 14)
        Me.ListBox1.Location = New System.Drawing.Point(8, 24)
        Me.ListBox1.Size = New System.Drawing.Size(160, 120)
        Me.ListBox1.Items.AddRange(New Object() {"System", "Internet"})
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Tweaks2K2 .NET"
    End Sub

#End Region

    ''' <summary>
    ''' Keeps the device's own shutdown timeouts once, before Fast ShutDown can change them; fSystem
    ''' puts them back when it is turned off. With no device values NoSplashTime is 1, so turning it
    ''' off deletes them again.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Selecting System first means Enter or a double-click with no choice made opens that
        ' screen.
        ListBox1.SelectedIndex = 0
        ' Once a copy exists, every later load stops here, so the first snapshot is never
        ' overwritten by values Fast ShutDown may have changed since.
        If Registry.ExisteValor(Registry.RootKey.CurrentUser, Backup, "CarrierShutdownTimeout") Then Exit Sub
        ' NoSplashTime is 0 when the device has its own CarrierShutdownTimeout and 1 when it has
        ' none.
        Registry.SetInt(Registry.RootKey.CurrentUser, Backup, "NoSplashTime", IIf(Registry.ExisteValor(Registry.RootKey.LocalMachine, Splash, "CarrierShutdownTimeout"), 0, 1))
        ' GetInt reads a missing value as 0. Example: a device with neither timeout stores
        ' NoSplashTime 1, CarrierShutdownTimeout 0 and MSShutdownTimeout 0.
        Registry.SetInt(Registry.RootKey.CurrentUser, Backup, "CarrierShutdownTimeout", Registry.GetInt(Registry.RootKey.LocalMachine, Splash, "CarrierShutdownTimeout"))
        Registry.SetInt(Registry.RootKey.CurrentUser, Backup, "MSShutdownTimeout", Registry.GetInt(Registry.RootKey.LocalMachine, Splash, "MSShutdownTimeout"))
    End Sub

    ''' <summary>
    ''' Clears this form's title, shows the chosen screen, then closes itself. The application ends
    ''' only after all forms close, so the new screen keeps the program running.
    ''' </summary>
    Private Sub Open(ByVal screen As Form)
        Me.Text = "" : screen.Text = "Tweaks2K2 .NET" : screen.Show() : Me.Close()
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Open(New fSystem)
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Open(New Internet)
    End Sub

    Private Sub ListBox1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ListBox1.KeyDown
        ' Enter goes through the same path as a double-click.
        If e.KeyCode = Keys.Enter Then ListBox1_DoubleClick(sender, e)
    End Sub

    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        ' Any index other than 0 opens Internet, including -1 when nothing is selected.
        If ListBox1.SelectedIndex = 0 Then MenuItem3_Click(sender, e) Else MenuItem4_Click(sender, e)
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        ' The reminder appears only when RegChd is True; the form closes either way.
        If General.RegChd Then MessageBox.Show("Changes were made: soft reset the device for them to take effect.", "Soft reset", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        Me.Close()
    End Sub

End Class
