Option Strict On
Option Explicit On
Imports System.IO
Imports System.Data
''' <summary>
''' Result of a shipment request. Fields are Friend so code in the assembly fills them, while the
''' public side is read-only. Defaults are "", 0 and empty arrays, so an unfilled response reads as
''' empty rather than Nothing.
''' </summary>
Public Class ShipmentResponse
    Friend _transactionErrorMessage As String = ""
    ''SPECIFIES WHETHER THE TRANSACTION CARRIED OUT BY THE HOST WAS SUCCESSFUL
    Friend _transactionSuccessful As Boolean = False

#Region "SHIPMENT RESPONSE DATA"
    ''' <summary>
    ''' Amounts and their currency codes are stored separately. An amount stays 0 with a "" currency
    ''' until it is filled, so check TransactionSuccessful before relying on them.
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
    ''REPRESENTS THE PACKAGE DATA RETURNED BY UPS SERVER INSTITUTIONS
    Friend _packageResults() As PackageResult = {}

#Region "HIGH VALUE REPORTING"
    ''HIGH VALUE REPORTING RELATED DATA
    Friend _highValueReportFormat As String = ""
    Friend _highValueReportData As String = ""
#End Region

#Region "COD TURN IN SHEET RELATED DATA"
    Friend _codTurnInPageFormat As String = ""
    Friend _codTurnInPageData As String = ""
#End Region

#Region "INTNL FORM DATAS"
    Friend _internationalDocumentFormat As String = ""
    Friend _internationalDocumentData() As Byte = {}
#End Region

#End Region

    Public Sub New()
        MyBase.New()
    End Sub
    Public Function GetPackageResultDataTable() As DataTable

        ' The tables are built from the field values current at call time, so call these only
        ' after the response has been filled.
        Return UpsShippingHelpers.BuildPackageResultTable(_packageResults)

    End Function
    Public Function GetTransactionStatusDataTable() As DataTable

        Return UpsShippingHelpers.ShipmentTransactionStatusTable(Me)

    End Function
    Public Function GetShipmentResponseDataTable() As DataTable

        Return UpsShippingHelpers.BuildShipmentResponseTable(Me)

    End Function
    Friend _pickupRequestNumber As String = ""
    Public ReadOnly Property PickupRequestNumber() As String
        Get
            Return _pickupRequestNumber
        End Get
    End Property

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

    ''' <summary>
    ''' Returns False without touching the disk when the transaction failed, the path is Nothing or
    ''' blank after trimming, or there are no document bytes.
    ''' </summary>
    Public Overloads Function InternationalDocumentDataSaveToFile(ByVal FullPathAndFileName As String) As Boolean
        If _transactionSuccessful = False Then Return False
        If IsNothing(FullPathAndFileName) = True OrElse _internationalDocumentData.Length = 0 Then Return False
        FullPathAndFileName = FullPathAndFileName.Trim
        If FullPathAndFileName = "" Then Return False

        Return Me.SaveDataToFileBinary(FullPathAndFileName, _internationalDocumentData)
    End Function
    ''' <summary>
    ''' FileMode.Create overwrites an existing file. Any exception, such as a bad path or denied
    ''' access, is turned into False.
    ''' </summary>
    Private Function SaveDataToFileBinary(ByVal TargetFile As String, ByVal ByteArray() As Byte) As Boolean
        Dim FS As FileStream = Nothing
        Try
            FS = New FileStream(TargetFile, FileMode.Create)
            FS.Write(ByteArray, 0, ByteArray.Length)
            FS.Close()
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' Releases the file when Write throws; a second Close after success does nothing.
            If FS IsNot Nothing Then FS.Close()
        End Try
    End Function
    Friend _internationalShippingNotice As String = ""
    Public ReadOnly Property InternationalShippingNotice() As String
        Get
            Return _internationalShippingNotice
        End Get
    End Property

    Public ReadOnly Property CODTurnInPageData_EUOnly() As String
        Get
            Return _codTurnInPageData
        End Get
    End Property
    Public ReadOnly Property CODTurnInPageFormat_EUOnly() As String
        Get
            Return _codTurnInPageFormat
        End Get
    End Property
    Public ReadOnly Property InternationalDocumentData() As Byte()
        Get
            ' Returns the internal array itself, so a caller that changes its bytes also changes
            ' what InternationalDocumentDataSaveToFile writes.
            Return _internationalDocumentData
        End Get
    End Property
    Public ReadOnly Property InternationalDocumentFormat() As String
        Get
            Return _internationalDocumentFormat
        End Get
    End Property

    Public ReadOnly Property PackageResults() As PackageResult()
        Get
            ' Returns the internal array itself; an unfilled response yields a zero-length array,
            ' not Nothing.
            Return _packageResults
        End Get
    End Property
    Public ReadOnly Property HighValueReportData() As String
        Get
            Return _highValueReportData
        End Get
    End Property
    Public ReadOnly Property HighValueReportFormat() As String
        Get
            Return _highValueReportFormat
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
