' Stand-in for SPLibV.XMLDataProviderFile (vendor helper library): an XML document kept in one file,
' loaded at construction (or started by DoReset when the file is absent) and written back by Save.
Public Class XMLDataProviderFile
    Private strPath As String
    Private objDocument As New Xml.XmlDocument
    Private bolHasChanges As Boolean

    Public Sub New(ByVal Path As String)
        strPath = Path
        If IO.File.Exists(Path) Then objDocument.Load(Path) Else DoReset()
        AddHandler objDocument.NodeInserted, AddressOf Changed
        AddHandler objDocument.NodeRemoved, AddressOf Changed
        AddHandler objDocument.NodeChanged, AddressOf Changed
    End Sub

    ''' <summary>Builds the empty document of a new file.</summary>
    Public Overridable Sub DoReset()
    End Sub

    Private Sub Changed(ByVal sender As Object, ByVal e As Xml.XmlNodeChangedEventArgs)
        bolHasChanges = True
    End Sub

    Public ReadOnly Property DataSource() As Xml.XmlDocument
        Get
            Return objDocument
        End Get
    End Property

    Public ReadOnly Property HasChanges() As Boolean
        Get
            Return bolHasChanges
        End Get
    End Property

    Public Sub Save()
        objDocument.Save(strPath)
        bolHasChanges = False
    End Sub
End Class
