''' <summary>
''' The suite's settings, read from DexSettings.xml beside the running program.
''' </summary>
Public Class DexSettings
    ''' <summary>
    ''' Holds the settings once loaded. Load builds a complete new object before assigning it here,
    ''' so a Load that throws leaves the earlier settings in place.
    ''' </summary>
    Private Shared m_value As DexSettings

    Private m_commid As String
    Private m_datadir As String
    Private m_debug As Boolean
    Private m_adjarchivedays As Integer
    Private m_showicon As Boolean

    ''' <summary>
    ''' Reads DexSettings.xml again; throws when it is missing or any setting is bad.
    ''' </summary>
    Public Shared Sub Load()
        ' The file is found beside the running program rather than in the current directory, so
        ' the working folder a service or shortcut starts in does not matter.
        Dim f As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DexSettings.xml")
        Dim x As XElement = XDocument.Load(f).Root
        Dim s As New DexSettings
        s.m_commid = Setting(x, "CommID")
        ' A relative DataDir is taken from the program's folder. An absolute one is kept as it is,
        ' because Path.Combine returns the second path when it is rooted.
        s.m_datadir = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Setting(x, "DataDir"))
        ' Boolean.Parse accepts only true or false, in any case, and throws FormatException on
        ' anything else, such as 1 or yes.
        s.m_debug = Boolean.Parse(Setting(x, "Debug"))
        ' Integer.Parse uses the current culture, so group separators or signs follow the
        ' machine's regional settings.
        s.m_adjarchivedays = Integer.Parse(Setting(x, "AdjArchiveDays"))
        s.m_showicon = Boolean.Parse(Setting(x, "ShowIcon"))
        m_value = s
    End Sub

    Private Shared Function Setting(ByVal x As XElement, ByVal name As String) As String
        Dim e As XElement = x.Element(name)
        ' A missing element throws, but an element that is present and empty gives an empty string
        ' after the trim.
        If e Is Nothing Then Throw New InvalidOperationException("DexSettings.xml has no " & name)
        Return e.Value.Trim
    End Function

    ''' <summary>
    ''' The loaded settings; loaded here when nobody called Load.
    ''' </summary>
    Public Shared ReadOnly Property Value() As DexSettings
        Get
            If m_value Is Nothing Then Load()
            Return m_value
        End Get
    End Property

    Public ReadOnly Property CommID() As String
        Get
            Return m_commid
        End Get
    End Property

    Public ReadOnly Property DataDir() As String
        Get
            Return m_datadir
        End Get
    End Property

    Public ReadOnly Property Debug() As Boolean
        Get
            Return m_debug
        End Get
    End Property

    Public ReadOnly Property AdjArchiveDays() As Integer
        Get
            Return m_adjarchivedays
        End Get
    End Property

    Public ReadOnly Property ShowIcon() As Boolean
        Get
            Return m_showicon
        End Get
    End Property
End Class
