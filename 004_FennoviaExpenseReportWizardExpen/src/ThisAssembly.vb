''' <summary>
''' Reads descriptive attributes and the version number of the assembly containing this class
''' through reflection, and each property queries that assembly again on every read with nothing
''' cached. The attribute properties cast the result of GetCustomAttribute to the expected attribute
''' type and return its text. The version properties read the parts of the assembly name's Version,
''' and the about box builds its version label from VersionMajor, VersionMinor and VersionBuild. An
''' instance holds no state, so any number can be created and discarded.
''' </summary>
Public Class ThisAssembly

#Region "Assembly Attribute Accessors"

    Public ReadOnly Property ProjectDescription() As String
        Get
            Dim ad As System.Reflection.AssemblyDescriptionAttribute
            ' GetCustomAttribute returns Nothing when the assembly carries no such attribute, and
            ' reading Description then throws; the same holds for each attribute property below.
            ad = CType(System.Attribute.GetCustomAttribute( _
            System.Reflection.Assembly.GetExecutingAssembly, _
            GetType(System.Reflection.AssemblyDescriptionAttribute)), _
            System.Reflection.AssemblyDescriptionAttribute)
            Return ad.Description
        End Get
    End Property

    Public ReadOnly Property Copyright() As String
        Get
            Dim ag As System.Reflection.AssemblyCopyrightAttribute
            ag = CType(System.Attribute.GetCustomAttribute( _
            System.Reflection.Assembly.GetExecutingAssembly, _
            GetType(System.Reflection.AssemblyCopyrightAttribute)), _
            System.Reflection.AssemblyCopyrightAttribute)
            Return ag.Copyright
        End Get
    End Property

    Public ReadOnly Property Company() As String
        Get
            Dim ax As System.Reflection.AssemblyCompanyAttribute
            ax = CType(System.Attribute.GetCustomAttribute( _
            System.Reflection.Assembly.GetExecutingAssembly, _
            GetType(System.Reflection.AssemblyCompanyAttribute)), _
            System.Reflection.AssemblyCompanyAttribute)
            Return ax.Company
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Dim at As System.Reflection.AssemblyTitleAttribute
            at = CType(System.Attribute.GetCustomAttribute( _
            System.Reflection.Assembly.GetExecutingAssembly, _
            GetType(System.Reflection.AssemblyTitleAttribute)), _
            System.Reflection.AssemblyTitleAttribute)
            Return at.Title
        End Get
    End Property

    Public ReadOnly Property Trademark() As String
        Get
            Dim at As System.Reflection.AssemblyTrademarkAttribute
            at = CType(System.Attribute.GetCustomAttribute( _
            System.Reflection.Assembly.GetExecutingAssembly, _
            GetType(System.Reflection.AssemblyTrademarkAttribute)), _
            System.Reflection.AssemblyTrademarkAttribute)
            Return at.Trademark
        End Get
    End Property

    Public ReadOnly Property VersionMajor() As Integer
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major
        End Get
    End Property

    Public ReadOnly Property VersionMinor() As Integer
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor
        End Get
    End Property

    Public ReadOnly Property VersionBuild() As Integer
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Build
        End Get
    End Property

    Public ReadOnly Property VersionRevision() As Integer
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Revision
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Dim versionMajorStg, versionMinorStg, versionBuildStg, versionRevisionStg As String

            versionMajorStg = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major
            versionMinorStg = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor
            versionBuildStg = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Build
            versionRevisionStg = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Revision

            Return versionMajorStg & "." & versionMinorStg & "." & versionBuildStg & "." & versionRevisionStg
        End Get
    End Property

#End Region

#Region "IDisposable Support"
    Public Sub Dispose()
        ' Nothing to release
    End Sub
#End Region

End Class
