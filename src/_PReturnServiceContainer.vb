' Groups the return-service settings of a shipment: whether return service is on, which return
' code applies, which reference field to bar code, and two nested containers for electronic return
' label delivery and receiver notification. The nested containers are created with this object and
' exposed read-only, so callers fill them in place.
Option Strict On
Option Explicit On
Public Class _PReturnServiceContainer
    ''' <summary>
    ''' Values are set explicitly and do not follow declaration order, so use CInt of a member
    ''' rather than its position; ElectronicReturnLabel, value 8, is the default.
    ''' </summary>
    Public Enum ReturnServiceCodes
        PrintAndMail = 2
        ElectronicReturnLabel = 8
        ReturnService1 = 3
        ReturnService3 = 5
        PrintReturnLabel = 9
    End Enum
    ''' <summary>
    ''' None is the first member with no explicit value, so it is 0 and the default; the other
    ''' members follow as 1 to 4.
    ''' </summary>
    Public Enum ReferenceFields
        None
        ShipmentReferenceField1
        ShipmentReferenceField2
        PackageReferenceField1
        PackageReferenceField2
    End Enum
    Private _ReturnServiceFlag As Boolean = False
    Private _ReturnServiceCodeValue As ReturnServiceCodes = ReturnServiceCodes.ElectronicReturnLabel
    Private _ElectronicReturnLabelInformationSet As New _PElectronicReturnLabelDelivery
    Private _ReceiverReturnNotificationSet As New _PReceiverReturnNotificationContainer
    Private _ReferenceValueToBarCodeValue As ReferenceFields = ReferenceFields.None

    Public Sub New()
        MyBase.New()
    End Sub
    Public ReadOnly Property ReceiverReturnNotification() As _PReceiverReturnNotificationContainer
        Get
            Return _ReceiverReturnNotificationSet
        End Get
    End Property
    ''SPECIFIES WHETHER A REFERENCE VALUE IS TO BE BAR CODED ON A PRINTED RETURN LABEL
    Public Property ReferenceValueToBarCode() As ReferenceFields
        Get
            Return _ReferenceValueToBarCodeValue
        End Get
        Set(ByVal Value As ReferenceFields)
            If IsNothing(Value) Then Exit Property
            _ReferenceValueToBarCodeValue = Value
        End Set
    End Property
    Public ReadOnly Property ElectronicReturnLabelInformation() As _PElectronicReturnLabelDelivery
        Get
            Return _ElectronicReturnLabelInformationSet
        End Get
    End Property
    Public Property ReturnServiceCode() As ReturnServiceCodes
        Get
            Return _ReturnServiceCodeValue
        End Get
        Set(ByVal Value As ReturnServiceCodes)
            If IsNothing(Value) Then Exit Property
            _ReturnServiceCodeValue = Value
        End Set
    End Property
    Public Property ReturnServiceFlag() As Boolean
        Get
            Return _ReturnServiceFlag
        End Get
        Set(ByVal Value As Boolean)
            If IsNothing(Value) Then Exit Property
            _ReturnServiceFlag = Value
        End Set
    End Property
End Class
