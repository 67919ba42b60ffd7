Public Class AboutBox

	Public Sub New()
		MyBase.New()

        'This call is required by the Windows Form Designer.
		InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private _MyBackgroundImage As System.Drawing.Bitmap

    Private Sub AboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Change version information
        Dim appAssembly As New ThisAssembly()
        lblVersion.Text = "Version " & appAssembly.VersionMajor & "." & appAssembly.VersionMinor & _
        " (Build " & appAssembly.VersionBuild & ")"

        lblCopyright.Text = "Copyright " & Chr(169) & " " & "2004-2005, Fennovia Corporaration. All rights reserved."

        ' Set License Information
        lblLicensedTo.Text = Project.MyLicenseRegisteredTo
        lblLicenseKey.Text = Project.MyLicenseKey

        ' Enable maximized to show background
        WindowState = FormWindowState.Maximized

        ' Load background
        If _MyBackgroundImage Is Nothing Then
            ' Paint draws this bitmap, so it has to be loaded before the first paint. The Nothing
            ' check keeps one bitmap across repeated loads.
            _MyBackgroundImage = Project.LoadImage("SmartPhone - About Box Background.gif")
        End If
    End Sub

    ''' <summary>
    ''' Only the invalidated rectangle is copied, from the same coordinates in the bitmap, so bitmap
    ''' pixels map one-to-one onto client pixels.
    ''' </summary>
    Private Sub AboutBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Draw background
        e.Graphics.DrawImage(_MyBackgroundImage, e.ClipRectangle, e.ClipRectangle, GraphicsUnit.Pixel)

        ' Draw labels
        Project.PaintLabels(Me, e, _MyBackgroundImage)
    End Sub

    ''' <summary>
    ''' Clicking the form and choosing Back both simply close it.
    ''' </summary>
    Private Sub AboutBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Click
        ' Close form when clicked
        Me.Close()
    End Sub

    Private Sub MenuItem_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem_Back.Click
        Me.Close()
    End Sub

End Class
