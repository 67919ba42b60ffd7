' Keeps an ordered collection of splits and mirrors it into the shared XML document. SplitsBase
' gives each inserted split a new ID when it has none. Splits also builds a Split element under
' its Time's Splits node on every insert and detaches that element when the split is removed.
' Splits.Load rebuilds the list from those elements. The constructor sets Time before loading
' because every XML operation goes through Time.XMLNode.
Namespace StopWatch
Public Class SplitsBase
    Inherits CollectionBase
    Public Overridable Overloads Sub Add(ByVal Value As SplitBase)
        Insert(Count, Value)
    End Sub
    Public Overridable Overloads Sub Insert(ByVal Index As Integer, ByVal Value As SplitBase)
        ' An existing ID is kept, so splits that already carry an ID keep it.
        If Value.SplitID.Equals(Guid.Empty) Then
            Value.SplitID = pFunctions.NewGuid
        End If
        List.Insert(Index, Value)
    End Sub
    Public Function IndexOf(ByVal Value As SplitBase) As Integer
        Return List.IndexOf(Value)
    End Function
    Public Sub New()
        MyBase.New()
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As SplitBase
        Get
            Return List.Item(Index)
        End Get
    End Property
End Class 'SplitsBase

Public Class Splits
    Inherits SplitsBase
    Public Overloads Sub Add(ByVal Value As Split)
        Insert(Count, Value)
    End Sub
    Public Overloads Sub Insert(ByVal Index As Integer, ByVal Value As Split)
        ' The base insert runs first so that an ID exists before it is written to the XML
        ' attribute.
        MyBase.Insert(Index, Value)
        Dim tAttribute As Xml.XmlAttribute
        Dim tSplitsNode As Xml.XmlNode
        Try
            ' The Splits container is created on first use when the lookup finds nothing.
            tSplitsNode = Time.XMLNode("Splits")
        Catch tException As Exception
        End Try
        If tSplitsNode Is Nothing Then
            tSplitsNode = pDataSource.DataSource.CreateNode(Xml.XmlNodeType.Element, "Splits", "")
            Time.XMLNode.AppendChild(tSplitsNode)
        End If
        Dim tSplitNode As Xml.XmlNode = pDataSource.DataSource.CreateNode(Xml.XmlNodeType.Element, "Split", "")
        ' The element is always appended at the end of the container, whatever Index is, so after
        ' Load the list follows XML order rather than the insert positions.
        tSplitsNode.AppendChild(tSplitNode)
        tAttribute = pDataSource.DataSource.CreateAttribute("SplitID")
        tAttribute.Value = Value.SplitID.ToString("N")
        tSplitNode.Attributes.Append(tAttribute)
        tAttribute = pDataSource.DataSource.CreateAttribute("Number")
        tAttribute.Value = Value.Number
        tSplitNode.Attributes.Append(tAttribute)
        tAttribute = pDataSource.DataSource.CreateAttribute("TimeElapsed")
        tAttribute.Value = Value.TimeElapsed.Ticks
        tSplitNode.Attributes.Append(tAttribute)
        Value.XMLNode = tSplitNode
    End Sub
    ''' <summary>
    ''' CollectionBase calls this hook for Remove and RemoveAt, which keeps the document in step
    ''' with the list. Clear calls OnClear instead, so it leaves the XML in place.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        Dim tSplit As Split = TryCast(value, Split)
        If tSplit IsNot Nothing AndAlso tSplit.XMLNode IsNot Nothing Then
            With tSplit
                .XMLNode.ParentNode.RemoveChild(.XMLNode)
            End With
        End If
    End Sub
    Public Property Time() As Time
        Get
            Return objTime
        End Get
        Set(ByVal Value As Time)
            objTime = Value
        End Set
    End Property
    Private objTime As Time
    Public Sub Load()
        Dim tNodeList As Xml.XmlNodeList
        Try
            ' When there is no Splits element, the lookup returns Nothing and ChildNodes throws,
            ' so the list stays empty.
            tNodeList = Time.XMLNode("Splits").ChildNodes
        Catch tException As Exception
            Exit Sub
        End Try
        For Each tXMLNode As Xml.XmlNode In tNodeList
            Dim tSplit As New Split(Me)
            tSplit.XMLNode = tXMLNode
            tSplit.Load()
            ' List.Add bypasses Insert, so loading neither creates duplicate XML elements nor
            ' replaces stored IDs.
            List.Add(tSplit)
        Next
    End Sub
    Public Sub New(ByVal Time As Time)
        MyBase.New()
        Me.Time = Time
        Load()
    End Sub
End Class
End Namespace
