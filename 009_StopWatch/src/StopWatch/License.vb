' Holds a license key, stores it in application settings, and keeps IsLicensed in step with it by
' comparing the key with a five-digit code derived from the owner name. Construction loads the
' stored key. Assigning a different key rechecks it and then raises LicenseKeyChanged. Update
' writes the current key back.
Namespace StopWatch
Public Class License
    Public Event LicenseKeyChanged()
    Public Property LicenseKey() As String
        Get
            Return strLicenseKey
        End Get
        Set(ByVal Value As String)
            ' In VB, a Nothing string equals "", so loading an empty stored key raises no event
            ' and leaves IsLicensed False.
            If strLicenseKey <> Value Then
                strLicenseKey = Value
                OnLicenseKeyChanged()
            End If
        End Set
    End Property
    Public Sub OnLicenseKeyChanged()
        ' Me(LicenseKey) calls the default LicenseKeyValid property, so IsLicensed is already
        ' refreshed when listeners receive the event.
        IsLicensed = Me(LicenseKey)
        RaiseEvent LicenseKeyChanged()
    End Sub
    Private strLicenseKey As String
    Public Property IsLicensed() As Boolean
        Get
            Return bolIsLicensed
        End Get
        Set(ByVal Value As Boolean)
            bolIsLicensed = Value
        End Set
    End Property
    Private bolIsLicensed As Boolean
    ''' <summary>
    ''' Names longer than 10 characters keep only their first five and last five characters. The
    ''' character codes are summed, adding one more for each code below 53. The sum is multiplied by
    ''' 7, 712 is added, and the result is wrapped into 0–65535 and zero-padded to five digits; for
    ''' example, a sum of 100 gives 1412 and then "01412".
    ''' </summary>
    Public Function GetLicenseKeyForOwner(ByVal Owner As String) As String
        Dim strUsername As String = Owner
        If Len(strUsername) > 10 Then
            strUsername = Left(strUsername, 5) & Right(strUsername, 5)
        End If
        Dim lngOwnerValue As Long = 0
        Dim intIndex As Integer
        For intIndex = 1 To Len(strUsername)
            lngOwnerValue += Asc(Mid(strUsername, intIndex, 1))
            If Asc(Mid(strUsername, intIndex, 1)) < 53 Then lngOwnerValue += 1
        Next
        lngOwnerValue = lngOwnerValue * 7 + 712
        Do While lngOwnerValue > 65535
            lngOwnerValue -= 65536
        Loop
        Do While lngOwnerValue < 0
            lngOwnerValue += 65536
        Loop
        Return Right("00000" & lngOwnerValue.ToString, 5)
    End Function
    Default Public ReadOnly Property LicenseKeyValid(ByVal LicenseKey As String) As Boolean
        Get
            ' Left-padding and keeping the rightmost five characters lets "1412" match "01412";
            ' longer input keeps only its last five characters.
            LicenseKey = Right("00000" & LicenseKey, 5)
            Return (GetLicenseKeyForOwner(pFunctions.GetOwnerName) = LicenseKey)
        End Get
    End Property
    Public Sub Load()
        With New SPLibV.Functions.AppSettings("Gartenex", "StopWatch")
            LicenseKey = .GetAppSetting("", "LicenseKey")
        End With
    End Sub
    Public Sub Update()
        With New SPLibV.Functions.AppSettings("Gartenex", "StopWatch")
            .SetAppSetting("", "LicenseKey", LicenseKey)
        End With
    End Sub
    Public Sub New()
        Load()
    End Sub
End Class

End Namespace
