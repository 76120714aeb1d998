''' <summary>
''' The commodity on an SED form. Unit X needs no Schedule B quantity; every other unit does.
''' </summary>
Public Class _PSEDCommodityContentContainer
    Inherits _PCommodityDescriptionContainer
    ''' <summary>
    ''' The member name is written as the Schedule B unit code.
    ''' </summary>
    Public Enum ScheduleBUnitOfMeasures
        X
        NO
        DOZ
        DPR
        GR
        KG
        L
        M
        M2
        M3
        PRS
        T
        BBL
        CTN
    End Enum
    ''' <summary>
    ''' Domestic goods are written as "D", foreign goods as "F".
    ''' </summary>
    Public Enum ExportTypes
        Domestic
        Foreign
    End Enum

    Private _ProductWeightUnitOfMeasure As UPSShippingService.WeightUnitOfMeasure = UPSShippingService.WeightUnitOfMeasure.LBS
    Private _ProductWeight As Decimal = 0
    Private _VehicleID As String = ""
    Private _ScheduleBNumber As String = ""
    Private _ScheduleBUnitOfMeasure As ScheduleBUnitOfMeasures = ScheduleBUnitOfMeasures.X
    Private _ScheduleBQuantity As Integer = 0
    Private _ExportType As ExportTypes = ExportTypes.Domestic
    Private _ProductTotalValue As Decimal = 0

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
            _ProductWeight = Math.Max(Value, 0)
        End Set
    End Property
    Public Property VehicleID() As String
        Get
            Return _VehicleID
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _VehicleID = Value.Trim().ToUpper()
        End Set
    End Property
    Public Property ScheduleBNumber_Required() As String
        Get
            Return _ScheduleBNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ScheduleBNumber = Value.Trim()
        End Set
    End Property
    Public Property ScheduleBUnitOfMeasure_Required() As ScheduleBUnitOfMeasures
        Get
            Return _ScheduleBUnitOfMeasure
        End Get
        Set(ByVal Value As ScheduleBUnitOfMeasures)
            _ScheduleBUnitOfMeasure = Value
        End Set
    End Property
    Public Property ScheduleBQuantity() As Integer
        Get
            Return _ScheduleBQuantity
        End Get
        Set(ByVal Value As Integer)
            _ScheduleBQuantity = Math.Max(Value, 0)
        End Set
    End Property
    Public Property ExportType_Required() As ExportTypes
        Get
            Return _ExportType
        End Get
        Set(ByVal Value As ExportTypes)
            _ExportType = Value
        End Set
    End Property
    Friend ReadOnly Property TranslateExportType() As String
        Get
            Return _ExportType.ToString().Substring(0, 1)
        End Get
    End Property
    Public Property ProductTotalValue_Required() As Decimal
        Get
            Return _ProductTotalValue
        End Get
        Set(ByVal Value As Decimal)
            _ProductTotalValue = Math.Max(Value, 0)
        End Set
    End Property
End Class

''' <summary>
''' An optional intermediate consignee on the SED form: the ultimate consignee's address members
''' and a flag that says whether it is written.
''' </summary>
Public Class _PIntermediateConsigneeData
    Inherits _PUltimateConsigneeData
    Private _IntermediateConsigneeFlag As Boolean = False

    Public Property IntermediateConsigneeFlag() As Boolean
        Get
            Return _IntermediateConsigneeFlag
        End Get
        Set(ByVal Value As Boolean)
            _IntermediateConsigneeFlag = Value
        End Set
    End Property
End Class

''' <summary>
''' An optional forwarding agent on the SED form: the ultimate consignee's address members, a tax
''' identification number and a flag that says whether it is written.
''' </summary>
Public Class _PForwardingAgentData
    Inherits _PUltimateConsigneeData
    Private _ForwardingAgentFlag As Boolean = False
    Private _TaxIdentificationNumber As String = ""

    Public Property ForwardingAgentFlag() As Boolean
        Get
            Return _ForwardingAgentFlag
        End Get
        Set(ByVal Value As Boolean)
            _ForwardingAgentFlag = Value
        End Set
    End Property
    Public Property TaxIdentificationNumber_Required() As String
        Get
            Return _TaxIdentificationNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _TaxIdentificationNumber = Value.ToUpper().Trim()
        End Set
    End Property
End Class
