''' <summary>
''' Gestione database
''' </summary>
Public Class ReportDataSourceDatabase
    Implements IReportDataSourceDatabase

    Private m_Username As String
    Private m_Password As String
    Private m_Server As String
    Private m_Database As String

    Public ReadOnly Property DataSourceType() As ReportDataSourceType Implements IReportDataSourceDatabase.DataSourceType
        Get
            ' Fixed tag so consumers can pick the kind of source without testing the concrete
            ' class.
            Return ReportDataSourceType.DatabaseData
        End Get
    End Property

    ''' <summary>
    ''' Utente di collegamento al DB
    ''' </summary>
    ''' <value>Utente</value>
    ''' <returns>Utente</returns>
    ''' <remarks></remarks>
    Public Property Username() As String Implements IReportDataSourceDatabase.Username
        Get
            Return m_Username
        End Get
        Set(ByVal value As String)
            m_Username = value
        End Set
    End Property

    ''' <summary>
    ''' Password di collegamento al database
    ''' </summary>
    ''' <value>Password</value>
    ''' <returns>Password</returns>
    ''' <remarks></remarks>
    Public Property Password() As String Implements IReportDataSourceDatabase.Password
        Get
            Return m_Password
        End Get
        Set(ByVal value As String)
            m_Password = value
        End Set
    End Property

    ''' <summary>
    ''' Server di collegamento al DB
    ''' </summary>
    ''' <value>Server</value>
    ''' <returns>Server</returns>
    ''' <remarks></remarks>
    Public Property Server() As String Implements IReportDataSourceDatabase.Server
        Get
            Return m_Server
        End Get
        Set(ByVal value As String)
            m_Server = value
        End Set
    End Property

    ''' <summary>
    ''' Database dove sono storicizzati i dati
    ''' </summary>
    ''' <value>Database</value>
    ''' <returns>Database</returns>
    ''' <remarks></remarks>
    Public Property Database() As String Implements IReportDataSourceDatabase.Database
        Get
            Return m_Database
        End Get
        Set(ByVal value As String)
            m_Database = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves server, database, username and password as Nothing until the properties are set.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Argument order is server, database, user, password. The values are stored through the public
    ''' properties.
    ''' </summary>
    Public Sub New(server As String, database As String, userName As String, password As String)
        Me.Database = database
        Me.Server = server
        Me.Username = userName
        Me.Password = password
    End Sub
End Class
