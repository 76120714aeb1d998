''' <summary>
''' One package of a shipment. ShippingTransaction stores a copy made by _GetPackageData, so later
''' edits of the caller's object do not reach the shipment. Setters ignore Nothing, and negative
''' amounts are stored as 0, as in _PShipmentCODContainer.
''' </summary>
Public Class Package
    ''' <summary>
    ''' The unit for the three dimension fields; a new package starts in INCHES.
    ''' </summary>
    Public Enum DimensionalUnitOfMeasures
        INCHES
        CENTIMETERS
    End Enum
    ''' <summary>
    ''' A new package starts at None.
    ''' </summary>
    Public Enum OverSizeIndicators
        None
        LargePackage
    End Enum

    ''' <summary>
    ''' Every field starts at a usable default, so a package that only has its weight set, as in the
    ''' example program, can still be copied and escaped without a Nothing check.
    ''' </summary>
    Private _PackageCode As String = "02"
    Private _Description As String = ""
    Private _DimensionLength As Decimal = 0
    Private _DimensionWidth As Decimal = 0
    Private _DimensionHeight As Decimal = 0
    Private _DimensionalUnitOfMeasure As DimensionalUnitOfMeasures = DimensionalUnitOfMeasures.INCHES
    Private _WeightUnitOfMeasure As UPSShippingService.WeightUnitOfMeasure = UPSShippingService.WeightUnitOfMeasure.LBS
    Private _Weight As Decimal = 0
    Private _OverSizeIndicator As OverSizeIndicators = OverSizeIndicators.None
    Private _AdditionalHandlingRequiredFlag As Boolean = False
    ''' <summary>
    ''' Each package creates its own reference records and options container here; _GetPackageData
    ''' then gives the copy fresh ones, so the two objects never point at the same record.
    ''' </summary>
    Private _ReferenceField1 As New _PReferenceNumberRecord
    Private _ReferenceField2 As New _PReferenceNumberRecord
    Private _ServiceOptions As New _PPackageServiceOptionsContainer

    ''' <summary>
    ''' The two-digit packaging code, written into the request as it is held ("02" is the
    ''' shipper's own packaging).
    ''' </summary>
    Public Property packagecodes() As String
        Get
            Return _PackageCode
        End Get
        Set(ByVal Value As String)
            ' No check of length or digits is made here; Nothing is ignored and keeps the previous
            ' code, so the default "02" stays until a real value arrives.
            If Not IsNothing(Value) Then _PackageCode = Value.Trim()
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _Description = Value.Trim()
        End Set
    End Property
    Public Property DimensionLength() As Decimal
        Get
            Return _DimensionLength
        End Get
        Set(ByVal Value As Decimal)
            ' Math.Max with a Decimal clamps below at 0: -2.5 is stored as 0, while 12.75 is kept
            ' as given; there is no upper limit.
            _DimensionLength = Math.Max(Value, 0)
        End Set
    End Property
    Public Property DimensionWidth() As Decimal
        Get
            Return _DimensionWidth
        End Get
        Set(ByVal Value As Decimal)
            _DimensionWidth = Math.Max(Value, 0)
        End Set
    End Property
    Public Property DimensionHeight() As Decimal
        Get
            Return _DimensionHeight
        End Get
        Set(ByVal Value As Decimal)
            _DimensionHeight = Math.Max(Value, 0)
        End Set
    End Property
    Public Property DimensionalUnitOfMeasure() As DimensionalUnitOfMeasures
        Get
            Return _DimensionalUnitOfMeasure
        End Get
        Set(ByVal Value As DimensionalUnitOfMeasures)
            _DimensionalUnitOfMeasure = Value
        End Set
    End Property
    Public Property WeightUnitOfMeasure() As UPSShippingService.WeightUnitOfMeasure
        Get
            Return _WeightUnitOfMeasure
        End Get
        Set(ByVal Value As UPSShippingService.WeightUnitOfMeasure)
            _WeightUnitOfMeasure = Value
        End Set
    End Property
    Public Property Weight_Required() As Decimal
        Get
            Return _Weight
        End Get
        Set(ByVal Value As Decimal)
            ' Weight starts at 0 and negative input also becomes 0, so a stored 0 cannot tell
            ' "never set" from "set below zero"; the example program sets 5.
            _Weight = Math.Max(Value, 0)
        End Set
    End Property
    Public Property OverSizeIndicator() As OverSizeIndicators
        Get
            Return _OverSizeIndicator
        End Get
        Set(ByVal Value As OverSizeIndicators)
            _OverSizeIndicator = Value
        End Set
    End Property
    Public Property AdditionalHandlingRequiredFlag() As Boolean
        Get
            Return _AdditionalHandlingRequiredFlag
        End Get
        Set(ByVal Value As Boolean)
            _AdditionalHandlingRequiredFlag = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only, so callers fill the returned record in place; the reference itself can change
    ''' only inside this class, which is what _GetPackageData does on the copy.
    ''' </summary>
    Public ReadOnly Property ReferenceField1() As _PReferenceNumberRecord
        Get
            Return _ReferenceField1
        End Get
    End Property
    Public ReadOnly Property ReferenceField2() As _PReferenceNumberRecord
        Get
            Return _ReferenceField2
        End Get
    End Property
    Public ReadOnly Property ServiceOptions() As _PPackageServiceOptionsContainer
        Get
            Return _ServiceOptions
        End Get
    End Property

    ''' <summary>
    ''' A copy that shares no container with this package.
    ''' </summary>
    Friend Function _GetPackageData() As Package
        ' MemberwiseClone copies value fields and string references as they are, but the three
        ' object fields would still point at this package's containers, so the next three lines
        ' replace each one.
        Dim copy As Package = CType(MemberwiseClone(), Package)
        copy._ReferenceField1 = CopyReference(_ReferenceField1)
        copy._ReferenceField2 = CopyReference(_ReferenceField2)
        copy._ServiceOptions = _ServiceOptions.Clone()
        Return copy
    End Function

    ''' <summary>
    ''' Builds a new record holding the same code and value, so editing the copy's reference fields
    ''' cannot change the caller's package and the reverse.
    ''' </summary>
    Private Shared Function CopyReference(ByVal source As _PReferenceNumberRecord) As _PReferenceNumberRecord
        Dim copy As New _PReferenceNumberRecord
        copy._referenceNumberCode = source._referenceNumberCode
        copy._referenceNumberValue = source._referenceNumberValue
        Return copy
    End Function

    ''' <summary>
    ''' Escapes the package's free text before it is written into the request.
    ''' </summary>
    Friend Sub SanitizeXmlFields()
        ShippingUtilities.EscapeXmlEntities(_Description)
        ShippingUtilities.EscapeXmlEntities(_ReferenceField1._referenceNumberCode)
        ShippingUtilities.EscapeXmlEntities(_ReferenceField1._referenceNumberValue)
        ShippingUtilities.EscapeXmlEntities(_ReferenceField2._referenceNumberCode)
        ShippingUtilities.EscapeXmlEntities(_ReferenceField2._referenceNumberValue)
        ShippingUtilities.EscapeXmlEntities(_ServiceOptions.VerbalConfirmation.ContactName)
        ShippingUtilities.EscapeXmlEntities(_ServiceOptions.DeliveryConfirmationInformation.DeliveryConfirmationControlNumber)
    End Sub
End Class

''' <summary>
''' Package-level options. The nested containers are created once and exposed read-only.
''' </summary>
Public Class _PPackageServiceOptionsContainer
    ''' <summary>
    ''' Each options container owns its three nested containers from construction; Clone replaces
    ''' all three in the copy so none is shared.
    ''' </summary>
    Private _DeliveryConfirmation As New _PDeliveryConfirmationContainer
    Private _CODInformation As New _PPackageCODContainer
    Private _VerbalConfirmation As New _PVerbalConfirmationContainer
    Private _InsuredMonetaryValue As Decimal = 0
    Private _InsuredMonetaryValueCurrencyCode As UPSShippingService.CurrencyCodes = UPSShippingService.CurrencyCodes.USD
    Private _ShipperReleaseFlag As Boolean = False

    Public ReadOnly Property DeliveryConfirmationInformation() As _PDeliveryConfirmationContainer
        Get
            Return _DeliveryConfirmation
        End Get
    End Property
    Public ReadOnly Property CODInformation() As _PPackageCODContainer
        Get
            Return _CODInformation
        End Get
    End Property
    Public ReadOnly Property VerbalConfirmation() As _PVerbalConfirmationContainer
        Get
            Return _VerbalConfirmation
        End Get
    End Property
    ''' <summary>
    ''' 0 means no insured value; negative amounts are stored as 0.
    ''' </summary>
    Public Property InsuredMonetaryValue() As Decimal
        Get
            Return _InsuredMonetaryValue
        End Get
        Set(ByVal Value As Decimal)
            ' For example, -10 becomes 0 and 250.5 is kept; no upper limit applies.
            _InsuredMonetaryValue = Math.Max(Value, 0)
        End Set
    End Property
    Public Property InsuredMonetaryValueCurrencyCode() As UPSShippingService.CurrencyCodes
        Get
            Return _InsuredMonetaryValueCurrencyCode
        End Get
        Set(ByVal Value As UPSShippingService.CurrencyCodes)
            _InsuredMonetaryValueCurrencyCode = Value
        End Set
    End Property
    Public Property ShipperReleaseFlag() As Boolean
        Get
            Return _ShipperReleaseFlag
        End Get
        Set(ByVal Value As Boolean)
            _ShipperReleaseFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' The shallow clone copies the amount, currency and flag; the delivery confirmation goes
    ''' through its own Clone, while the COD and verbal containers need only a memberwise copy
    ''' because their fields are all value types and strings.
    ''' </summary>
    Friend Function Clone() As _PPackageServiceOptionsContainer
        Dim copy As _PPackageServiceOptionsContainer = CType(MemberwiseClone(), _PPackageServiceOptionsContainer)
        copy._DeliveryConfirmation = _DeliveryConfirmation.Clone()
        copy._CODInformation = CType(_CODInformation.MemberwiseCopy(), _PPackageCODContainer)
        copy._VerbalConfirmation = CType(_VerbalConfirmation.MemberwiseCopy(), _PVerbalConfirmationContainer)
        Return copy
    End Function
