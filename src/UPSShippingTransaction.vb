' Gathers everything for one UPS shipment request: shipper, consignee, alternate ship-from,
' payment, reference, service option, return-service and international containers, plus service
' type, label format, user agent and up to 200 packages. Each container is created with the
' instance and only exposed through read-only properties, so callers fill it in place instead of
' replacing it. Packages pass through PackageQueue via the add, update, remove and get methods,
' which check indexes against the queue's current count. MapServiceTypeToIntuitionsEntry turns the
' chosen ServiceType, plus the shipper and alternate ship-from countries, into a two-digit service
' code for Friend callers.
Imports System.Collections
Imports UPSShippingTool.UPSShippingService

Public Class UPSShippingTransaction

	''' <summary>
	''' Backing value for HTTPUserAgent; the setter stores trimmed text, or an empty string when
	''' given Nothing.
	''' </summary>
	Private UserAgentValue As String = ""

	''' <summary>
	''' EPL is the label format until LabelFormat is assigned.
	''' </summary>
	Private _LabelFormat As UPSShippingService.LabelFormats = UPSShippingService.LabelFormats.EPL

	''' <summary>
	''' Upper bound enforced only by AddPackageToShipment; update and remove do not change the count
	''' past it.
	''' </summary>
	Private Const MaxPackageCount As Integer = 200

	'Enumerations for Intuitions
	Public Enum ServiceTypes
		NextDayAir = 0
		Express '01 for CA origin, else 07
		SecondDayAir
		Ground
		WorldwideExpress
		WorldwideExpedited
		Expedited
		Standard
		ThreeDaySelect
		NextDayAirSaver
		NextDayAirEAM
		ExpressEAM
		WorldwideExpressPlus
		SecondDayAirEAM
		ExpressSaver
		ExpressPlus
	End Enum

	''' <summary>
	''' Holds whatever _GetPackageData returns, not the caller's Package;
	''' GetPackageDetailFromShipment casts each item back to Package.
	''' </summary>
	Friend PackageQueue As New ArrayList

	Private blnEnableAddressValidation As Boolean = True

	Private objIntlAttributesData As New _PInternationalAttributesData
	Private objShipperData As New _PShipperData
	Private objConsigneeRestOfWorldData As New _PConsigneeData
	Private objAlternateShipFromInfo As New _PAlternateShipFrom
	Private objPaymentInfo As New _PPaymentContainer
	Private objShipmentReferenceField1 As New _PReferenceNumberRecord
	Private objShipmentReferenceField2 As New _PReferenceNumberRecord

	''' <summary>
	''' Ground is the default, so an untouched transaction maps to "03" in
	''' MapServiceTypeToIntuitionsEntry.
	''' </summary>
	Private _ThisServiceType As ServiceTypes = ServiceTypes.Ground
	Private _InvoiceLineMonetaryValue As Decimal = 0
	Private _CurrencyCode As CurrencyCodes = CurrencyCodes.USD
	Private objShipmentServiceOptionsContainer As New _PShipmentServiceOptionsContainer
	Private _objReturnServiceContainer As New _PReturnServiceContainer

	Private _NegotiatedRates As Boolean = False

	Private objInternationalForms As New _PInternationalForms

	Public ReadOnly Property InternationalForms() As _PInternationalForms
		Get
			Return objInternationalForms
		End Get
	End Property

	''' <summary>
	''' Builds a new array on each call and sorts it with the default string comparison, so the
	''' returned order differs from the literal; it neither reads nor sets HTTPUserAgent.
	''' </summary>
	Public Function GetAvailableUserAgentValues() As String()

		Dim UserAgentValues() As String = {"Mozilla/7.0", "Mozilla/6.0", "Mozilla/5.0", "Mozilla/4.9", "Mozilla/4.8", _
				"Mozilla/4.7", "Mozilla/4.6", "Mozilla/4.5", "Mozilla/4.4", "Mozilla/4.3", "Mozilla/4.2", "Mozilla/4.1", _
				 "Mozilla/4.09", "Mozilla/4.08", "Mozilla/4.07", "Mozilla/4.06", "Mozilla/4.05", "MSIE 4.5", "MSIE 5.0", _
					"MSIE 5.5", "MSIE 6.0", "MSIE 7.0"}
		Array.Sort(UserAgentValues)
		Return UserAgentValues

	End Function

#Region "Public Methods and Properties for Intuitions"

	''' <summary>
	''' whether or not negotiated rates are requested
	''' </summary>
	''' <value>Boolean</value>
	''' <returns>Boolean</returns>
	Public Property RequestNegotiatedRates() As Boolean
		Get
			Return _NegotiatedRates
		End Get
		Set(ByVal value As Boolean)
			If Not IsNothing(value) Then _NegotiatedRates = value
		End Set
	End Property

	''' <summary>
	''' determine whether or not the email address is a valid format
	''' </summary>
	''' <param name="TargetEmailAddress"></param>
	Public Function IsEmailAddressValid(ByVal TargetEmailAddress As String) As Boolean

		' Nothing returns False here, so ShippingUtilities.IsValidEmail is only called with a real
		' string.
		If IsNothing(TargetEmailAddress) Then Return False
		Return ShippingUtilities.IsValidEmail(TargetEmailAddress)

	End Function

	''' <summary>
	''' 201008 return service payment collection
	''' </summary>
	''' <value>_PReturnServiceContainer</value>
	''' <returns>_PReturnServiceContainer</returns>
	Public ReadOnly Property ReturnServiceInformation() As _PReturnServiceContainer
		Get
			Return _objReturnServiceContainer
		End Get
	End Property


	Public ReadOnly Property ShipmentServiceOptions() As _PShipmentServiceOptionsContainer
		Get
			Return objShipmentServiceOptionsContainer
		End Get
	End Property

	Public Property InvoiceLineMonetaryValue_USOriginOnly() As Decimal
		Get
			Return _InvoiceLineMonetaryValue
		End Get
		Set(ByVal value As Decimal)
			If IsNothing(value) Then
				_InvoiceLineMonetaryValue = 0
			Else
				_InvoiceLineMonetaryValue = value
			End If
		End Set
	End Property

	Public Property InvoiceLineCurrencyCode_USOriginOnly() As CurrencyCodes
		Get
			Return _CurrencyCode
		End Get
		Set(ByVal value As CurrencyCodes)
			If Not IsNothing(value) Then _CurrencyCode = value
		End Set
	End Property

	''' <summary>
	''' Converts _ThisServiceType to a two-digit code string; Express is the only case that also
	''' reads the shipper and alternate ship-from countries.
	''' </summary>
	Friend Function MapServiceTypeToIntuitionsEntry() As String

		Dim result As String = ""

		Select Case _ThisServiceType

			Case ServiceTypes.NextDayAir
				result = "01"
			Case ServiceTypes.Express
				' The alternate country counts only when its flag is set: flag True with "CA"
				' gives "01"; flag False with "CA" and shipper "US" gives "07"; shipper "CA" gives
				' "01" regardless of the flag.
				If (objAlternateShipFromInfo.AlternateShipFromFlag AndAlso objAlternateShipFromInfo.CountryCode = "CA") OrElse objShipperData.CountryCode = "CA" Then
					result = "01"
				Else
					result = "07"
				End If
			Case ServiceTypes.SecondDayAir
				result = "02"
			Case ServiceTypes.Ground
				result = "03"
			Case ServiceTypes.WorldwideExpress
				result = "07"
			' WorldwideExpedited and Expedited share "08", just as NextDayAirEAM and ExpressEAM
			' share "14" below.
			Case ServiceTypes.WorldwideExpedited
				result = "08"
			Case ServiceTypes.Expedited
				result = "08"
			Case ServiceTypes.Standard
				result = "11"
			Case ServiceTypes.ThreeDaySelect
				result = "12"
			Case ServiceTypes.NextDayAirSaver
				result = "13"
			Case ServiceTypes.NextDayAirEAM
				result = "14"
			Case ServiceTypes.ExpressEAM
				result = "14"
			Case ServiceTypes.WorldwideExpressPlus
				result = "54"
			Case ServiceTypes.SecondDayAirEAM
				result = "59"
			Case ServiceTypes.ExpressSaver
				result = "65"
			' ExpressPlus is the only enum member without its own case, so it lands here and gets
			' "54", the same as WorldwideExpressPlus.
			Case Else
				result = "54"

		End Select

		Return result

	End Function

	Public ReadOnly Property ShipmentReferenceField1() As _PReferenceNumberRecord

		Get
			Return objShipmentReferenceField1
		End Get

	End Property

	Public ReadOnly Property ShipmentReferenceField2() As _PReferenceNumberRecord

		Get
			Return objShipmentReferenceField2
		End Get

	End Property

	Public ReadOnly Property ShipmentPaymentInformation() As _PPaymentContainer

		Get
			Return objPaymentInfo
		End Get

	End Property

	Public ReadOnly Property ShipperInformation_Required() As _PShipperData

		Get
			Return objShipperData
		End Get

	End Property

	Public ReadOnly Property ConsigneeInformation() As _PConsigneeData

		Get
			Return objConsigneeRestOfWorldData
		End Get

	End Property

	Public ReadOnly Property AlternateShipFromInformation() As _PAlternateShipFrom

		Get
			Return objAlternateShipFromInfo
		End Get

	End Property

	Public Property ServiceType() As ServiceTypes

		Get
			Return _ThisServiceType
		End Get

		Set(ByVal value As ServiceTypes)

			'Don't allow type mismatch or Null assignment
			If Not IsNothing(value) Then _ThisServiceType = value

		End Set

	End Property

	Public ReadOnly Property InternationalAttributes() As _PInternationalAttributesData

		Get
			Return objIntlAttributesData
		End Get

	End Property

	Public Property AddressValidationFlag() As Boolean

		Get
			Return blnEnableAddressValidation
		End Get

		Set(ByVal value As Boolean)

			'Don't allow type mismatch or Null assignment
			If Not IsNothing(value) Then blnEnableAddressValidation = value

		End Set

	End Property

	Public Sub RemoveAllPackagesFromShipment()

		' Only the package list is emptied; the containers, service type and other settings keep
		' their values.
		PackageQueue.Clear()

	End Sub

	Public Function AddPackageToShipment(ByVal PackageToAdd As Package) As Boolean

		' With 199 packages the call adds one and returns True; at 200 every further call returns
		' False until one is removed.
		If IsNothing(PackageToAdd) OrElse PackageQueue.Count >= MaxPackageCount Then Return False

		' The queue holds the result of _GetPackageData, not the Package object that was passed
		' in.
		PackageQueue.Add(PackageToAdd._GetPackageData)
		Return True

	End Function

	Public Function RemovePackageFromShipment(ByVal Index As Integer) As Boolean

		If IsNothing(Index) OrElse Index < 0 OrElse Index >= PackageQueue.Count Then Return False
		' Later packages shift down by one, so an index held for a package after the removed one
		' now points to the next package.
		PackageQueue.RemoveAt(Index)
		Return True

	End Function

	Public Function GetPackageDetailFromShipment(ByVal Index As Integer) As Package

		' An out-of-range index yields a new default Package instead of Nothing, so callers cannot
		' detect a bad index by a null check.
		If IsNothing(Index) OrElse Index < 0 OrElse Index >= PackageQueue.Count Then Return New Package
		Dim obj As Package = CType(PackageQueue.Item(Index), Package)
		' The stored item is cast back to Package, so _GetPackageData must return a
		' Package-compatible object for this cast to succeed.
		Return obj._GetPackageData

	End Function

	Public Function UpdatePackageInShipment(ByVal Index As Integer, ByVal UpdatedPackage As Package) As Boolean

		If IsNothing(Index) OrElse Index < 0 OrElse Index >= PackageQueue.Count OrElse IsNothing(UpdatedPackage) Then Return False
		' Replaces the entry at the same position; no capacity check is needed because the count
		' does not change.
		PackageQueue.Item(Index) = UpdatedPackage._GetPackageData
		Return True

	End Function

	Public ReadOnly Property GetTotalPackageCountInShipment() As Integer

		Get
			Return PackageQueue.Count
		End Get

	End Property

	Public Property LabelFormat() As LabelFormats

		Get
			Return _LabelFormat
		End Get

		Set(ByVal Value As LabelFormats)

			If Not IsNothing(Value) Then _LabelFormat = Value

		End Set

	End Property

	Public Property HTTPUserAgent() As String

		Get
			Return UserAgentValue
		End Get

		Set(ByVal Value As String)

			If IsNothing(Value) Then
				UserAgentValue = ""
			Else
				' A value like "  Mozilla/5.0 " is stored as "Mozilla/5.0".
				UserAgentValue = Value.Trim '[27Jan2011]
			End If

		End Set

	End Property

#End Region

End Class
