''' <summary>
''' Holds seven independent string values, each exposed as a read/write property backed by its own
''' private field, with no validation, defaults or links between them. Callers fill it in by
''' assignment and read it back.
''' </summary>
Public Class ConnectionInfo

    Private m_currentDatabaseURL As String
    Private m_CurrentLocation As String
    Private m_CurrentLocationID As String
    Private m_InstitutionDirectory As String
    Private m_InstitutionID As String
    Private m_RealTimePath As String
    Private m_RealTimeTemplateChooser As String

    ''' <summary>
    ''' Does no initialisation, so every property returns Nothing until it is assigned.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Any string, including Nothing or an empty string, is stored unchanged; no format check is
    ''' made.
    ''' </summary>
    Public Property CurrentDatabaseURL As String
        Get
            Return m_currentDatabaseURL
        End Get
        Set(value As String)
            m_currentDatabaseURL = value
        End Set
    End Property

    ''' <summary>
    ''' This class does not keep the ID in step with CurrentLocation, so callers must set both.
    ''' </summary>
    Public Property CurrentLocationID As String
        Get
            Return m_CurrentLocationID
        End Get
        Set(value As String)
            m_CurrentLocationID = value
        End Set
    End Property

    Public Property CurrentLocation As String
        Get
            Return m_CurrentLocation
        End Get
        Set(value As String)
            m_CurrentLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Not kept in step with InstitutionDirectory, so callers must set both.
    ''' </summary>
    Public Property InstitutionID As String
        Get
            Return m_InstitutionID
        End Get
        Set(value As String)
            m_InstitutionID = value
        End Set
    End Property

    Public Property InstitutionDirectory As String
        Get
            Return m_InstitutionDirectory
        End Get
        Set(value As String)
            m_InstitutionDirectory = value
        End Set
    End Property

    Public Property RealTimePath As String
        Get
            Return m_RealTimePath
        End Get
        Set(value As String)
            m_RealTimePath = value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of RealTimePath; neither setter touches the other.
    ''' </summary>
    Public Property RealTimeTemplateChooser As String
        Get
            Return m_RealTimeTemplateChooser
        End Get
        Set(value As String)
            m_RealTimeTemplateChooser = value
        End Set
    End Property
End Class
