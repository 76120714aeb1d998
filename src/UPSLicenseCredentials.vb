' Holds the three sign-in values for the shipping service and checks that each is present before
' use; the setters trim input and ignore Nothing.
Option Strict On
Option Explicit On
Friend Class UPSLicenseCredentials
    Private _UPSUserIDValue As String = ""
    Private _UPSAccessLicenseNumberValue As String = ""
    Private _UPSPasswordValue As String = ""
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Passes each field to ShippingUtilities.EscapeXmlEntities, then checks user ID, access
    ''' license number and password in that order; the first empty one sets ErrorMessage and returns
    ''' False, so only one problem is reported per call, and ErrorMessage is left as it was when all
    ''' three are present.
    ''' </summary>
    Friend Function Validate(ByRef ErrorMessage As String) As Boolean
        ShippingUtilities.EscapeXmlEntities(_UPSUserIDValue)
        ShippingUtilities.EscapeXmlEntities(_UPSPasswordValue)
        ShippingUtilities.EscapeXmlEntities(_UPSAccessLicenseNumberValue)
        If _UPSUserIDValue = "" Then
            ErrorMessage = "INVALID UPS USER ID IN LICENSE OBJECT"
            Return False
        End If
        If _UPSAccessLicenseNumberValue = "" Then
            ErrorMessage = "INVALID UPS ACCESS LICENSE NUMBER IN LICENSE OBJECT"
            Return False
        End If
        If _UPSPasswordValue = "" Then
            ErrorMessage = "INVALID UPS PASSWORD IN LICENSE OBJECT"
            Return False
        End If
        Return True
    End Function
    Public Property UPSPassword() As String
        Get
            Return _UPSPasswordValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            ' Trimming means a value of only spaces is stored as an empty string and then fails
            ' Validate.
            _UPSPasswordValue = Value.Trim
        End Set
    End Property
    Public Property UPSAccessLicenseNumber() As String
        Get
            Return _UPSAccessLicenseNumberValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _UPSAccessLicenseNumberValue = Value.Trim
        End Set
    End Property
    Public Property UPSUserID() As String
        Get
            Return _UPSUserIDValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _UPSUserIDValue = Value.Trim
        End Set
    End Property
End Class