End Class

''' <summary>
''' Verbal confirmation for one package: a flag plus a contact name and phone number.
''' </summary>
Public Class _PVerbalConfirmationContainer
    Private _VerbalConfirmationFlag As Boolean = False
    Private _ContactName As String = ""
    Private _ContactPhoneNumber As String = ""

    Public Property VerbalConfirmationFlag() As Boolean
        Get
            Return _VerbalConfirmationFlag
        End Get
        Set(ByVal Value As Boolean)
            _VerbalConfirmationFlag = Value
        End Set
    End Property
    Public Property ContactName() As String
        Get
            Return _ContactName
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ContactName = Value.Trim()
        End Set
    End Property
    Public Property ContactPhoneNumber() As String
        Get
            Return _ContactPhoneNumber
        End Get
        Set(ByVal Value As String)
            ' Unlike the name, the phone number is not trimmed but passed through
            ' ShippingUtilities.ExtractDigits before it is stored.
            If Not IsNothing(Value) Then _ContactPhoneNumber = ShippingUtilities.ExtractDigits(Value)
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone is Protected, so this Friend wrapper is what lets
    ''' _PPackageServiceOptionsContainer.Clone copy the object; it returns Object, hence the CType
    ''' at the call site.
    ''' </summary>
    Friend Function MemberwiseCopy() As Object
        Return MemberwiseClone()
    End Function
