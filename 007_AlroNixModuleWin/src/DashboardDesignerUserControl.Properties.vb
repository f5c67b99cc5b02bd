''' <summary>
''' The connection details the dashboards draw on, which Dashboard_VC sets, and the value
''' DashboardDesignerPropertyEditor binds to (DashboardDesignerInfo), over the fields declared in
''' DashboardDesignerUserControl.vb.
''' </summary>
Partial Public Class DashboardDesignerUserControl

    ''' <summary>
    ''' Reads and writes the field _DashboardViewerInfo, so the editor's bound string is stored and
    ''' returned exactly as given; nothing here loads or saves a dashboard.
    ''' </summary>
    Public Property DashboardDesignerInfo() As String
        Get
            Return _DashboardViewerInfo
        End Get
        Set(ByVal value As String)
            _DashboardViewerInfo = value
        End Set
    End Property

    ''' <summary>
    ''' UserName, Password, Database and SQLServer are plain stores, and the ConfigureDataConnection
    ''' handler is the only code shown that reads them.
    ''' </summary>
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Public Property Database() As String
        Get
            Return _Database
        End Get
        Set(ByVal value As String)
            _Database = value
        End Set
    End Property

    Public Property SQLServer() As String
        Get
            Return _SQLServer
        End Get
        Set(ByVal value As String)
            _SQLServer = value
        End Set
    End Property

    ''' <summary>
    ''' The connection handler chooses the provider by this member's name rather than its value.
    ''' </summary>
    Public Property SQLType() As eSQLType
        Get
            Return _SQLType
        End Get
        Set(ByVal value As eSQLType)
            _SQLType = value
        End Set
    End Property
End Class
