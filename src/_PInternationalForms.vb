''' <summary>
''' The international forms of a shipment. Every form is created once with the shipment and exposed
''' read-only, so callers fill them in place; a form is written only when its flag is set.
''' </summary>
Public Class _PInternationalForms
    ''' <summary>
    ''' Each form is created at field initialisation; because the properties below are read-only,
    ''' the shipment's forms can be filled but never replaced or set to Nothing.
    ''' </summary>
    Private _COForm As New _PCOForm
    Private _InvoiceForm As New _PInvoiceForm
    Private _NaftaCOForm As New _PNaftaCOForm
    Private _SEDForm As New _PSEDForm
    Private _SoldTo As New _PSoldToContainer

    Public ReadOnly Property COForm() As _PCOForm
        Get
            Return _COForm
        End Get
    End Property
    Public ReadOnly Property InvoiceForm() As _PInvoiceForm
        Get
            Return _InvoiceForm
        End Get
    End Property
    Public ReadOnly Property NaftaCOForm() As _PNaftaCOForm
        Get
            Return _NaftaCOForm
        End Get
    End Property
    Public ReadOnly Property SEDForm() As _PSEDForm
        Get
            Return _SEDForm
        End Get
    End Property
    Public ReadOnly Property SoldToObject() As _PSoldToContainer
        Get
            Return _SoldTo
        End Get
    End Property
End Class

