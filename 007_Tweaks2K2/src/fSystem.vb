''' <summary>
''' Shows a page of system tweaks as check boxes, each tied to one or more registry values, plus
''' menu items that open other forms, a help page and a time sync. On load, CheckStatus reads the
''' registry and sets every box and enables or disables MenuItem5. Each box's Click handler then
''' writes or deletes the matching values. Several handlers read the value back and call
''' General.ExtraeAndExec with a cab named for the box and state if the write did not take.
''' General.RegChd is set when a change is recorded. The work sits in Click handlers because setting
''' Checked from CheckStatus raises CheckStateChanged but not Click, so loading never writes to the
''' registry.
''' </summary>
Public Class fSystem
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier código de inicialización después de la llamada a InitializeComponent

    End Sub

#End Region

    ''' <summary>
    ''' Opens Main with the shared title and closes this form. This form's title is blanked first,
    ''' so the two windows never carry the same title at once.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Dim fM As New Main, txt As String
        txt = "Tweaks2K2 .NET"
        Me.Text = "" : fM.Text = txt : fM.Show() : Me.Close()
    End Sub

    Private Sub fSystem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CheckStatus()
    End Sub

    ''' <summary>
    ''' Sets each box from the registry and returns no value. Where a read is wrapped in Try, any
    ''' exception from the read leaves that box unchecked.
    ''' </summary>
    Private Function CheckStatus()
        Dim script As String
        Try
            ' The box counts as on if either of the two ClearType values equals 1. Or evaluates
            ' both reads, so an exception from either one lands in the Catch.
            If Registry.GetInt(Registry.RootKey.LocalMachine, "ControlPanel\MainLCD", "ClearType") = 1 Or Registry.GetInt(Registry.RootKey.LocalMachine, "System\GDI\ClearType", "ClearType") = 1 Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If
        Catch ex As Exception
            CheckBox1.Checked = False
        End Try
        ' Only the existence of the Script value is tested, not its content. This matches
        ' CheckBox2_Click, which turns the box on by writing an empty string.
        If Registry.ExisteValor(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\CallDrop", "Script") = True Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If
        Try
            If Registry.GetInt(Registry.RootKey.LocalMachine, "System\GWE\Menu", "AniType") = 1 Then
                CheckBox3.Checked = True
            Else
                CheckBox3.Checked = False
            End If
        Catch ex As Exception
            CheckBox3.Checked = False
        End Try
        Try
            Dim v As Integer
            v = Registry.GetInt(Registry.RootKey.LocalMachine, "SYSTEM\GDI\GLYPHCACHE", "limit")
            ' Both 32768 and 40960 read as on, though CheckBox4_Click only writes 32768 or 8192.
            ' For example, a stored 8192 shows unchecked.
            If v = 32768 Or v = 40960 Then
                CheckBox4.Checked = True
            Else
                CheckBox4.Checked = False
            End If
        Catch ex As Exception
            CheckBox4.Checked = False
        End Try
        script = Registry.GetString(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\RingTone0", "Script")
        Try
            ' InStr returns a position, so any match is True. A script containing "w3" means the
            ' delay is present, so the box is unchecked. A missing script has no delay to remove
            ' and shows unchecked too.
            If InStr(script, "w3") Or script = "" Then
                CheckBox5.Checked = False
            Else
                CheckBox5.Checked = True
            End If
        Catch ex As Exception
            CheckBox5.Checked = False
        End Try
        If Registry.ExisteValor(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\Clock", "Script") = True Then
            CheckBox6.Checked = True
        Else
            CheckBox6.Checked = False
        End If
        If Registry.ExisteValor(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\MenuPopup", "Script") = True Then
            CheckBox7.Checked = True
        Else
            CheckBox7.Checked = False
        End If
        ' MenuItem5 is disabled if either the StartMenu Order value or the StartMRU InitialOrder
        ' value is missing. Nothing here enables it again.
        If Registry.ExisteValor(Registry.RootKey.CurrentUser, "Software\Microsoft\Shell\StartMenu", "Order") = False Then MenuItem5.Enabled = False
        If Registry.ExisteValor(Registry.RootKey.CurrentUser, "Software\Microsoft\Shell\StartMRU", "InitialOrder") = False Then MenuItem5.Enabled = False
        ' Without the CarrierShutdownTimeout value under the app's own key, the box is unchecked.
        ' With it, the box is checked only when the LocalMachine value equals 200; any other value
        ' leaves the box as it was.
        If Registry.ExisteValor(Registry.RootKey.CurrentUser, "Software\Tweaks2K2 .NET SP", "CarrierShutdownTimeout") = False Then
            CheckBox8.Checked = False
        Else
            If Registry.GetInt(Registry.RootKey.LocalMachine, "SOFTWARE\Microsoft\Splash Screen", "CarrierShutdownTimeout") = 200 Then
                CheckBox8.Checked = True
            End If
        End If
    End Function

    Private Sub CheckBox1_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckStateChanged
    End Sub

    Private Sub CheckBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.Click
        ' Checked already holds the new state when Click runs. Both values are written and then
        ' read back. If either is not 1, the cab fallback runs and the handler exits before RegChd
        ' is set.
        If CheckBox1.Checked = True Then
            Registry.SetInt(Registry.RootKey.LocalMachine, "ControlPanel\MainLCD", "ClearType", 1)
            Registry.SetInt(Registry.RootKey.LocalMachine, "System\GDI\ClearType", "ClearType", 1)
            If Registry.GetInt(Registry.RootKey.LocalMachine, "ControlPanel\MainLCD", "ClearType") <> 1 Or Registry.GetInt(Registry.RootKey.LocalMachine, "System\GDI\ClearType", "ClearType") <> 1 Then
                General.ExtraeAndExec("tschkbox1t.cab")
                Exit Sub
            End If
        Else
            ' Each delete has its own Try, so a missing value or key does not stop the remaining
            ' deletes. Success is then judged by whether either ClearType value still exists.
            Try : Registry.DeleteValue(Registry.RootKey.LocalMachine, "ControlPanel\MainLCD", "ClearType") : Catch ex As Exception : End Try
            Try : Registry.DeleteValue(Registry.RootKey.LocalMachine, "System\GDI\ClearType", "ClearType") : Catch ex As Exception : End Try
            Try : Registry.DeleteValue(Registry.RootKey.LocalMachine, "System\GDI\ClearType", "Quality") : Catch ex As Exception : End Try
            Try : Registry.DeleteKey(Registry.RootKey.LocalMachine, "System\GDI\ClearType") : Catch ex As Exception : End Try
            If Registry.ExisteValor(Registry.RootKey.LocalMachine, "ControlPanel\MainLCD", "ClearType") = True Or Registry.ExisteValor(Registry.RootKey.LocalMachine, "System\GDI\ClearType", "ClearType") = True Then
                General.ExtraeAndExec("tschkbox1f.cab")
                Exit Sub
            End If
        End If
        General.RegChd = True
    End Sub

    Private Sub CheckBox2_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckStateChanged
    End Sub

    Private Sub CheckBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox2.Click
        If CheckBox2.Checked = True Then
            ' An empty string is enough to turn the box on, because CheckStatus tests only that
            ' the value exists.
            Registry.SetString(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\CallDrop", "Script", "")
        Else
            Try : Registry.DeleteValue(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\CallDrop", "Script") : Catch exc As Exception : End Try
        End If
        General.RegChd = True
    End Sub

    Private Sub CheckBox3_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckStateChanged
    End Sub

    Private Sub CheckBox3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox3.Click
        ' RegChd is set only when the read-back matches the written value. Otherwise the cab for
        ' the new state runs instead.
        If CheckBox3.Checked = True Then
            Registry.SetInt(Registry.RootKey.LocalMachine, "System\GWE\Menu", "AniType", 1)
            If Registry.GetInt(Registry.RootKey.LocalMachine, "System\GWE\Menu", "AniType") <> 1 Then
                General.ExtraeAndExec("tschkbox3t.cab")
            Else
                General.RegChd = True
            End If
        Else
            Registry.SetInt(Registry.RootKey.LocalMachine, "System\GWE\Menu", "AniType", 0)
            If Registry.GetInt(Registry.RootKey.LocalMachine, "System\GWE\Menu", "AniType") <> 0 Then
                General.ExtraeAndExec("tschkbox3f.cab")
            Else
                General.RegChd = True
            End If
        End If
    End Sub

    Private Sub CheckBox4_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox4.CheckStateChanged
    End Sub

    Private Sub CheckBox4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox4.Click
        ' On writes 32768 and off writes 8192. Each is verified by reading it back, and a mismatch
        ' runs the matching cab and exits without setting RegChd.
        If CheckBox4.Checked = True Then
            Registry.SetInt(Registry.RootKey.LocalMachine, "SYSTEM\GDI\GLYPHCACHE", "limit", 32768)
            If Registry.GetInt(Registry.RootKey.LocalMachine, "SYSTEM\GDI\GLYPHCACHE", "limit") <> 32768 Then
                General.ExtraeAndExec("tschkbox4t.cab")
                Exit Sub
            End If
        Else
            Registry.SetInt(Registry.RootKey.LocalMachine, "SYSTEM\GDI\GLYPHCACHE", "limit", 8192)
            If Registry.GetInt(Registry.RootKey.LocalMachine, "SYSTEM\GDI\GLYPHCACHE", "limit") <> 8192 Then
                General.ExtraeAndExec("tschkbox4f.cab")
                Exit Sub
            End If
        End If
        General.RegChd = True
    End Sub

    Private Sub CheckBox5_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox5.CheckStateChanged
    End Sub

    Private Sub CheckBox5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox5.Click
        ' The current script is read before the change, and Replace acts on every occurrence.
        ' Checking removes each "w3". Unchecking puts "w3" before each "r", so a script "xr"
        ' becomes "xw3r" and then reads as unchecked in CheckStatus.
        Dim ts As String
        ts = Registry.GetString(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\RingTone0", "Script")
        If CheckBox5.Checked = True Then
            Registry.SetString(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\RingTone0", "Script", Replace(ts, "w3", ""))
        Else
            Registry.SetString(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\RingTone0", "Script", Replace(ts, "r", "w3r"))
        End If
        General.RegChd = True
    End Sub

    Private Sub CheckBox6_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox6.CheckStateChanged
    End Sub

    Private Sub CheckBox6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox6.Click
        ' On writes a fixed script and off deletes the value. CheckStatus looks only at whether
        ' the value exists, so the script's content has no effect on the box state shown.
        If CheckBox6.Checked = True Then
            Registry.SetString(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\Clock", "Script", "f1m200t20pw2rc120w10t20pw2rc120w10t20pw2rc120w10t40pw2rc120w10t60pw2rw10t120pw2rw10f0")
        Else
            ' This delete has no Try, unlike the deletes in CheckBox1_Click and CheckBox2_Click.
            Registry.DeleteValue(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\Clock", "Script")
        End If
        General.RegChd = True
    End Sub

    Private Sub CheckBox7_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox7.CheckStateChanged
    End Sub

    Private Sub CheckBox7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox7.Click
        ' Works like CheckBox6_Click, with its own fixed script under MenuPopup.
        If CheckBox7.Checked = True Then
            Registry.SetString(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\MenuPopup", "Script", "av0w0v0w0v0p")
        Else
            Registry.DeleteValue(Registry.RootKey.CurrentUser, "ControlPanel\Sounds\MenuPopup", "Script")
        End If
        General.RegChd = True
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        ' Opens the help page in the browser at its system anchor, using a path built from
        ' General.AppPath.
        General.Execute("\windows\iexplore.exe", General.AppPath() & "\tweaks2k2.htm#system")
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        General.timeAnswer = ""
        General.TimeSynchr()
        ' TimeSynchr reports success by leaving text in General.timeAnswer. It is cleared first so an
        ' earlier result cannot count as success.
        If General.timeAnswer.Length > 0 Then
            General.ponHora()
        Else
            MessageBox.Show("Could not get the time from NIST Internet Time Service (ITS)", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        ' StartM is shown modally. ShowDialog returns once the user closes it, and only then is
        ' this form's title restored.
        Dim fM As New StartM, txt As String
        txt = "Tweaks2K2 .NET"
        Me.Text = "" : fM.Text = txt : fM.ShowDialog() : fM.Close() : Me.Text = txt
    End Sub

    Private Sub MenuItem7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        ' Same modal pattern as MenuItem5_Click, for the MRU form.
        Dim fM As New MRU, txt As String
        txt = "Tweaks2K2 .NET"
        Me.Text = "" : fM.Text = txt : fM.ShowDialog() : fM.Close() : Me.Text = txt
    End Sub

    Private Sub CheckBox8_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox8.CheckStateChanged
    End Sub

    Private Sub CheckBox8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox8.Click
        ' On writes 200 to both shutdown timeouts. CheckStatus tests only CarrierShutdownTimeout
        ' against 200.
        If CheckBox8.Checked = True Then
            Registry.SetInt(Registry.RootKey.LocalMachine, "SOFTWARE\Microsoft\Splash Screen", "CarrierShutdownTimeout", 200)
            Registry.SetInt(Registry.RootKey.LocalMachine, "SOFTWARE\Microsoft\Splash Screen", "MSShutdownTimeout", 200)
        Else
            ' Off takes one of two paths. If the app's NoSplashTime flag is 1, it removes the
            ' timeouts; otherwise it restores the copies saved under the app's own key.
            If Registry.GetInt(Registry.RootKey.CurrentUser, "Software\Tweaks2K2 .NET SP", "NoSplashTime") = 1 Then
                Registry.DeleteValue(Registry.RootKey.LocalMachine, "SOFTWARE\Microsoft\Splash Screen", "CarrierShutdownTimeout")
                Registry.DeleteValue(Registry.RootKey.LocalMachine, "SOFTWARE\Microsoft\Splash Screen", "MSShutdownTimeout")
                ' Both deletes share one Try, so if the first throws, the second is skipped.
                Try
                    Registry.DeleteValue(Registry.RootKey.CurrentUser, "Software\Tweaks2K2 .NET SP", "CarrierShutdownTimeout")
                    Registry.DeleteValue(Registry.RootKey.CurrentUser, "Software\Tweaks2K2 .NET SP", "MSShutdownTimeout")
                Catch ex As Exception
                End Try
            Else
                Dim o As Integer
                ' The saved values are copied back to LocalMachine. For example, a saved
                ' CarrierShutdownTimeout of 500 is written back as 500.
                o = Registry.GetInt(Registry.RootKey.CurrentUser, "Software\Tweaks2K2 .NET SP", "CarrierShutdownTimeout")
                Registry.SetInt(Registry.RootKey.LocalMachine, "SOFTWARE\Microsoft\Splash Screen", "CarrierShutdownTimeout", o)
                o = Registry.GetInt(Registry.RootKey.CurrentUser, "Software\Tweaks2K2 .NET SP", "MSShutdownTimeout")
                Registry.SetInt(Registry.RootKey.LocalMachine, "SOFTWARE\Microsoft\Splash Screen", "MSShutdownTimeout", o)
            End If
        End If
        General.RegChd = True
    End Sub

End Class
