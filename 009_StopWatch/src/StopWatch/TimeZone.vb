' Represents a named group of timed runs that is backed by an XML element, and works out
' statistics over its Times. Load reads TimeZoneID and Name from the node. Update writes them back
' and then raises the module's TimeZoneUpdated event. The Times collection is built from this zone
' when it is first read. The average, maximum and minimum go through every Time on each read and
' store nothing.
Imports SPLibV.Functions

Namespace StopWatch
Public Class TimeZone


    Private strTimeZoneID As Guid
    Private strName As String
    Private ndeXMLNode As System.Xml.XmlNode
    Private objTimes As Times

    Property TimeZoneID() As Guid
        Get
            Return strTimeZoneID
        End Get
        Set(ByVal Value As Guid)
            strTimeZoneID = Value
        End Set
    End Property

    Property Name() As String
        Get
            Return strName
        End Get
        Set(ByVal Value As String)
            strName = Value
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

    Property Times() As Times
        Get
            If objTimes Is Nothing Then
                objTimes = New Times(Me)
            End If
            Return objTimes
        End Get
        Set(ByVal Value As Times)
            objTimes = Value
        End Set
    End Property

    Public ReadOnly Property AverageTimeElapsed() As DateTime
        Get
            Dim i As Integer
            Dim dblTotalTime As Double

            For i = 0 To Times.Count - 1

                ' The ticks are summed as a Double, so a long run of large durations does not
                ' overflow Long while the total is being added up.
                dblTotalTime += Times(i).TimeElapsed.Ticks

            Next

            ' Returns zero ticks when the collection is empty, which also avoids dividing by zero
            ' below.
            If Times.Count = 0 Then Return New DateTime(0)
            ' For example, durations of 10,000,000 and 30,000,000 ticks (1 s and 3 s) total
            ' 40,000,000, and dividing by 2 gives 20,000,000 ticks, or 2 s. CLng rounds any
            ' fractional result.
            Return New DateTime(CLng(dblTotalTime / Times.Count))

        End Get

    End Property

    Public ReadOnly Property MaxTimeElapsed() As DateTime
        Get
            ' dte starts at zero ticks, so any positive duration replaces it; an empty collection
            ' returns zero ticks.
            Dim dte As DateTime
            Dim i As Integer

            For i = 0 To Times.Count - 1
                If Times(i).TimeElapsed > dte Then
                    dte = Times(i).TimeElapsed
                End If
            Next

            Return dte

        End Get

    End Property

    Public ReadOnly Property MinTimeElapsed() As DateTime
        Get
            Dim dte As DateTime
            Dim i As Integer

            For i = 0 To Times.Count - 1
                ' Seeding from the first item at i = 0 stops the zero-tick default from winning
                ' every comparison; an empty collection still returns zero ticks.
                If i = 0 OrElse Times(i).TimeElapsed < dte Then
                    dte = Times(i).TimeElapsed
                End If
            Next

            Return dte

        End Get

    End Property

    Public Sub Load()

        TimeZoneID = New Guid(XMLNode.Attributes("TimeZoneID").Value)
        Name = XMLNode.Attributes("Name").Value

    End Sub

    Public Sub Update()

        Dim attAttribute As System.Xml.XmlAttribute

        attAttribute = XMLNode.Attributes("TimeZoneID")
        attAttribute.Value = TimeZoneID.ToString("N")

        attAttribute = XMLNode.Attributes("Name")
        attAttribute.Value = Name

        ' Raised only after both attributes are written, so listeners read the saved values.
        OnTimeZoneUpdated(Me, Me)

    End Sub

End Class
End Namespace
