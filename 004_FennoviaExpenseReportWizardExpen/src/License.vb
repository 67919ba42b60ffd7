''' <summary>
''' Full-screen form that collects an owner name and a four-part license key, checks the key, and
''' writes both to the device registry. SaveLicense is the shared path: the OK menu calls it with no
''' arguments so it reads the text boxes, and the Closing handler calls it again with the key and
''' name built from those boxes. A failed-attempt counter carries across these calls. Closing is
''' cancelled after a failure until that counter reaches 3, and Cancel sets it to 3 so the form can
''' close.
''' </summary>
Public Class License
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private _MyBackgroundImage As Bitmap
    ''' <summary>
    ''' Only an invalid key increments this. Closing compares it with 3, and OK closes the form when
    ''' it equals 3.
    ''' </summary>
    Private _NumberOfFailedAttempts As Integer = 0

    Private Sub License_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Set labels to running app version
        Dim MyVersion As New ThisAssembly()
        lblVersion.Text = "Version " & MyVersion.VersionMajor & "." & MyVersion.VersionMinor & " (Build " & MyVersion.VersionBuild & " Rev " & MyVersion.VersionRevision & ")"
        lblCopyright.Text = "Copyright " & Chr(169) & " 2004-2005, Fennovia Corporaration." & vbCrLf & _
                            "All rights reserved."

        'Set Form Maximized
        Me.WindowState = FormWindowState.Maximized

        'Load background image
        _MyBackgroundImage = LoadImage("Metal Background.gif")

        'Load registration info
        txtLicensedTo.Text = GetOwnerName()
        ' The key boxes always start empty, even when an owner name is filled in.
        txtLicenseKey1.Text() = ""
        txtLicenseKey2.Text() = ""
        txtLicenseKey3.Text() = ""
        txtLicenseKey4.Text() = ""

    End Sub

    Private Sub License_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Copies the bitmap region at the clip rectangle's own coordinates, so the background
        ' lines up with the form. PaintLabels then gets the same bitmap.
        e.Graphics.DrawImage(_MyBackgroundImage, e.ClipRectangle, e.ClipRectangle, GraphicsUnit.Pixel)
        PaintLabels(Me, e, _MyBackgroundImage)
    End Sub

    Private Sub PictureBox1_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub License_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        ' Tapping the form's background acts as OK.
        MenuItem_OK_Click(sender, e)
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLicenseKey2.TextChanged
        ' Typing the fourth character moves focus to the next key box, so the key can be entered
        ' without navigating between boxes.
        If Len(txtLicenseKey2.Text) = 4 Then txtLicenseKey3.Focus()
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLicenseKey3.TextChanged
        If Len(txtLicenseKey3.Text) = 4 Then txtLicenseKey4.Focus()
    End Sub

    ''' <summary>
    ''' With no arguments, the key is built from the four boxes. Passed values are first copied into
    ''' the boxes, so the form shows what is being checked. Returns False for a blank name or an
    ''' invalid key.
    ''' </summary>
    Public Function SaveLicense(Optional ByVal MyKey As String = Nothing, Optional ByVal MyLicensedTo As String = Nothing) As Boolean

        Dim crForm As New CERegistry

        'Set License name
        If Not MyLicensedTo Is Nothing Then txtLicensedTo.Text = MyLicensedTo

        'Verify License info been entered before setting registry
        'License Key to registration to the same string which is used to verify the key.
        'Licensed To key is a simple name.

        If Len(Trim(txtLicensedTo.Text)) = 0 Then
            ' A blank or whitespace-only name returns without counting as a failed attempt, so
            ' Closing keeps cancelling.
            MsgBox("ERROR: The licensed to field cannot be blank.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "SmartPhone ExpenseReportWizard")
            Return False
        End If

        ' VB's = treats Nothing and "" alike, so an empty key is also rebuilt from the boxes; with
        ' all boxes empty it becomes "---".
        If MyKey = Nothing Then
            MyKey = txtLicenseKey1.Text & "-" & txtLicenseKey2.Text & "-" & txtLicenseKey3.Text & "-" & txtLicenseKey4.Text
        Else
            ' Expects at least four dash-separated parts, e.g. "AB12-CD34-EF56-GH78"; with fewer,
            ' GetValue throws.
            txtLicenseKey1.Text = Split(MyKey, "-").GetValue(0)
            txtLicenseKey2.Text = Split(MyKey, "-").GetValue(1)
            txtLicenseKey3.Text = Split(MyKey, "-").GetValue(2)
            txtLicenseKey4.Text = Split(MyKey, "-").GetValue(3)
        End If

        If Not CheckLicense(MyKey) Then
            'Wrong License Key entered
            MsgBox("ERROR: The license key you have entered is not valid. Please verify that the license key you have entered is the same as the license key you recieved from Fennovia.", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
            ' Counts only key failures, never blank-name failures.
            _NumberOfFailedAttempts += 1
            Return False
        End If

        Dim dsForm As CERegistry.KeyDisposition
        Dim hkForm As Integer
        ' The returned handle is used by both writes and released by CloseKey.
        hkForm = crForm.CreateKey(CERegistry.RootKey.HKEY_LOCAL_MACHINE, "Software\Fennovia\ExpenseReportWizard\ExpenseRecorder", Nothing, dsForm)
        ' A failed write only shows a message; the function still returns True afterward.
        If CERegistry.SetValueString(hkForm, "RegisteredTo", Trim(txtLicensedTo.Text)) = False Then MsgBox("ERROR: An internal error has occured", 16, "SmartPhone ExpenseReportWizard")
        If CERegistry.SetValueString(hkForm, "LicenseKey", MyKey) = False Then MsgBox("ERROR: An internal error has occured", 16, "SmartPhone ExpenseReportWizard")

        CERegistry.CloseKey(hkForm)

        Return True
    End Function

    Private Sub txtLicenseKey1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLicenseKey1.TextChanged
        If Len(txtLicenseKey1.Text) = 4 Then txtLicenseKey2.Focus()
    End Sub

    Private Sub License_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Runs on every close, including after a successful OK, which saves a second time, and
        ' after Cancel.
        If Not SaveLicense(txtLicenseKey1.Text & "-" & txtLicenseKey2.Text & "-" & txtLicenseKey3.Text & "-" & txtLicenseKey4.Text, txtLicensedTo.Text) Then
            If _NumberOfFailedAttempts < 3 Then
                e.Cancel() = True
            End If
        End If
    End Sub

    Private Sub txtLicensedTo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLicensedTo.TextChanged
    End Sub

    Private Sub txtLicensedTo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLicensedTo.GotFocus
    End Sub

    Private Sub txtLicenseKey1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLicenseKey1.GotFocus
    End Sub

    Private Sub txtLicenseKey2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLicenseKey2.GotFocus
    End Sub

    Private Sub txtLicenseKey3_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLicenseKey3.GotFocus
    End Sub

    Private Sub txtLicenseKey4_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLicenseKey4.GotFocus
    End Sub

    Private Sub MenuItem_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_OK.Click
        'Save license info
        If SaveLicense() Then Me.Close()
        ' After a third invalid key, the form closes anyway. Closing's check then fails again but
        ' no longer cancels, since the counter is not below 3.
        If _NumberOfFailedAttempts = 3 Then Me.Close()
    End Sub

    Private Sub MenuItem_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_Cancel.Click
        ' Setting the counter to 3 stops Closing from cancelling, even when the key is invalid.
        _NumberOfFailedAttempts = 3
        Me.Close()
    End Sub
End Class