''' <summary>
''' Certificate of origin. The export date and exporting carrier may come from the SED form
''' instead, hence "_Shared".
''' </summary>
Public Class _PCOForm
    Private _COFormFlag As Boolean = False
    Private _CommodityContents As New _PCOCommodityContentContainer
    ''' <summary>
    ''' Never assigned anywhere, so it keeps Date's default day (1 January of year 1);
    ''' HasExportDateBeenEntered compares against it.
    ''' </summary>
    Private _ExportDatePhantom As Date
    Private _ExportDate As Date
    Private _ExportingCarrier As String = ""

    Public Property COFormFlag() As Boolean
        Get
            Return _COFormFlag
        End Get
        Set(ByVal Value As Boolean)
            _COFormFlag = Value
        End Set
    End Property
    Public ReadOnly Property CommodityContents_Required() As _PCOCommodityContentContainer
        Get
            Return _CommodityContents
        End Get
    End Property
    ''' <summary>
    ''' Same rule as _PSEDForm: not entered while the date falls on the default day.
    ''' </summary>
    Friend ReadOnly Property HasExportDateBeenEntered() As Boolean
        Get
            ' Both sides use ToShortDateString in the same culture, so only the calendar day
            ' counts: an export date of 1 January of year 1 at 15:00 still reads as not entered,
            ' while any other day reads as entered.
            Return _ExportDatePhantom.ToShortDateString() <> _ExportDate.ToShortDateString()
        End Get
    End Property
    Public Property ExportDate_Required_Shared() As Date
        Get
            Return _ExportDate
        End Get
        Set(ByVal Value As Date)
            ' No check is made on the date; any value, past or future, is stored as given.
            _ExportDate = Value
        End Set
    End Property
    Public Property ExportingCarrier_Required_Shared() As String
        Get
            Return _ExportingCarrier
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ExportingCarrier = Value.Trim()
        End Set
    End Property
End Class

''' <summary>
''' Adds the fields specific to the certificate of origin to the three description lines it
''' inherits.
''' </summary>
Public Class _PCOCommodityContentContainer
    Inherits _PCommodityDescriptionContainer
    Private _ProductMarksAndNumbers As String = ""
    Private _NumberOfPackages As Integer = 0
    Private _ProductWeightUnitOfMeasure As UPSShippingService.WeightUnitOfMeasure = UPSShippingService.WeightUnitOfMeasure.LBS
    Private _ProductWeight As Decimal = 0

    Public Property ProductMarksAndNumbers() As String
        Get
            Return _ProductMarksAndNumbers
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ProductMarksAndNumbers = Value.Trim()
        End Set
    End Property
    Public Property NumberOfPackages_Required() As Integer
        Get
            Return _NumberOfPackages
        End Get
        Set(ByVal Value As Integer)
            ' The Integer overload of Math.Max clamps below at 0: -3 packages become 0 and 4 stays
            ' 4.
            _NumberOfPackages = Math.Max(Value, 0)
        End Set
    End Property
    Public Property ProductWeightUnitOfMeasure_Required() As UPSShippingService.WeightUnitOfMeasure
        Get
            Return _ProductWeightUnitOfMeasure
        End Get
        Set(ByVal Value As UPSShippingService.WeightUnitOfMeasure)
            _ProductWeightUnitOfMeasure = Value
        End Set
    End Property
    Public Property ProductWeight_Required() As Decimal
        Get
            Return _ProductWeight
        End Get
        Set(ByVal Value As Decimal)
            ' Same clamp as the package weight; the unit is held separately in
            ' ProductWeightUnitOfMeasure_Required and starts at LBS.
            _ProductWeight = Math.Max(Value, 0)
        End Set
    End Property
End Class

''' <summary>
''' Commercial invoice. Charges of 0 are not written; negative amounts are stored as 0.
''' </summary>
Public Class _PInvoiceForm
    ''' <summary>
    ''' The member name is written as the terms of shipment; None writes nothing.
    ''' </summary>
    Public Enum TermsOfShipment
        ''' <summary>
        ''' None is the first member and the default, so no terms of shipment are written until a
        ''' caller picks one.
        ''' </summary>
        None
        CFR
        CIF
        CIP
        CPT
        DAF
        DDP
        DDU
        DEQ
        DES
        EXW
        FAS
        FCA
        FOB
    End Enum

    Private _InvoiceFormFlag As Boolean = False
    Private _CommodityContents As New _PInvoiceCommodityContentContainer
    Private _InvoiceNumber As String = ""
    ''' <summary>
    ''' Never assigned, like _ExportDatePhantom on _PCOForm, so an invoice date left at Date's
    ''' default day counts as not entered.
    ''' </summary>
    Private _InvoiceDatePhantom As Date
    Private _InvoiceDate As Date
    Private _PurchaseOrderNumber As String = ""
    Private _TermOfShipment As TermsOfShipment = TermsOfShipment.None
    Private _ReasonForExport As String = ""
    Private _Comments As String = ""
    Private _DeclarationStatement As String = ""
    ''' <summary>
    ''' The four charges start at 0, which is also what negative input becomes; 0 therefore means a
    ''' charge is not written.
    ''' </summary>
    Private _DiscountMonetaryValue As Decimal = 0
    Private _FreightChargesMonetaryValue As Decimal = 0
    Private _InsuranceChargesMonetaryValue As Decimal = 0
    Private _OtherChargesMonetaryValue As Decimal = 0
    Private _OtherChargesDescription As String = ""
    Private _MonetaryValueCurrencyCode As UPSShippingService.CurrencyCodes = UPSShippingService.CurrencyCodes.USD

    Public Property InvoiceFormFlag() As Boolean
        Get
            Return _InvoiceFormFlag
        End Get
        Set(ByVal Value As Boolean)
            _InvoiceFormFlag = Value
        End Set
    End Property
    Public ReadOnly Property CommodityContents_Required() As _PInvoiceCommodityContentContainer
        Get
            Return _CommodityContents
        End Get
    End Property
    Public Property InvoiceNumber() As String
        Get
            Return _InvoiceNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _InvoiceNumber = Value.Trim()
        End Set
    End Property
    Friend ReadOnly Property HasInvoiceDateBeenEntered() As Boolean
        Get
            ' Compares the calendar day only, in the current culture's short date format; the time
            ' of day has no effect.
            Return _InvoiceDatePhantom.ToShortDateString() <> _InvoiceDate.ToShortDateString()
        End Get
    End Property
    Public Property InvoiceDate() As Date
        Get
            Return _InvoiceDate
        End Get
        Set(ByVal Value As Date)
            _InvoiceDate = Value
        End Set
    End Property
    Public Property PurchaseOrderNumber() As String
        Get
            Return _PurchaseOrderNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _PurchaseOrderNumber = Value.Trim()
        End Set
    End Property
    Public Property TermOfShipment() As TermsOfShipment
        Get
            Return _TermOfShipment
        End Get
        Set(ByVal Value As TermsOfShipment)
            _TermOfShipment = Value
        End Set
    End Property
    ''' <summary>
    ''' Trimmed and upper-cased, for example SALE, GIFT, SAMPLE, RETURN or REPAIR.
    ''' </summary>
    Public Property ReasonForExport_Required() As String
        Get
            Return _ReasonForExport
        End Get
        Set(ByVal Value As String)
            ' For example " gift " is stored as "GIFT"; the text is not checked against any list,
            ' so other words are kept as given.
            If Not IsNothing(Value) Then _ReasonForExport = Value.Trim().ToUpper()
        End Set
    End Property
    Public Property Comments() As String
        Get
            Return _Comments
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _Comments = Value.Trim()
        End Set
    End Property
    Public Property DeclarationStatement() As String
        Get
            Return _DeclarationStatement
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _DeclarationStatement = Value.Trim()
        End Set
    End Property
    Public Property DiscountMonetaryValue() As Decimal
        Get
            Return _DiscountMonetaryValue
        End Get
        Set(ByVal Value As Decimal)
            ' Negative discount becomes 0, for example -15 is stored as 0; the same clamp applies
            ' to the other three charges.
            _DiscountMonetaryValue = Math.Max(Value, 0)
        End Set
    End Property
    Public Property FreightChargesMonetaryValue() As Decimal
        Get
            Return _FreightChargesMonetaryValue
        End Get
        Set(ByVal Value As Decimal)
            _FreightChargesMonetaryValue = Math.Max(Value, 0)
        End Set
    End Property
    Public Property InsuranceChargesMonetaryValue() As Decimal
        Get
            Return _InsuranceChargesMonetaryValue
        End Get
        Set(ByVal Value As Decimal)
            _InsuranceChargesMonetaryValue = Math.Max(Value, 0)
        End Set
    End Property
    Public Property OtherChargesMonetaryValue() As Decimal
        Get
            Return _OtherChargesMonetaryValue
        End Get
        Set(ByVal Value As Decimal)
            _OtherChargesMonetaryValue = Math.Max(Value, 0)
        End Set
    End Property
    Public Property OtherChargesDescription() As String
        Get
            Return _OtherChargesDescription
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _OtherChargesDescription = Value.Trim()
        End Set
    End Property
    ''' <summary>
    ''' The class's only currency field, so discount, freight, insurance and other charges are all
    ''' in this one currency; it starts at USD.
    ''' </summary>
    Public Property MonetaryValueCurrencyCode() As UPSShippingService.CurrencyCodes
        Get
            Return _MonetaryValueCurrencyCode
        End Get
        Set(ByVal Value As UPSShippingService.CurrencyCodes)
            _MonetaryValueCurrencyCode = Value
        End Set
    End Property
