' Help window that shows either the user guide or the about page as HTML in its viewer. ShowHelp
' chooses the title and content for the requested item, and the back menu item only hides the
' form, so the same instance can be shown again with other content.
Imports System.Math

Namespace StopWatch
Partial Public Class frmHelp

    Public Enum HelpItem
        UserGuide = 0
        About = 1
    End Enum

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub mnuBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuBack.Click

        Me.Hide()

    End Sub

    Public Sub ShowHelp(ByVal HelpItem As HelpItem)

        Dim strHTMLText As String

        Select Case HelpItem

            Case StopWatch.frmHelp.HelpItem.UserGuide
                Me.Text = "User Guide"

                strHTMLText = pFunctions.ReadHelpFile("UserGuide.htm")

            Case StopWatch.frmHelp.HelpItem.About

                Dim objVersion As Version

                ' The version comes from the running assembly, and only its major and minor parts
                ' are passed on, for example "1.2".
                objVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version()

                Me.Text = "About"

                ' The placeholder name "Version" and the major.minor string are passed to
                ' pFunctions.ReadHelpFile along with the file name.
                strHTMLText = pFunctions.ReadHelpFile("About.htm", "Version", objVersion.Major & "." & objVersion.Minor)


        End Select

        Me.HtmlViewer.Source = strHTMLText

    End Sub

End Class
End Namespace
