' Collects everything needed to describe one shipment: shipper, consignee, alternate ship-from,
' payment, reference fields, service options, return service, international data and a list of
' packages. Most sub-records are created once with the object and exposed through read-only
' properties, so callers fill them in place rather than replacing them. The add, remove, update
' and detail methods all work on the Friend _packages list and share its index positions. Scalar
' settings such as service, label format and address validation carry defaults that apply when
' they are never set.
Option Strict On
Option Explicit On
Public Class ShippingTransaction

#Region " PROPERTIES: PUBLIC "
    ''' <summary>
    ''' Members get values starting at 0 in declaration order, so their numbers follow this list;
    ''' Ground, the default for Service, is the tenth member and so has value 9, and reordering
    ''' members would change every number after the change.
    ''' </summary>
    Public Enum ServiceTypes
        SecondDayAirAM
        SecondDayAir
        WorldWideExpressPlus
        NextDayAirEAM
        NextDayAirSaver
        ThreeDaySelect
        Standard
        WorldWideExpedited
        WorldWideExpress
        Ground
        NextDayAir
        Saver
        Express
        Expedited
        ExpressEAM
        TodayStandard
        TodayDedicated
        TodayInterCity
        TodayExpress
        TodayExpressSaver
        ExpressPlus
    End Enum
    ''' <summary>
    ''' Holds the whole-number invoice line value kept by the InvoiceLineMonetaryValue_USOriginOnly
    ''' setter; it stays 0 until a positive amount is set.
    ''' </summary>
    Private _InvoiceLineMonetaryValue As Decimal = 0
    Private _InvoiceLineCurrencyCode As UPSShippingService.CurrencyCodes = UPSShippingService.CurrencyCodes.USD

    Private _RequestNegotiatedRatesFlag As Boolean = False
    Private _GoodsNotInFreeCirculationFlag As Boolean = False
    ''' <summary>
    ''' Created once here and handed out by InternationalForms; with no setter, the same instance
    ''' lasts for the life of this object.
    ''' </summary>
    Private _IntnlForms As New _PInternationalForms

    Public Sub New()
        MyBase.New()
    End Sub
    Public Property GoodsNotInFreeCirculationFlag() As Boolean
        Get
            Return _GoodsNotInFreeCirculationFlag
        End Get
        Set(ByVal Value As Boolean)
            If IsNothing(Value) Then Exit Property
            _GoodsNotInFreeCirculationFlag = Value
        End Set
    End Property
    Public ReadOnly Property InternationalForms() As _PInternationalForms
        Get
            Return _IntnlForms
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh 22-entry array on every call (upper bound 21), so a caller may change or keep
    ''' the result without affecting later calls.
    ''' </summary>
    Public Function GetAvailableUserAgentValues() As String()
        Dim _AvailableUserAgentValues(21) As String

        _AvailableUserAgentValues(0) = "Mozilla/7.0"
        _AvailableUserAgentValues(1) = "Mozilla/6.0"
        _AvailableUserAgentValues(2) = "Mozilla/5.0"
        _AvailableUserAgentValues(3) = "Mozilla/4.9"
        _AvailableUserAgentValues(4) = "Mozilla/4.8"
        _AvailableUserAgentValues(5) = "Mozilla/4.7"
        _AvailableUserAgentValues(6) = "Mozilla/4.6"
        _AvailableUserAgentValues(7) = "Mozilla/4.5"
        _AvailableUserAgentValues(8) = "Mozilla/4.4"
        _AvailableUserAgentValues(9) = "Mozilla/4.3"
        _AvailableUserAgentValues(10) = "Mozilla/4.2"
        _AvailableUserAgentValues(11) = "Mozilla/4.1"
        _AvailableUserAgentValues(12) = "Mozilla/4.09"
        _AvailableUserAgentValues(13) = "Mozilla/4.08"
        _AvailableUserAgentValues(14) = "Mozilla/4.07"
        _AvailableUserAgentValues(15) = "Mozilla/4.06"
        _AvailableUserAgentValues(16) = "Mozilla/4.05"
        _AvailableUserAgentValues(17) = "MSIE 4.5"
        _AvailableUserAgentValues(18) = "MSIE 5.0"
        _AvailableUserAgentValues(19) = "MSIE 5.5"
        _AvailableUserAgentValues(20) = "MSIE 6.0"
        _AvailableUserAgentValues(21) = "MSIE 7.0"

        ' Array.Sort with no comparer orders strings by the current culture, so the list comes
        ' back in text order rather than the order written above or version order; for example an
        ' entry ending in 4.09 precedes one ending in 4.1 because '0' sorts before '1'.
        System.Array.Sort(_AvailableUserAgentValues)

        Return _AvailableUserAgentValues
    End Function

    Public Property RequestNegotiatedRates() As Boolean
        Get
            Return _RequestNegotiatedRatesFlag
        End Get
        Set(ByVal Value As Boolean)
            If IsNothing(Value) Then Exit Property
            _RequestNegotiatedRatesFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns False for Nothing before calling ShippingUtilities.IsValidEmail, so that helper
    ''' never receives a null; an empty string is still passed on to it.
    ''' </summary>
    Public Function IsEmailAddressValid(ByVal TargetEmailAddress As String) As Boolean
        If IsNothing(TargetEmailAddress) Then Return False
        Return ShippingUtilities.IsValidEmail(TargetEmailAddress)
    End Function

    ''' <summary>
    ''' Return service settings, created once and exposed without a setter; changes go through the
    ''' returned instance.
    ''' </summary>
    Private _ReturnServiceInformation As New _PReturnServiceContainer
    Public ReadOnly Property ReturnServiceInformation() As _PReturnServiceContainer
        Get
            Return _ReturnServiceInformation
        End Get
    End Property

    Private _ShipmentServiceOptions As New _PShipmentServiceOptionsContainer
    Public ReadOnly Property ShipmentServiceOptions() As _PShipmentServiceOptionsContainer
        Get
            Return _ShipmentServiceOptions
        End Get
    End Property
    ''' <summary>
    ''' AddPackageToShipment refuses a package once the shipment holds this many.
    ''' </summary>
    Private Const _MaxPackageCountPerShipment As Integer = 200
    ''' <summary>
    ''' Package list shared by the add, remove, update and detail methods and readable by other code
    ''' in the assembly; each entry comes from _GetPackageData on the package given when it was
    ''' added or updated, and entries are read back as Package.
    ''' </summary>
    Friend _packages As New ArrayList
    ''' <summary>
    ''' Amounts of zero or below are stored as 0; a positive amount is rounded up to the next whole
    ''' unit through Double, so 12.01 becomes 13 and 12 stays 12.
    ''' </summary>
    Public Property InvoiceLineMonetaryValue_USOriginOnly() As Decimal
        Get
            Return _InvoiceLineMonetaryValue
        End Get
        Set(ByVal Value As Decimal)
            If IsNothing(Value) OrElse Value <= 0 Then
                _InvoiceLineMonetaryValue = 0
            Else
                _InvoiceLineMonetaryValue = CDec(Math.Ceiling(CDbl(Value)))
            End If
        End Set
    End Property
    Public Property InvoiceLineCurrencyCode_USOriginOnly() As UPSShippingService.CurrencyCodes
        Get
            Return _InvoiceLineCurrencyCode
        End Get
        Set(ByVal Value As UPSShippingService.CurrencyCodes)
            If IsNothing(Value) Then Exit Property
            _InvoiceLineCurrencyCode = Value
        End Set
    End Property

    ''STORES DATA FOR THE REQUIRED UPS SHIPPER INFORMATION
    Private _ShipperInformation As New _PShipperData

    ''STORES DATA FOR THE REQUIRED UPS CONSIGNEE INFORMATION
    Private _ConsigneeInformation As New _PConsigneeData
    ''SPECIFIES A LOCATION FROM WHICH A PACKAGE IS TO BE PICKED UP
    Private _ShipAlternateFromInformation As New _PAlternateShipFrom

    ''DATA STORED HERE IS USED TO REPRESENT HOW AND WHO WILL PAY FOR THE SHIPMENT
    Private _ShipmentPaymentInformation As New _PPaymentContainer

    ''' <summary>
    ''' Defaults to True, so address validation is on unless AddressValidationFlag is set to False.
    ''' </summary>
    Private _ValidateAddresses As Boolean = True
    Private _ReferenceNumber1CodeValue As New _PReferenceNumberRecord
    Private _ReferenceNumber2CodeValue As New _PReferenceNumberRecord
    Private _InternationalDataValuesRecord As New _PInternationalAttributesData
    ''' <summary>
    ''' Service defaults to Ground and LabelFormat to the EPL member when never set.
    ''' </summary>
    Private _ServiceTypeValue As ServiceTypes = ServiceTypes.Ground

    Private _LabelFormatValue As UPSShippingService.LabelFormats = UPSShippingService.LabelFormats.EPL

    Public ReadOnly Property ShipmentReferenceField1() As _PReferenceNumberRecord
        Get
            Return _ReferenceNumber1CodeValue
        End Get
    End Property
    Public ReadOnly Property ShipmentReferenceField2() As _PReferenceNumberRecord
        Get
            Return _ReferenceNumber2CodeValue
        End Get
    End Property
    Public ReadOnly Property ShipmentPaymentInformation() As _PPaymentContainer
        Get
            Return _ShipmentPaymentInformation
        End Get
    End Property
    Public ReadOnly Property ShipperInformation_Required() As _PShipperData
        Get
            Return _ShipperInformation
        End Get
    End Property
    Public ReadOnly Property ConsigneeInformation() As _PConsigneeData
        Get
            Return _ConsigneeInformation
        End Get
    End Property
    Public ReadOnly Property AlternateShipFromInformation() As _PAlternateShipFrom
        Get
            Return _ShipAlternateFromInformation
        End Get
    End Property
    Public Property Service() As ServiceTypes
        Get
            Return _ServiceTypeValue
        End Get
        Set(ByVal Value As ServiceTypes)
            If IsNothing(Value) Then Exit Property
            _ServiceTypeValue = Value
        End Set
    End Property
    Public ReadOnly Property InternationalAttributes() As _PInternationalAttributesData
        Get
            Return _InternationalDataValuesRecord
        End Get
    End Property
    Public Property AddressValidationFlag() As Boolean
        Get
            Return _ValidateAddresses
        End Get
        Set(ByVal Value As Boolean)
            If IsNothing(Value) Then Exit Property
            _ValidateAddresses = Value
        End Set
    End Property

    ''' <summary>
    ''' Empties the list, so any index a caller kept from before no longer refers to a package.
    ''' </summary>
    Public Overloads Sub RemoveAllPackagesFromShipment()
        _packages.Clear()
    End Sub
    ''' <summary>
    ''' Appends, so the new package's index equals the count before the call; returns False for
    ''' Nothing or when the list already holds the maximum.
    ''' </summary>
    Public Overloads Function AddPackageToShipment(ByVal PackageToAdd As Package) As Boolean
        If IsNothing(PackageToAdd) Then Return False
        ' At the limit further adds return False and leave the list unchanged.
        If _packages.Count >= _MaxPackageCountPerShipment Then Return False

        ' The stored entry is the result of _GetPackageData on the argument.
        _packages.Add(PackageToAdd._GetPackageData)
        Return True
    End Function
    ''' <summary>
    ''' Valid indexes run from 0 to count minus one; anything else returns False and leaves the list
    ''' unchanged.
    ''' </summary>
    Public Overloads Function RemovePackageFromShipment(ByVal Index As Integer) As Boolean
        If IsNothing(Index) Then Return False
        If Index < 0 Then Return False
        If Index >= _packages.Count Then Return False

        ' RemoveAt shifts later entries down by one: with three packages, removing index 0 makes
        ' the former index 1 the new index 0, so indexes held by callers must be refreshed after a
        ' removal.
        _packages.RemoveAt(Index)
        Return True
    End Function
    ''' <summary>
    ''' An out-of-range index yields a new Package from its default constructor instead of Nothing
    ''' or an exception, so the return value alone does not show a miss.
    ''' </summary>
    Public Overloads Function GetPackageDetailFromShipment(ByVal Index As Integer) As Package
        If IsNothing(Index) Then Return New Package
        If Index < 0 Then Return New Package
        If Index >= _packages.Count Then Return New Package
        ' The entry is cast to Package, which throws if anything else was placed in the Friend
        ' list; the caller gets the result of _GetPackageData on that entry.
        Dim p As Package = CType(_packages.Item(Index), Package)
        Return p._GetPackageData
    End Function
    ''' <summary>
    ''' Uses the same index range as removal and replaces the entry in place, so the count and all
    ''' other indexes stay the same and the package limit does not come into play.
    ''' </summary>
    Public Overloads Function UpdatePackageInShipment(ByVal Index As Integer, ByVal UpdatedPackage As Package) As Boolean
        If IsNothing(Index) OrElse Index < 0 OrElse Index >= _packages.Count OrElse IsNothing(UpdatedPackage) Then Return False
        _packages.Item(Index) = UpdatedPackage._GetPackageData
        Return True
    End Function
    ''' <summary>
    ''' Number of entries in the package list, the exclusive upper bound for every index-taking
    ''' method above.
    ''' </summary>
    Public ReadOnly Property GetTotalPackageCountInShipment() As Integer
        Get
            Return _packages.Count
        End Get
    End Property
    ''SPECIFIES THE GRAPHIC IMAGE FORMAT TO BE RETURNED TO THE HOST TRANSACTION ISSUER
    Public Property LabelFormat() As UPSShippingService.LabelFormats
        Get
            Return _LabelFormatValue
        End Get
        Set(ByVal Value As UPSShippingService.LabelFormats)
            If IsNothing(Value) Then Exit Property
            _LabelFormatValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty string; GetAvailableUserAgentValues offers candidate values, but the
    ''' setter accepts any text.
    ''' </summary>
    Private _HTTPUserAgent As String = ""
    Public Property HTTPUserAgent() As String
        Get
            Return _HTTPUserAgent
        End Get
        Set(ByVal Value As String)
            ' Unlike the other setters here, Nothing clears the value to an empty string instead
            ' of being ignored; any other input is stored trimmed.
            If IsNothing(Value) Then
                _HTTPUserAgent = ""
                Exit Property
            End If
            _HTTPUserAgent = Value.Trim
        End Set
    End Property

#End Region

End Class
