''' <summary>
''' Plain container for the wizard's employee and company details and the ArrayList pick-lists for
''' categories, projects, clients, attendees and locations.
''' </summary>
Public Class ExpenseReportWizardSettings
    Public Employee As EmployeeInfo
    Public Company As CompanyInfo
    Public Categories As ArrayList
    Public Projects As ArrayList
    Public Clients As ArrayList
    Public Attendees As ArrayList
    Public Locations As ArrayList
End Class
