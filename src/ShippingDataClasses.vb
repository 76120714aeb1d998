' Holds the data a caller enters for a shipping request: return-label email delivery, delivery
' confirmation, credit-card billing, consignee and alternate ship-from addresses, third-party and
' receiver billing, the transportation payment choice, and the SED export form with its ultimate
' consignee. Each class keeps private fields that start as empty strings or enum defaults. Its
' setters normalize values on the way in, mostly by trimming and uppercasing, and they pass phone,
' fax and email values through ShippingUtilities helpers. Address-bearing classes forward their
' address properties to a Friend AddressDetails, so two checks apply in a row: the wrapper drops
' Nothing, then AddressDetails applies its own rules.
Option Explicit On

#Region "The Actual Labels"

''' <summary>
''' Return-label email settings. Every setter ignores Nothing, so each field keeps its initial ""
''' until a real value arrives. The three address fields store whatever
''' ShippingUtilities.ExtractEmail returns for the trimmed input, so they can read back differently
''' from what was set.
''' </summary>
Public Class _PElectronicReturnLabelDelivery
    Private _EmailFromAddress_Required As String = ""
    Private _EmailSubject As String = ""
    Private _UndeliverableEmailAddress As String = ""
    Private _EmailAddress_Required As String = ""
    Private _EmailMemo As String = ""
    Private _EmailFromName As String = ""

    Public Property EmailSubject() As String
        Get
            Return _EmailSubject
        End Get
        Set(ByVal Value As String)
            ' The subject is stored exactly as given, without the trim that the memo and from-name
            ' get, so leading and trailing spaces survive.
            If Not IsNothing(Value) Then _EmailSubject = Value
        End Set
    End Property

    '.....................................
    ' Format: Any Standard Email Address  OPTIONAL
    ' 
    Public Property UndeliverableEmailAddress() As String
        Get
            Return _UndeliverableEmailAddress
        End Get
        Set(ByVal Value As String)
            ' Trimming happens before ExtractEmail is called, so surrounding spaces never reach
            ' it. The stored value, and so the value read back, is ExtractEmail's return rather
            ' than the raw text.
            If Not IsNothing(Value) Then _UndeliverableEmailAddress = ShippingUtilities.ExtractEmail(Value.Trim())
        End Set
    End Property


    '.....................................
    ' Format: Any Standard Email Address  required for non-QV Shipments
    ' 
    Public Property EmailAddress_Required() As String
        Get
            Return _EmailAddress_Required
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _EmailAddress_Required = ShippingUtilities.ExtractEmail(Value.Trim())
        End Set
    End Property

    '.....................................
    ' Format: Any String  OPTIONAL
    ' 
    Public Property EmailMemo() As String
        Get
            Return _EmailMemo
        End Get
        Set(ByVal Value As String)
            ' Only trimmed, with no case change, so a memo keeps the letter case the caller typed.
            If Not IsNothing(Value) Then _EmailMemo = Value.Trim()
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

    '.....................................
    ' Format: Any Standard Email Address  required for non-QV Shipments
    ' 
    Public Property EmailFromAddress_Required() As String
        Get
            Return _EmailFromAddress_Required
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _EmailFromAddress_Required = ShippingUtilities.ExtractEmail(Value.Trim())
        End Set
    End Property
End Class

