Namespace My

    ''' <summary>
    ''' The start: Main is the first form. Each screen opens a new Main (or Main a screen) and closes
    ''' itself, so the program ends when its last form closes, not its first.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.ShutdownStyle = ApplicationServices.ShutdownMode.AfterAllFormsClose
            Me.MainForm = New Main
            Me.MainForm.Text = "Tweaks2K2 .NET"
        End Sub

    End Class

End Namespace
