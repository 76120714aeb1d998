''' <summary>
''' Who pays the shipment: transportation charges always, duties and taxes only when an option is
''' chosen. The nested containers are created once and exposed read-only.
''' </summary>
Public Class _PPaymentContainer
    Private _TransportationPayment As New _TransportationPaymentContainer
    Private _DutiesAndTaxesPayment As New _DutyTaxesPaymentContainer
    Private _SplitDutyVATFlag As Boolean = False

    Public ReadOnly Property TransportationPaymentInformation_Required() As _TransportationPaymentContainer
        Get
            Return _TransportationPayment
        End Get
    End Property
    Public ReadOnly Property DutiesAndTaxesPaymentInformation() As _DutyTaxesPaymentContainer
        Get
            Return _DutiesAndTaxesPayment
        End Get
    End Property
    Public Property SplitDutyVATFlag() As Boolean
        Get
            Return _SplitDutyVATFlag
        End Get
        Set(ByVal Value As Boolean)
            _SplitDutyVATFlag = Value
        End Set
    End Property
End Class

''' <summary>
''' None is the default, so no duties and taxes charge is written until a payer is chosen. Only
''' the container of the chosen option is read.
''' </summary>
Public Class _DutyTaxesPaymentContainer
    Public Enum DutiesAndTaxesPaymentOptions
        None
        Prepaid
        BillReceiver
        BillThirdPartyConsignee
    End Enum

    Private _DutiesAndTaxesPaymentOption As DutiesAndTaxesPaymentOptions = DutiesAndTaxesPaymentOptions.None
    Private _PrepaidContainer As New _PPrePaidContainer
    Private _BillReceiverContainer As New _PBillReceiverContainer
    Private _ThirdPartyConsigneeData As New _PBillThirdPartyData

    Public Property DutiesAndTaxesPaymentOption() As DutiesAndTaxesPaymentOptions
        Get
            Return _DutiesAndTaxesPaymentOption
        End Get
        Set(ByVal Value As DutiesAndTaxesPaymentOptions)
            _DutiesAndTaxesPaymentOption = Value
        End Set
    End Property
    Public ReadOnly Property PrepaidBillingInformation() As _PPrePaidContainer
        Get
            Return _PrepaidContainer
        End Get
    End Property
    Public ReadOnly Property BillReceiverBillingInformation() As _PBillReceiverContainer
        Get
            Return _BillReceiverContainer
        End Get
    End Property
    Public ReadOnly Property ThirdPartyConsigneeBillingInformation() As _PBillThirdPartyData
        Get
            Return _ThirdPartyConsigneeData
        End Get
    End Property
End Class

''' <summary>
''' A prepaid charge goes to the shipper's account by default, or to the card held here.
''' </summary>
Public Class _PPrePaidContainer
    Public Enum PrePaidBillingOptions
        BillShippersUPSAccountNumber
        BillCreditCard
    End Enum

    Private _PrePaidBillingOption As PrePaidBillingOptions = PrePaidBillingOptions.BillShippersUPSAccountNumber
    Private _CreditCard As New _PCreditCardContainer

    Public Property PrePaidBillingOption() As PrePaidBillingOptions
        Get
            Return _PrePaidBillingOption
        End Get
        Set(ByVal Value As PrePaidBillingOptions)
            _PrePaidBillingOption = Value
        End Set
    End Property
    Public ReadOnly Property BillShipperCreditCard() As _PCreditCardContainer
        Get
            Return _CreditCard
        End Get
    End Property
End Class
