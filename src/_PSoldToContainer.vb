' Describes the sold-to party: an option code, phone, tax ID and an address held in a Friend
' AddressDetails. GetSoldToCode turns the option into a text code for other code in the assembly.
' Address properties pass values straight to _address, while phone and tax ID are cleaned and
' ignore Nothing.
Option Strict On
Option Explicit On
Public Class _PSoldToContainer
    ''' <summary>
    ''' None has no explicit value and so is 0, which makes the three members 0, 1 and 2;
    ''' GetSoldToCode depends on these numbers.
    ''' </summary>
    Public Enum SoldToOptions
        None
        Unknown = 1
        Various = 2
    End Enum
    Private _SoldToOptionValue As SoldToOptions = SoldToOptions.None
    Private _TaxIDNumberValue As String = ""
    Private _PhoneNumberValue As String = ""
    Friend _address As New AddressDetails
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Prefixes "0" to the option's number: None gives "00", Unknown "01" and Various "02"; a
    ''' member valued 10 or more would give three characters.
    ''' </summary>
    Friend Function GetSoldToCode() As String
        Return "0" & CStr(CInt(_SoldToOptionValue))
    End Function
    ''' <summary>
    ''' The address setters here have no Nothing check, so Nothing is passed on to AddressDetails as
    ''' is, unlike the shipper data class.
    ''' </summary>
    Public Property PostalCode() As String
        Get
            Return _address.PostalCode
        End Get
        Set(ByVal Value As String)
            _address.PostalCode = Value
        End Set
    End Property
    Public Property CountryCode() As String
        Get
            Return _address.CountryCode
        End Get
        Set(ByVal Value As String)
            _address.CountryCode = Value
        End Set
    End Property
    Public Property StateProvinceCode() As String
        Get
            Return _address.StateProvinceCode
        End Get
        Set(ByVal Value As String)
            _address.StateProvinceCode = Value
        End Set
    End Property
    Public Property [City]() As String
        Get
            Return _address.City
        End Get
        Set(ByVal Value As String)
            _address.City = Value
        End Set
    End Property

    Public Property Department() As String
        Get
            Return _address.Department
        End Get
        Set(ByVal Value As String)
            _address.Department = Value
        End Set
    End Property
    Public Property RoomFloorOrSuite() As String
        Get
            Return _address.RoomFloorOrSuite
        End Get
        Set(ByVal Value As String)
            _address.RoomFloorOrSuite = Value
        End Set

    End Property
    Public Property StreetAddress() As String
        Get
            Return _address.StreetAddress
        End Get
        Set(ByVal Value As String)
            _address.StreetAddress = Value
        End Set
    End Property
    Public Property AttentionTo() As String
        Get
            Return _address.AttentionTo
        End Get
        Set(ByVal Value As String)
            _address.AttentionTo = Value
        End Set
    End Property
    Public Property CompanyOrName() As String
        Get
            Return _address.CompanyOrName
        End Get
        Set(ByVal Value As String)
            _address.CompanyOrName = Value
        End Set
    End Property

    Public Property PhoneNumber() As String
        Get
            Return _PhoneNumberValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            ' The raw input goes to ShippingUtilities.ExtractDigits and that result is stored.
            _PhoneNumberValue = ShippingUtilities.ExtractDigits(Value)
        End Set
    End Property
    Public Property TaxIDNumber() As String
        Get
            Return _TaxIDNumberValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            ' Trimmed before storing; Nothing is ignored and the prior value kept.
            _TaxIDNumberValue = Value.Trim
        End Set
    End Property
    Public Property SoldToOption() As SoldToOptions
        Get
            Return _SoldToOptionValue
        End Get
        Set(ByVal Value As SoldToOptions)
            If IsNothing(Value) Then Exit Property
            _SoldToOptionValue = Value
        End Set
    End Property
End Class
