' Bundles shipment-level service options: a Saturday delivery flag plus three nested containers
' for QV e-mail notification, on-call air and COD. Each container is created with this object and
' reached only through a read-only property, so callers fill it in place.
Option Strict On
Option Explicit On
Public Class _PShipmentServiceOptionsContainer
    Private _SaturdayDeliveryFlag As Boolean = False
    Private _QVEmailNotification As New _PQVEmailNotificationContainer
    Private _OnCallAir As New _POnCallAirContainer
    Private _ShipmentCOD As New _PShipmentCODContainer

    Public Sub New()
        MyBase.New()
    End Sub
    Public ReadOnly Property ShipmentCOD_EUOringsOnly() As _PShipmentCODContainer
        Get
            Return _ShipmentCOD
        End Get
    End Property
    Public ReadOnly Property OnCallAirInformation() As _POnCallAirContainer
        Get
            Return _OnCallAir
        End Get
    End Property
    Public ReadOnly Property QVEmailNotificationInformation() As _PQVEmailNotificationContainer
        Get
            Return _QVEmailNotification
        End Get
    End Property
    Public Property SaturdayDeliveryFlag() As Boolean
        Get
            Return _SaturdayDeliveryFlag
        End Get
        Set(ByVal Value As Boolean)
            If IsNothing(Value) Then Exit Property
            _SaturdayDeliveryFlag = Value
        End Set
    End Property
End Class
