' Holds the shipper's contact and account details. Address fields are not stored here but pass
' straight through to the Friend AddressDetails instance _address, which other code in the
' assembly reads; the remaining fields are stored locally after cleanup. Every setter ignores
' Nothing and keeps the prior value.
Option Strict On
Option Explicit On
Public Class _PShipperData
    Private _TaxIDNumberValue As String = ""
    Private _UPSAccountNumberValue As String = ""
    Private _PhoneNumberValue As String = ""
    Private _FaxNumberValue As String = ""
    Private _EmailAddressValue As String = ""
    ''' <summary>
    ''' The single address record behind all address properties; it is created with this object and
    ''' never replaced, so those getters and setters always act on the same instance.
    ''' </summary>
    Friend _address As New AddressDetails

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Address setters hand the value on unchanged; no trimming or case change is done in this
    ''' class.
    ''' </summary>
    Public Property CountryCode() As String
        Get
            Return _address.CountryCode
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _address.CountryCode = Value
        End Set
    End Property
    Public Property PostalCode() As String
        Get
            Return _address.PostalCode
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _address.PostalCode = Value
        End Set
    End Property
    Public Property StateProvinceCode() As String
        Get
            Return _address.StateProvinceCode
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _address.StateProvinceCode = Value
        End Set
    End Property
    Public Property City_Required() As String
        Get
            Return _address.City
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _address.City = Value
        End Set
    End Property
    Public Property Department() As String
        Get
            Return _address.Department
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _address.Department = Value
        End Set
    End Property
    Public Property RoomFloorOrSuite() As String
        Get
            Return _address.RoomFloorOrSuite
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _address.RoomFloorOrSuite = Value
        End Set
    End Property
    Public Property StreetAddress_Required() As String
        Get
            Return _address.StreetAddress
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _address.StreetAddress = Value
        End Set
    End Property
    Public Property AttentionTo() As String
        Get
            Return _address.AttentionTo
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _address.AttentionTo = Value
        End Set
    End Property
    Public Property CompanyOrName_Required() As String
        Get
            Return _address.CompanyOrName
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _address.CompanyOrName = Value
        End Set
    End Property
    Public Property EmailAddress() As String
        Get
            Return _EmailAddressValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            ' Trimmed and then passed through ShippingUtilities.ExtractEmail; the stored value is
            ' whatever that helper returns.
            _EmailAddressValue = ShippingUtilities.ExtractEmail(Value.Trim)
        End Set
    End Property
    Public Property FaxNumber() As String
        Get
            Return _FaxNumberValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            ' Stores the result of ShippingUtilities.ExtractDigits on the raw, untrimmed input;
            ' PhoneNumber does the same.
            _FaxNumberValue = ShippingUtilities.ExtractDigits(Value)
        End Set
    End Property
    Public Property PhoneNumber() As String
        Get
            Return _PhoneNumberValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _PhoneNumberValue = ShippingUtilities.ExtractDigits(Value)
        End Set
    End Property
    Public Property UPSAccountNumber_Required() As String
        Get
            Return _UPSAccountNumberValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            ' Trimmed and upper-cased, so " ab12 " is stored as "AB12", and the getter returns
            ' this normalised form rather than the text that was set.
            _UPSAccountNumberValue = Value.Trim.ToUpper
        End Set
    End Property
    Public Property TaxIDNumber() As String
        Get
            Return _TaxIDNumberValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            ' Trimmed only; case is kept, unlike the account number.
            _TaxIDNumberValue = Value.Trim
        End Set
    End Property
End Class
