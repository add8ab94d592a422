Imports JungleCore

''' <summary>
''' Complete project definition
''' </summary>
<Serializable()> Public Class JiProj
    ''' <summary>
    ''' Path to the application's entry point
    ''' </summary>
    <Xml.Serialization.XmlAttribute("EntryPoint")> _
    Public Property MainFile As String
    ''' <summary>
    ''' List Of Files, relative paths
    ''' </summary>
    ''' <remarks>Relative to the project!</remarks>
    Public Property Files As New List(Of Document)
    ''' <summary>
    ''' Retrieves or sets the compiler configuration (target, App OS etc)
    ''' </summary>
    Public Property CompilerConfig As CompilerConfiguration
    ''' <summary>
    ''' Project name
    ''' </summary>
    <Xml.Serialization.XmlAttribute("Name")> _
    Public Property ProjectName As String
    ''' <summary>
    ''' ProjectLocation
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public OriginalDiskLocation As String
    ''' <summary>
    ''' Version info
    ''' </summary>
    Public Property Version As New JiProjVersion

    ''' <summary>
    ''' List of prebuild actions
    ''' </summary>
    Public Property PreBuildCommands As New List(Of JIProBatch)

    ''' <summary>
    ''' Serialized as attributes on the project's Version element, so each field is a single value.
    ''' </summary>
    <Serializable()> _
    Public Class JiProjVersion
        ''' <summary>
        ''' Major version info
        ''' </summary>
        <Xml.Serialization.XmlAttribute("Major")> _
        Public Property MajorVersion() As Integer
        ''' <summary>
        ''' Minor Version Info
        ''' </summary>
        <Xml.Serialization.XmlAttribute("Minor")> _
        Public Property MinorVersion() As Integer
        ''' <summary>
        ''' Revision number
        ''' </summary>
        <Xml.Serialization.XmlAttribute("Revision")> _
        Public Property Revision() As Integer
        ''' <summary>
        ''' Build number/char
        ''' </summary>
        <Xml.Serialization.XmlAttribute("Build")> _
        Public Property Build As Char
        ''' <summary>
        ''' Product Name
        ''' </summary>
        ''' <value>String containing the product name usually for the distribution folder name.</value>
        ''' <returns>String containing the product name usually for the distribution folder name.</returns>
        <Xml.Serialization.XmlAttribute("ProductName")> _
        Public Property ProductName As String
        ''' <summary>
        ''' License key
        ''' </summary>
        <Xml.Serialization.XmlAttribute("License")> _
        Public Property License As String

        ''' <summary>
        ''' The XML serializer also runs this constructor before reading attributes, so any
        ''' attribute missing from a saved file keeps these date-based defaults instead of zero.
        ''' </summary>
        Public Sub New()
            ' Keeps the last three digits of the year, e.g. a year ending in 025 gives a major
            ' version of 25.
            MajorVersion = Now.Year Mod 1000
            ' Month runs 1 to 12 and day 1 to 31, so minor and revision stay small.
            MinorVersion = Now.Month
            Revision = Now.Day
            ' Build is a single Char, so it holds one letter rather than a number sequence.
            Build = "A"c
            ' License is left as Nothing, so the serializer writes no License attribute until one
            ' is set.
            ProductName = "Untitled product"
        End Sub
    End Class

    ''' <summary>
    ''' One pre-build step. Its defaults (enabled, cancel on non-zero errorlevel, Process mode) also
    ''' apply when a saved entry lacks the matching attribute.
    ''' </summary>
    <Serializable()> _
    Public Class JIProBatch
        ''' <summary>
        ''' Command name
        ''' </summary>
        <Xml.Serialization.XmlAttribute("Name")> _
        Public Property Name() As String = ""
        ''' <summary>
        ''' Command or file
        ''' </summary>
        <Xml.Serialization.XmlAttribute("Command")> _
        Public Property Command() As String = ""
        ''' <summary>
        ''' Command line parameters
        ''' </summary>
        <Xml.Serialization.XmlAttribute("Parameters")> _
        Public Property Parameters() As String = ""
        ''' <summary>
        ''' Execute true, don't execute false
        ''' </summary>
        <Xml.Serialization.XmlAttribute("Enabled")> _
        Public Property Enabled() As Boolean = True
        ''' <summary>
        ''' Check the errorlevel and cancel the build on non zero value.
        ''' </summary>
        <Xml.Serialization.XmlAttribute("CancelOnError")> _
        Public Property Check_Errorlevel() As Boolean = True
        ''' <summary>
        ''' The way of execution: Process is used for batch work and Webserver for calling url's
        ''' </summary>
        <Xml.Serialization.XmlAttribute("ExecutionMode")> _
        Public Property Mode As BatchRunMode = BatchRunMode.Process 'Default to process!

    End Class
End Class
''' <summary>
''' Structure holding the compiler configuration
''' </summary>
<Serializable()> Public Structure CompilerConfiguration

    ''' <summary>
    ''' Projecttype important for OS and File system!
    ''' </summary>
    <Xml.Serialization.XmlAttribute("Target")> _
    Public Property TargetName As String

    ''' <summary>
    ''' Configuration Debug or Release
    ''' </summary>
    <Xml.Serialization.XmlAttribute("Configuration")> _
    Public Configuration As String

    ''' <summary>
    ''' Instantiate a new Compiler configuration
    ''' </summary>
    Public Sub New(Targetname As String, Configuration As String, BuildMode As String)
        ' Visual Basic is case-insensitive, so the parameter Targetname hides the property
        ' TargetName; Me. is needed to assign the property rather than the parameter itself.
        Me.TargetName = Targetname
        Me.Configuration = Configuration
        Me.BuildMode = BuildMode
    End Sub
    ''' <summary>
    ''' Debug or Run
    ''' </summary>
    <Xml.Serialization.XmlAttribute("BuildMode")> _
    Public BuildMode As String

    ''' <summary>
    ''' Test for inequality
    ''' </summary>
    Public Shared Operator <>(ByVal value1 As CompilerConfiguration, ByVal value2 As CompilerConfiguration) As Boolean
        ' Defined through = so the two operators can never disagree.
        Return Not (value1 = value2)
    End Operator
    
    ''' <summary>
    ''' Test for equality
    ''' </summary>
    Public Shared Operator =(ByVal value1 As CompilerConfiguration, ByVal value2 As CompilerConfiguration) As Boolean
        ' All three settings must match for equality, compared as strings; in Visual Basic a
        ' Nothing string compares equal to an empty one, so an unset field matches "".
        If value1.BuildMode = value2.BuildMode And value1.Configuration = value2.Configuration And value1.TargetName = value2.TargetName Then
            Return True
        Else
            Return False
        End If
    End Operator