End Class

Public Class _PInvoiceCommodityContentContainer
    Inherits _PCommodityDescriptionContainer
    ''' <summary>
    ''' The member name is the unit code written into the request; OTH also sends its description.
    ''' </summary>
    Public Enum ProductQuantityUnitOfMeasures
        EA
        BOX
        CS
        CT
        DOZ
        KG
        LB
        PCS
        PR
        ''' <summary>
        ''' SET is a Visual Basic keyword, so the member needs brackets; ToString still returns
        ''' "SET" without them.
        ''' </summary>
        [SET]
        OTH
    End Enum

    ''' <summary>
    ''' Starts at 0; negative quantities set later are also stored as 0.
    ''' </summary>
    Private _ProductQuantity As Integer = 0
    Private _ProductQuantityUnitOfMeasure As ProductQuantityUnitOfMeasures = ProductQuantityUnitOfMeasures.EA
    Private _ProductQuantityUnitOfMeasureDescription As String = ""
    Private _ProductMonetaryValue As Decimal = 0
    Private _CommodityCode As String = ""
    Private _ProductPartNumber As String = ""
    Private _ProductOriginCountryCode As String = ""

    Public Property ProductQuantity_Required() As Integer
        Get
            Return _ProductQuantity
        End Get
        Set(ByVal Value As Integer)
            _ProductQuantity = Math.Max(Value, 0)
        End Set
    End Property
    Public Property ProductQuantityUnitOfMeasure_Required() As ProductQuantityUnitOfMeasures
        Get
            Return _ProductQuantityUnitOfMeasure
        End Get
        Set(ByVal Value As ProductQuantityUnitOfMeasures)
            _ProductQuantityUnitOfMeasure = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the member name: BOX gives "BOX", [SET] gives "SET" and OTH gives "OTH"; renaming a
    ''' member changes the code produced here.
    ''' </summary>
    Friend ReadOnly Property TranslateProductQuantityUnitOfMeasure() As String
        Get
            Return _ProductQuantityUnitOfMeasure.ToString()
        End Get
    End Property
    Public Property ProductQuantityUnitOfMeasureDescription() As String
        Get
            Return _ProductQuantityUnitOfMeasureDescription
        End Get
        Set(ByVal Value As String)
            ' Kept whatever unit is chosen; only its trimming is done here.
            If Not IsNothing(Value) Then _ProductQuantityUnitOfMeasureDescription = Value.Trim()
        End Set
    End Property
    Public Property ProductMonetaryValue_Required() As Decimal
        Get
            Return _ProductMonetaryValue
        End Get
        Set(ByVal Value As Decimal)
            ' For example -99.5 becomes 0; the value has no upper limit.
            _ProductMonetaryValue = Math.Max(Value, 0)
        End Set
    End Property
    Public Property CommodityCode() As String
        Get
            Return _CommodityCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _CommodityCode = Value.Trim()
        End Set
    End Property
    Public Property ProductPartNumber() As String
        Get
            Return _ProductPartNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ProductPartNumber = Value.Trim()
        End Set
    End Property
    ''' <summary>
    ''' A country name or code; names become codes through the country table.
    ''' </summary>
    Public Property ProductOriginCountryCode_Required() As String
        Get
            Return _ProductOriginCountryCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ProductOriginCountryCode = UpsShippingHelpers.ResolveCountryAlias(Value)
        End Set
    End Property
End Class

''' <summary>
''' NAFTA certificate of origin. Both blanket period dates are required.
''' </summary>
Public Class _PNaftaCOForm
    ''' <summary>
    ''' Holds the flag, the producer and the commodity contents, plus two blanket period dates
    ''' checked against one shared default.
    ''' </summary>
    Private _NaftaCOFormFlag As Boolean = False
    Private _ProducerInformation As New _PProducerData
    Private _CommodityContents As New _PNaftaCOCommodityContentContainer
    ''' <summary>
    ''' Never assigned, so it keeps Date's default day and serves as the "not entered" marker for
    ''' both the begin and the end date.
    ''' </summary>
    Private _BlanketPeriodDatePhantom As Date
    Private _BlanketPeriodBeginDate As Date
    Private _BlanketPeriodEndDate As Date

    Public Property NaftaCOFormFlag() As Boolean
        Get
            Return _NaftaCOFormFlag
        End Get
        Set(ByVal Value As Boolean)
            _NaftaCOFormFlag = Value
        End Set
    End Property
    Public ReadOnly Property ProducerInformation_Required() As _PProducerData
        Get
            Return _ProducerInformation
        End Get
    End Property
    Public ReadOnly Property CommodityContents_Required() As _PNaftaCOCommodityContentContainer
        Get
            Return _CommodityContents
        End Get
    End Property
    Public Property BlanketPeriodBeginDate_Required() As Date
        Get
            Return _BlanketPeriodBeginDate
        End Get
        Set(ByVal Value As Date)
            _BlanketPeriodBeginDate = Value
        End Set
    End Property
    Public Property BlanketPeriodEndDate_Required() As Date
        Get
            Return _BlanketPeriodEndDate
        End Get
        Set(ByVal Value As Date)
            _BlanketPeriodEndDate = Value
        End Set
    End Property
    Friend ReadOnly Property HasBlanketPeriodBeginDateBeenEntered() As Boolean
        Get
            ' A begin date on 1 January of year 1 counts as not entered, whatever its time of day;
            ' any other day counts as entered.
            Return _BlanketPeriodDatePhantom.ToShortDateString() <> _BlanketPeriodBeginDate.ToShortDateString()
        End Get
    End Property
    Friend ReadOnly Property HasBlanketPeriodEndDateBeenEntered() As Boolean
        Get
            ' Checked separately from the begin date, so one of the two can read as entered while
            ' the other does not; no order between them is checked.
            Return _BlanketPeriodDatePhantom.ToShortDateString() <> _BlanketPeriodEndDate.ToShortDateString()
        End Get
    End Property
