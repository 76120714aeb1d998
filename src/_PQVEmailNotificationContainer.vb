''' <summary>
''' Quantum View e-mail notification for the shipment. Off by default; like
''' _PReceiverReturnNotificationContainer, single addresses pass through ExtractEmail, the list is
''' only trimmed and the subject is kept as given.
''' </summary>
Public Class _PQVEmailNotificationContainer
    ''' <summary>
    ''' The number is written into the request as the notification code.
    ''' </summary>
    Public Enum QVNotificationCodes
        ReturnNotification = 2
        InTransitNotification = 5
        ShipNotification = 6
        ExceptionNotification = 7
        DeliveryNotification = 8
    End Enum
    ''' <summary>
    ''' None sends no subject code; the others are written as "0" and their number.
    ''' </summary>
    Public Enum QVSubjectCodes
        ''' <summary>
        ''' None takes the implicit value 0, so TranslateEmailSubjectCode would give "00" for it.
        ''' Callers must check for None themselves before writing a subject code.
        ''' </summary>
        None
        ShipmentReferenceNumber1 = 1
        ShipmentReferenceNumber2 = 2
        PackageReferenceNumber1 = 3
        PackageReferenceNumber2 = 4
        SubjectText = 8
    End Enum

    Private _QVEmailNotificationFlag As Boolean = False
    ''' <summary>
    ''' The notification code defaults to ShipNotification, and it keeps that value even while the
    ''' flag is off.
    ''' </summary>
    Private _QVNotificationCode As QVNotificationCodes = QVNotificationCodes.ShipNotification
    Private _EmailAddresses As String = ""
    Private _UndeliverableEmailAddress As String = ""
    Private _EmailFromAddress As String = ""
    Private _EmailFromName As String = ""
    Private _EmailMemo As String = ""
    Private _EmailSubject As String = ""
    Private _EmailSubjectCode As QVSubjectCodes = QVSubjectCodes.None

    Public Property QVEmailNotificationFlag() As Boolean
        Get
            Return _QVEmailNotificationFlag
        End Get
        Set(ByVal Value As Boolean)
            _QVEmailNotificationFlag = Value
        End Set
    End Property
    Public Property QVNotificationCode() As QVNotificationCodes
        Get
            Return _QVNotificationCode
        End Get
        Set(ByVal Value As QVNotificationCodes)
            _QVNotificationCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Several addresses separated by ";".
    ''' </summary>
    Public Property EmailAddresses_Required() As String
        Get
            Return _EmailAddresses
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _EmailAddresses = Value.Trim()
        End Set
    End Property
    Public Property UndeliverableEmailAddress() As String
        Get
            Return _UndeliverableEmailAddress
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed first and then handed to ShippingUtilities.ExtractEmail.
            ' Whatever that call returns is stored. A Nothing value keeps the previous address.
            If Not IsNothing(Value) Then _UndeliverableEmailAddress = ShippingUtilities.ExtractEmail(Value.Trim())
        End Set
    End Property
    Public Property EmailFromAddress() As String
        Get
            Return _EmailFromAddress
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _EmailFromAddress = ShippingUtilities.ExtractEmail(Value.Trim())
        End Set
    End Property
    Public Property EmailFromName() As String
        Get
            Return _EmailFromName
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _EmailFromName = Value.Trim()
        End Set
    End Property
    Public Property EmailMemo() As String
        Get
            Return _EmailMemo
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _EmailMemo = Value.Trim()
        End Set
    End Property
    Public Property EmailSubject() As String
        Get
            Return _EmailSubject
        End Get
        Set(ByVal Value As String)
            ' The subject is neither trimmed nor filtered, so leading and trailing spaces reach
            ' the request unchanged.
            If Not IsNothing(Value) Then _EmailSubject = Value
        End Set
    End Property
    Public Property EmailSubjectCode() As QVSubjectCodes
        Get
            Return _EmailSubjectCode
        End Get
        Set(ByVal Value As QVSubjectCodes)
            _EmailSubjectCode = Value
        End Set
    End Property
    Friend ReadOnly Property TranslateEmailSubjectCode() As String
        Get
            ' The enum's number is prefixed with "0". SubjectText (8) gives "08", and
            ' PackageReferenceNumber1 (3) gives "03". Every named code is below 10, so the result
            ' always has two characters.
            Return "0" & CStr(CInt(_EmailSubjectCode))
        End Get
    End Property
End Class
