Partial Class Form1
	Inherits System.Windows.Forms.Form

	Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose( ByVal disposing As Boolean )
		MyBase.Dispose( disposing )
	End Sub
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Me.MainMenu1 = New System.Windows.Forms.MainMenu
		Me.Menu = Me.MainMenu1
		Me.Text = "Loader"
	End Sub

End Class