End Class

Public Class _PNaftaCOCommodityContentContainer
    Inherits _PCommodityDescriptionContainer
    ''' <summary>
    ''' The member name is written as the net cost code.
    ''' </summary>
    Public Enum ProductNetCostCodes
        ''' <summary>
        ''' NO is the first member and therefore the default net cost code.
        ''' </summary>
        NO
        NC
    End Enum
    ''' <summary>
    ''' The member name is written as the preference criterion.
    ''' </summary>
    Public Enum ProductPreferenceCriterias
        A
        B
        C
        D
        E
        F
    End Enum
    ''' <summary>
    ''' Whether the exporter is the producer: Yes, or No with the basis of the certificate (1 to 3).
    ''' </summary>
    Public Enum ProducerInfoTypes
        ''' <summary>
        ''' The member names carry the basis number after "No"; TranslateProducerInfo depends on
        ''' that spelling.
        ''' </summary>
        Yes
        No1
        No2
        No3
    End Enum

    Private _CommodityCode As String = ""
    Private _ProductOriginCountryCode As String = ""
    Private _JointProductionIndicator As Boolean = False
    Private _ProductNetCostCode As ProductNetCostCodes = ProductNetCostCodes.NO
    ''' <summary>
    ''' One default date marks both ends of the net cost range as not entered; it is never assigned.
    ''' </summary>
    Private _DatePhantom As Date
    Private _ProductNetCostDateRangeBegin As Date
    Private _ProductNetCostDateRangeEnd As Date
    ''' <summary>
    ''' A new commodity starts with criterion A and producer info Yes.
    ''' </summary>
    Private _ProductPreferenceCriteria As ProductPreferenceCriterias = ProductPreferenceCriterias.A
    Private _ProducerInfo As ProducerInfoTypes = ProducerInfoTypes.Yes

    Public Property CommodityCode_Required() As String
        Get
            Return _CommodityCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _CommodityCode = Value.Trim()
        End Set
    End Property
    ''' <summary>
    ''' A country name or code; names become codes through the country table.
    ''' </summary>
    Public Property ProductOriginCountryCode() As String
        Get
            Return _ProductOriginCountryCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ProductOriginCountryCode = UpsShippingHelpers.ResolveCountryAlias(Value)
        End Set
    End Property
    Public Property JointProductionIndicator() As Boolean
        Get
            Return _JointProductionIndicator
        End Get
        Set(ByVal Value As Boolean)
            _JointProductionIndicator = Value
        End Set
    End Property
    Public Property ProductNetCostCode_Required() As ProductNetCostCodes
        Get
            Return _ProductNetCostCode
        End Get
        Set(ByVal Value As ProductNetCostCodes)
            _ProductNetCostCode = Value
        End Set
    End Property
    Friend ReadOnly Property HasProductNetCostDateRangeBeginBeenEntered() As Boolean
        Get
            ' Same day-only comparison as the form dates: only a range begin on 1 January of year
            ' 1 reads as not entered.
            Return _DatePhantom.ToShortDateString() <> _ProductNetCostDateRangeBegin.ToShortDateString()
        End Get
    End Property
    Friend ReadOnly Property HasProductNetCostDateRangeEndBeenEntered() As Boolean
        Get
            Return _DatePhantom.ToShortDateString() <> _ProductNetCostDateRangeEnd.ToShortDateString()
        End Get
    End Property
    Public Property ProductNetCostDateRangeBegin() As Date
        Get
            Return _ProductNetCostDateRangeBegin
        End Get
        Set(ByVal Value As Date)
            _ProductNetCostDateRangeBegin = Value
        End Set
    End Property
    Public Property ProductNetCostDateRangeEnd() As Date
        Get
            Return _ProductNetCostDateRangeEnd
        End Get
        Set(ByVal Value As Date)
            _ProductNetCostDateRangeEnd = Value
        End Set
    End Property
    Public Property ProductPreferenceCriteria_Required() As ProductPreferenceCriterias
        Get
            Return _ProductPreferenceCriteria
        End Get
        Set(ByVal Value As ProductPreferenceCriterias)
            _ProductPreferenceCriteria = Value
        End Set
    End Property
    Public Property ProducerInfo_Required() As ProducerInfoTypes
        Get
            Return _ProducerInfo
        End Get
        Set(ByVal Value As ProducerInfoTypes)
            _ProducerInfo = Value
        End Set
    End Property
    ''' <summary>
    ''' "Yes", or "No[1]" to "No[3]".
    ''' </summary>
    Friend ReadOnly Property TranslateProducerInfo() As String
        Get
            If _ProducerInfo = ProducerInfoTypes.Yes Then Return "Yes"
            ' Substring(2) drops the leading "No" from the member name, so No2 gives "2" and the
            ' result "No[2]"; a member name not starting with two letters then a number would
            ' break this.
            Return "No[" & _ProducerInfo.ToString().Substring(2) & "]"
        End Get
    End Property
