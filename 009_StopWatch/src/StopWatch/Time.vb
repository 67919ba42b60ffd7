' Holds one stopwatch reading and mirrors it to an XML element. Load reads the TimeID, DateClocked
' and TimeElapsed attributes into the fields, and Update writes them back, so XMLNode must be set
' before either call. Both dates are stored in the attributes as tick counts, and the ID as a GUID
' string. The Splits collection is created from this Time when it is first read.
Imports SPLibV.Functions

Namespace StopWatch
Public Class Time

    Private strTimeID As Guid
    Private dteDateClocked As DateTime
    ''' <summary>
    ''' The elapsed time is held as a DateTime: its Ticks count the duration from DateTime's zero
    ''' point, not a calendar moment.
    ''' </summary>
    Private dteTimeElapsed As DateTime
    Private ndeXMLNode As System.Xml.XmlNode
    Private objSplits As Splits

    Property TimeID() As Guid
        Get
            Return strTimeID
        End Get
        Set(ByVal Value As Guid)
            strTimeID = Value
        End Set
    End Property

    Property DateClocked() As DateTime
        Get
            Return dteDateClocked
        End Get
        Set(ByVal Value As DateTime)
            dteDateClocked = Value
        End Set
    End Property

    Public ReadOnly Property DateClockedString() As String
        Get
            ' Joins the short date and the short time with a space, both in the current culture's
            ' formats.
            Return DateClocked.ToShortDateString & " " & DateClocked.ToShortTimeString
        End Get
    End Property

    Property TimeElapsed() As DateTime
        Get
            Return dteTimeElapsed
        End Get
        Set(ByVal Value As DateTime)
            dteTimeElapsed = Value
        End Set
    End Property

    Property XMLNode() As System.Xml.XmlNode
        Get
            Return ndeXMLNode
        End Get
        Set(ByVal Value As System.Xml.XmlNode)
            ndeXMLNode = Value
        End Set
    End Property

    Property Splits() As Splits
        Get
            ' Created when first read, so a Time that never touches its splits never builds the
            ' collection.
            If objSplits Is Nothing Then
                objSplits = New Splits(Me)
            End If
            Return objSplits
        End Get
        Set(ByVal Value As Splits)
            objSplits = Value
        End Set
    End Property

    Public ReadOnly Property GetSplitsAsArray() As Long()
        Get
            Dim i As Integer
            ' The upper bound is Count - 1, so with no splits the bound is -1, which gives an
            ' empty array, and the loop below does not run.
            Dim larItems(Splits.Count - 1) As Long

            For i = 0 To Splits.Count - 1

                ' Fills the array from the back, so the order is reversed: with three splits,
                ' split 0 goes to index 2 and split 2 goes to index 0.
                larItems(Splits.Count - i - 1) = Splits(i).TimeElapsed.Ticks

            Next

            Return larItems

        End Get

    End Property

    Public Sub Load()

        ' Each attribute must be present, because a missing one gives Nothing and .Value then
        ' throws; a tick string that is not a number makes Long.Parse throw.
        TimeID = New Guid(XMLNode.Attributes("TimeID").Value)
        DateClocked = New DateTime(Long.Parse(XMLNode.Attributes("DateClocked").Value))
        TimeElapsed = New DateTime(Long.Parse(XMLNode.Attributes("TimeElapsed").Value))

    End Sub

    Public Sub Update()

        Dim attAttribute As System.Xml.XmlAttribute

        attAttribute = XMLNode.Attributes("TimeID")
        ' The "N" format writes 32 hex digits without hyphens, which the Guid constructor in Load
        ' accepts. The attributes must already exist, as Times.Add creates them.
        attAttribute.Value = TimeID.ToString("N")

        attAttribute = XMLNode.Attributes("DateClocked")
        attAttribute.Value = CStr(DateClocked.Ticks)

        attAttribute = XMLNode.Attributes("TimeElapsed")
        attAttribute.Value = CStr(TimeElapsed.Ticks)

    End Sub

End Class
End Namespace
