Option Strict On
Option Explicit On
Imports System.Data
''' <summary>
''' Result of the confirm step. It has the same charge, weight and identifier fields as
''' ShipmentResponse but no package results or documents.
''' </summary>
Public Class ShipConfirmResponse
    ''CONTAINS STATUS INFORMATION REGARDING THE CONDITION OF A TRANSACTION PERFORMED BY A TRANSACTION ISSUER
    Friend _transactionErrorMessage As String = ""
    ''SPECIFIES WHETHER THE TRANSACTION CARRIED OUT BY THE HOST WAS SUCCESSFUL
    Friend _transactionSuccessful As Boolean = False
#Region "SHIP CONFIRM RESPONSE DATA"
    ''' <summary>
    ''' Amounts stay 0 and currency codes "" until filled, so read them only when
    ''' TransactionSuccessful is True.
    ''' </summary>
    Friend _transportationCharge As Decimal = 0
    Friend _transportationChargeCurrency As String = ""
    Friend _serviceOptionCharge As Decimal = 0
    Friend _serviceOptionChargeCurrency As String = ""
    Friend _totalShipmentCharge As Decimal = 0
    Friend _totalShipmentChargeCurrency As String = ""
    ''ILLUSTRATES THE WEIGHT FACTOR USED IN REACHING THE TOTAL CHARGE FOR THE SHIPMENT
    Friend _billingWeight As Decimal = 0
    Friend _billingWeightUnit As String = ""

    Friend _negotiatedRatesCurrency As String = ""
    Friend _negotiatedRatesCharge As Decimal = 0

    ''THIS IDENTIFICATION NUMBER IS THE NUMERIC AND/OR ALPHABETICAL THAT DEFINES THE SPECIFIC SHIPMENT TRANSACTION ISSUED TO THE UPS SYSTEM
    ''THIS NUMBER WILL ALSO BE UNIQUE FROM ALL OTHER ID NUMBERS RELATING TO DIFFERENT OR OTHER SHIPMENTS
    Friend _shipmentIdentificationNumber As String = ""
    ''' <summary>
    ''' Response notes and the confirmation flag have no property in this class and are readable
    ''' only from code in the assembly.
    ''' </summary>
    Friend _responseNotes As String = ""
    Friend _confirmationFlag As Boolean = False

#End Region
    Public Sub New()
        MyBase.New()
    End Sub
    Public Function GetTransactionStatusDataTable() As DataTable

        ' The table reflects the field values at call time, so build it after the response has
        ' been filled.
        Return UpsShippingHelpers.ShipConfirmTransactionStatusTable(Me)

    End Function
    Public Function GetShipConfirmationResponseDataTable() As DataTable

        Return UpsShippingHelpers.BuildShipConfirmResponseTable(Me)

    End Function

    ''THIS PROPERTY CONTAINS THE ERROR CODE RELATING TO A TRANSACTION WHICH WAS NOT SUCCESSFUL.  THIS PROPERTY
    ''IS RELEVANT TO A HOST TRANSACTION ISSUER ONLY WHEN THE TRANSACTIONSUCCESSFUL PROPERTY CONTAINS FALSE
    Public ReadOnly Property TransactionErrorCode() As String
        Get
            Return _transactionErrorCode
        End Get
    End Property

    Friend _transactionErrorCode As String = ""
    Friend _responseXmlDoc As String = ""
    Public ReadOnly Property ResponseXMLDoc() As String
        Get
            Return _responseXmlDoc
        End Get
    End Property
    ''CONTAINS A COPY OF THE XML DOC SENT OUT BY THE HOST OR TRANSACTION ISSUER
    Friend _requestXmlDoc As String = ""
    Public ReadOnly Property RequestXMLDoc() As String
        Get
            Return _requestXmlDoc
        End Get
    End Property


    Public ReadOnly Property NegotiatedRatesShipmentChargeCurrencyCode() As String
        Get
            Return _negotiatedRatesCurrency
        End Get
    End Property
    Public ReadOnly Property NegotiatedRatesShipmentCharge() As Decimal
        Get
            Return _negotiatedRatesCharge
        End Get
    End Property
    ''THIS IDENTIFICATION NUMBER IS THE NUMERIC AND/OR ALPHABETICAL THAT DEFINES THE SPECIFIC SHIPMENT TRANSACTION ISSUED TO THE UPS SYSTEM
    ''THIS NUMBER WILL ALSO BE UNIQUE FROM ALL OTHER ID NUMBERS RELATING TO DIFFERENT OR OTHER SHIPMENTS
    Public ReadOnly Property ShipmentIdentificationNumber() As String
        Get
            Return _shipmentIdentificationNumber
        End Get
    End Property

    Public ReadOnly Property BillingWeightUnitOfMeasure() As String
        Get
            Return _billingWeightUnit
        End Get
    End Property
    Public ReadOnly Property BillingWeight() As Decimal
        Get
            Return _billingWeight
        End Get
    End Property

    Public ReadOnly Property TotalShipmentChargeCurrencyCode() As String
        Get
            Return _totalShipmentChargeCurrency
        End Get
    End Property
    Public ReadOnly Property TotalShipmentCharge() As Decimal
        Get
            Return _totalShipmentCharge
        End Get
    End Property

    Public ReadOnly Property ServiceOptionChargeCurrencyCode() As String
        Get
            Return _serviceOptionChargeCurrency
        End Get
    End Property
    Public ReadOnly Property ServiceOptionCharge() As Decimal
        Get
            Return _serviceOptionCharge
        End Get
    End Property


    Public ReadOnly Property TransportationChargeCurrencyCode() As String
        Get
            Return _transportationChargeCurrency
        End Get
    End Property

    Public ReadOnly Property TransportationCharge() As Decimal
        Get
            Return _transportationCharge
        End Get
    End Property
    ''SPECIFIES WHETHER THE TRANSACTION CARRIED OUT BY THE HOST WAS SUCCESSFUL
    Public ReadOnly Property TransactionSuccessful() As Boolean
        Get
            Return _transactionSuccessful
        End Get
    End Property
    ''CONTAINS STATUS INFORMATION REGARDING THE CONDITION OF A TRANSACTION PERFORMED BY A TRANSACTION ISSUER
    Public ReadOnly Property TransactionErrorMessage() As String
        Get
            Return _transactionErrorMessage
        End Get
    End Property
End Class
