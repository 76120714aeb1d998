''' <summary>
''' On-call air pickup. Off by default; text is trimmed, the phone number keeps digits only.
''' </summary>
Public Class _POnCallAirContainer
    Private _OnCallAirFlag As Boolean = False
    Private _PickUpDatePhantom As Date
    Private _PickUpDate As Date
    ''' <summary>
    ''' Each text field starts as "" and every setter ignores Nothing, so these getters never return
    ''' Nothing.
    ''' </summary>
    Private _EarliestTimeReady As String = ""
    Private _LatestTimeReady As String = ""
    Private _PickUpSuiteRoom As String = ""
    Private _PickUpFloor As String = ""
    Private _PickUpLocation As String = ""
    Private _ContactName As String = ""
    Private _ContactPhoneNumber As String = ""

    Public Property OnCallAirFlag() As Boolean
        Get
            Return _OnCallAirFlag
        End Get
        Set(ByVal Value As Boolean)
            _OnCallAirFlag = Value
        End Set
    End Property
    ''' <summary>
    ''' Same rule as the SED export date: not entered while the date falls on the default day.
    ''' </summary>
    Friend ReadOnly Property HasPickUpDateBeenEntered() As Boolean
        Get
            ' Only the date parts are compared, and both sides are formatted in the same culture.
            ' _PickUpDatePhantom is never assigned here, so it holds the default Date. A
            ' PickUpDate on that default day therefore counts as not entered at any time of day. A
            ' PickUpDate one day later counts as entered.
            Return _PickUpDatePhantom.ToShortDateString() <> _PickUpDate.ToShortDateString()
        End Get
    End Property
    ''' <summary>
    ''' The date is stored as given, time part included, with no range check.
    ''' </summary>
    Public Property PickUpDate_Required() As Date
        Get
            Return _PickUpDate
        End Get
        Set(ByVal Value As Date)
            _PickUpDate = Value
        End Set
    End Property
    Public Property EarliestTimeReady_Required() As String
        Get
            Return _EarliestTimeReady
        End Get
        Set(ByVal Value As String)
            ' A Nothing value leaves the previous text in place rather than clearing it. Any other
            ' value is stored trimmed, so "  09:00 " becomes "09:00". The other text setters below
            ' follow the same rule.
            If Not IsNothing(Value) Then _EarliestTimeReady = Value.Trim()
        End Set
    End Property
    Public Property LatestTimeReady_Required() As String
        Get
            Return _LatestTimeReady
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _LatestTimeReady = Value.Trim()
        End Set
    End Property
    Public Property PickUpSuiteRoom() As String
        Get
            Return _PickUpSuiteRoom
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _PickUpSuiteRoom = Value.Trim()
        End Set
    End Property
    Public Property PickUpFloor() As String
        Get
            Return _PickUpFloor
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _PickUpFloor = Value.Trim()
        End Set
    End Property
    Public Property PickUpLocation() As String
        Get
            Return _PickUpLocation
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _PickUpLocation = Value.Trim()
        End Set
    End Property
    Public Property ContactName_Required() As String
        Get
            Return _ContactName
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ContactName = Value.Trim()
        End Set
    End Property
    Public Property ContactPhoneNumber_Required() As String
        Get
            Return _ContactPhoneNumber
        End Get
        Set(ByVal Value As String)
            ' Nothing keeps the previous number. Any other value goes through
            ' ShippingUtilities.ExtractDigits with no trimming of its own, and the result of that
            ' call is what is stored.
            If Not IsNothing(Value) Then _ContactPhoneNumber = ShippingUtilities.ExtractDigits(Value)
        End Set
    End Property
End Class