End Class

''' <summary>
''' The producer on a NAFTA CO form: an option code, or with NONE a full address held in an
''' AddressDetails like _PAlternateShipFrom.
''' </summary>
Public Class _PProducerData
    ''' <summary>
    ''' NONE writes the address instead of an option; the others are written as "0" and their number.
    ''' </summary>
    Public Enum ProducerOptions
        ''' <summary>
        ''' NONE has no initializer and, as the first member, takes the value 0.
        ''' </summary>
        NONE
        AvailableToCustomsUponRequest = 1
        SameAsExporter = 2
        AttachedList = 3
        Unknown = 4
    End Enum

    Private _ProducerOption As ProducerOptions = ProducerOptions.NONE
    Private _TaxIdentificationNumber As String = ""
    ''' <summary>
    ''' Friend so that code in this assembly can read the whole address at once; the public
    ''' properties below only pass single fields through.
    ''' </summary>
    Friend _address As AddressDetails = New AddressDetails

    Public Property ProducerOption_Required() As ProducerOptions
        Get
            Return _ProducerOption
        End Get
        Set(ByVal Value As ProducerOptions)
            _ProducerOption = Value
        End Set
    End Property
    Friend ReadOnly Property TranslateProducerOption() As String
        Get
            ' Prefixes "0" to the numeric value: SameAsExporter gives "02" and Unknown gives "04";
            ' NONE would give "00".
            Return "0" & CStr(CInt(_ProducerOption))
        End Get
    End Property
    Public Property TaxIdentificationNumber() As String
        Get
            Return _TaxIdentificationNumber
        End Get
        Set(ByVal Value As String)
            ' Upper-cased and then trimmed, so " ab12 " is stored as "AB12".
            If Not IsNothing(Value) Then _TaxIdentificationNumber = Value.ToUpper().Trim()
        End Set
    End Property
    Public Property CompanyOrName() As String
        Get
            Return _address.CompanyOrName
        End Get
        Set(ByVal Value As String)
            ' Unlike the other setters in these forms, the address setters pass the value on
            ' untouched, neither trimmed nor converted.
            If Not IsNothing(Value) Then _address.CompanyOrName = Value
        End Set
    End Property
    Public Property StreetAddress() As String
        Get
            Return _address.StreetAddress
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.StreetAddress = Value
        End Set
    End Property
    Public Property RoomFloorOrSuite() As String
        Get
            Return _address.RoomFloorOrSuite
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.RoomFloorOrSuite = Value
        End Set
    End Property
    Public Property Department() As String
        Get
            Return _address.Department
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.Department = Value
        End Set
    End Property
    Public Property City() As String
        Get
            Return _address.City
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.City = Value
        End Set
    End Property
    Public Property StateProvinceCode() As String
        Get
            Return _address.StateProvinceCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.StateProvinceCode = Value
        End Set
    End Property
    Public Property PostalCode() As String
        Get
            Return _address.PostalCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.PostalCode = Value
        End Set
    End Property
    Public Property CountryCode() As String
        Get
            Return _address.CountryCode
        End Get
        Set(ByVal Value As String)
            ' Stored as given, without the country-name lookup that the commodity origin country
            ' setters apply.
            If Not IsNothing(Value) Then _address.CountryCode = Value
        End Set
    End Property
End Class

''' <summary>
''' The three description lines shared by the commodity contents of every form; the first is
''' required, the others are written only when filled in.
''' </summary>
Public MustInherit Class _PCommodityDescriptionContainer
    ''' <summary>
    ''' All three lines start at ""; a subclass reads them only through the properties below.
    ''' </summary>
    Private _DescriptionField1 As String = ""
    Private _DescriptionField2 As String = ""
    Private _DescriptionField3 As String = ""

    Public Property DescriptionField1_Required() As String
        Get
            Return _DescriptionField1
        End Get
        Set(ByVal Value As String)
            ' Trimmed like the other two lines; Nothing is ignored and keeps the earlier text.
            If Not IsNothing(Value) Then _DescriptionField1 = Value.Trim()
        End Set
    End Property
    Public Property DescriptionField2() As String
        Get
            Return _DescriptionField2
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _DescriptionField2 = Value.Trim()
        End Set
    End Property
    Public Property DescriptionField3() As String
        Get
            Return _DescriptionField3
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _DescriptionField3 = Value.Trim()
        End Set
    End Property
End Class
