' Wraps the TimeZones.xml file in the application directory as an XML data source, exposing the
' children of its TimeZones element. It also defines the event arguments that carry one TimeZone
' to event handlers.
Imports System.Xml
Namespace StopWatch
Public Class DataSource
    Inherits SPLibV.XMLDataProviderFile
    Public Shadows ReadOnly Property TimeZones() As System.Xml.XmlNodeList
        Get
            ' The indexer returns the first child element named TimeZones, which DoReset creates
            ' in an emptied document.
            Return DataSource("TimeZones").ChildNodes
        End Get
    End Property
    Public Overrides Sub DoReset()
        ' Rebuilds the empty TimeZones container so TimeZones has a node to read after a reset.
        Dim tNode As Xml.XmlNode = DataSource.CreateNode(Xml.XmlNodeType.Element, "TimeZones", "")
        DataSource.AppendChild(tNode)
    End Sub
    Public Sub New()
        MyBase.New(System.IO.Path.Combine(pFunctions.GetAppDir, "TimeZones.xml"))
    End Sub
End Class

Public Class TimeZoneEventArgs
    Inherits EventArgs
    Public Property TimeZone() As TimeZone
        Get
            Return objTimeZone
        End Get
        Set(ByVal Value As TimeZone)
            objTimeZone = Value
        End Set
    End Property
    Private objTimeZone As TimeZone
    Public Sub New(ByVal TimeZone As TimeZone)
        MyBase.New()
        Me.TimeZone = TimeZone
    End Sub
End Class

End Namespace