End Class

''' <summary>
''' Package-level collect on delivery. Off by default, Check and USD.
''' </summary>
Public Class _PPackageCODContainer
    ''' <summary>
    ''' Check is sent as funds code 0 and every other fund type as 8.
    ''' </summary>
    Public Enum CODFundTypes
        Check = 0
        CashiersCheckOrMoneyOrder = 8
    End Enum

    Private _CODOptionFlag As Boolean = False
    Private _CODFundType As CODFundTypes = CODFundTypes.Check
    Private _CODCurrencyCode As UPSShippingService.CurrencyCodes = UPSShippingService.CurrencyCodes.USD
    Private _CODMonetaryValue As Decimal = 0

    Public Property CODOptionFlag() As Boolean
        Get
            Return _CODOptionFlag
        End Get
        Set(ByVal Value As Boolean)
            _CODOptionFlag = Value
        End Set
    End Property
    Public Property CODFundType_Required() As CODFundTypes
        Get
            Return _CODFundType
        End Get
        Set(ByVal Value As CODFundTypes)
            _CODFundType = Value
        End Set
    End Property
    Public Property CODCurrencyCode_Required() As UPSShippingService.CurrencyCodes
        Get
            Return _CODCurrencyCode
        End Get
        Set(ByVal Value As UPSShippingService.CurrencyCodes)
            _CODCurrencyCode = Value
        End Set
    End Property
    Public Property CODMonetaryValue_Required() As Decimal
        Get
            Return _CODMonetaryValue
        End Get
        Set(ByVal Value As Decimal)
            ' Negative amounts become 0, so -5 is stored as 0; the flag, not the amount, turns
            ' collect on delivery on.
            _CODMonetaryValue = Math.Max(Value, 0)
        End Set
    End Property

    ''' <summary>
    ''' Same Friend wrapper around the Protected MemberwiseClone; a shallow copy is enough because
    ''' every field here is a Boolean, an enum or a Decimal.
    ''' </summary>
    Friend Function MemberwiseCopy() As Object
        Return MemberwiseClone()
    End Function
End Class
