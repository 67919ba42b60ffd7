' Holds the Time entries of one TimeZone and keeps them in step with a "Times" child of that
' zone's XML element. The constructor stores the owning zone before it calls Load, because Load
' and Add both reach the XML through TimeZone.XMLNode. Add creates the "Times" element on first
' use and appends a "Time" element that carries the three attributes Time.Load expects, then links
' it. Removal detaches that element. This collection raises no events.
Imports SPLibV.Functions

Namespace StopWatch
Public Class Times
    Inherits System.Collections.CollectionBase

    Public Sub New(ByVal TimeZone As TimeZone)

        Me.TimeZone = TimeZone

        Me.Load()

    End Sub

    Private objTimeZone As TimeZone

    Public Property TimeZone() As TimeZone
        Get
            Return objTimeZone
        End Get
        Set(ByVal Value As TimeZone)
            objTimeZone = Value
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Time
        Get
            Return CType(Me.List(Index), Time)
        End Get
    End Property

    Public Sub Add(ByVal Value As Time)

        If Value.TimeID.Equals(Guid.Empty) Then
            Value.TimeID = pFunctions.NewGuid
        End If

        Dim ndeTimes As Xml.XmlNode
        Dim ndeTime As Xml.XmlNode
        Dim attAttribute As Xml.XmlAttribute

        Try
            ndeTimes = TimeZone.XMLNode.Item("Times")
        Catch ex As System.Exception
            ' Catch exception if Times node does not exist  
        End Try

        ' Whether the lookup found nothing or threw, ndeTimes is Nothing here. The container is
        ' then created once, and later adds reuse it.
        If ndeTimes Is Nothing Then
            ndeTimes = pDataSource.DataSource.CreateNode(Xml.XmlNodeType.Element, "Times", "")
            TimeZone.XMLNode.AppendChild(ndeTimes)
        End If

        ndeTime = pDataSource.DataSource.CreateNode(Xml.XmlNodeType.Element, "Time", "")
        ndeTimes.AppendChild(ndeTime)

        attAttribute = pDataSource.DataSource.CreateAttribute("TimeID")
        attAttribute.Value = Value.TimeID.ToString("N")
        ndeTime.Attributes.Append(attAttribute)

        attAttribute = pDataSource.DataSource.CreateAttribute("DateClocked")
        ' Both dates are written as decimal tick strings, the form that Time.Load parses back with
        ' Long.Parse.
        attAttribute.Value = CStr(Value.DateClocked.Ticks)
        ndeTime.Attributes.Append(attAttribute)

        attAttribute = pDataSource.DataSource.CreateAttribute("TimeElapsed")
        attAttribute.Value = CStr(Value.TimeElapsed.Ticks)
        ndeTime.Attributes.Append(attAttribute)

        ' Linking the element lets Time.Update rewrite these same attributes later.
        Value.XMLNode = ndeTime

        List.Add(Value)

    End Sub

    Public Function IndexOf(ByVal Value As Time) As Integer

        Return List.IndexOf(Value)

    End Function

    Public Sub Load()

        Dim ndlNodes As System.Xml.XmlNodeList

        Try
            ' When the zone has no "Times" child, CType gives Nothing and reading ChildNodes
            ' throws. The catch then leaves this collection empty.
            ndlNodes = CType(TimeZone.XMLNode.Item("Times"), Xml.XmlNode).ChildNodes
        Catch
            Return
        End Try

        Dim ndeNode As Xml.XmlNode
        Dim objTime As Time

        ' Every child node becomes a Time, so the container must hold only elements that carry the
        ' three Time attributes.
        For Each ndeNode In ndlNodes

            objTime = New Time
            objTime.XMLNode = ndeNode
            objTime.Load()

            List.Add(objTime)

        Next

    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)

        With CType(value, Time)

            ' Only the "Time" element is removed; the "Times" container stays, even when it is
            ' left empty.
            .XMLNode.ParentNode.RemoveChild(.XMLNode)

        End With

    End Sub

End Class
End Namespace
