' Holds cash-on-delivery settings for a shipment: an on/off flag, amount, currency and fund type,
' with defaults of off, 0, the USD currency member and Cash.
Option Strict On
Option Explicit On
Public Class _PShipmentCODContainer
    ''' <summary>
    ''' Explicit values Cash = 1 and Check = 9, so CInt of a member gives these numbers rather than
    ''' 0 and 1.
    ''' </summary>
    Public Enum CODFundTypes
        Cash = 1
        Check = 9
    End Enum

    Private _CODMonetaryValue As Decimal = 0
    Private _CODFundType As CODFundTypes = CODFundTypes.Cash
    ''CONTAINS INDICATOR VALUE RELEVANT TO CASH ON DELIVERY
    Private _CODFlag As Boolean = False
    Private _CODCurrencyCode As UPSShippingService.CurrencyCodes = UPSShippingService.CurrencyCodes.USD

    Public Sub New()
        MyBase.New()
    End Sub
    ''SPECIFIES THE CURRENCY CODE USED IN CASH ON DELIVERY
    Public Property CODCurrencyCode() As UPSShippingService.CurrencyCodes
        Get
            Return _CODCurrencyCode
        End Get
        Set(ByVal Value As UPSShippingService.CurrencyCodes)
            If IsNothing(Value) Then Exit Property
            _CODCurrencyCode = Value
        End Set
    End Property
    Public Property CODFundType() As CODFundTypes
        Get
            Return _CODFundType

        End Get
        Set(ByVal Value As CODFundTypes)
            If IsNothing(Value) Then Exit Property
            _CODFundType = Value
        End Set
    End Property
    Public Property CODOptionFlag() As Boolean
        Get
            Return _CODFlag
        End Get
        Set(ByVal Value As Boolean)
            If IsNothing(Value) Then Exit Property
            _CODFlag = Value
        End Set
    End Property
    Public Property CODMonetaryValue() As Decimal
        Get
            Return _CODMonetaryValue
        End Get
        Set(ByVal Value As Decimal)
            ' Negative amounts are stored as 0 and zero is kept; unlike the invoice line value, no
            ' rounding is done, so 12.345 is stored as 12.345 and -5 as 0.
            If IsNothing(Value) OrElse Value < 0 Then
                _CODMonetaryValue = 0
            Else
                _CODMonetaryValue = Value
            End If

        End Set
    End Property
End Class
