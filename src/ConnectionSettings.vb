''' <summary>
''' The proxy settings shared by every request through ShippingUtilities.Config. Text setters ignore
''' Nothing and trim, like UPSLicenseCredentials.
''' </summary>
Friend Class ConnectionSettings
    Private _ProxyEnabled As Boolean = False
    Private _ProxyAddress As String = ""
    Private _ProxyDomain As String = ""
    Private _ProxyID As String = ""
    Private _ProxyPassword As String = ""
    Private _ProxyPort As Integer = 0

    ''' <summary>
    ''' True when the proxy is off. When it is on, an address is required and the port must lie in
    ''' 0 to 65535 (0 uses the address as given). The message is written only on failure.
    ''' </summary>
    Friend Function ValidateAllProperties(ByRef ErrorMessage As String) As Boolean
        If Not _ProxyEnabled Then Return True
        If _ProxyAddress = "" Then
            ErrorMessage = "INVALID PROXY ADDRESS IN CONNECTION SETTINGS"
            Return False
        End If
        If _ProxyPort < 0 OrElse _ProxyPort > 65535 Then
            ErrorMessage = "INVALID PROXY PORT IN CONNECTION SETTINGS"
            Return False
        End If
        Return True
    End Function

    Public Property ProxyEnabled() As Boolean
        Get
            Return _ProxyEnabled
        End Get
        Set(ByVal Value As Boolean)
            _ProxyEnabled = Value
        End Set
    End Property
    Public Property ProxyPort() As Integer
        Get
            Return _ProxyPort
        End Get
        Set(ByVal Value As Integer)
            _ProxyPort = Value
        End Set
    End Property
    Public Property ProxyAddress() As String
        Get
            Return _ProxyAddress
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ProxyAddress = Value.Trim()
        End Set
    End Property
    Public Property ProxyDomain() As String
        Get
            Return _ProxyDomain
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ProxyDomain = Value.Trim()
        End Set
    End Property
    Public Property ProxyID() As String
        Get
            Return _ProxyID
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ProxyID = Value.Trim()
        End Set
    End Property
    Public Property ProxyPassword() As String
        Get
            Return _ProxyPassword
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ProxyPassword = Value.Trim()
        End Set
    End Property
End Class
