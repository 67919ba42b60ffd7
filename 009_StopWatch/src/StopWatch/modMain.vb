' Holds the program's shared objects, the module-level events for zone changes, and the entry
' point that creates them. Main builds pDataSource before TimeZones, because the TimeZones
' constructor loads straight from it. Each secondary form is created on first request and then
' reused: it is given its data and shown. When any of them is hidden, focus goes back to the main
' form.
Imports SPLibV.Functions

Namespace StopWatch
Module modMain

#Region " Variables "

    Public Const strVENDOR As String = "Gartenex"
    Public Const strAPPNAME As String = "StopWatch"

    Public pClock As Clock
    Public pTimeZones As TimeZones
    Public pLicense As License
    Public pFunctions As SPLibV.Functions
    Public pDataSource As DataSource

#End Region

#Region " Forms "

    Public pMainForm As frmMain
    Public WithEvents pTimeZoneChartForm As frmTimeZoneChart
    Public WithEvents pTimeZoneForm As frmTimeZone
    Public WithEvents pHelpForm As frmHelp
    Public WithEvents pRegistrationForm As frmRegistration

#End Region

#Region " Events "

    ''' <summary>
    ''' RaiseEvent works only inside the module that declares the event, so the public On helpers
    ''' let TimeZone and TimeZones raise these events.
    ''' </summary>
    Public Event TimeZoneUpdated As TimeZoneEventHandler

    Public Sub OnTimeZoneUpdated(ByVal sender As Object, ByVal TimeZone As TimeZone)

        RaiseEvent TimeZoneUpdated(sender, New TimeZoneEventArgs(TimeZone))

    End Sub

    Public Event TimeZoneDeleted As TimeZoneEventHandler

    Public Sub OnTimeZoneDeleted(ByVal sender As Object, ByVal TimeZone As TimeZone)

        RaiseEvent TimeZoneDeleted(sender, New TimeZoneEventArgs(TimeZone))

    End Sub

    Public Event TimeZoneAdded As TimeZoneEventHandler

    Public Sub OnTimeZoneAdded(ByVal sender As Object, ByVal TimeZone As TimeZone)

        RaiseEvent TimeZoneAdded(sender, New TimeZoneEventArgs(TimeZone))

    End Sub

#End Region

#Region " Methods "

    Public Sub Main()

        pFunctions = New SPLibV.Functions
        pDataSource = New DataSource
        pLicense = New License

        pClock = New Clock
        pTimeZones = New TimeZones

        ShowMain()

    End Sub

    Public Sub ShowMain()

        If pMainForm Is Nothing Then

            pMainForm = New frmMain
            ' Application.Run blocks until the main form closes. Later calls find pMainForm
            ' already set and only show it.
            System.Windows.Forms.Application.Run(pMainForm)

        Else
            pMainForm.Show()

        End If

    End Sub

    Public Sub ShowTimeZoneGraph(ByVal TimeZone As TimeZone)

        If pTimeZoneChartForm Is Nothing Then
            pTimeZoneChartForm = New frmTimeZoneChart
        End If

        ' The zone is assigned before ShowChart, so the one reused chart form draws the zone it
        ' was last given.
        pTimeZoneChartForm.TimeZone = TimeZone
        pTimeZoneChartForm.ShowChart()

        pTimeZoneChartForm.Show()


    End Sub

    Public Sub ShowTimeZone(ByVal TimeZone As TimeZone)

        If pTimeZoneForm Is Nothing Then
            pTimeZoneForm = New frmTimeZone
        End If

        ' The single edit form is reused, and each call just replaces the zone it shows.
        pTimeZoneForm.TimeZone = TimeZone

        pTimeZoneForm.Show()


    End Sub
    Public Sub ShowHelp(ByVal HelpItem As frmHelp.HelpItem)

        If pHelpForm Is Nothing Then
            pHelpForm = New frmHelp
        End If

        ' The content is loaded before Show, so the form does not appear with the previous page's
        ' text.
        pHelpForm.ShowHelp(HelpItem)

        pHelpForm.Show()


    End Sub

    ''' <summary>
    ''' These screens only hide themselves: as on the phone, frmMain takes the keys again when the one above it closes.
    ''' </summary>
    Private Sub SecondForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pTimeZoneChartForm.VisibleChanged, pTimeZoneForm.VisibleChanged, pHelpForm.VisibleChanged, pRegistrationForm.VisibleChanged
        If Not CType(sender, Form).Visible Then pMainForm.Focus()
    End Sub

    Public Sub ShowRegistration()

        If pRegistrationForm Is Nothing Then
            pRegistrationForm = New frmRegistration
        End If

        pRegistrationForm.Show()


    End Sub

#End Region

End Module
End Namespace
