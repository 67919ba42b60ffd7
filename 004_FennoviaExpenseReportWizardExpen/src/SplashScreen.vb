''' <summary>
''' Start-up screen shown by Main while it loads; Main moves ProgressBar1 (0 to 100) and closes it
''' from Main_Load.
''' </summary>
Public Class SplashScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by the constructor to run from 0 to 100, so a caller sets Value as a percentage; the
    ''' ProgressBar rejects values outside that range.
    ''' </summary>
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblTitle As System.Windows.Forms.Label

    ''' <summary>
    ''' Builds the form in code as a borderless 176 by 220 window centred on screen, with the title
    ''' label above the progress bar, both 160 pixels wide from an 8-pixel left margin.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.lblTitle = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblTitle.Text = "ExpenseReportWizard" & vbCrLf & "Expense Recorder"
        Me.lblTitle.TextAlign = ContentAlignment.MiddleCenter
        Me.lblTitle.Location = New Point(8, 60)
        Me.lblTitle.Size = New Size(160, 60)
        Me.ProgressBar1.Location = New Point(8, 180)
        Me.ProgressBar1.Size = New Size(160, 16)
        Me.ProgressBar1.Minimum = 0
        Me.ProgressBar1.Maximum = 100
        Me.ClientSize = New Size(176, 220)
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.ProgressBar1)
    End Sub
End Class
