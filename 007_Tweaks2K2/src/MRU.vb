''' <summary>
''' HOME ShortCuts editor: the shortcuts the HOME screen shows, in HKCU Software\Microsoft\Shell\StartMRU
''' "InitialOrder" (a multi-string), reordered and saved as in StartM.
''' </summary>
Public Class MRU
    Inherits StartM

    Public Sub New()
        MyBase.New()
        RegKey = "Software\Microsoft\Shell\StartMRU" : RegName = "InitialOrder"
    End Sub

End Class