End Structure
''' <summary>
''' Holds a document and it's viewstate
''' </summary>
<Serializable()> Public Class Document
    ''' <summary>
    ''' The filename with a path, relative to it's project
    ''' </summary>
    <Xml.Serialization.XmlAttribute()> _
    Public Property Filename As String
    ''' <summary>
    ''' Contains all bookmarks
    ''' </summary>
    Public Bookmarks As Point()
    ''' <summary>
    ''' Document is open or closed
    ''' </summary>
    <Xml.Serialization.XmlAttribute("Open")> _
    Public Property DocumentOpen As Boolean
    ''' <summary>
    ''' Splitview enabled
    ''' </summary>
    <Xml.Serialization.XmlAttribute("SplitView")> _
    Public Property SplitView As Boolean
    ''' <summary>
    ''' Vertical split
    ''' </summary>
    <Xml.Serialization.XmlAttribute("SplitIsVertical")> _
    Public Property SplitIsVertical As Boolean
    ''' <summary>
    ''' Split size for top/bottom or left/right
    ''' </summary>
    <Xml.Serialization.XmlAttribute("SplitSize")> _
    Public Property SplitSize As Integer
    ''' <summary>
    ''' OutliningSerialization
    ''' </summary>
    Public Property OutLiningSerialization As JungleFS.OutliningSerializer
    ''' <summary>
    ''' Serialization for outlining of the split view
    ''' </summary>
    Public Property OutLiningSplitSerialization As JungleFS.OutliningSerializer
    ''' <summary>
    ''' Document GUID
    ''' </summary>
    Public Property DocGUID As String = ""
    ''' <summary>
    ''' Current Cursor Position
    ''' </summary>
    Public Property CursorPos As Point
End Class
''' <summary>
''' Holds a document it's view info and file location
''' </summary>
Public Class DocUserOptions
    ''' <summary>
    ''' The filename with a path, relative to it's project
    ''' </summary>
    <Xml.Serialization.XmlAttribute()> _
    Public Property Filename As String
    ''' <summary>
    ''' Document is open or closed
    ''' </summary>
    <Xml.Serialization.XmlAttribute("Open")> _
    Public Property DocumentOpen As Boolean
    ''' <summary>
    ''' Splitview enabled
    ''' </summary>
    <Xml.Serialization.XmlAttribute("SplitView")> _
    Public Property SplitView As Boolean
    ''' <summary>
    ''' Vertical split
    ''' </summary>
    <Xml.Serialization.XmlAttribute("SplitIsVertical")> _
    Public Property SplitIsVertical As Boolean
    ''' <summary>
    ''' Split size for top/bottom or left/right
    ''' </summary>
    <Xml.Serialization.XmlAttribute("SplitSize")> _
    Public Property SplitSize As Integer
    ''' <summary>
    ''' Current Cursor Position
    ''' </summary>
    Public Property CursorPos As Point
    ''' <summary>
    ''' OutliningSerialization
    ''' </summary>
    Public Property OutLiningSerialization As JungleFS.OutliningSerializer
    ''' <summary>
    ''' Serialization for outlining of the split view
    ''' </summary>
    Public Property OutLiningSplitSerialization As JungleFS.OutliningSerializer
    ''' <summary>
    ''' Document GUID
    ''' </summary>
    Public Property DocGUID As String
    ''' <summary>
    ''' Contains all bookmarks
    ''' </summary>
    Public Property Bookmarks As Point()

    ''' <summary>
    ''' Every new instance gets a fresh GUID. When loaded from XML, a stored DocGUID overwrites it;
    ''' if none is stored, the document gets a different GUID on each load.
    ''' </summary>
    Public Sub New()
        DocGUID = Guid.NewGuid.ToString
    End Sub
End Class
