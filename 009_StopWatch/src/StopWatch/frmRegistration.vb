' Registration screen for StopWatch that shows a registered or unregistered help page, depending
' on the license state, and lets the user enter and check a license key. On load it subscribes to
' pLicense's LicenseKeyChanged event, so any key change re-runs ShowLicense and refreshes the page
' and controls.
Option Explicit On 

Imports OpenNETCF.Windows.Forms

Namespace StopWatch
Public Class frmRegistration
    Inherits System.Windows.Forms.Form

    Private Sub mnuMostLikely_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMostLikely.Click
        ' This soft key acts as Back only while its caption matches Back's, which the Load handler
        ' sets.
        If (mnuMostLikely.Text = mnuBack.Text) Then mnuBack_Click(sender, e)
    End Sub

    Private Sub frmRegistration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler pLicense.LicenseKeyChanged, AddressOf LicenseKeyChanged
        mnuMostLikely.Text = mnuBack.Text
        ShowLicense()
    End Sub
    Public Sub ShowLicense()
        lblLicenseKey.Visible = Not pLicense.IsLicensed
        txtLicenseKey.Visible = Not pLicense.IsLicensed
        mnuMenu.Enabled = Not pLicense.IsLicensed

        ' When licensed, key entry is hidden and the menu disabled. Otherwise the page shows the
        ' owner name and focus moves to the key box.
        If (pLicense.IsLicensed) Then
            HtmlViewer.Source = pFunctions.ReadHelpFile("Registered.htm", New String() {"AppName", "StopWatch", "LicenseKey", pLicense.LicenseKey})
            mnuMenu.Text = ""
        Else
            HtmlViewer.Source = pFunctions.ReadHelpFile("Unregistered.htm", New String() {"AppName", "StopWatch", "UserName", pFunctions.GetOwnerName()})
            mnuMenu.Text = "Menu"
            txtLicenseKey.Focus()
        End If
    End Sub
    Public Sub LicenseKeyChanged()
        ShowLicense()
    End Sub
    Private Sub Unlock()
        txtLicenseKey.Text = txtLicenseKey.Text.Trim
        ' The key is trimmed before checking, and it is stored and updated only when pLicense
        ' accepts it.
        If (pLicense(txtLicenseKey.Text)) Then
            MsgBox("Thank you for purchasing StopWatch!")
            pLicense.LicenseKey = txtLicenseKey.Text
            pLicense.Update()
        Else
            MsgBox("License Key did not match. Please try again.")
        End If
    End Sub
    Private Sub mnuBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBack.Click
        ' The form is hidden rather than closed, so it and its event subscription stay alive.
        Me.Hide()
    End Sub

    Private Sub mnuUnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUnlock.Click
        Unlock()
    End Sub

    Private Sub mnuEnterKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnterKey.Click
        txtLicenseKey.Focus()
    End Sub
End Class
End Namespace
