''' <summary>
''' Result of a void request. Fields are Friend so the processor fills them, while the public side
''' is read-only. Defaults are "", False and an empty array, as in ShipmentResponse.
''' </summary>
Public Class VoidResponse
    Friend _Error As String = ""
    Friend _ErrorCode As String = ""
    Friend _TransactionSuccess As Boolean = False
    Friend _StatusCode As String = ""
    Friend _StatusDescription As String = ""
    Friend _VoidPackageResult() As VoidPackageResult = {}
    Private _SOAPRequest As String = ""
    Private _SOAPResponse As String = ""

    Public Function GetTransactionStatusDataTable() As DataTable
        Return UpsShippingHelpers.VoidTransactionStatusTable(Me)
    End Function
    Public Function GetPackageResultDataTable() As DataTable
        Return UpsShippingHelpers.BuildVoidTable(_VoidPackageResult)
    End Function

    ''' <summary>
    ''' The request text sent and the reply received, like RequestXMLDoc and ResponseXMLDoc on
    ''' ShipmentResponse.
    ''' </summary>
    Public Property SOAPRequest() As String
        Get
            Return _SOAPRequest
        End Get
        Friend Set(ByVal Value As String)
            _SOAPRequest = Value
        End Set
    End Property
    Public Property SOAPResponse() As String
        Get
            Return _SOAPResponse
        End Get
        Friend Set(ByVal Value As String)
            _SOAPResponse = Value
        End Set
    End Property
    Public ReadOnly Property TransactionErrorCode() As String
        Get
            Return _ErrorCode
        End Get
    End Property
    Public ReadOnly Property TransactionErrorMessage() As String
        Get
            Return _Error
        End Get
    End Property
    Public ReadOnly Property TransactionSuccessful() As Boolean
        Get
            Return _TransactionSuccess
        End Get
    End Property
    Public ReadOnly Property StatusCode() As String
        Get
            Return _StatusCode
        End Get
    End Property
    Public ReadOnly Property StatusDescription() As String
        Get
            Return _StatusDescription
        End Get
    End Property
    Public ReadOnly Property VoidPackageResults() As VoidPackageResult()
        Get
            Return _VoidPackageResult
        End Get
    End Property
End Class

''' <summary>
''' The void status of one package, filled by the processor.
''' </summary>
Public Class VoidPackageResult
    Friend _TrackingNumber As String = ""
    Friend _StatusCode As String = ""
    Friend _StatusDescription As String = ""

    Public ReadOnly Property TrackingNumber() As String
        Get
            Return _TrackingNumber
        End Get
    End Property
    Public ReadOnly Property StatusCode() As String
        Get
            Return _StatusCode
        End Get
    End Property
    Public ReadOnly Property StatusDescription() As String
        Get
            Return _StatusDescription
        End Get
    End Property
End Class
