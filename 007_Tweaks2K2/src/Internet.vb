' Lets the user view and change several registry tweaks for web browsing and mail: where the
' Internet cache lives, SSL page caching, connections per server, the Inbox ForceOffSSL flag and
' where MAPI keeps mail. On load, CheckStatus fills the location combo with storage card names and
' sets each checkbox from the current registry values. Each checkbox's Click handler then writes
' the matching registry value and sets General.RegChd. One menu item opens a new Main form and
' closes this one, and another opens the help page in the browser.
Option Explicit On

Public Class Internet

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
    Handles MenuItem1.Click
        ' The new Main form is titled and shown before this form closes, and this form's own title
        ' is cleared first.
        Dim Frm As Form = New Main
        Dim strText As String
        strText = "Tweaks2K2 .NET"
        Me.Text = ""
        Frm.Text = strText
        Frm.Show()
        Close()
    End Sub

    Private Sub Internet_Load(ByVal sender As Object, _
                              ByVal e As System.EventArgs) _
    Handles MyBase.Load
        CheckStatus()
    End Sub

    ''' <summary>
    ''' Called only from the Load handler. It assigns no return value and is used only to set up the
    ''' controls, so it must run before any Click handler relies on the combo text.
    ''' </summary>
    Private Function CheckStatus()
        Dim VolNames As String() = General.GetStorageCardNames()
        Dim OneCard As Boolean = False
        Dim HasStorage As Boolean = False
        Dim strPath As String
        Dim p As Integer

        ' At most one volume name, for example only "Storage", counts as a single card. In that
        ' case both the cache move and the mail move are disabled further down.
        If VolNames.Length <= 1 Then OneCard = True

        'Addes all possibles locations to the combo
        For p = 0 To VolNames.Length - 1
            ' Only a name that equals "STORAGE" after uppercasing is left out, so "Storage Card"
            ' is still listed. "Windows" is always appended as the last choice.
            If (Not VolNames(p).ToUpper = "STORAGE") Then
                ComboBox1.Items.Add(VolNames(p))
            Else
                HasStorage = True
            End If
        Next
        ComboBox1.Items.Add("Windows")


        'If only ONE card...
        If OneCard Then
            ComboBox1.Text = "Windows"
            CheckBox1.Checked = False
            CheckBox1.Enabled = False
        End If

        'Move IE Temp
        If CheckBox1.Enabled Then

            If InStr(General.OSType, "2003") Then
                'Special registry space for Win2003
                strPath = Registry.GetString(Registry.RootKey.CurrentUser, _
                "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Cache")
            Else
                strPath = Registry.GetString(Registry.RootKey.CurrentUser, _
                "SOFTWARE\Microsoft\Windows\CurrentVersion\Internet Settings\Cache\Content", "CachePath")
            End If

            ' A cache path containing "indow" matches both "Windows" and "windows" and is treated
            ' as the built-in location. The combo text is set before Checked, so if the new text
            ' changes the selection, ComboBox1_SelectedIndexChanged clears the box first and the
            ' assignment after it still wins.
            If InStr(strPath, "indow") Then
                ComboBox1.Text = "Windows"
                CheckBox1.Checked = False
            Else
                ComboBox1.Text = General.GetDriveName(strPath)
                CheckBox1.Checked = True
            End If
        End If

        'Caching of SSL pages
        If Registry.GetInt(Registry.RootKey.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Internet Settings", "DisableCachingOfSSLPages") = 0 Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If

        'Maxes internet throuput
        If Registry.GetInt(Registry.RootKey.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Internet Settings", "MaxConnectionsPerServer") = 8 Then
            CheckBox3.Checked = True
        Else
            CheckBox3.Checked = False
        End If

        ' Any exception while reading the LocalMachine Inbox key is treated as the setting being
        ' off.
        Try
            If Registry.GetInt(Registry.RootKey.LocalMachine, "Software\Microsoft\Inbox", "ForceOffSSL") = 1 Then
                CheckBox4.Checked = True
            Else
                CheckBox4.Checked = False
            End If
        Catch er As Exception
            CheckBox4.Checked = False
        End Try

        'Moves Inbox to Storage Card
        If OneCard Then
            CheckBox5.Checked = False
            CheckBox5.Enabled = False
        Else
            Try
                ' This is a case-insensitive search for "CARD\" in PropertyPath. For example,
                ' "\Storage Card\Mail" becomes "\STORAGE CARD\MAIL", which contains "CARD\", so
                ' the box is ticked. Any exception leaves it clear.
                If InStr(Registry.GetString(Registry.RootKey.CurrentUser, "Software\Microsoft\MAPI", _
                          "PropertyPath").ToUpper, _
                          "card\".ToUpper) <> 0 _
                Then
                    CheckBox5.Checked = True
                Else
                    CheckBox5.Checked = False
                End If
            Catch er As Exception
                CheckBox5.Checked = False
            End Try

        End If
    End Function

    ''' <summary>
    ''' Picking another location only clears CheckBox1 and writes nothing, so the user has to tick
    ''' the box again to store a path built from the new choice.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, _
                                               ByVal e As System.EventArgs) _
    Handles ComboBox1.SelectedIndexChanged
        CheckBox1.Checked = False
    End Sub

    Private Sub CheckBox1_CheckStateChanged(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) _
    Handles CheckBox1.CheckStateChanged
    End Sub

    Private Sub CheckBox1_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) _
    Handles CheckBox1.Click
        Dim strCK, strCachePath, strHistory As String

        ' Click fires after the box has toggled, so Checked is the state the user just chose. For
        ' example, combo text "Storage Card" gives "\Storage Card\Temporary Internet Files\",
        ' "\Storage Card\Cookies" and "\Storage Card\History".
        If CheckBox1.Checked Then
            ' OS types containing "2003" keep the paths under Shell Folders. Others keep the
            ' cache path under Internet Settings, where CheckStatus reads it.
            If InStr(General.OSType, "2003") Then
                strCachePath = "\" + ComboBox1.Text + "\Temporary Internet Files\"
                strCK = "\" + ComboBox1.Text + "\Cookies"
                strHistory = "\" + ComboBox1.Text + "\History"

                Registry.SetString(Registry.RootKey.CurrentUser,
                    "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Cache", strCachePath)
                Registry.SetString(Registry.RootKey.CurrentUser,
                    "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Cookies", strCK)
                Registry.SetString(Registry.RootKey.CurrentUser,
                    "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "History", strHistory)
            Else
                strCachePath = "\" + ComboBox1.Text + "\Temporary Internet Files\"
                Registry.SetString(Registry.RootKey.CurrentUser, _
                    "SOFTWARE\Microsoft\Windows\CurrentVersion\Internet Settings\Cache\Content", "CachePath", strCachePath)
            End If

        Else
            ' When unticked, only the "2003" branch restores the fixed guest profile paths under
            ' \Storage. On other OS types no registry value is written and only the combo text
            ' returns to "Windows".
            If InStr(General.OSType, "2003") Then
                strCachePath =
                    "\Storage\Windows\Profiles\guest\Temporary Internet Files\"
                strCK =
                   "\Storage\Windows\Profiles\guest\Cookies"
                strHistory =
                    "\Storage\Windows\Profiles\guest\History"

                Registry.SetString(Registry.RootKey.CurrentUser,
                    "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Cache", strCachePath)
                Registry.SetString(Registry.RootKey.CurrentUser,
                    "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Cookies", strCK)
                Registry.SetString(Registry.RootKey.CurrentUser,
                    "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "History", strHistory)
            End If

            ComboBox1.Text = "Windows"
        End If

        General.RegChd = True
    End Sub

    Private Sub CheckBox2_CheckStateChanged(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) _
    Handles CheckBox2.CheckStateChanged
    End Sub

    Private Sub CheckBox2_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) _
    Handles CheckBox2.Click
        ' The mapping is inverted to match CheckStatus: ticked writes 0 so SSL pages are cached,
        ' and clear writes 1.
        If Not CheckBox2.Checked Then
            Registry.SetInt(Registry.RootKey.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Internet Settings", "DisableCachingOfSSLPages", 1)
        Else
            Registry.SetInt(Registry.RootKey.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Internet Settings", "DisableCachingOfSSLPages", 0)
        End If
        General.RegChd = True
    End Sub

    Private Sub CheckBox3_CheckStateChanged(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) _
    Handles CheckBox3.CheckStateChanged
    End Sub

    Private Sub CheckBox3_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) _
    Handles CheckBox3.Click
        ' Ticked writes 8 and clear writes 4. CheckStatus only treats 8 as ticked, so either write
        ' round-trips to the same box state.
        If CheckBox3.Checked Then
            Registry.SetInt(Registry.RootKey.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Internet Settings", "MaxConnectionsPerServer", 8)
        Else
            Registry.SetInt(Registry.RootKey.CurrentUser, "Software\Microsoft\Windows\CurrentVersion\Internet Settings", "MaxConnectionsPerServer", 4)
        End If
        General.RegChd = True
    End Sub

    Private Sub CheckBox4_CheckStateChanged(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) _
    Handles CheckBox4.CheckStateChanged
    End Sub

    Private Sub CheckBox4_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) _
    Handles CheckBox4.Click
        ' Writes under LocalMachine, the same key CheckStatus reads inside its Try. Ticked writes
        ' 1 and clear writes 0.
        If CheckBox4.Checked Then
            Registry.SetInt(Registry.RootKey.LocalMachine, "Software\Microsoft\Inbox", "ForceOffSSL", 1)
        Else
            Registry.SetInt(Registry.RootKey.LocalMachine, "Software\Microsoft\Inbox", "ForceOffSSL", 0)
        End If
        General.RegChd = True
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As Object, _
                                ByVal e As EventArgs) _
    Handles MenuItem3.Click
        ' Opens the bundled help file, found under the application folder, at its Internet options
        ' anchor.
        General.Execute("\windows\iexplore.exe", General.AppPath() + "\tweaks2k2.htm#Internetoptions")
    End Sub

    Private Sub CheckBox5_CheckStateChanged(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) _
    Handles CheckBox5.CheckStateChanged

    End Sub

    Private Sub CheckBox5_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) _
    Handles CheckBox5.Click
        Dim rst As DialogResult
        ' The warning defaults to No (Button2), so pressing Enter declines. Declining clears the
        ' box and leaves through Exit Sub before General.RegChd is set, so nothing is recorded as
        ' changed.
        If CheckBox5.Checked Then
            rst = _
            MessageBox.Show( _
            "This trick could cause corruption in the FAT of your Storage Card " + _
            "and lost of information! This corruption could happen after several" + _
            " weeks of use." + Chr(13) + "Do you want to continue?", _
            "Stop!", _
            MessageBoxButtons.YesNo, _
            MessageBoxIcon.Exclamation, _
            MessageBoxDefaultButton.Button2)

            If rst = DialogResult.No Then
                CheckBox5.Checked = False
                Exit Sub
            Else
                ' The paths are built from the card chosen in the combo.
                Registry.SetString(Registry.RootKey.CurrentUser, "Software\Microsoft\MAPI", _
                            "PropertyPath", "\" + ComboBox1.Text + "\Mail")
                Registry.SetString(Registry.RootKey.CurrentUser, "Software\Microsoft\MAPI", _
                            "AttachPath", "\" + ComboBox1.Text + "\Mail\Attachments")
            End If

        Else
            ' Unticking deletes both MAPI values instead of writing a default path. With
            ' PropertyPath gone, CheckStatus finds no "CARD\" and shows the box clear.
            Registry.DeleteValue(Registry.RootKey.CurrentUser, "Software\Microsoft\MAPI", "PropertyPath")
            Registry.DeleteValue(Registry.RootKey.CurrentUser, "Software\Microsoft\MAPI", "AttachPath")
        End If
        General.RegChd = True
    End Sub
End Class