''' <summary>
''' Pairs a confirmation level with an optional control number. The defaults are None and "", so a
''' freshly created container asks for no delivery confirmation.
''' </summary>
Public Class _PDeliveryConfirmationContainer
    ''' <summary>
    ''' The members take implicit values 0 to 3: None is 0, NoSignatureRequired 1, SignatureRequired
    ''' 2 and AdultSignatureRequired 3.
    ''' </summary>
    Public Enum DeliveryConfirmationOptions
        None
        NoSignatureRequired
        SignatureRequired
        AdultSignatureRequired
    End Enum

    Private _DeliveryConfirmationOption As DeliveryConfirmationOptions = DeliveryConfirmationOptions.None
    Private _DeliveryConfirmationControlNumber As String = ""

    Public Property DeliveryConfirmationControlNumber() As String
        Get
            Return _DeliveryConfirmationControlNumber
        End Get
        Set(ByVal Value As String)
            ' Trimmed and uppercased, so " ab12 " reads back as "AB12".
            If Not IsNothing(Value) Then _DeliveryConfirmationControlNumber = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property DeliveryConfirmationOption() As DeliveryConfirmationOptions
        Get
            Return _DeliveryConfirmationOption
        End Get
        Set(ByVal Value As DeliveryConfirmationOptions)
            If Not IsNothing(Value) Then _DeliveryConfirmationOption = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new container and copies both private fields straight across, bypassing the
    ''' setters, so nothing is normalized again. The fields hold an enum value and an immutable
    ''' string, so later changes to either container do not show up in the other.
    ''' </summary>
    Friend Function Clone() As _PDeliveryConfirmationContainer
        Dim dcData As New _PDeliveryConfirmationContainer
        dcData._DeliveryConfirmationOption = _DeliveryConfirmationOption
        dcData._DeliveryConfirmationControlNumber = _DeliveryConfirmationControlNumber
        Return dcData
    End Function

End Class

''' <summary>
''' Credit-card payment data plus a billing address. All Billing* properties forward to
''' _billingAddress, so their values follow the AddressDetails rules (trim, uppercase, country alias
''' resolution) rather than rules of this class. The card fields themselves are trimmed and
''' uppercased here.
''' </summary>
Public Class _PCreditCardContainer
    ''' <summary>
    ''' The explicit numbers matter because GetCardTypeCode turns them into codes; Discover, for
    ''' example, is 3 and becomes "03". The members are not in numeric order, and 2 and 5 have no
    ''' member.
    ''' </summary>
    Public Enum CreditCardTypes
        AmericanExpress = 1
        Mastercard = 4
        Visa = 6
        Discover = 3
    End Enum

    ''' <summary>
    ''' With this default, a card type that was never set still yields "01" from GetCardTypeCode.
    ''' </summary>
    Private _CreditCardType As CreditCardTypes = CreditCardTypes.AmericanExpress
    Private _CreditCardNumber As String = ""
    Private _CreditCardSecurityCode As String = ""
    ''' <summary>
    ''' Nothing in the class ever assigns the phantom, so it keeps Date's default of midnight, 1
    ''' January 0001. It serves only as the "not entered" marker that HasExpirationDateBeenEntered
    ''' compares against.
    ''' </summary>
    Private _CCExpirationDatePhantom As Date
    Private _CCExpirationDate As Date
    ''' <summary>
    ''' Declared Friend because AddressDetails is itself a Friend class, and a wider access level
    ''' would expose a Friend type from this Public class.
    ''' </summary>
    Friend _billingAddress As AddressDetails = New AddressDetails  'Billing address info here.

    ''' <summary>
    ''' Returns True as soon as any of street, city, state/province, postal code or country code is
    ''' non-empty; OrElse stops at the first hit. Department and room/floor/suite are not checked,
    ''' so an address holding only those reports False.
    ''' </summary>
    Friend ReadOnly Property MinimalFieldsUsed() As Boolean 'Are minimal fields (so-called super-minimum) used.
        Get
            If _billingAddress.StreetAddress <> "" OrElse _billingAddress.City <> "" OrElse _billingAddress.StateProvinceCode <> "" OrElse _billingAddress.PostalCode <> "" OrElse _billingAddress.CountryCode <> "" _
            Then Return True
            Return False
        End Get
    End Property

    Public Property BillingCountryCode() As String
        Get
            Return _billingAddress.CountryCode
        End Get
        Set(ByVal Value As String)
            ' No Nothing check here. The value goes to AddressDetails.CountryCode, which
            ' passes it on to ResolveCountryAlias without one either.
            _billingAddress.CountryCode = Value
        End Set
    End Property

    Public Property BillingPostalCode() As String
        Get
            Return _billingAddress.PostalCode
        End Get
        Set(ByVal Value As String)
            ' The value goes through AddressDetails.PostalCode, which skips Nothing and otherwise
            ' trims and uppercases, so " k1a 0b1 " reads back as "K1A 0B1".
            _billingAddress.PostalCode = Value
        End Set
    End Property

    Public Property BillingStateProvinceCode() As String
        Get
            Return _billingAddress.StateProvinceCode
        End Get
        Set(ByVal Value As String)
            _billingAddress.StateProvinceCode = Value
        End Set
    End Property

    Public Property BillingCity() As String
        Get
            Return _billingAddress.City
        End Get
        Set(ByVal Value As String)
            _billingAddress.City = Value
        End Set
    End Property

    Public Property BillingDepartment() As String
        Get
            Return _billingAddress.Department
        End Get
        Set(ByVal Value As String)
            _billingAddress.Department = Value
        End Set
    End Property

    Public Property BillingRoomFloorOrSuite() As String
        Get
            Return _billingAddress.RoomFloorOrSuite
        End Get
        Set(ByVal Value As String)
            _billingAddress.RoomFloorOrSuite = Value
        End Set
    End Property

    Public Property BillingStreetAddress() As String
        Get
            Return _billingAddress.StreetAddress
        End Get
        Set(ByVal Value As String)
            _billingAddress.StreetAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the date parts are compared, as culture-formatted short date strings, so the time of
    ''' day never counts. An expiration of 1 January 0001 at 15:00 still reports False, while any
    ''' other calendar day reports True.
    ''' </summary>
    Friend ReadOnly Property HasExpirationDateBeenEntered() As Boolean 'has the date been entered
        Get
            If _CCExpirationDatePhantom.ToShortDateString() = _CCExpirationDate.ToShortDateString() Then Return False
            Return True
        End Get
    End Property

    Public Property CreditCardExpirationDate_Required() As Date
        Get
            Return _CCExpirationDate
        End Get
        Set(ByVal Value As Date)
            If Not IsNothing(Value) Then _CCExpirationDate = Value
        End Set
    End Property

    '----------------------------------------------
    Public Property CreditCardSecurityCode() As String
        Get
            Return _CreditCardSecurityCode
        End Get
        Set(ByVal Value As String)
            ' Trimmed and uppercased, so a code entered as " 123 " is stored as "123".
            If Not IsNothing(Value) Then _CreditCardSecurityCode = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property CreditCardNumber_Required() As String
        Get
            Return _CreditCardNumber
        End Get
        Set(ByVal Value As String)
            ' Only the ends are trimmed and the text uppercased; characters inside are kept, so "
            ' 4111-1111 " is stored as "4111-1111" with the dash.
            If Not IsNothing(Value) Then _CreditCardNumber = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property CreditCardType_Required() As _PCreditCardContainer.CreditCardTypes
        Get
            Return _CreditCardType
        End Get
        Set(ByVal Value As _PCreditCardContainer.CreditCardTypes)
            If Not IsNothing(Value) Then _CreditCardType = Value
        End Set
    End Property

    ''' <summary>
    ''' Prefixes a literal "0" to the enum's integer value. Each defined member therefore gives two
    ''' characters: AmericanExpress "01", Discover "03", Mastercard "04", Visa "06". The zero is
    ''' fixed rather than padding, so an integer of 12 cast into the enum would give "012".
    ''' </summary>
    Friend Function GetCardTypeCode() As String
        Return "0" & CStr(CInt(_CreditCardType))
    End Function
End Class

''' <summary>
''' Ship-to details. The address parts forward to _address. Phone, fax, email, tax ID, location ID
''' and the residential flag are held here, and each string setter ignores Nothing.
''' </summary>
Public Class _PConsigneeData
    Private _ResidentialFlag As Boolean = False
    Private _TaxIDNumber As String = ""

    Private _PhoneNumber As String = ""
    Private _FaxNumber As String = ""
    Private _EmailAddress As String = ""
    Private _LocationID As String = ""

    ''' <summary>
    ''' Friend, like AddressDetails and its SanitizeXmlFields, so it can be reached only inside
    ''' this assembly.
    ''' </summary>
    Friend _address As AddressDetails = New AddressDetails

    Public Property CountryCode() As String
        Get
            Return _address.CountryCode
        End Get
        Set(ByVal Value As String)
            ' The Nothing check here matters because AddressDetails.CountryCode hands its value
            ' straight to ResolveCountryAlias without one.
            If Not IsNothing(Value) Then _address.CountryCode = Value
        End Set
    End Property

    Public Property PostalCode() As String '...Required
        Get
            Return _address.PostalCode
        End Get
        Set(ByVal Value As String)
            ' AddressDetails trims and uppercases, so the value read back can differ from the
            ' one set. For US addresses, SanitizeXmlFields later reduces it to digits.
            If Not IsNothing(Value) Then _address.PostalCode = Value
        End Set
    End Property

    Public Property StateProvinceCode() As String
        Get
            Return _address.StateProvinceCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.StateProvinceCode = Value
        End Set
    End Property

    Public Property City() As String  '...REQUIRED
        Get
            Return _address.City
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.City = Value
        End Set
    End Property

    Public Property Department() As String
        Get
            Return _address.Department
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.Department = Value
        End Set
    End Property

    Public Property RoomFloorOrSuite() As String
        Get
            Return _address.RoomFloorOrSuite
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.RoomFloorOrSuite = Value
        End Set
    End Property

    Public Property StreetAddress_Required() As String
        Get
            Return _address.StreetAddress
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.StreetAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' AddressDetails trims and uppercases this, so "  jane doe" reads back as "JANE DOE".
    ''' </summary>
    Public Property AttentionTo() As String '... Required
        Get
            Return _address.AttentionTo
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.AttentionTo = Value
        End Set
    End Property

    Public Property CompanyOrName_Required() As String '... Required (max of 35)
        Get
            Return _address.CompanyOrName
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.CompanyOrName = Value
        End Set
    End Property
    ' ===========================================================
    ' The number can be assigned by the Shipper as a handy
    ' numeric value for use within the Shipper's Address Book.
    ' No specific length or format.
    ' ===========================================================+++
    Public Property LocationID() As String
        Get
            Return _LocationID
        End Get
        Set(ByVal Value As String)
            ' Trimmed and uppercased, with no length or format check, matching the comment above.
            If Not IsNothing(Value) Then _LocationID = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property EmailAddress() As String
        Get
            Return _EmailAddress
        End Get
        Set(ByVal Value As String)
            ' Trimmed before ShippingUtilities.ExtractEmail is called; the stored value is that
            ' call's return.
            If Not IsNothing(Value) Then _EmailAddress = ShippingUtilities.ExtractEmail(Value.Trim())
        End Set
    End Property

    Public Property FaxNumber() As String
        Get
            Return _FaxNumber
        End Get
        Set(ByVal Value As String)
            ' The raw value, not a trimmed copy, goes to ShippingUtilities.ExtractDigits, and its
            ' return is stored as the fax number.
            If Not IsNothing(Value) Then _FaxNumber = ShippingUtilities.ExtractDigits(Value) 'There is a fax number
        End Set
    End Property

    Public Property PhoneNumber() As String  '... REQUIRED
        Get
            Return _PhoneNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _PhoneNumber = ShippingUtilities.ExtractDigits(Value) 'There is a phone number
        End Set
    End Property

    Public Property TaxIDNumber() As String
        Get
            Return _TaxIDNumber
        End Get
        Set(ByVal Value As String)
            ' Uppercasing before trimming gives the same result as the reverse order used
            ' elsewhere.
            If Not IsNothing(Value) Then _TaxIDNumber = Value.ToUpper().Trim()
        End Set
    End Property

    Public Property ResidentialFlag() As Boolean
        Get
            Return _ResidentialFlag
        End Get
        Set(ByVal Value As Boolean)
            If Not IsNothing(Value) Then _ResidentialFlag = Value
        End Set
    End Property
End Class

''' <summary>
''' Third-party billing. Its country and postal code are plain fields rather than an AddressDetails,
''' so AddressDetails.SanitizeXmlFields never touches them. Within this class the postal code is
''' only trimmed and uppercased, and the country code is whatever ResolveCountryAlias returns.
''' </summary>
Public Class _PBillThirdPartyData
    Private _UPSAccountNumber As String = ""
    Private _CountryCode As String = ""
    Private _PostalCode As String = ""

    Public Property PostalCode() As String
        Get
            Return _PostalCode
        End Get
        Set(ByVal Value As String)
            ' Only trimmed and uppercased, so a value such as "12345-6789" keeps its dash here.
            If Not IsNothing(Value) Then _PostalCode = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property CountryCode() As String
        Get
            Return _CountryCode
        End Get
        Set(ByVal Value As String)
            ' No Nothing check here, unlike PostalCode and UPSAccountNumber. Whatever
            ' ResolveCountryAlias returns is stored as is.
            _CountryCode = UpsShippingHelpers.ResolveCountryAlias(Value)
        End Set
    End Property

    Public Property UPSAccountNumber() As String
        Get
            Return _UPSAccountNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _UPSAccountNumber = Value.ToUpper().Trim()
        End Set
    End Property
End Class

''' <summary>
''' Receiver billing needs only an account number and a postal code, and both are trimmed and
''' uppercased. The class holds no country code.
''' </summary>
Public Class _PBillReceiverContainer
    Private _UPSAccountNumber As String = ""
    Private _PostalCode As String = ""

    Public Property PostalCode() As String
        Get
            Return _PostalCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _PostalCode = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property UPSAccountNumber() As String
        Get
            Return _UPSAccountNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _UPSAccountNumber = Value.Trim().ToUpper()
        End Set
    End Property
End Class

''' <summary>
''' Same address forwarding as _PConsigneeData, plus phone, fax and tax ID. AlternateShipFromFlag is
''' independent of the address, so filling in the address fields does not set it.
''' </summary>
Public Class _PAlternateShipFrom
    Private _AlternateShipFromFlag As Boolean = False 'Is the location different than the Shipper.
    Private _PhoneNumber As String = ""
    Private _FaxNumber As String = ""
    Private _TaxIDNumber As String = ""

    Friend _address As AddressDetails = New AddressDetails 'Address data here.

    Public Property CountryCode() As String
        Get
            Return _address.CountryCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.CountryCode = Value
        End Set
    End Property

    Public Property PostalCode() As String '...Required
        Get
            Return _address.PostalCode
        End Get
        Set(ByVal Value As String)
            ' Goes through AddressDetails, so for a US address the stored postal code is later cut
            ' to digits by SanitizeXmlFields.
            If Not IsNothing(Value) Then _address.PostalCode = Value
        End Set
    End Property

    Public Property StateProvinceCode() As String
        Get
            Return _address.StateProvinceCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.StateProvinceCode = Value
        End Set
    End Property

    Public Property City() As String  '...REQUIRED
        Get
            Return _address.City
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.City = Value
        End Set
    End Property

    Public Property Department() As String
        Get
            Return _address.Department
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.Department = Value
        End Set
    End Property

    Public Property RoomFloorOrSuite() As String
        Get
            Return _address.RoomFloorOrSuite
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.RoomFloorOrSuite = Value
        End Set
    End Property

    Public Property StreetAddress() As String  '...REQUIRED
        Get
            Return _address.StreetAddress
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.StreetAddress = Value
        End Set
    End Property

    Public Property AttentionTo() As String '... Required
        Get
            Return _address.AttentionTo
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.AttentionTo = Value
        End Set
    End Property

    Public Property CompanyOrName() As String '... Required (max of 35)
        Get
            Return _address.CompanyOrName
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.CompanyOrName = Value
        End Set
    End Property

    Public Property TaxIDNumber() As String
        Get
            Return _TaxIDNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _TaxIDNumber = Value.ToUpper().Trim()
        End Set
    End Property

    Public Property FaxNumber() As String
        Get
            Return _FaxNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _FaxNumber = ShippingUtilities.ExtractDigits(Value) 'There is a fax number
        End Set
    End Property

    Public Property PhoneNumber() As String  '... REQUIRED
        Get
            Return _PhoneNumber
        End Get
        Set(ByVal Value As String)
            ' The raw value goes to ShippingUtilities.ExtractDigits, and its return becomes the
            ' stored phone number.
            If Not IsNothing(Value) Then _PhoneNumber = ShippingUtilities.ExtractDigits(Value) 'There is a phone number
        End Set
    End Property

    Public Property AlternateShipFromFlag() As Boolean
        Get
            Return _AlternateShipFromFlag
        End Get
        Set(ByVal Value As Boolean)
            ' Starts False. Whether the address above is used at all depends on this flag being
            ' set explicitly.
            If Not IsNothing(Value) Then _AlternateShipFromFlag = Value
        End Set
    End Property
End Class

#End Region

''' <summary>
''' Holds one address for each container that embeds it. The text setters ignore Nothing and
''' trim and uppercase everything else. CountryCode goes through ResolveCountryAlias instead.
''' SanitizeXmlFields then rewrites the stored values, so the properties read back normalized
''' afterwards.
''' </summary>
Friend Class AddressDetails
    ''' <summary>
    ''' Every field starts as "". The eight text setters skip Nothing, so those fields never hold
    ''' Nothing; _CountryCode holds whatever ResolveCountryAlias returned.
    ''' </summary>
    Private _CompanyOrName As String = ""
    Private _AttentionTo As String = ""
    Private _StreetAddress As String = ""
    Private _RoomFloorOrSuite As String = ""
    Private _Department As String = ""
    Private _City As String = ""
    Private _StateProvinceCode As String = ""
    Private _PostalCode As String = ""
    Private _CountryCode As String = ""

    ''' <summary>
    ''' The US and CA checks compare the stored, already-resolved country code exactly, so they
    ''' depend on ResolveCountryAlias having produced "US" or "CA". Every other country keeps its
    ''' state/province text as entered. State alias lookup and ZIP handling run before the escaping
    ''' calls, so they work on the unescaped text.
    ''' </summary>
    Friend Sub SanitizeXmlFields()
        If _CountryCode = "US" Then
            _StateProvinceCode = UpsShippingHelpers.ResolveUSStateAlias(_StateProvinceCode)
            ' Only US postal codes are reduced to digits. Canadian codes, which contain letters,
            ' stay as trimmed, uppercased text.
            TruncateUSZIPCode()
        ElseIf _CountryCode = "CA" Then
            ' Canadian provinces get their own alias lookup, separate from the US state lookup.
            _StateProvinceCode = UpsShippingHelpers.ResolveCanadaProvinceAlias(_StateProvinceCode)
        End If

        ShippingUtilities.EscapeXmlEntities(_CompanyOrName)
        ShippingUtilities.EscapeXmlEntities(_AttentionTo)
        ShippingUtilities.EscapeXmlEntities(_StreetAddress)
        ShippingUtilities.EscapeXmlEntities(_RoomFloorOrSuite)
        ShippingUtilities.EscapeXmlEntities(_Department)
        ShippingUtilities.EscapeXmlEntities(_City)
        ShippingUtilities.EscapeXmlEntities(_StateProvinceCode)
        ShippingUtilities.EscapeXmlEntities(_PostalCode)
        ShippingUtilities.EscapeXmlEntities(CountryCode)
    End Sub

    ''' <summary>
    ''' Starts by keeping only the digits, so "12345-6789" becomes "123456789" before the length
    ''' tests run.
    ''' </summary>
    Private Sub TruncateUSZIPCode()  '5 or 9 digits.
        _PostalCode = ShippingUtilities.ExtractDigits(_PostalCode)
        ' The nine-digit test runs first, so a value that passes it is never cut down by the
        ' five-digit branch. If neither test passes, _PostalCode stays as the digit string that
        ' ExtractDigits produced.
        If ShippingUtilities.IsValidNineDigit(_PostalCode) Then
            _PostalCode = ShippingUtilities.ExtractNineDigit(_PostalCode)
        ElseIf ShippingUtilities.IsValidFiveDigitZip(_PostalCode) Then
            _PostalCode = ShippingUtilities.ExtractFiveDigitZip(_PostalCode)
        End If
    End Sub

    Public Property CountryCode() As String
        Get
            Return _CountryCode
        End Get
        Set(ByVal Value As String)
            ' Unlike the other setters in this class, there is no Nothing check. Value goes
            ' straight to ResolveCountryAlias, and no trim or uppercase is applied here.
            _CountryCode = UpsShippingHelpers.ResolveCountryAlias(Value)
        End Set
    End Property

    Public Property PostalCode() As String '...Required
        Get
            Return _PostalCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _PostalCode = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property StateProvinceCode() As String
        Get
            Return _StateProvinceCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _StateProvinceCode = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal Value As String)
            ' Uppercasing before trimming gives the same result as the Trim().ToUpper() order the
            ' other setters use.
            If Not IsNothing(Value) Then _City = Value.ToUpper().Trim()
        End Set
    End Property

    Public Property Department() As String
        Get
            Return _Department
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _Department = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property RoomFloorOrSuite() As String
        Get
            Return _RoomFloorOrSuite
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _RoomFloorOrSuite = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property StreetAddress() As String
        Get
            Return _StreetAddress
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _StreetAddress = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property AttentionTo() As String
        Get
            Return _AttentionTo
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _AttentionTo = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property CompanyOrName() As String
        Get
            Return _CompanyOrName
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _CompanyOrName = Value.Trim().ToUpper()
        End Set
    End Property
End Class

''' <summary>
''' The payment option picks which of three containers a consumer should read. All three are created
''' with the object and exposed read-only, which stops the references being replaced but not their
''' contents being set. Changing the option does not clear or reset the containers that go unused.
''' </summary>
Public Class _TransportationPaymentContainer

    ''' <summary>
    ''' Prepaid is 0 and BillThirdPartyShipper 1 implicitly; BillReceiver is set to 3 and
    ''' ConsigneeBilling to 4, so no member has the value 2.
    ''' </summary>
    Public Enum TransportationPaymentOptions
        Prepaid
        BillThirdPartyShipper
        BillReceiver = 3
        ConsigneeBilling = 4
    End Enum

    ''' <summary>
    ''' The default is Prepaid, so a container whose option is never set is read as prepaid.
    ''' </summary>
    Private _TransportationChargesPaymentOption As TransportationPaymentOptions = TransportationPaymentOptions.Prepaid
    'NOTE: Only one of the following is used at once! Choose based on the above selection!
    Private _BillReceiverContainer As _PBillReceiverContainer = New _PBillReceiverContainer
    Private _PrepaidContainer As _PPrePaidContainer = New _PPrePaidContainer
    Private _BillThirdPartyShipperData As _PBillThirdPartyData = New _PBillThirdPartyData

    ''' <summary>
    ''' Returns the same instance every time, so callers fill in third-party details by setting its
    ''' properties.
    ''' </summary>
    Public ReadOnly Property ThirdPartyShipperBillingInformation() As _PBillThirdPartyData
        Get
            Return _BillThirdPartyShipperData
        End Get
    End Property

    Public ReadOnly Property PrepaidBillingInformation() As _PPrePaidContainer
        Get
            Return _PrepaidContainer
        End Get
    End Property

    Public ReadOnly Property BillReceiverBillingInformation() As _PBillReceiverContainer
        Get
            Return _BillReceiverContainer
        End Get
    End Property

    Public Property TransportationChargesPaymentOption() As TransportationPaymentOptions
        Get
            Return _TransportationChargesPaymentOption
        End Get
        Set(ByVal Value As TransportationPaymentOptions)
            If Not IsNothing(Value) Then _TransportationChargesPaymentOption = Value
        End Set
    End Property
End Class

''' <summary>
''' The ultimate consignee for the SED form. It carries only the address parts; there is no
''' attention line, phone, fax or email here.
''' </summary>
Public Class _PUltimateConsigneeData
    Friend _address As AddressDetails = New AddressDetails

    Public Property CountryCode_Required() As String
        Get
            Return _address.CountryCode
        End Get
        Set(ByVal Value As String)
            ' Guards against Nothing before AddressDetails.CountryCode, which has no guard of its
            ' own.
            If Not IsNothing(Value) Then _address.CountryCode = Value
        End Set
    End Property

    Public Property PostalCode() As String
        Get
            Return _address.PostalCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.PostalCode = Value
        End Set
    End Property

    Public Property StateProvinceCode() As String
        Get
            Return _address.StateProvinceCode
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.StateProvinceCode = Value
        End Set
    End Property

    Public Property City_Required() As String
        Get
            Return _address.City
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.City = Value
        End Set
    End Property

    Public Property Department() As String
        Get
            Return _address.Department
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.Department = Value
        End Set
    End Property

    Public Property RoomFloorOrSuite() As String
        Get
            Return _address.RoomFloorOrSuite
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.RoomFloorOrSuite = Value
        End Set
    End Property

    Public Property StreetAddress_Required() As String
        Get
            Return _address.StreetAddress
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.StreetAddress = Value
        End Set
    End Property

    Public Property CompanyOrName_Required() As String
        Get
            Return _address.CompanyOrName
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _address.CompanyOrName = Value
        End Set
    End Property
End Class

''' <summary>
''' Export filing data for the SED form. The nested consignee, forwarding agent and commodity
''' containers are created with the form and exposed read-only. The Friend translate and code
''' members turn the enum choices into the short strings used downstream, and the Has…BeenEntered
''' properties tell an unset date from a set one.
''' </summary>
Public Class _PSEDForm

    Private _SEDFormFlag As Boolean = False '.....The user clicked to display the SED Form.
    ''' <summary>
    ''' Only one member, value 1, which GetFilingOptionCode maps to "01". AlternateFilingCode holds
    ''' "02" as a separate Friend constant, so it cannot be chosen through FilingOptionCode.
    ''' </summary>
    Public Enum FilingOptionCodes
        ShipperFilingSED = 1

    End Enum
    Friend Const AlternateFilingCode As String = "02"

    ''' <summary>
    ''' The members take implicit values from 0 for None up to 18 for TSU, nineteen in all. The
    ''' default is None.
    ''' </summary>
    Public Enum LicenseExceptionCodes   'New 10-29-2004
        None
        AGR
        APR
        AVS
        BAG
        CIV
        CTP
        ENC
        GBS
        GFT
        GOV
        KMI
        LVS
        NLR
        RPL
        TMP
        TSPA
        TSR
        TSU
    End Enum

    ''' <summary>
    ''' The values are explicit and do not follow the declaration order. The default is Not_in_Bond.
    ''' </summary>
    Public Enum InBondCodes
        Not_in_Bond = 70
        Warehouse_Withdrawal_for_IE = 36
        Warehouse_Withdrawal_for_TE = 37
        TE = 62
        IE = 63
        IE_From_a_FTZ = 67
        TE_From_a_FTZ = 68
    End Enum

    ''' <summary>
    ''' The members take implicit values from 0 for Air up to 14 for TruckContainerized.
    ''' TranslateModeOfTransport sends their names, not these numbers.
    ''' </summary>
    Public Enum ModesOfTransport
        Air
        AirContainerized
        Automobile
        FixedTransportInstallations
        Mail
        PassengerHandcarried
        Pedestrian
        Rail
        RailContainerized
        RoadOther
        SeaBarge
        SeaContainerized
        SeaNoncontainerized
        Truck
        TruckContainerized
    End Enum

    Public Enum PartiesToTransactionTypes
        Related
        NonRelated
    End Enum

    Private _FilingOptionCode As FilingOptionCodes = FilingOptionCodes.ShipperFilingSED 'Shipper or AES
    Private _UltimateConsigneeInformation As _PUltimateConsigneeData = New _PUltimateConsigneeData
    Private _IntermediateConsigneeInformation As _PIntermediateConsigneeData = New _PIntermediateConsigneeData
    Private _ForwardingAgentInformation As _PForwardingAgentData = New _PForwardingAgentData
    Private _CommodityContents As _PSEDCommodityContentContainer = New _PSEDCommodityContentContainer
    Private _ExportDate As Date 'Date the package is being exported.
    ''' <summary>
    ''' Never assigned anywhere in the class, so it keeps Date's default of 1 January 0001. Both
    ''' HasExportDateBeenEntered and HasLicenseDateBeenEntered compare against it.
    ''' </summary>
    Private _ExportDatePhantom As Date
    Private _ExportingCarrier As String = ""
    Private _CarrierID As String = ""
    Private _InBondCode As InBondCodes = InBondCodes.Not_in_Bond
    Private _EntryNumber As String = ""
    Private _PointOfOrigin As String = ""
    Private _ModeOfTransport As ModesOfTransport = ModesOfTransport.Air
    Private _PortOfExport As String = ""
    Private _PortOfUnloading As String = ""
    Private _LoadingPier As String = ""
    Private _PartiesToTransaction As PartiesToTransactionTypes = PartiesToTransactionTypes.NonRelated
    Private _RoutedExportTransactionFlag As Boolean = False
    Private _ContainerizedFlag As Boolean = False
    Private _LicenseNumber As String = ""
    Private _LicenseDate As Date
    Private _LicenseExceptionCode As LicenseExceptionCodes = LicenseExceptionCodes.None
    Private _ECCNNumber As String = ""

    ''' <summary>
    ''' ECCN, license number, entry number, carrier ID and exporting carrier are only trimmed and
    ''' keep the caller's letter case. Ports, loading pier and point of origin are also uppercased.
    ''' </summary>
    Public Property ECCNNumber() As String
        Get
            Return _ECCNNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ECCNNumber = Value.Trim()
        End Set
    End Property

    Public Property LicenseExceptionCode() As LicenseExceptionCodes
        Get
            Return _LicenseExceptionCode
        End Get
        Set(ByVal Value As LicenseExceptionCodes)
            If Not IsNothing(Value) Then _LicenseExceptionCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Compares the license date with the export-date phantom. No phantom is ever assigned, so this
    ''' has the same effect as a dedicated one: an unset license date reports False, and any other
    ''' calendar day reports True, whatever the time of day.
    ''' </summary>
    Friend ReadOnly Property HasLicenseDateBeenEntered() As Boolean 'has the date been entered.
        Get
            If _ExportDatePhantom.ToShortDateString() = _LicenseDate.ToShortDateString() Then Return False
            Return True
        End Get
    End Property
    Public Property LicenseDate() As Date
        Get
            Return _LicenseDate
        End Get
        Set(ByVal Value As Date)
            If Not IsNothing(Value) Then _LicenseDate = Value
        End Set
    End Property

    Public Property LicenseNumber() As String
        Get
            Return _LicenseNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _LicenseNumber = Value.Trim()
        End Set
    End Property

    Public Property ContainerizedIndicator() As Boolean
        Get
            Return _ContainerizedFlag
        End Get
        Set(ByVal Value As Boolean)
            If Not IsNothing(Value) Then _ContainerizedFlag = Value
        End Set
    End Property

    Public Property RoutedExportTransactionIndicator() As Boolean
        Get
            Return _RoutedExportTransactionFlag
        End Get
        Set(ByVal Value As Boolean)
            If Not IsNothing(Value) Then _RoutedExportTransactionFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' NonRelated gives "N" and Related gives "R". An integer outside those two members matches no
    ''' Case, and the property then returns Nothing.
    ''' </summary>
    Friend ReadOnly Property TranslatePartiesToTransaction() As String
        Get
            Select Case _PartiesToTransaction
                Case PartiesToTransactionTypes.NonRelated
                    Return "N"
                Case PartiesToTransactionTypes.Related
                    Return "R"
            End Select
        End Get
    End Property

    Public Property PartiesToTransaction() As PartiesToTransactionTypes
        Get
            Return _PartiesToTransaction
        End Get
        Set(ByVal Value As PartiesToTransactionTypes)
            If Not IsNothing(Value) Then _PartiesToTransaction = Value
        End Set
    End Property

    ' =====================================================================
    '          NEW 06-11-2003
    '          Optionally enter the loading pier. (080)
    '          Maximum of 35 characters for this field.
    ' =====================================================================
    Public Property LoadingPier() As String
        Get
            Return _LoadingPier
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _LoadingPier = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property PortOfUnloading() As String
        Get
            Return _PortOfUnloading
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _PortOfUnloading = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property PortOfExport() As String
        Get
            Return _PortOfExport
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _PortOfExport = Value.Trim().ToUpper()
        End Set
    End Property

    ''' <summary>
    ''' Each mode is sent by its enum name, so TruckContainerized gives "TruckContainerized".
    ''' Automobile alone is spelled differently.
    ''' </summary>
    Friend ReadOnly Property TranslateModeOfTransport() As String
        Get
            If _ModeOfTransport = ModesOfTransport.Automobile Then Return "Auto" 'This is special for the DB table value.
            Return _ModeOfTransport.ToString()
        End Get
    End Property

    Public Property ModeOfTransport_Required() As ModesOfTransport
        Get
            Return _ModeOfTransport
        End Get
        Set(ByVal Value As ModesOfTransport)
            If Not IsNothing(Value) Then _ModeOfTransport = Value
        End Set
    End Property

    Public Property PointOfOrigin_Required() As String
        Get
            Return _PointOfOrigin
        End Get
        Set(ByVal Value As String)
            ' Trimmed and uppercased, so " tx " is stored as "TX".
            If Not IsNothing(Value) Then _PointOfOrigin = Value.Trim().ToUpper()
        End Set
    End Property

    Public Property EntryNumber() As String
        Get
            Return _EntryNumber
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _EntryNumber = Value.Trim()
        End Set
    End Property

    Public Property InBondCode_Required() As InBondCodes
        Get
            Return _InBondCode
        End Get
        Set(ByVal Value As InBondCodes)
            If Not IsNothing(Value) Then _InBondCode = Value
        End Set
    End Property

    Public Property CarrierID() As String
        Get
            Return _CarrierID
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _CarrierID = Value.Trim()
        End Set
    End Property

    Public Property ExportingCarrier_Shared() As String '........Also on shipment level!
        Get
            Return _ExportingCarrier
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then _ExportingCarrier = Value.Trim()
        End Set
    End Property

    Friend ReadOnly Property HasExportDateBeenEntered() As Boolean 'has the date been entered.
        Get
            ' Short date strings drop the time, so only the calendar day counts. An export date
            ' left at the default reports False.
            If _ExportDatePhantom.ToShortDateString() = _ExportDate.ToShortDateString() Then Return False
            Return True
        End Get
    End Property

    Public Property ExportDate_Required_Shared() As Date
        Get
            Return _ExportDate
        End Get
        Set(ByVal Value As Date)
            If Not IsNothing(Value) Then _ExportDate = Value
        End Set
    End Property

    ' ==============================================================================================
    '                 (max of 5)
    ' ==============================================================================================
    Public ReadOnly Property CommodityContents_Required() As _PSEDCommodityContentContainer
        Get
            ' The same instance is returned on every call. Commodity lines are added through it,
            ' never by assigning a new container.
            Return _CommodityContents
        End Get
    End Property

    Public ReadOnly Property ForwardingAgentInformation() As _PForwardingAgentData
        Get
            Return _ForwardingAgentInformation
        End Get
    End Property

    Public ReadOnly Property IntermediateConsigneeInformation() As _PIntermediateConsigneeData
        Get
            Return _IntermediateConsigneeInformation
        End Get
    End Property

    Public ReadOnly Property UltimateConsigneeInformation_Required() As _PUltimateConsigneeData
        Get
            ' Created with the form and never replaced. Its address follows the AddressDetails
            ' rules, including trim, uppercase and SanitizeXmlFields.
            Return _UltimateConsigneeInformation
        End Get
    End Property

    ''' <summary>
    ''' There is only one Case. Any other integer cast into FilingOptionCodes leaves strCode at "",
    ''' so an empty string is returned.
    ''' </summary>
    Friend Function GetFilingOptionCode() As String
        Dim strCode As String = ""
        Select Case _FilingOptionCode
            Case FilingOptionCodes.ShipperFilingSED
                strCode = "01" 'Only allowed option at this time
        End Select
        Return strCode
    End Function

    Public Property FilingOptionCode() As FilingOptionCodes
        Get
            Return _FilingOptionCode
        End Get
        Set(ByVal Value As FilingOptionCodes)
            ' The enum's only member is ShipperFilingSED, so through this setter the value can
            ' only stay at, or return to, 1.
            If Not IsNothing(Value) Then _FilingOptionCode = Value
        End Set
    End Property

    Public Property SEDFormFlag() As Boolean
        Get
            Return _SEDFormFlag '.....The user clicked to display the SED Form.
        End Get
        Set(ByVal Value As Boolean)
            If Not IsNothing(Value) Then _SEDFormFlag = Value
        End Set
    End Property
End Class
