''' <summary>
''' Holds a documents-only flag and a shipment description, which default to False and an empty
''' string. The description setter trims its input and ignores Nothing, so an earlier value survives
''' when Nothing is assigned.
''' </summary>
Public Class _PInternationalAttributesData
    Private m_bDocumentsOnlyFlag As Boolean

    Public Property DocumentsOnlyFlag() As Boolean
        Get
            Return m_bDocumentsOnlyFlag
        End Get
        Set(ByVal Value As Boolean)
            If IsNothing(Value) Then Exit Property Else m_bDocumentsOnlyFlag = Value

        End Set
    End Property

    Private m_strShipmentDescription As String

    Public Property ShipmentDescription() As String
        Get
            Return m_strShipmentDescription
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property Else m_strShipmentDescription = Value.Trim

        End Set

    End Property
    Public Sub New()
        m_strShipmentDescription = ""
        m_bDocumentsOnlyFlag = False
    End Sub

End Class
