' Keeps the list of TimeZone objects in step with the shared XML document that pDataSource holds.
' The constructor loads the list from pDataSource.TimeZones. Add gives a zone an ID if it has
' none, builds its element under the document root and links the two. Removal detaches the
' element. Add and removal raise the module's TimeZoneAdded and TimeZoneDeleted events; loading
' raises none.
Imports SPLibV.Functions

Namespace StopWatch
Public Class TimeZones
    Inherits System.Collections.CollectionBase

    Public Sub New()

        Load()

    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As TimeZone
        Get
            Return CType(Me.List(Index), TimeZone)
        End Get
    End Property

    Public Sub Add(ByVal Value As TimeZone)

        ' An empty GUID means no ID has been assigned yet; an ID set by the caller is kept.
        If Value.TimeZoneID.Equals(Guid.Empty) Then
            Value.TimeZoneID = pFunctions.NewGuid
        End If

        Dim ndeNode As Xml.XmlNode = pDataSource.DataSource.CreateNode(Xml.XmlNodeType.Element, "TimeZone", "")
        Dim attAttribute As Xml.XmlAttribute

        pDataSource.DataSource.DocumentElement.AppendChild(ndeNode)

        attAttribute = pDataSource.DataSource.CreateAttribute("TimeZoneID")
        attAttribute.Value = Value.TimeZoneID.ToString("N")
        ndeNode.Attributes.Append(attAttribute)

        attAttribute = pDataSource.DataSource.CreateAttribute("Name")
        attAttribute.Value = Value.Name
        ndeNode.Attributes.Append(attAttribute)

        ' Linking the node lets TimeZone.Update and Times find this zone's element later.
        Value.XMLNode = ndeNode

        List.Add(Value)

        OnTimeZoneAdded(Me, Value)

    End Sub


    Public Function IndexOf(ByVal Value As TimeZone) As Integer

        Return List.IndexOf(Value)

    End Function

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)

        ' CollectionBase calls OnRemove before it takes the item out of the list, so the element
        ' is detached while the object is still listed.
        With CType(value, TimeZone)

            .XMLNode.ParentNode.RemoveChild(.XMLNode)

        End With

        OnTimeZoneDeleted(Me, value)

    End Sub

    Public Sub Load()

        Dim ndlNodes As System.Xml.XmlNodeList

        ' If the node list cannot be read, the collection stays empty and no error reaches the
        ' caller.
        Try
            ndlNodes = pDataSource.TimeZones
        Catch
            Return
        End Try

        Dim ndeNode As Xml.XmlNode
        Dim objTimeZone As TimeZone

        For Each ndeNode In ndlNodes

            objTimeZone = New TimeZone
            objTimeZone.XMLNode = ndeNode
            ' Load reads the ID and name from the node just assigned, so the node must be set
            ' first.
            objTimeZone.Load()

            List.Add(objTimeZone)

        Next

    End Sub

End Class
End Namespace
