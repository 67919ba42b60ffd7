' Models one lap split of a timed run, with its ID, number and elapsed time. Each split keeps a
' reference to its owning collection so it can work out its time since the neighbouring split.
' Split adds persistence: Load reads the three values from attributes of its XML node, and Update
' writes them back. Splits.Insert or Splits.Load must assign XMLNode before either method is used.
Namespace StopWatch
Public Class SplitBase
    Public Property SplitID() As Guid
        Get
            Return strSplitID
        End Get
        Set(ByVal Value As Guid)
            strSplitID = Value
        End Set
    End Property
    Private strSplitID As Guid
    Public Property Number() As Integer
        Get
            Return intNumber
        End Get
        Set(ByVal Value As Integer)
            intNumber = Value
        End Set
    End Property
    Private intNumber As Integer
    Public Property TimeElapsed() As Date
        Get
            Return dteTimeElapsed
        End Get
        Set(ByVal Value As Date)
            dteTimeElapsed = Value
        End Set
    End Property
    Private dteTimeElapsed As Date
    Public ReadOnly Property TimeElapsedString() As String
        Get
            Return pFunctions.TimeElapsedString(TimeElapsed)
        End Get
    End Property
    ''' <summary>
    ''' The entry at the next index is treated as the earlier split, so the list is expected newest
    ''' first. For elapsed times [3:00, 2:00, 0:50], index 0 yields 1:00. The last entry returns its
    ''' full time, and a split missing from Splits gets index -1.
    ''' </summary>
    Public ReadOnly Property TimeElapsedSinceLastSplit() As Date
        Get
            Dim tIndex As Integer = Splits.IndexOf(Me)
            If tIndex = Splits.Count - 1 Then
                Return TimeElapsed
            Else
                Return TimeElapsed.AddTicks(-Splits(tIndex + 1).TimeElapsed.Ticks)
            End If
        End Get
    End Property
    Public ReadOnly Property TimeElapsedSinceLastSplitString() As String
        Get
            Return pFunctions.TimeElapsedString(TimeElapsedSinceLastSplit)
        End Get
    End Property
    Public Property Splits() As SplitsBase
        Get
            Return objSplits
        End Get
        Set(ByVal Value As SplitsBase)
            objSplits = Value
        End Set
    End Property
    Private objSplits As SplitsBase
    Public Sub New(ByVal Splits As SplitsBase)
        Me.Splits = Splits
    End Sub
End Class

Public Class Split
    Inherits SplitBase
    Private strSplitID As Guid
    Private intNumber As Integer
    Private dteTimeElapsed As Date
    Private objSplits As Splits
    Public Property XMLNode() As Xml.XmlNode
        Get
            Return ndeXMLNode
        End Get
        Set(ByVal Value As Xml.XmlNode)
            ndeXMLNode = Value
        End Set
    End Property
    Private ndeXMLNode As Xml.XmlNode
    Public Sub Load()
        ' Load needs XMLNode to be set and to carry all three attributes; the elapsed time is
        ' stored as ticks.
        SplitID = New Guid(XMLNode.Attributes("SplitID").Value)
        Number = Integer.Parse(XMLNode.Attributes("Number").Value)
        TimeElapsed = New Date(Long.Parse(XMLNode.Attributes("TimeElapsed").Value))
    End Sub
    ''' <summary>
    ''' This only overwrites attributes that already exist, as created by Splits.Insert. The ID is
    ''' written in "N" form, as 32 hex digits, which New Guid in Load parses back.
    ''' </summary>
    Public Sub Update()
        With XMLNode.Attributes("SplitID")
            .Value = SplitID.ToString("N")
        End With
        With XMLNode.Attributes("Number")
            .Value = Number
        End With
        With XMLNode.Attributes("TimeElapsed")
            .Value = TimeElapsed.Ticks
        End With
    End Sub
    Public Sub New(ByVal Splits As Splits)
        MyBase.New(Splits)
    End Sub
End Class
End Namespace
