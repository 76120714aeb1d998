' Three entry points, ProcessShipConfirm, ProcessShipAccept and ProcessVoid, follow the same path.
' Guard checks and validators first fill one ResponseBase. If none fails, the request text is
' built by string appends, posted to a test or production endpoint, checked by a GenericParse
' method for the carrier's status, and mapped by a Build...ResponseObject method that does nothing
' once IsError is set. Confirm must come first: it validates, then escapes and rewrites the
' caller's ShippingTransaction in place, and its reply's ShipmentDigest and test-server flag
' travel in the ShipConfirmResponse that ProcessShipAccept later reads. Void needs only a shipment
' identification number and optional tracking numbers, both cleaned before use, and each entry
' point returns the request text and raw reply, with a fresh error object replacing the result on
' failure.
Imports System.Xml

''' <summary>
''' Builds the carrier XML requests for confirm, accept and void, posts them through
''' ShippingUtilities.PostUpsRequest and maps the replies onto response objects. Each public call
''' carries its state in one ResponseBase: the request text goes into RequestBuilder, the reply
''' comes back in XMLResponse, and IsError with TransactionErrorMessage and TransactionErrorCode
''' stops the later steps once set.
''' </summary>
Friend Class UpsShipmentProcessor

    'test
    Private Const _ShipConfirmURLTest As String = "https://wwwcie.ups.com/ups.app/xml/ShipConfirm"
    ''' <summary>
    ''' The accept and void test endpoints pair with ProcessShipAccept and ProcessVoid, while the
    ''' confirm test endpoint just above pairs with ProcessShipConfirm; each Process function picks
    ''' between this group and the production group from its own _UseTestServers argument, not from
    ''' shared state.
    ''' </summary>
    Private Const _ShipAcceptURLTest As String = "https://wwwcie.ups.com/ups.app/xml/ShipAccept"
    Private Const _VoidShipmentURLTest As String = "https://wwwcie.ups.com/ups.app/xml/Void"
    'production
    Private Const _ShipConfirmURL As String = "https://www.ups.com/ups.app/xml/ShipConfirm"
    ''' <summary>
    ''' Production endpoints, used when _UseTestServers is False. A confirm made against the test
    ''' endpoint records that in ShipConfirmResponse._confirmationFlag, and ProcessShipAccept
    ''' refuses to send such a confirm's digest to the production accept endpoint.
    ''' </summary>
    Private Const _ShipAcceptURL As String = "https://www.ups.com/ups.app/xml/ShipAccept"
    Private Const _VoidShipmentURL As String = "https://www.ups.com/ups.app/xml/Void"


    Private Const _DisclaimerPageNumber As Integer = 5


    Private Const _CanadaZipCodeLength As Integer = 2
    Private Const _CanadaStateProvinceLength As Integer = 2

    'UPS REQUEST STRINGS
    'SHIP ACCEPT
    Private Sub BuildAccessRequestServiceXMLForShipment(_AccessRequestServiceSettings As UPSLicenseCredentials, _BuildXMLContainer As ResponseBase, _ShipConfirmResponse As ShipConfirmResponse)
        ' Called by ProcessShipAccept only after its guard checks pass, so _ShipConfirmResponse is
        ' known to be a successful confirm here. The method appends two complete documents to the
        ' same buffer, each with its own XML declaration: the access request carrying the licence
        ' number, user id and password, then the ShipmentAcceptRequest. The buffer is not cleared
        ' first, so it relies on receiving a fresh ResponseBase.
        _BuildXMLContainer.RequestBuilder.Append("<?xml version=""1.0""?>")
        _BuildXMLContainer.RequestBuilder.Append("<AccessRequest xml:lang=""en-US"">")
        _BuildXMLContainer.RequestBuilder.Append("<AccessLicenseNumber>" & _AccessRequestServiceSettings.UPSAccessLicenseNumber & "</AccessLicenseNumber>")
        _BuildXMLContainer.RequestBuilder.Append("<UserId>" & _AccessRequestServiceSettings.UPSUserID & "</UserId>")
        _BuildXMLContainer.RequestBuilder.Append("<Password>" & _AccessRequestServiceSettings.UPSPassword & "</Password>")
        _BuildXMLContainer.RequestBuilder.Append("</AccessRequest>")

        ' The second XML declaration starts the accept document directly after the closing
        ' AccessRequest tag; PostUpsRequest sends the whole buffer as one body.
        _BuildXMLContainer.RequestBuilder.Append("<?xml version=""1.0""?>")
        _BuildXMLContainer.RequestBuilder.Append("<ShipmentAcceptRequest>")
        _BuildXMLContainer.RequestBuilder.Append("<Request>")
        _BuildXMLContainer.RequestBuilder.Append("<TransactionReference>")
        _BuildXMLContainer.RequestBuilder.Append("<XpciVersion>1.0001</XpciVersion>")
        _BuildXMLContainer.RequestBuilder.Append("</TransactionReference>")
        _BuildXMLContainer.RequestBuilder.Append("<RequestAction>ShipAccept</RequestAction>")
        _BuildXMLContainer.RequestBuilder.Append("<RequestOption>01</RequestOption>")
        _BuildXMLContainer.RequestBuilder.Append("</Request>")
        ' The digest is the ShipmentDigest text that BuildConfirmResponseObject copied into
        ' _responseNotes from the confirm reply. It is appended as is, without escaping, so its
        ' text reaches the accept request exactly as the confirm reply returned it, and this one
        ' value links the accept to the earlier confirm.
        _BuildXMLContainer.RequestBuilder.Append("<ShipmentDigest>" & _ShipConfirmResponse._responseNotes & "</ShipmentDigest>")
        _BuildXMLContainer.RequestBuilder.Append("</ShipmentAcceptRequest>")

    End Sub

    ''' <summary>
    ''' Builds the void request from values ProcessVoid has already cleaned: the identification
    ''' number went through ValidateString and the tracking numbers through ValidateStringArray, so
    ''' the array is never Nothing and holds only non-empty, upper-cased strings with spaces
    ''' removed. Like the accept builder it writes an access request followed by a second document
    ''' in the same buffer.
    ''' </summary>
    Private Sub BuildAccessRequestServiceXMLForVoid(_AccessRequestServiceSettings As UPSLicenseCredentials, _VoidShipmentIdentificationNumber As String, _BuildXMLContainer As ResponseBase, _VirtualLadingTrackingNumbers As String())

        _BuildXMLContainer.RequestBuilder.Append("<?xml version=""1.0""?>")
        _BuildXMLContainer.RequestBuilder.Append("<AccessRequest xml:lang=""en-US"">")
        _BuildXMLContainer.RequestBuilder.Append("<AccessLicenseNumber>" & _AccessRequestServiceSettings.UPSAccessLicenseNumber & "</AccessLicenseNumber>")
        _BuildXMLContainer.RequestBuilder.Append("<UserId>" & _AccessRequestServiceSettings.UPSUserID & "</UserId>")
        _BuildXMLContainer.RequestBuilder.Append("<Password>" & _AccessRequestServiceSettings.UPSPassword & "</Password>")
        _BuildXMLContainer.RequestBuilder.Append("</AccessRequest>")

        _BuildXMLContainer.RequestBuilder.Append("<?xml version=""1.0""?>")
        _BuildXMLContainer.RequestBuilder.Append("<VoidShipmentRequest>")
        _BuildXMLContainer.RequestBuilder.Append("<Request>")
        _BuildXMLContainer.RequestBuilder.Append("<TransactionReference>")
        _BuildXMLContainer.RequestBuilder.Append("<XpciVersion>1.0001</XpciVersion>")
        _BuildXMLContainer.RequestBuilder.Append("</TransactionReference>")
        _BuildXMLContainer.RequestBuilder.Append("<RequestAction>1</RequestAction>")
        _BuildXMLContainer.RequestBuilder.Append("<RequestOption></RequestOption>")
        _BuildXMLContainer.RequestBuilder.Append("</Request>")

        ' ExpandedVoidShipment groups the shipment identification number with any tracking
        ' numbers, so one request can name the shipment and, optionally, the packages within it.
        _BuildXMLContainer.RequestBuilder.Append("<ExpandedVoidShipment>")

        _BuildXMLContainer.RequestBuilder.Append("<ShipmentIdentificationNumber>" & _VoidShipmentIdentificationNumber & "</ShipmentIdentificationNumber>")

        ' With an empty array the loop would not run anyway, so this test only makes the empty
        ' case explicit. Example: an array of two cleaned tracking numbers produces two
        ' TrackingNumber elements in array order, after the ShipmentIdentificationNumber element.
        If _VirtualLadingTrackingNumbers.Length <> 0 Then
            For i As Integer = 0 To _VirtualLadingTrackingNumbers.Length - 1
                _BuildXMLContainer.RequestBuilder.Append("<TrackingNumber>" & _VirtualLadingTrackingNumbers(i) & "</TrackingNumber>")
            Next

        End If

        _BuildXMLContainer.RequestBuilder.Append("</ExpandedVoidShipment>")

        _BuildXMLContainer.RequestBuilder.Append("</VoidShipmentRequest>")


    End Sub

    ''' <summary>
    ''' Writes the InternationalForms block inside ShipmentServiceOptions; it is called from
    ''' BuildShipConfirmXML, after validation and SanitizeShippingTransaction. It writes nothing
    ''' unless at least one of the CO, invoice, NAFTA CO or SED flags is set. Inside, the order is
    ''' fixed: form type list, Contacts, one Product per form (invoice, NAFTA CO, CO, SED), invoice
    ''' fields, blanket period, export date and carrier, then the SED fields.
    ''' </summary>
    Private Sub PopulateInternationalForms(_ShippingTransaction As ShippingTransaction, _BuildXMLContainer As ResponseBase)


        ' The same four flags appear in the outer condition of BuildShipConfirmXML that opens
        ' ShipmentServiceOptions, so whenever this block writes anything its parent element is
        ' already open.
        If _ShippingTransaction.InternationalForms.COForm.COFormFlag = True OrElse _ShippingTransaction.InternationalForms.InvoiceForm.InvoiceFormFlag = True OrElse _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True OrElse _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True Then
            _BuildXMLContainer.RequestBuilder.Append("<InternationalForms>")


            ' Each set flag adds its own FormType element, in the order CO, invoice, NAFTA CO,
            ' SED. Example: with the invoice and SED flags set, the list is 01 followed by 02, and
            ' the SED filing option follows immediately after 02.
            If _ShippingTransaction.InternationalForms.COForm.COFormFlag = True Then
                _BuildXMLContainer.RequestBuilder.Append("<FormType>03</FormType>")
            End If

            If _ShippingTransaction.InternationalForms.InvoiceForm.InvoiceFormFlag = True Then
                _BuildXMLContainer.RequestBuilder.Append("<FormType>01</FormType>")
            End If

            If _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True Then
                _BuildXMLContainer.RequestBuilder.Append("<FormType>04</FormType>")
            End If

            If _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True Then
                ' The SED filing option code from GetFilingOptionCode is written right after the
                ' SED form type, inside the same list rather than with the later SED fields.
                _BuildXMLContainer.RequestBuilder.Append("<FormType>02</FormType>")

                'optional sed filing options code
                _BuildXMLContainer.RequestBuilder.Append("<SEDFilingOption>" & _ShippingTransaction.InternationalForms.SEDForm.GetFilingOptionCode() & "</SEDFilingOption>")

            End If
            'contacts required if sed form is chosen ,optional if nafta co is chosen else not required

            If _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True OrElse _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True Then
                ' Contacts is opened only when SED or NAFTA CO is set; which children it holds
                ' depends on which of the two flags is set, and it is closed once after both
                ' branches.
                _BuildXMLContainer.RequestBuilder.Append("<Contacts>")
                If _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True Then


                    ' The forwarding agent is sent only when its own flag is set, while the
                    ' ultimate consignee below is written for every SED form. Its address fields
                    ' were passed through SanitizeXmlFields by SanitizeShippingTransaction before
                    ' this runs.
                    If _ShippingTransaction.InternationalForms.SEDForm.ForwardingAgentInformation.ForwardingAgentFlag = True Then
                        With _ShippingTransaction.InternationalForms.SEDForm.ForwardingAgentInformation
                            'FORWARDING AGENT
                            _BuildXMLContainer.RequestBuilder.Append("<ForwardAgent>")
                            _BuildXMLContainer.RequestBuilder.Append("<CompanyName>" & .CompanyOrName_Required & "</CompanyName>")
                            _BuildXMLContainer.RequestBuilder.Append("<TaxIdentificationNumber>" & .TaxIdentificationNumber_Required & "</TaxIdentificationNumber>")
                            _BuildXMLContainer.RequestBuilder.Append("<Address>")
                            _BuildXMLContainer.RequestBuilder.Append("<AddressLine1>" & .StreetAddress_Required & "</AddressLine1>")
                            ' Optional address parts are left out entirely when blank instead of
                            ' being sent as empty elements; the same pattern repeats for every
                            ' address in the request, while city and country are written even when
                            ' empty.
                            If .RoomFloorOrSuite <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine2>" & .RoomFloorOrSuite & "</AddressLine2>")
                            If .Department <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine3>" & .Department & "</AddressLine3>")
                            _BuildXMLContainer.RequestBuilder.Append("<City>" & .City_Required & "</City>")
                            If .StateProvinceCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<StateProvinceCode>" & .StateProvinceCode & "</StateProvinceCode>")
                            If .PostalCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & .PostalCode & "</PostalCode>")
                            _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & .CountryCode_Required & "</CountryCode>")
                            _BuildXMLContainer.RequestBuilder.Append("</Address>")
                            'LOOP IN VALIDATOR FOR SEL NUMBER AND CAPTURE SEL NUMBER
                            'NOT SENT TO UPS YET THERE IS NO XML TAG.
                            _BuildXMLContainer.RequestBuilder.Append("</ForwardAgent>")
                        End With
                    End If
                    ' The ultimate consignee is written for every SED form, with no flag check.
                    ' ValidateSEDUltimateConsignee has already required its city, street address,
                    ' company and country code, so these elements are never written empty here.
                    With _ShippingTransaction.InternationalForms.SEDForm.UltimateConsigneeInformation_Required
                        'ULTIMATE CONSIGNEE
                        _BuildXMLContainer.RequestBuilder.Append("<UltimateConsignee>")
                        _BuildXMLContainer.RequestBuilder.Append("<CompanyName>" & .CompanyOrName_Required & "</CompanyName>")
                        _BuildXMLContainer.RequestBuilder.Append("<Address>")
                        _BuildXMLContainer.RequestBuilder.Append("<AddressLine1>" & .StreetAddress_Required & "</AddressLine1>")
                        If .RoomFloorOrSuite <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine2>" & .RoomFloorOrSuite & "</AddressLine2>")
                        If .Department <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine3>" & .Department & "</AddressLine3>")
                        _BuildXMLContainer.RequestBuilder.Append("<City>" & .City_Required & "</City>")
                        If .StateProvinceCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<StateProvinceCode>" & .StateProvinceCode & "</StateProvinceCode>")
                        If .PostalCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & .PostalCode & "</PostalCode>")
                        _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & .CountryCode_Required & "</CountryCode>")
                        _BuildXMLContainer.RequestBuilder.Append("</Address>")
                        _BuildXMLContainer.RequestBuilder.Append("</UltimateConsignee>")
                    End With

                    ' The intermediate consignee is optional and guarded by its own flag; its
                    ' address was sanitized unconditionally, so whether it appears depends only on
                    ' this flag.
                    If _ShippingTransaction.InternationalForms.SEDForm.IntermediateConsigneeInformation.IntermediateConsigneeFlag = True Then

                        With _ShippingTransaction.InternationalForms.SEDForm.IntermediateConsigneeInformation
                            'INTERMEDIATE UOG-EE-5LL5Z
                            _BuildXMLContainer.RequestBuilder.Append("<IntermediateConsignee>")
                            _BuildXMLContainer.RequestBuilder.Append("<CompanyName>" & .CompanyOrName_Required & "</CompanyName>")
                            _BuildXMLContainer.RequestBuilder.Append("<Address>")
                            _BuildXMLContainer.RequestBuilder.Append("<AddressLine1>" & .StreetAddress_Required & "</AddressLine1>")
                            If .RoomFloorOrSuite <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine2>" & .RoomFloorOrSuite & "</AddressLine2>")
                            If .Department <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine3>" & .Department & "</AddressLine3>")
                            _BuildXMLContainer.RequestBuilder.Append("<City>" & .City_Required & "</City>")
                            If .StateProvinceCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<StateProvinceCode>" & .StateProvinceCode & "</StateProvinceCode>")
                            If .PostalCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & .PostalCode & "</PostalCode>")
                            _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & .CountryCode_Required & "</CountryCode>")
                            _BuildXMLContainer.RequestBuilder.Append("</Address>")
                            _BuildXMLContainer.RequestBuilder.Append("</IntermediateConsignee>")
                        End With
                    End If
                End If
                ' Producer is written only for a NAFTA CO form and comes after any SED contacts
                ' inside the same Contacts element.
                If _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True Then

                    'PRODUCER UNW-IP-6756C
                    _BuildXMLContainer.RequestBuilder.Append("<Producer>")

                    ' Local alias for the producer data; it keeps the rest of the block shorter
                    ' and refers to the same object as the transaction's property.
                    Dim _PData As _PProducerData = _ShippingTransaction.InternationalForms.NaftaCOForm.ProducerInformation_Required
                    'OPTIONAL
                    If _PData.ProducerOption_Required <> _PProducerData.ProducerOptions.NONE Then
                        _BuildXMLContainer.RequestBuilder.Append("<Option>" & _PData.TranslateProducerOption & "</Option>")
                    End If
                    ' Reached only when no producer option is chosen; the company name, street,
                    ' city and country were required by ValidateNaftaProducerInformation, so only
                    ' room, department, state, postal code and tax id may be blank here.
                    If _PData.ProducerOption_Required = _PProducerData.ProducerOptions.NONE Then
                        _BuildXMLContainer.RequestBuilder.Append("<CompanyName>" & _PData.CompanyOrName & "</CompanyName>")
                        _BuildXMLContainer.RequestBuilder.Append("<Address>")
                        _BuildXMLContainer.RequestBuilder.Append("<AddressLine1>" & _PData.StreetAddress & "</AddressLine1>")
                        If _PData.RoomFloorOrSuite <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine2>" & _PData.RoomFloorOrSuite & "</AddressLine2>")
                        If _PData.Department <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine3>" & _PData.Department & "</AddressLine3>")
                        _BuildXMLContainer.RequestBuilder.Append("<City>" & _PData.City & "</City>")
                        If _PData.StateProvinceCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<StateProvinceCode>" & _PData.StateProvinceCode & "</StateProvinceCode>")
                        If _PData.PostalCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & _PData.PostalCode & "</PostalCode>")
                        _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & _PData.CountryCode & "</CountryCode>")
                        _BuildXMLContainer.RequestBuilder.Append("</Address>")

                        ' The tax id is written after the Address element, inside Producer, and
                        ' only when present.
                        If _PData.TaxIdentificationNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<TaxIdentificationNumber>" & _PData.TaxIdentificationNumber & "</TaxIdentificationNumber>")
                    End If

                    _BuildXMLContainer.RequestBuilder.Append("</Producer>")

                End If
                ' Closes the Contacts element opened above; both the SED and NAFTA branches end
                ' before this, so the element is balanced whichever flags are set.
                _BuildXMLContainer.RequestBuilder.Append("</Contacts>")
            End If

            'PRODUCT FOR SHIPMENT UNW-IP-94E56

            'INVOICE PRODUCT UNW-E-FEB23
            If _ShippingTransaction.InternationalForms.InvoiceForm.InvoiceFormFlag = True Then

                ' The invoice product carries its own FormType again inside Product, so each
                ' Product names the form it belongs to even though the form list was already
                ' written.
                _BuildXMLContainer.RequestBuilder.Append("<Product>")
                _BuildXMLContainer.RequestBuilder.Append("<FormType>01</FormType>")
                _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.DescriptionField1_Required & "</Description>")

                ' Up to three Description elements are sent; the first is required by
                ' ValidateInternationalForms, the other two are added only when filled.
                If _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.DescriptionField2 <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.DescriptionField2 & "</Description>")
                If _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.DescriptionField3 <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.DescriptionField3 & "</Description>")


                _BuildXMLContainer.RequestBuilder.Append("<Unit>")
                ' Quantity and its unit code; the code comes from
                ' TranslateProductQuantityUnitOfMeasure rather than from the enum name.
                _BuildXMLContainer.RequestBuilder.Append("<Number>" & _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductQuantity_Required & "</Number>")
                _BuildXMLContainer.RequestBuilder.Append("<UnitOfMeasurement>")
                _BuildXMLContainer.RequestBuilder.Append("<Code>" & _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.TranslateProductQuantityUnitOfMeasure & "</Code>")
                ' A free-text unit description is added only when the unit is OTH, so every other
                ' unit is sent by code alone.
                If _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductQuantityUnitOfMeasure_Required = _PInvoiceCommodityContentContainer.ProductQuantityUnitOfMeasures.OTH Then
                    _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductQuantityUnitOfMeasureDescription & "</Description>")
                End If
                _BuildXMLContainer.RequestBuilder.Append("</UnitOfMeasurement>")
                _BuildXMLContainer.RequestBuilder.Append("<Value>" & _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductMonetaryValue_Required & "</Value>")
                _BuildXMLContainer.RequestBuilder.Append("</Unit>")

                ' Commodity code and part number are optional for the invoice; the origin country
                ' is always written and was replaced earlier by
                ' UpsShippingHelpers.ResolveCountryAlias in SanitizeShippingTransaction.
                If _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.CommodityCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<CommodityCode>" & _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.CommodityCode & "</CommodityCode>")
                If _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductPartNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PartNumber>" & _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductPartNumber & "</PartNumber>")
                _BuildXMLContainer.RequestBuilder.Append("<OriginCountryCode>" & _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductOriginCountryCode_Required & "</OriginCountryCode>")

                _BuildXMLContainer.RequestBuilder.Append("</Product>")

            End If

            ' The NAFTA CO product follows the invoice product, so when both forms are set the
            ' request holds two Product elements, one per form type.
            If _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True Then

                'NAFTA PRODUCT FOR RETURN SHIPMENT UNW-IP-2531A
                _BuildXMLContainer.RequestBuilder.Append("<Product>")
                _BuildXMLContainer.RequestBuilder.Append("<FormType>04</FormType>")
                _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.DescriptionField1_Required & "</Description>")
                If _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.DescriptionField2 <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.DescriptionField2 & "</Description>")
                If _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.DescriptionField3 <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.DescriptionField3 & "</Description>")
                ' Unlike the invoice product, the commodity code is written without a blank check
                ' for NAFTA CO.
                _BuildXMLContainer.RequestBuilder.Append("<CommodityCode>" & _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.CommodityCode_Required & "</CommodityCode>")
                ' The origin country is optional here; ValidateInternationalForms requires it only
                ' when the sold-to and producer checks pass and joint production is not indicated.
                If _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.ProductOriginCountryCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<OriginCountryCode>" & _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.ProductOriginCountryCode & "</OriginCountryCode>")

                'EMPTY NODE
                If _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.JointProductionIndicator = True Then
                    ' JointProductionIndicator is an empty element whose presence is the whole
                    ' value; False writes nothing at all.
                    _BuildXMLContainer.RequestBuilder.Append("<JointProductionIndicator/>")
                End If
                'JointProductionIndicator
                _BuildXMLContainer.RequestBuilder.Append("<NetCostCode>" & _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.ProductNetCostCode_Required.ToString & "</NetCostCode>")
                ' Only the begin flag is checked; ValidateInternationalForms rejects a NAFTA form
                ' where exactly one of begin and end was entered, so by this point both dates
                ' exist or neither does.
                If _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.HasProductNetCostDateRangeBeginBeenEntered = True Then
                    _BuildXMLContainer.RequestBuilder.Append("<NetCostDateRange>")
                    _BuildXMLContainer.RequestBuilder.Append("<BeginDate>" & ShippingUtilities.FormatDateCompact(_ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.ProductNetCostDateRangeBegin) & "</BeginDate>")
                    _BuildXMLContainer.RequestBuilder.Append("<EndDate>" & ShippingUtilities.FormatDateCompact(_ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.ProductNetCostDateRangeEnd) & "</EndDate>")
                    _BuildXMLContainer.RequestBuilder.Append("</NetCostDateRange>")
                End If
                ' The preference criteria go out as the enum name via ToString, and the producer
                ' info through TranslateProducerInfo.
                _BuildXMLContainer.RequestBuilder.Append("<PreferenceCriteria>" & _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.ProductPreferenceCriteria_Required.ToString & "</PreferenceCriteria>")
                'TR-32010
                _BuildXMLContainer.RequestBuilder.Append("<ProducerInfo>" & _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.TranslateProducerInfo & "</ProducerInfo>")
                _BuildXMLContainer.RequestBuilder.Append("</Product>")


            End If


            'COMMODITY CONTENTS FOR SHIPMENT CO
            If _ShippingTransaction.InternationalForms.COForm.COFormFlag = True Then

                ' The CO product carries marks and numbers, a package count and a weight, but no
                ' commodity or origin fields.
                _BuildXMLContainer.RequestBuilder.Append("<Product>")
                _BuildXMLContainer.RequestBuilder.Append("<FormType>03</FormType>")
                _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.DescriptionField1_Required & "</Description>")

                If _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.DescriptionField2 <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.DescriptionField2 & "</Description>")
                If _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.DescriptionField3 <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.DescriptionField3 & "</Description>")
                If _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.ProductMarksAndNumbers <> "" Then _BuildXMLContainer.RequestBuilder.Append("<MarksAndNumbers>" & _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.ProductMarksAndNumbers & "</MarksAndNumbers>")

                ' The package count and weight are written without blank checks;
                ' ValidateInternationalForms checks only the first description for the CO form.
                _BuildXMLContainer.RequestBuilder.Append("<NumberOfPackagesPerCommodity>" & _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.NumberOfPackages_Required & "</NumberOfPackagesPerCommodity>")
                _BuildXMLContainer.RequestBuilder.Append("<ProductWeight>")
                _BuildXMLContainer.RequestBuilder.Append("<UnitOfMeasurement>")
                ' The weight unit is sent as the enum name; the same applies to the SED product
                ' weight below.
                _BuildXMLContainer.RequestBuilder.Append("<Code>" & _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.ProductWeightUnitOfMeasure_Required.ToString & "</Code>")
                _BuildXMLContainer.RequestBuilder.Append("</UnitOfMeasurement>")
                _BuildXMLContainer.RequestBuilder.Append("<Weight>" & _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.ProductWeight_Required & "</Weight>")
                _BuildXMLContainer.RequestBuilder.Append("</ProductWeight>")

                _BuildXMLContainer.RequestBuilder.Append("</Product>")


            End If

            'sed shipping tool
            If _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True Then

                ' The With block names the SED commodity contents, but most lines inside still
                ' spell out the full path, which reaches the same object.
                With _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required
                    _BuildXMLContainer.RequestBuilder.Append("<Product>")
                    _BuildXMLContainer.RequestBuilder.Append("<FormType>02</FormType>")
                    'DESCRIPTION
                    _BuildXMLContainer.RequestBuilder.Append("<Description>" & .DescriptionField1_Required & "</Description>")
                    If _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.DescriptionField2 <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.DescriptionField2 & "</Description>")
                    If _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.DescriptionField3 <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.DescriptionField3 & "</Description>")

                    'WEIGHT
                    _BuildXMLContainer.RequestBuilder.Append("<ProductWeight>")
                    _BuildXMLContainer.RequestBuilder.Append("<UnitOfMeasurement>")
                    _BuildXMLContainer.RequestBuilder.Append("<Code>" & _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ProductWeightUnitOfMeasure_Required.ToString & "</Code>")
                    _BuildXMLContainer.RequestBuilder.Append("</UnitOfMeasurement>")
                    _BuildXMLContainer.RequestBuilder.Append("<Weight>" & _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ProductWeight_Required & "</Weight>")
                    _BuildXMLContainer.RequestBuilder.Append("</ProductWeight>")

                    ' The vehicle id is optional and omitted when blank.
                    If _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.VehicleID <> "" Then _BuildXMLContainer.RequestBuilder.Append("<VehicleID>" & _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.VehicleID & "</VehicleID>")


                    'SCHEDULE B
                    _BuildXMLContainer.RequestBuilder.Append("<ScheduleB>")
                    _BuildXMLContainer.RequestBuilder.Append("<Number>" & _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ScheduleBNumber_Required & "</Number>")

                    'TR-16346
                    If _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ScheduleBUnitOfMeasure_Required <> _PSEDCommodityContentContainer.ScheduleBUnitOfMeasures.X Then
                        _BuildXMLContainer.RequestBuilder.Append("<Quantity>" & _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ScheduleBQuantity & "</Quantity>")
                    End If

                    _BuildXMLContainer.RequestBuilder.Append("<UnitOfMeasurement>")
                    _BuildXMLContainer.RequestBuilder.Append("<Code>" & _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ScheduleBUnitOfMeasure_Required.ToString & "</Code>")
                    _BuildXMLContainer.RequestBuilder.Append("</UnitOfMeasurement>")
                    _BuildXMLContainer.RequestBuilder.Append("</ScheduleB>")

                    ' The export type is translated by TranslateExportType; the SED total value is
                    ' written unconditionally.
                    _BuildXMLContainer.RequestBuilder.Append("<ExportType>" & _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.TranslateExportType & "</ExportType>")
                    _BuildXMLContainer.RequestBuilder.Append("<SEDTotalValue>" & _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ProductTotalValue_Required & "</SEDTotalValue>")

                    _BuildXMLContainer.RequestBuilder.Append("</Product>")
                End With
            End If

            If _ShippingTransaction.InternationalForms.InvoiceForm.InvoiceFormFlag = True Then


                ' The invoice's own fields follow all Product elements; they sit directly under
                ' InternationalForms, not inside a Product.
                With _ShippingTransaction.InternationalForms.InvoiceForm

                    'optional fields
                    If .InvoiceNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<InvoiceNumber>" & .InvoiceNumber & "</InvoiceNumber>")
                    ' The invoice date is written only when its entered flag is set;
                    ' ValidateInternationalForms demands it for forward shipments, so a missing
                    ' date here means a return service.
                    If .HasInvoiceDateBeenEntered = True Then _BuildXMLContainer.RequestBuilder.Append("<InvoiceDate>" & ShippingUtilities.FormatDateCompact(.InvoiceDate) & "</InvoiceDate>")
                    If .PurchaseOrderNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PurchaseOrderNumber>" & .PurchaseOrderNumber & "</PurchaseOrderNumber>")
                    ' The None value of TermsOfShipment suppresses the element; any other member
                    ' is sent by its enum name.
                    If .TermOfShipment <> _PInvoiceForm.TermsOfShipment.None Then _BuildXMLContainer.RequestBuilder.Append("<TermsOfShipment>" & .TermOfShipment.ToString & "</TermsOfShipment>")


                    'REQUIRED FIELDS
                    _BuildXMLContainer.RequestBuilder.Append("<ReasonForExport>" & .ReasonForExport_Required & "</ReasonForExport>")


                    'optional fields
                    If .Comments <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Comments>" & .Comments & "</Comments>")
                    ' The declaration statement is optional, as are the comments above; both were
                    ' escaped by SanitizeShippingTransaction.
                    If .DeclarationStatement <> "" Then _BuildXMLContainer.RequestBuilder.Append("<DeclarationStatement>" & .DeclarationStatement & "</DeclarationStatement>")

                    'optional fields
                    If .DiscountMonetaryValue <> 0 Then
                        _BuildXMLContainer.RequestBuilder.Append("<Discount>")
                        _BuildXMLContainer.RequestBuilder.Append("<MonetaryValue>" & .DiscountMonetaryValue & "</MonetaryValue>")
                        _BuildXMLContainer.RequestBuilder.Append("</Discount>")
                    End If

                    ' Freight charges follow the zero-means-absent rule of the discount above.
                    If .FreightChargesMonetaryValue <> 0 Then
                        _BuildXMLContainer.RequestBuilder.Append("<FreightCharges>")
                        _BuildXMLContainer.RequestBuilder.Append("<MonetaryValue>" & .FreightChargesMonetaryValue & "</MonetaryValue>")
                        _BuildXMLContainer.RequestBuilder.Append("</FreightCharges>")
                    End If

                    ' Insurance charges likewise appear only when non-zero.
                    If .InsuranceChargesMonetaryValue <> 0 Then
                        _BuildXMLContainer.RequestBuilder.Append("<InsuranceCharges>")
                        _BuildXMLContainer.RequestBuilder.Append("<MonetaryValue>" & .InsuranceChargesMonetaryValue & "</MonetaryValue>")
                        _BuildXMLContainer.RequestBuilder.Append("</InsuranceCharges>")
                    End If

                    ' Other charges also carry a description, which is written even when blank
                    ' whenever the amount is non-zero.
                    If .OtherchargesMonetaryValue <> 0 Then
                        _BuildXMLContainer.RequestBuilder.Append("<OtherCharges>")
                        _BuildXMLContainer.RequestBuilder.Append("<MonetaryValue>" & .OtherchargesMonetaryValue & "</MonetaryValue>")
                        _BuildXMLContainer.RequestBuilder.Append("<Description>" & .OtherChargesDescription & "</Description>")
                        _BuildXMLContainer.RequestBuilder.Append("</OtherCharges>")
                    End If

                    ' The currency code is written for every invoice form, even when none of the
                    ' optional charge blocks above was written.
                    _BuildXMLContainer.RequestBuilder.Append("<CurrencyCode>" & .MonetaryValueCurrencyCode.ToString & "</CurrencyCode>")

                End With



            End If

            ' Both blanket period dates are written unconditionally because
            ' ValidateInternationalForms rejects a NAFTA form missing either one.
            If _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True Then

                'BLANKET PERIOD UNW-Z-82A66
                _BuildXMLContainer.RequestBuilder.Append("<BlanketPeriod>")
                _BuildXMLContainer.RequestBuilder.Append("<BeginDate>" & ShippingUtilities.FormatDateCompact(_ShippingTransaction.InternationalForms.NaftaCOForm.BlanketPeriodBeginDate_Required) & "</BeginDate>")
                _BuildXMLContainer.RequestBuilder.Append("<EndDate>" & ShippingUtilities.FormatDateCompact(_ShippingTransaction.InternationalForms.NaftaCOForm.BlanketPeriodEndDate_Required) & "</EndDate>")
                _BuildXMLContainer.RequestBuilder.Append("</BlanketPeriod>")


            End If

            'UNW-IP-0858F
            'export date if co form
            'EXPORTING CARRIER IS OPTIONAL FOR NAFTA CO
            'IF SEDform present we do not check for naftaco, we check cod ONLY.
            If _ShippingTransaction.InternationalForms.COForm.COFormFlag = True Then


                ' The CO export date falls back to the SED form's shared date.
                ' ValidateInternationalForms allows a CO form without its own date only when a SED
                ' form with an entered date is present. Example: CO without date plus SED dated
                ' the 5th sends the 5th; CO with its own date sends that date regardless of SED.
                _BuildXMLContainer.RequestBuilder.Append("<ExportDate>")
                If _ShippingTransaction.InternationalForms.COForm.HasExportDateBeenEntered = True Then

                    _BuildXMLContainer.RequestBuilder.Append(ShippingUtilities.FormatDateCompact(_ShippingTransaction.InternationalForms.COForm.ExportDate_Required_Shared))
                Else
                    'export date shared
                    _BuildXMLContainer.RequestBuilder.Append(ShippingUtilities.FormatDateCompact(_ShippingTransaction.InternationalForms.SEDForm.ExportDate_Required_Shared))

                End If
                _BuildXMLContainer.RequestBuilder.Append("</ExportDate>")

                'UNW-IP-DD211
                'EXPORTING CARRIER TAG
                _BuildXMLContainer.RequestBuilder.Append("<ExportingCarrier>")
                ' The exporting carrier falls back to the SED value the same way; validation
                ' ensures one of the two is filled when the CO form is set.
                If _ShippingTransaction.InternationalForms.COForm.ExportingCarrier_Required_Shared <> "" Then

                    _BuildXMLContainer.RequestBuilder.Append(_ShippingTransaction.InternationalForms.COForm.ExportingCarrier_Required_Shared)

                Else
                    'exporting carrier shared
                    _BuildXMLContainer.RequestBuilder.Append(_ShippingTransaction.InternationalForms.SEDForm.ExportingCarrier_Shared)

                End If
                _BuildXMLContainer.RequestBuilder.Append("</ExportingCarrier>")


            End If

            'not co form 
            If _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True Then

                ' When the CO form is also set, its block above already wrote ExportDate and
                ' ExportingCarrier, so SED writes its own pair only without CO; the request never
                ' holds these elements twice.
                If _ShippingTransaction.InternationalForms.COForm.COFormFlag = False Then
                    _BuildXMLContainer.RequestBuilder.Append("<ExportDate>" & ShippingUtilities.FormatDateCompact(_ShippingTransaction.InternationalForms.SEDForm.ExportDate_Required_Shared) & "</ExportDate>")
                    'EXPORTING CARRIER
                    _BuildXMLContainer.RequestBuilder.Append("<ExportingCarrier>" & _ShippingTransaction.InternationalForms.SEDForm.ExportingCarrier_Shared & "</ExportingCarrier>")

                End If
                'OPTIONAL
                If _ShippingTransaction.InternationalForms.SEDForm.CarrierID <> "" Then _BuildXMLContainer.RequestBuilder.Append("<CarrierID>" & _ShippingTransaction.InternationalForms.SEDForm.CarrierID & "</CarrierID>")
                'UNW-IP-E33E2
                'INBOND
                _BuildXMLContainer.RequestBuilder.Append("<InBondCode>" & _ShippingTransaction.InternationalForms.SEDForm.InBondCode_Required & "</InBondCode>")
                'UNW-Z-C9619
                'IF INBOND IS NOT "not in bond" the ENTRY NUMBER IS REQUIRED
                If _ShippingTransaction.InternationalForms.SEDForm.InBondCode_Required <> _PSEDForm.InBondCodes.Not_in_Bond Then
                    ' The entry number is sent only when the in-bond code differs from
                    ' Not_in_Bond, and the in-bond code itself is written just above for every SED
                    ' form.
                    _BuildXMLContainer.RequestBuilder.Append("<EntryNumber>" & _ShippingTransaction.InternationalForms.SEDForm.EntryNumber & "</EntryNumber>")
                End If


                'UNW-IP-77E44
                'POINT OF ORIGIN 
                _BuildXMLContainer.RequestBuilder.Append("<PointOfOrigin>" & _ShippingTransaction.InternationalForms.SEDForm.PointOfOrigin_Required & "</PointOfOrigin>")

                'UNW-E-05314
                'MODE OF TRANSPORT
                _BuildXMLContainer.RequestBuilder.Append("<ModeOfTransport>" & _ShippingTransaction.InternationalForms.SEDForm.TranslateModeOfTransport & "</ModeOfTransport>")

                'UNW-IP-0B533
                'PORT OF EXPORT
                If _ShippingTransaction.InternationalForms.SEDForm.PortOfExport <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PortOfExport>" & _ShippingTransaction.InternationalForms.SEDForm.PortOfExport & "</PortOfExport>")

                'UNW-IP
                'PORT OF UNLOADING
                If _ShippingTransaction.InternationalForms.SEDForm.PortOfUnloading <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PortOfUnloading>" & _ShippingTransaction.InternationalForms.SEDForm.PortOfUnloading & "</PortOfUnloading>")

                'loading pier
                If _ShippingTransaction.InternationalForms.SEDForm.LoadingPier <> "" Then _BuildXMLContainer.RequestBuilder.Append("<LoadingPier>" & _ShippingTransaction.InternationalForms.SEDForm.LoadingPier & "</LoadingPier>")

                'PARTIES TO TRANSACTION UNW-IP-C7AB1
                _BuildXMLContainer.RequestBuilder.Append("<PartiesToTransaction>" & _ShippingTransaction.InternationalForms.SEDForm.TranslatePartiesToTransaction & "</PartiesToTransaction>")

                'UNW-IP-87460
                'EMPTY NODE
                If _ShippingTransaction.InternationalForms.SEDForm.RoutedExportTransactionIndicator = True Then
                    ' Both indicators are empty elements sent only when their flag is True.
                    _BuildXMLContainer.RequestBuilder.Append("<RoutedExportTransactionIndicator/>")
                End If

                'UNW-IP-99354
                'EMPTY NODE
                If _ShippingTransaction.InternationalForms.SEDForm.ContainerizedIndicator = True Then
                    _BuildXMLContainer.RequestBuilder.Append("<ContainerizedIndicator/>")
                End If

                'UNW-LIC
                _BuildXMLContainer.RequestBuilder.Append("<License>")

                'UNW-Z-57F50
                'EXCEPTION CODE OR LICENSE NUMBER AND DATE REQUIRED

                If _ShippingTransaction.InternationalForms.SEDForm.LicenseExceptionCode = _PSEDForm.LicenseExceptionCodes.None Then
                    ' With no licence exception code, the licence number and date are sent;
                    ' ValidateInternationalForms has required both in that case. Any other
                    ' exception code is sent by its enum name and the number and date are left
                    ' out.
                    _BuildXMLContainer.RequestBuilder.Append("<Number>" & _ShippingTransaction.InternationalForms.SEDForm.LicenseNumber & "</Number>")
                    _BuildXMLContainer.RequestBuilder.Append("<Date>" & ShippingUtilities.FormatDateCompact(_ShippingTransaction.InternationalForms.SEDForm.LicenseDate) & "</Date>")
                Else
                    _BuildXMLContainer.RequestBuilder.Append("<ExceptionCode>" & _ShippingTransaction.InternationalForms.SEDForm.LicenseExceptionCode.ToString & "</ExceptionCode>")
                End If
                _BuildXMLContainer.RequestBuilder.Append("</License>")

                'UNW-IP-38BD1 ECCN NUMBER
                Select Case _ShippingTransaction.InternationalForms.SEDForm.LicenseExceptionCode
                    ' An ECCN number is attached only for these five exception codes; None and
                    ' every other code send no ECCNNumber element.
                    Case _PSEDForm.LicenseExceptionCodes.CIV, _PSEDForm.LicenseExceptionCodes.CTP, _PSEDForm.LicenseExceptionCodes.ENC, _PSEDForm.LicenseExceptionCodes.KMI, _PSEDForm.LicenseExceptionCodes.LVS
                        ' The ECCN value is written as given when one of these codes is chosen,
                        ' with no blank check; SanitizeShippingTransaction escaped it earlier.
                        _BuildXMLContainer.RequestBuilder.Append("<ECCNNumber>" & _ShippingTransaction.InternationalForms.SEDForm.ECCNNumber & "</ECCNNumber>")
                End Select

            End If

            ' Closes InternationalForms inside the same outer If that opened it, so the element is
            ' balanced whether or not any inner section wrote content.
            _BuildXMLContainer.RequestBuilder.Append("</InternationalForms>")

        End If

    End Sub


    ''' <summary>
    ''' Writes the whole confirm request; ProcessShipConfirm calls it only after every validator
    ''' passed and SanitizeShippingTransaction escaped the free-text fields. The Shipment children
    ''' follow a fixed order: RateInformation, ReturnService, Description, DocumentsOnly, Shipper,
    ''' ShipTo, ShipFrom, SoldTo, ItemizedPaymentInformation, GoodsNotInFreeCirculationIndicator,
    ''' reference numbers, Service, InvoiceLineTotal, ShipmentServiceOptions, then one Package per
    ''' package. ValidatedServiceCode is the code GetShippingServiceCode produced.
    ''' </summary>
    Private Sub BuildShipConfirmXML(_AccessRequestServiceSettings As UPSLicenseCredentials, _ShippingTransaction As ShippingTransaction, ValidatedServiceCode As String, _BuildXMLContainer As ResponseBase)

        ' Two complete documents, each with its own XML declaration, are appended to the same
        ' buffer: first the access request with the credentials, then the shipment request.
        ' RequestBuilder is also returned to the caller as the request text.
        _BuildXMLContainer.RequestBuilder.Append("<?xml version=""1.0""?>")
        _BuildXMLContainer.RequestBuilder.Append("<AccessRequest xml:lang=""en-US"">")
        _BuildXMLContainer.RequestBuilder.Append("<AccessLicenseNumber>" & _AccessRequestServiceSettings.UPSAccessLicenseNumber & "</AccessLicenseNumber>")
        _BuildXMLContainer.RequestBuilder.Append("<UserId>" & _AccessRequestServiceSettings.UPSUserID & "</UserId>")
        _BuildXMLContainer.RequestBuilder.Append("<Password>" & _AccessRequestServiceSettings.UPSPassword & "</Password>")
        _BuildXMLContainer.RequestBuilder.Append("</AccessRequest>")

        _BuildXMLContainer.RequestBuilder.Append("<?xml version=""1.0""?>")
        _BuildXMLContainer.RequestBuilder.Append("<ShipmentConfirmRequest xml:lang=""en-US"">")
        _BuildXMLContainer.RequestBuilder.Append("<Request>")
        _BuildXMLContainer.RequestBuilder.Append("<TransactionReference>")
        _BuildXMLContainer.RequestBuilder.Append("<XpciVersion>1.0001</XpciVersion>")
        _BuildXMLContainer.RequestBuilder.Append("</TransactionReference>")
        _BuildXMLContainer.RequestBuilder.Append("<RequestAction>ShipConfirm</RequestAction>")
        ' AddressValidationFlag picks validate or nonvalidate as the request option; this is the
        ' only place the flag is read.
        If _ShippingTransaction.AddressValidationFlag = True Then
            _BuildXMLContainer.RequestBuilder.Append("<RequestOption>validate</RequestOption>")
        Else
            _BuildXMLContainer.RequestBuilder.Append("<RequestOption>nonvalidate</RequestOption>")
        End If
        _BuildXMLContainer.RequestBuilder.Append("</Request>")
        _BuildXMLContainer.RequestBuilder.Append("<LabelSpecification>")
        _BuildXMLContainer.RequestBuilder.Append("<LabelPrintMethod>")
        ' LabelFormat goes out by enum name as the print method code.
        _BuildXMLContainer.RequestBuilder.Append("<Code>" & _ShippingTransaction.LabelFormat.ToString & "</Code>")
        _BuildXMLContainer.RequestBuilder.Append("</LabelPrintMethod>")
        ' EPL and SPL get a fixed stock size of 4 by 6. Every other format, GIF included, gets the
        ' HTTP user agent and an image format code. ProcessShipConfirm rejects GIF with an empty
        ' user agent before this runs.
        If _ShippingTransaction.LabelFormat = UPSShippingService.LabelFormats.EPL OrElse _ShippingTransaction.LabelFormat = UPSShippingService.LabelFormats.SPL Then
            _BuildXMLContainer.RequestBuilder.Append("<LabelStockSize>")
            _BuildXMLContainer.RequestBuilder.Append("<Height>4</Height>")
            _BuildXMLContainer.RequestBuilder.Append("<Width>6</Width>")
            _BuildXMLContainer.RequestBuilder.Append("</LabelStockSize>")
        Else
            ' The user agent was escaped by SanitizeShippingTransaction; for formats other than
            ' GIF it may be blank and is then sent as an empty element.
            _BuildXMLContainer.RequestBuilder.Append("<HTTPUserAgent>" & _ShippingTransaction.HTTPUserAgent & "</HTTPUserAgent>")

            _BuildXMLContainer.RequestBuilder.Append("<LabelImageFormat>")
            _BuildXMLContainer.RequestBuilder.Append("<Code>" & _ShippingTransaction.LabelFormat.ToString & "</Code>")
            _BuildXMLContainer.RequestBuilder.Append("</LabelImageFormat>")
        End If

        _BuildXMLContainer.RequestBuilder.Append("</LabelSpecification>")
        _BuildXMLContainer.RequestBuilder.Append("<Shipment>")

        'optional
        'negotiated rates

        If _ShippingTransaction.RequestNegotiatedRates = True Then

            ' NegotiatedRatesIndicator asks for negotiated rates, which BuildConfirmResponseObject
            ' and BuildAcceptResponseObject read back from
            ' NegotiatedRates/NetSummaryCharges/GrandTotal when the reply holds them.
            _BuildXMLContainer.RequestBuilder.Append("<RateInformation>")
            _BuildXMLContainer.RequestBuilder.Append("<NegotiatedRatesIndicator/>")
            _BuildXMLContainer.RequestBuilder.Append("</RateInformation>")


        End If

        'RETURN SHIPMENT ( RS1, RS2, RS3 )
        If _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True Then

            ' The return service code is concatenated with &, which in Visual Basic turns an enum
            ' into its underlying number, unlike the ToString calls elsewhere that send the member
            ' name.
            _BuildXMLContainer.RequestBuilder.Append("<ReturnService>")
            _BuildXMLContainer.RequestBuilder.Append("<Code>" & _ShippingTransaction.ReturnServiceInformation.ReturnServiceCode & "</Code>")
            _BuildXMLContainer.RequestBuilder.Append("</ReturnService>")

        End If


        'OPTIONAL SHIPMENT DESCRIPTION
        'CHECKED
        If _ShippingTransaction.InternationalAttributes.ShipmentDescription <> "" Then
            ' The shipment description is optional and escaped earlier in
            ' SanitizeShippingTransaction.
            _BuildXMLContainer.RequestBuilder.Append("<Description>" & _ShippingTransaction.InternationalAttributes.ShipmentDescription & "</Description>")
        End If

        ' DocumentsOnly is an empty element sent only when the flag is True.
        If _ShippingTransaction.InternationalAttributes.DocumentsOnlyFlag = True Then
            _BuildXMLContainer.RequestBuilder.Append("<DocumentsOnly/>")
        End If

        'Write the shipper information to memory
        '-------------------------------------
        With _ShippingTransaction.ShipperInformation_Required
            ' Shipper contact fields are optional and omitted when blank; the account number,
            ' street, city and country are written without checks. Note that the shipper writes
            ' TaxIdentificationNumber before EMailAddress, while ShipTo uses a different order of
            ' its contact fields.
            _BuildXMLContainer.RequestBuilder.Append("<Shipper>")
            _BuildXMLContainer.RequestBuilder.Append("<Name>" & .CompanyOrName_Required & "</Name>")
            If .AttentionTo <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AttentionName>" & .AttentionTo & "</AttentionName>")
            If .PhoneNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PhoneNumber>" & .PhoneNumber & "</PhoneNumber>")
            If .FaxNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<FaxNumber>" & .FaxNumber & "</FaxNumber>")
            If .TaxIDNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<TaxIdentificationNumber>" & .TaxIDNumber & "</TaxIdentificationNumber>")
            If .EmailAddress <> "" Then _BuildXMLContainer.RequestBuilder.Append("<EMailAddress>" & .EmailAddress & "</EMailAddress>")

            ' The shipper account number also serves as the billed account when a prepaid charge
            ' bills the shipper's account, in both the transportation and the duties charge below.
            _BuildXMLContainer.RequestBuilder.Append("<ShipperNumber>" & .UPSAccountNumber_Required & "</ShipperNumber>")
            _BuildXMLContainer.RequestBuilder.Append("<Address>")
            _BuildXMLContainer.RequestBuilder.Append("<AddressLine1>" & .StreetAddress_Required & "</AddressLine1>")
            If .RoomFloorOrSuite <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine2>" & .RoomFloorOrSuite & "</AddressLine2>")
            If .Department <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine3>" & .Department & "</AddressLine3>")
            _BuildXMLContainer.RequestBuilder.Append("<City>" & .City_Required & "</City>")
            If .StateProvinceCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<StateProvinceCode>" & .StateProvinceCode & "</StateProvinceCode>")
            If .PostalCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & .PostalCode & "</PostalCode>")
            _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & .CountryCode & "</CountryCode>")
            _BuildXMLContainer.RequestBuilder.Append("</Address>")
            _BuildXMLContainer.RequestBuilder.Append("</Shipper>")
        End With

        'Write the Ship To information to memory
        '-----------------------------------------
        With _ShippingTransaction.ConsigneeInformation
            ' ShipTo may start with a LocationID; everything else mirrors the shipper address,
            ' except that city is read from City rather than City_Required.
            _BuildXMLContainer.RequestBuilder.Append("<ShipTo>")
            If .LocationID <> "" Then _BuildXMLContainer.RequestBuilder.Append("<LocationID>" & .LocationID & "</LocationID>")
            _BuildXMLContainer.RequestBuilder.Append("<CompanyName>" & .CompanyOrName_Required & "</CompanyName>")
            If .AttentionTo <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AttentionName>" & .AttentionTo & "</AttentionName>")
            If .TaxIDNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<TaxIdentificationNumber>" & .TaxIDNumber & "</TaxIdentificationNumber>")
            If .PhoneNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PhoneNumber>" & .PhoneNumber & "</PhoneNumber>")
            If .FaxNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<FaxNumber>" & .FaxNumber & "</FaxNumber>")
            If .EmailAddress <> "" Then _BuildXMLContainer.RequestBuilder.Append("<EmailAddress>" & .EmailAddress & "</EmailAddress>")
            _BuildXMLContainer.RequestBuilder.Append("<Address>")
            _BuildXMLContainer.RequestBuilder.Append("<AddressLine1>" & .StreetAddress_Required & "</AddressLine1>")
            If .RoomFloorOrSuite <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine2>" & .RoomFloorOrSuite & "</AddressLine2>")
            If .Department <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine3>" & .Department & "</AddressLine3>")
            _BuildXMLContainer.RequestBuilder.Append("<City>" & .City & "</City>")
            If .StateProvinceCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<StateProvinceCode>" & .StateProvinceCode & "</StateProvinceCode>")
            If .PostalCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & .PostalCode & "</PostalCode>")
            _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & .CountryCode & "</CountryCode>")

            ' The residential marker is an empty element placed inside Address, after the country
            ' code.
            If .ResidentialFlag = True Then _BuildXMLContainer.RequestBuilder.Append("<ResidentialAddress/>")

            _BuildXMLContainer.RequestBuilder.Append("</Address>")
            _BuildXMLContainer.RequestBuilder.Append("</ShipTo>")
        End With

        'OPTIONAL SHIP FROM (CUSTOMER) CONTAINER
        If _ShippingTransaction.AlternateShipFromInformation.AlternateShipFromFlag = True Then
            'begin if
            'Write the Shipper information to memory
            '-------------------------------------
            With _ShippingTransaction.AlternateShipFromInformation
                ' ShipFrom appears only when the alternate ship-from flag is set.
                ' ValidateReturnServiceInformation requires that flag for any return service, and
                ' GetShippingServiceCode then takes the origin country from this address instead
                ' of the shipper.
                _BuildXMLContainer.RequestBuilder.Append("<ShipFrom>")
                _BuildXMLContainer.RequestBuilder.Append("<CompanyName>" & .CompanyOrName & "</CompanyName>")
                If _ShippingTransaction.AlternateShipFromInformation.AttentionTo <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AttentionName>" & .AttentionTo & "</AttentionName>")

                If .PhoneNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PhoneNumber>" & .PhoneNumber & "</PhoneNumber>")
                If .FaxNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<FaxNumber>" & .FaxNumber & "</FaxNumber>")

                _BuildXMLContainer.RequestBuilder.Append("<Address>")
                _BuildXMLContainer.RequestBuilder.Append("<AddressLine1>" & .StreetAddress & "</AddressLine1>")
                If .RoomFloorOrSuite <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine2>" & .RoomFloorOrSuite & "</AddressLine2>")
                If .Department <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine3>" & .Department & "</AddressLine3>")

                _BuildXMLContainer.RequestBuilder.Append("<City>" & .City & "</City>")
                If .StateProvinceCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<StateProvinceCode>" & .StateProvinceCode & "</StateProvinceCode>")
                If .PostalCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & .PostalCode & "</PostalCode>")
                _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & .CountryCode & "</CountryCode>")
                _BuildXMLContainer.RequestBuilder.Append("</Address>")
                _BuildXMLContainer.RequestBuilder.Append("</ShipFrom>")
            End With
        End If

        'SOLD TO
        If _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True OrElse _ShippingTransaction.InternationalForms.InvoiceForm.InvoiceFormFlag = True Then

            ' SoldTo is written for a NAFTA CO form or an invoice form; which children it gets
            ' depends on the mix of the two.
            _BuildXMLContainer.RequestBuilder.Append("<SoldTo>")

            If _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True Then
                ' The sold-to Option is used only for NAFTA CO, and only when an option other than
                ' None is chosen.
                If _ShippingTransaction.InternationalForms.SoldToObject.SoldToOption <> _PSoldToContainer.SoldToOptions.None Then
                    _BuildXMLContainer.RequestBuilder.Append("<Option>" & _ShippingTransaction.InternationalForms.SoldToObject.GetSoldToCode() & "</Option>")
                End If
            End If

            ' The full sold-to address is written for any invoice, and for NAFTA only when no
            ' option is chosen. Example: NAFTA alone with an option set sends only Option; NAFTA
            ' plus invoice with an option set sends Option followed by the full address.
            If _ShippingTransaction.InternationalForms.InvoiceForm.InvoiceFormFlag = True OrElse (_ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True AndAlso _ShippingTransaction.InternationalForms.SoldToObject.SoldToOption = _PSoldToContainer.SoldToOptions.None) Then

                ' Company, attention and phone are written without blank checks;
                ' ValidateInternationalForms requires them for invoices and
                ' ValidateNaftaSoldToInformation for NAFTA with option None.
                _BuildXMLContainer.RequestBuilder.Append("<CompanyName>" & _ShippingTransaction.InternationalForms.SoldToObject.CompanyOrName & "</CompanyName>")
                _BuildXMLContainer.RequestBuilder.Append("<AttentionName>" & _ShippingTransaction.InternationalForms.SoldToObject.AttentionTo & "</AttentionName>")
                If _ShippingTransaction.InternationalForms.SoldToObject.TaxIDNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<TaxIdentificationNumber>" & _ShippingTransaction.InternationalForms.SoldToObject.TaxIDNumber & "</TaxIdentificationNumber>")
                _BuildXMLContainer.RequestBuilder.Append("<PhoneNumber>" & _ShippingTransaction.InternationalForms.SoldToObject.PhoneNumber & "</PhoneNumber>")
                _BuildXMLContainer.RequestBuilder.Append("<Address>")
                _BuildXMLContainer.RequestBuilder.Append("<AddressLine1>" & _ShippingTransaction.InternationalForms.SoldToObject.StreetAddress & "</AddressLine1>")
                If _ShippingTransaction.InternationalForms.SoldToObject.RoomFloorOrSuite <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine2>" & _ShippingTransaction.InternationalForms.SoldToObject.RoomFloorOrSuite & "</AddressLine2>")
                If _ShippingTransaction.InternationalForms.SoldToObject.Department <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine3>" & _ShippingTransaction.InternationalForms.SoldToObject.Department & "</AddressLine3>")
                _BuildXMLContainer.RequestBuilder.Append("<City>" & _ShippingTransaction.InternationalForms.SoldToObject.City & "</City>")
                If _ShippingTransaction.InternationalForms.SoldToObject.StateProvinceCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<StateProvinceCode>" & _ShippingTransaction.InternationalForms.SoldToObject.StateProvinceCode & "</StateProvinceCode>")
                If _ShippingTransaction.InternationalForms.SoldToObject.PostalCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & _ShippingTransaction.InternationalForms.SoldToObject.PostalCode & "</PostalCode>")
                _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & _ShippingTransaction.InternationalForms.SoldToObject.CountryCode & "</CountryCode>")
                _BuildXMLContainer.RequestBuilder.Append("</Address>")
            End If

            _BuildXMLContainer.RequestBuilder.Append("</SoldTo>")

        End If

        'PAYMENT INFORMATION
        'BEGIN SHIPMENT PAYMENT INFO, NODE 3, CONTAINS ITEMIZED CHARGES TAG <ShipmentCharge>
        _BuildXMLContainer.RequestBuilder.Append("<ItemizedPaymentInformation>")

        'Add the shipment charges to memory (whoever is paying for these charges is found below)
        '-----------------------------------------------------------------
        ' Transportation Charges
        _BuildXMLContainer.RequestBuilder.Append("<ShipmentCharge>")
        ' The first ShipmentCharge is written for every shipment, while the second one further
        ' down is added only when a duties and taxes payer is chosen.
        _BuildXMLContainer.RequestBuilder.Append("<Type>01</Type>")

        ' The transportation payer decides which billing element goes inside the charge.
        Select Case _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.TransportationChargesPaymentOption
            Case _TransportationPaymentContainer.TransportationPaymentOptions.Prepaid 'Billing
                'Indicates that the transportation charges are to be paid by the shipper

                _BuildXMLContainer.RequestBuilder.Append("<BillShipper>")

                ' A prepaid charge bills either the shipper's own account number or a credit card;
                ' the card branch was checked by ValidateCreditCardInformation for a number and an
                ' expiration date.
                If _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.PrePaidBillingOption = _PPrePaidContainer.PrePaidBillingOptions.BillShippersUPSAccountNumber Then

                    _BuildXMLContainer.RequestBuilder.Append("<AccountNumber>" & _ShippingTransaction.ShipperInformation_Required.UPSAccountNumber_Required & "</AccountNumber>")
                Else
                    'BILL TO CREDIT CARD SECTION
                    _BuildXMLContainer.RequestBuilder.Append("<CreditCard>")
                    ' The card type comes from GetCardTypeCode and the expiry from
                    ' ShippingUtilities.FormatMonthYear; the card number and security code were
                    ' escaped by SanitizeShippingTransaction.
                    _BuildXMLContainer.RequestBuilder.Append("<Type>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.GetCardTypeCode() & "</Type>")
                    _BuildXMLContainer.RequestBuilder.Append("<Number>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.CreditCardNumber_Required & "</Number>")
                    _BuildXMLContainer.RequestBuilder.Append("<ExpirationDate>" & ShippingUtilities.FormatMonthYear(_ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.CreditCardExpirationDate_Required) & "</ExpirationDate>")
                    ' The security code is optional and left out when blank.
                    If _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.CreditCardSecurityCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<SecurityCode>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.CreditCardSecurityCode & "</SecurityCode>")
                    'BillShipper Address must be supplied for verification.
                    If _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.MinimalFieldsUsed = True Then
                        ' The billing address is added only when MinimalFieldsUsed is True. State,
                        ' postal code and country are written here even when blank, unlike most
                        ' other addresses in this request.
                        _BuildXMLContainer.RequestBuilder.Append("<Address>")
                        _BuildXMLContainer.RequestBuilder.Append("<AddressLine1>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.BillingStreetAddress & "</AddressLine1>")
                        If _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.BillingRoomFloorOrSuite <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine2>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.BillingRoomFloorOrSuite & "</AddressLine2>")
                        If _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.BillingDepartment <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine3>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.BillingDepartment & "</AddressLine3>")
                        _BuildXMLContainer.RequestBuilder.Append("<City>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.BillingCity & "</City>")
                        _BuildXMLContainer.RequestBuilder.Append("<StateProvinceCode>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.BillingStateProvinceCode & "</StateProvinceCode>")
                        _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.BillingPostalCode & "</PostalCode>")
                        _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.BillingCountryCode & "</CountryCode>")
                        _BuildXMLContainer.RequestBuilder.Append("</Address>")
                    End If
                    _BuildXMLContainer.RequestBuilder.Append("</CreditCard>")
                End If
                _BuildXMLContainer.RequestBuilder.Append("</BillShipper>")
            Case _TransportationPaymentContainer.TransportationPaymentOptions.BillReceiver 'Consignee Billed

                ' Receiver billing sends only the receiver's account number and postal code.
                _BuildXMLContainer.RequestBuilder.Append("<BillReceiver>")
                _BuildXMLContainer.RequestBuilder.Append("<AccountNumber>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.BillReceiverBillingInformation.UPSAccountNumber & "</AccountNumber>")
                _BuildXMLContainer.RequestBuilder.Append("<Address>")
                _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.BillReceiverBillingInformation.PostalCode & "</PostalCode>")
                _BuildXMLContainer.RequestBuilder.Append("</Address>")
                _BuildXMLContainer.RequestBuilder.Append("</BillReceiver>")



            Case _TransportationPaymentContainer.TransportationPaymentOptions.BillThirdPartyShipper 'Bill Thirdparty
                ' Third-party billing of the shipper nests BillThirdPartyShipper inside
                ' BillThirdParty and sends the account, postal code and country.
                _BuildXMLContainer.RequestBuilder.Append("<BillThirdParty>")
                _BuildXMLContainer.RequestBuilder.Append("<BillThirdPartyShipper>")
                _BuildXMLContainer.RequestBuilder.Append("<AccountNumber>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.ThirdPartyShipperBillingInformation.UPSAccountNumber & "</AccountNumber>")
                _BuildXMLContainer.RequestBuilder.Append("<ThirdParty>")
                _BuildXMLContainer.RequestBuilder.Append("<Address>")
                _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.ThirdPartyShipperBillingInformation.PostalCode & "</PostalCode>")
                _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.ThirdPartyShipperBillingInformation.CountryCode & "</CountryCode>")
                _BuildXMLContainer.RequestBuilder.Append("</Address>")
                _BuildXMLContainer.RequestBuilder.Append("</ThirdParty>")
                _BuildXMLContainer.RequestBuilder.Append("</BillThirdPartyShipper>")
                _BuildXMLContainer.RequestBuilder.Append("</BillThirdParty>")

            Case Else
                ' Any payment option that matches none of the cases above writes a ConsigneeBilled
                ' empty element instead of a payer block.
                _BuildXMLContainer.RequestBuilder.Append("<ConsigneeBilled />")
        End Select

        _BuildXMLContainer.RequestBuilder.Append("</ShipmentCharge>")


        'Duties and taxes shipment charge
        If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.DutiesAndTaxesPaymentOption <> _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.None Then
            ' The duties and taxes charge is added only when a payer other than None is chosen.
            _BuildXMLContainer.RequestBuilder.Append("<ShipmentCharge>")

            _BuildXMLContainer.RequestBuilder.Append("<Type>02</Type>")


            ' Payer values other than Prepaid, BillReceiver and BillThirdPartyConsignee match no
            ' case, leaving only the Type element inside this ShipmentCharge.
            Select Case _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.DutiesAndTaxesPaymentOption

                Case _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.Prepaid
                    'Indicates that the duties and taxes charges are to be paid by the shipper (which is sent BY the shipper)
                    _BuildXMLContainer.RequestBuilder.Append("<BillShipper>")

                    ' Same account-or-card choice as the transportation charge, but read from the
                    ' duties payment's own prepaid settings, so the two charges may bill different
                    ' cards.
                    If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.PrePaidBillingOption = _PPrePaidContainer.PrePaidBillingOptions.BillShippersUPSAccountNumber Then

                        _BuildXMLContainer.RequestBuilder.Append("<AccountNumber>" & _ShippingTransaction.ShipperInformation_Required.UPSAccountNumber_Required & "</AccountNumber>")

                    Else
                        _BuildXMLContainer.RequestBuilder.Append("<CreditCard>")
                        ' The duties card is formatted the same way as the transportation card,
                        ' with GetCardTypeCode and FormatMonthYear, and was checked by the second
                        ' block of ValidateCreditCardInformation.
                        _BuildXMLContainer.RequestBuilder.Append("<Type>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.GetCardTypeCode() & "</Type>")
                        _BuildXMLContainer.RequestBuilder.Append("<Number>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.CreditCardNumber_Required & "</Number>")
                        _BuildXMLContainer.RequestBuilder.Append("<ExpirationDate>" & ShippingUtilities.FormatMonthYear(_ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.CreditCardExpirationDate_Required) & "</ExpirationDate>")
                        If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.CreditCardSecurityCode <> "" Then _BuildXMLContainer.RequestBuilder.Append("<SecurityCode>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.CreditCardSecurityCode & "</SecurityCode>")

                        'Address must be supplied for this field
                        If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.MinimalFieldsUsed = True Then
                            ' As with the transportation card, the billing address is added only
                            ' when MinimalFieldsUsed is True, with state, postal code and country
                            ' written even if blank.
                            _BuildXMLContainer.RequestBuilder.Append("<Address>")
                            _BuildXMLContainer.RequestBuilder.Append("<AddressLine1>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.BillingStreetAddress & "</AddressLine1>")
                            If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.BillingRoomFloorOrSuite <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine2>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.BillingRoomFloorOrSuite & "</AddressLine2>")
                            If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.BillingDepartment <> "" Then _BuildXMLContainer.RequestBuilder.Append("<AddressLine3>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.BillingDepartment & "</AddressLine3>")
                            _BuildXMLContainer.RequestBuilder.Append("<City>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.BillingCity & "</City>")
                            _BuildXMLContainer.RequestBuilder.Append("<StateProvinceCode>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.BillingStateProvinceCode & "</StateProvinceCode>")
                            _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.BillingPostalCode & "</PostalCode>")
                            _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.BillingCountryCode & "</CountryCode>")
                            _BuildXMLContainer.RequestBuilder.Append("</Address>")
                        End If

                        _BuildXMLContainer.RequestBuilder.Append("</CreditCard>")

                    End If

                    _BuildXMLContainer.RequestBuilder.Append("</BillShipper>")

                Case _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.BillReceiver

                    ' Receiver billing for duties sends the account and postal code from the
                    ' duties payment's receiver settings.
                    _BuildXMLContainer.RequestBuilder.Append("<BillReceiver>")
                    _BuildXMLContainer.RequestBuilder.Append("<AccountNumber>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.BillReceiverBillingInformation.UPSAccountNumber & "</AccountNumber>")
                    _BuildXMLContainer.RequestBuilder.Append("<Address>")
                    _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.BillReceiverBillingInformation.PostalCode & "</PostalCode>")
                    _BuildXMLContainer.RequestBuilder.Append("</Address>")
                    _BuildXMLContainer.RequestBuilder.Append("</BillReceiver>")


                    'CONSIGNEE BILLED DOES NOT APPLY TO DUTIES AND TAXES ON A UPS RESPONSE (NONE AVAILABLE)
                Case _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.BillThirdPartyConsignee
                    'Indicates that the duties and taxes charges are to be paid by a third party (which is found in the following group of information and sent BY the shipper)
                    _BuildXMLContainer.RequestBuilder.Append("<BillThirdParty>")
                    ' Third-party billing of duties uses the consignee variant of the element and
                    ' that payer's account, postal code and country.
                    _BuildXMLContainer.RequestBuilder.Append("<BillThirdPartyConsignee>")
                    _BuildXMLContainer.RequestBuilder.Append("<AccountNumber>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.ThirdPartyConsigneeBillingInformation.UPSAccountNumber & "</AccountNumber>")
                    _BuildXMLContainer.RequestBuilder.Append("<ThirdParty>")
                    _BuildXMLContainer.RequestBuilder.Append("<Address>")
                    _BuildXMLContainer.RequestBuilder.Append("<PostalCode>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.ThirdPartyConsigneeBillingInformation.PostalCode & "</PostalCode>")
                    _BuildXMLContainer.RequestBuilder.Append("<CountryCode>" & _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.ThirdPartyConsigneeBillingInformation.CountryCode & "</CountryCode>")
                    _BuildXMLContainer.RequestBuilder.Append("</Address>")
                    _BuildXMLContainer.RequestBuilder.Append("</ThirdParty>")
                    _BuildXMLContainer.RequestBuilder.Append("</BillThirdPartyConsignee>")
                    _BuildXMLContainer.RequestBuilder.Append("</BillThirdParty>")
            End Select

            _BuildXMLContainer.RequestBuilder.Append("</ShipmentCharge>")
        End If

        If _ShippingTransaction.ShipmentPaymentInformation.SplitDutyVATFlag = True Then

            ' The split duty and VAT marker is an empty element placed inside
            ' ItemizedPaymentInformation after the charges.
            _BuildXMLContainer.RequestBuilder.Append("<SplitDutyVATIndicator />")
        End If

        _BuildXMLContainer.RequestBuilder.Append("</ItemizedPaymentInformation>")


        '************************************
        'EXPORT DECLARATION/NAFTA
        '***********************************
        If _ShippingTransaction.GoodsNotInFreeCirculationFlag = True Then

            ' This indicator is an empty element sent only when the flag is True.
            _BuildXMLContainer.RequestBuilder.Append("<GoodsNotInFreeCirculationIndicator />")

        End If

        'Shipment level reference numbers
        'For returns, these may be printed as a bar code on the label
        'SHIPMENT REF1
        If _ShippingTransaction.ShipmentReferenceField1.ReferenceNumberValue <> "" Then
            ' A shipment reference is written only when its value is filled. BarCodeIndicator is
            ' added only for a return service whose chosen bar-code field is this one. At shipment
            ' level Value precedes Code, whereas the package references write Code first.
            _BuildXMLContainer.RequestBuilder.Append("<ReferenceNumber>")
            ' The bar-code choice names one of four reference fields; only the matching one among
            ' shipment and package references receives the indicator.
            If _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True AndAlso _ShippingTransaction.ReturnServiceInformation.ReferenceValueToBarCode = _PReturnServiceContainer.ReferenceFields.ShipmentReferenceField1 Then
                _BuildXMLContainer.RequestBuilder.Append("<BarCodeIndicator/>")
            End If
            _BuildXMLContainer.RequestBuilder.Append("<Value>" & _ShippingTransaction.ShipmentReferenceField1.ReferenceNumberValue & "</Value>")
            'CODE OPTION
            If _ShippingTransaction.ShipmentReferenceField1.ReferenceNumberCode <> "" Then
                _BuildXMLContainer.RequestBuilder.Append("<Code>" & _ShippingTransaction.ShipmentReferenceField1.ReferenceNumberCode & "</Code>")
            End If
            _BuildXMLContainer.RequestBuilder.Append("</ReferenceNumber>")
        End If

        'SHIPMENT REF2
        If _ShippingTransaction.ShipmentReferenceField2.ReferenceNumberValue <> "" Then
            ' The second shipment reference follows the same rules as the first, keyed to
            ' ShipmentReferenceField2.
            _BuildXMLContainer.RequestBuilder.Append("<ReferenceNumber>")
            If _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True AndAlso _ShippingTransaction.ReturnServiceInformation.ReferenceValueToBarCode = _PReturnServiceContainer.ReferenceFields.ShipmentReferenceField2 Then
                _BuildXMLContainer.RequestBuilder.Append("<BarCodeIndicator/>")
            End If
            _BuildXMLContainer.RequestBuilder.Append("<Value>" & _ShippingTransaction.ShipmentReferenceField2.ReferenceNumberValue & "</Value>")

            'CODE OPTION
            If _ShippingTransaction.ShipmentReferenceField2.ReferenceNumberCode <> "" Then
                _BuildXMLContainer.RequestBuilder.Append("<Code>" & _ShippingTransaction.ShipmentReferenceField2.ReferenceNumberCode & "</Code>")
            End If
            _BuildXMLContainer.RequestBuilder.Append("</ReferenceNumber>")
        End If

        'Service of this shipment
        _BuildXMLContainer.RequestBuilder.Append("<Service>")
        ' ValidatedServiceCode is never empty here because ProcessShipConfirm returns INVALID
        ' SERVICE when GetShippingServiceCode yields an empty code. The InvoiceLineTotal block
        ' after this is written only when the US-origin monetary value is non-zero.
        _BuildXMLContainer.RequestBuilder.Append("<Code>" & ValidatedServiceCode & "</Code>")
        _BuildXMLContainer.RequestBuilder.Append("</Service>")

        'GRAND TOTAL VALUE
        If _ShippingTransaction.InvoiceLineMonetaryValue_USOriginOnly <> 0 Then
            'GRAND TOTAL VALUE
            _BuildXMLContainer.RequestBuilder.Append("<InvoiceLineTotal>")
            'CURRENCY CODE
            _BuildXMLContainer.RequestBuilder.Append("<CurrencyCode>" & _ShippingTransaction.InvoiceLineCurrencyCode_USOriginOnly.ToString & "</CurrencyCode>")
            'MONETARY VALUE
            _BuildXMLContainer.RequestBuilder.Append("<MonetaryValue>" & _ShippingTransaction.InvoiceLineMonetaryValue_USOriginOnly & "</MonetaryValue>")
            _BuildXMLContainer.RequestBuilder.Append("</InvoiceLineTotal>")

        End If

        'SHIPMENT SERVICE OPTIONS (NODE 4)
        'Need to determine if we need this tag before we spit it out
        'the subroutines that are called use the stringbuilder
        'Shipmentv:
        '1. SaturdayDelivery
        '2. QVEmailNotifications
        '3. OnCall Air
        '4 COD
        '5 LabelDelivery - TR:31709
        '6 International forms
        If _ShippingTransaction.ShipmentServiceOptions.SaturdayDeliveryFlag = True OrElse _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.QVEmailNotificationFlag = True OrElse _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.OnCallAirFlag = True OrElse _ShippingTransaction.ShipmentServiceOptions.ShipmentCOD_EUOringsOnly.CODOptionFlag = True OrElse (_ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True AndAlso _ShippingTransaction.ReturnServiceInformation.ReturnServiceCode = _PReturnServiceContainer.ReturnServiceCodes.ElectronicReturnLabel) OrElse (_ShippingTransaction.InternationalForms.COForm.COFormFlag = True OrElse _ShippingTransaction.InternationalForms.InvoiceForm.InvoiceFormFlag = True OrElse _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True OrElse _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True) Then

            ' The condition above lists every block written inside, each with the same test:
            ' Saturday delivery, QV notification, On Call Air, shipment COD, electronic return
            ' label and the four international forms. So ShipmentServiceOptions is opened only
            ' when at least one child will follow. PopulateInternationalForms comes first inside
            ' it.
            _BuildXMLContainer.RequestBuilder.Append("<ShipmentServiceOptions>")
            'MUST ALWAYS WRITE INTERNATIONALFORM SECTION
            PopulateInternationalForms(_ShippingTransaction, _BuildXMLContainer)

            'SHIPMENT TAG FLAGS (NODE 2)
            'Is this a saturday delivery item
            If _ShippingTransaction.ShipmentServiceOptions.SaturdayDeliveryFlag = True Then
                ' Saturday delivery is an empty element sent only when the flag is True.
                _BuildXMLContainer.RequestBuilder.Append("<SaturdayDelivery/>") 'Disclaimer Section 4.5
            End If

            If _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.OnCallAirFlag = True Then
                ' ValidateOnCallAirInformation rejects On Call Air without a pickup date, contact
                ' name, phone or ready times, so under this flag the optional pickup date test
                ' below is always True.
                _BuildXMLContainer.RequestBuilder.Append("<OnCallAir>")
                _BuildXMLContainer.RequestBuilder.Append("<PickupDetails>")
                'PICKUPDATE IS OPTIONAL ONLY THE REST OF THE TAGS ARE REQUIRED
                If _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.HasPickUpDateBeenEntered = True Then
                    ' The pickup date goes through ShippingUtilities.FormatDateCompact, as every
                    ' date in this request does.
                    _BuildXMLContainer.RequestBuilder.Append("<PickupDate>" & ShippingUtilities.FormatDateCompact(_ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.PickUpDate_Required) & "</PickupDate>")
                End If
                ' The ready times are sent as the caller's strings, with no formatting or escaping
                ' here.
                _BuildXMLContainer.RequestBuilder.Append("<EarliestTimeReady>" & _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.EarliestTimeReady_Required & "</EarliestTimeReady>")
                _BuildXMLContainer.RequestBuilder.Append("<LatestTimeReady>" & _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.LatestTimeReady_Required & "</LatestTimeReady>")
                ' Suite, floor and location are optional and were escaped by
                ' SanitizeShippingTransaction.
                If _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.PickUpSuiteRoom <> "" Then _BuildXMLContainer.RequestBuilder.Append("<SuiteRoomID>" & _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.PickUpSuiteRoom & "</SuiteRoomID>")
                If _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.PickUpFloor <> "" Then _BuildXMLContainer.RequestBuilder.Append("<FloorID>" & _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.PickUpFloor & "</FloorID>")
                If _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.PickUpLocation <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Location>" & _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.PickUpLocation & "</Location>")
                _BuildXMLContainer.RequestBuilder.Append("<ContactInfo>")
                ' The contact name and phone were required by ValidateOnCallAirInformation.
                _BuildXMLContainer.RequestBuilder.Append("<Name>" & _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.ContactName_Required & "</Name>")
                _BuildXMLContainer.RequestBuilder.Append("<PhoneNumber>" & _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.ContactPhoneNumber_Required & "</PhoneNumber>")
                _BuildXMLContainer.RequestBuilder.Append("</ContactInfo>")
                _BuildXMLContainer.RequestBuilder.Append("</PickupDetails>")
                _BuildXMLContainer.RequestBuilder.Append("</OnCallAir>")
            End If

            'UNW-E-8A4D8
            'Shipment-level COD
            If _ShippingTransaction.ShipmentServiceOptions.ShipmentCOD_EUOringsOnly.CODOptionFlag = True Then
                ' Shipment-level COD writes a fixed CODCode, the fund code as stored on the
                ' transaction, and the currency by enum name with the amount.
                _BuildXMLContainer.RequestBuilder.Append("<COD>")
                _BuildXMLContainer.RequestBuilder.Append("<CODCode>3</CODCode>") 'Constant for shipment level COD as opposed to package level COD
                'UNW-IP-4F236
                _BuildXMLContainer.RequestBuilder.Append("<CODFundsCode>" & _ShippingTransaction.ShipmentServiceOptions.ShipmentCOD_EUOringsOnly.CODFundType & "</CODFundsCode>")
                _BuildXMLContainer.RequestBuilder.Append("<CODAmount>")
                _BuildXMLContainer.RequestBuilder.Append("<CurrencyCode>" & _ShippingTransaction.ShipmentServiceOptions.ShipmentCOD_EUOringsOnly.CODCurrencyCode.ToString & "</CurrencyCode>")
                _BuildXMLContainer.RequestBuilder.Append("<MonetaryValue>" & _ShippingTransaction.ShipmentServiceOptions.ShipmentCOD_EUOringsOnly.CODMonetaryValue & "</MonetaryValue>")
                _BuildXMLContainer.RequestBuilder.Append("</CODAmount>")
                _BuildXMLContainer.RequestBuilder.Append("</COD>")
            End If

            'UNW-IP-9D0C4
            'LABEL DELIVERY EMAIL ADDRESSES FOR A RETURN SERVICE ELECTRONIC RETURN LABEL: TR:31709
            'LABEL DELIVERY (AND EMAIL OPTION)
            If _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True AndAlso _ShippingTransaction.ReturnServiceInformation.ReturnServiceCode = _PReturnServiceContainer.ReturnServiceCodes.ElectronicReturnLabel Then
                ' The label-delivery e-mail is sent only for the electronic return label service.
                ' ValidateEmailNotifications has required its recipient and from addresses, so
                ' those two are written unconditionally.
                _BuildXMLContainer.RequestBuilder.Append("<LabelDelivery>")

                _BuildXMLContainer.RequestBuilder.Append("<EMailMessage>")
                ' The recipient address is written without a blank check because validation
                ' rejected an empty one.
                _BuildXMLContainer.RequestBuilder.Append("<EMailAddress>" & _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailAddress_Required & "</EMailAddress>") 'TR:31709
                If _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.UndeliverableEmailAddress <> "" Then _BuildXMLContainer.RequestBuilder.Append("<UndeliverableEMailAddress>" & _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.UndeliverableEmailAddress & "</UndeliverableEMailAddress>")
                _BuildXMLContainer.RequestBuilder.Append("<FromEMailAddress>" & _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailFromAddress_Required & "</FromEMailAddress>")
                If _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailFromName <> "" Then _BuildXMLContainer.RequestBuilder.Append("<FromName>" & _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailFromName & "</FromName>")
                If _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailMemo <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Memo>" & _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailMemo & "</Memo>")
                If _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailSubject <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Subject>" & _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailSubject & "</Subject>")
                _BuildXMLContainer.RequestBuilder.Append("</EMailMessage>")

                _BuildXMLContainer.RequestBuilder.Append("</LabelDelivery>")
            End If


            If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.QVEmailNotificationFlag = True Then
                ' By now ValidateEmailNotifications has rewritten EmailAddresses_Required into at
                ' most five valid addresses joined by semicolons, or two for a return
                ' notification. Example: three entries, the second failing IsValidEmail, leave two
                ' addresses here and two EMailAddress elements below.
                _BuildXMLContainer.RequestBuilder.Append("<Notification>")
                _BuildXMLContainer.RequestBuilder.Append("<NotificationCode>" & _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.QVNotificationCode & "</NotificationCode>")
                _BuildXMLContainer.RequestBuilder.Append("<EMailMessage>")

                ' Splitting on semicolons undoes the join done in ValidateEmailNotifications; the
                ' list cannot be empty here because validation failed the confirm when no valid
                ' address remained.
                Dim _EmailAddressesArray() As String = _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailAddresses_Required.Split(";"c)
                For x As Integer = 0 To _EmailAddressesArray.Length - 1
                    _BuildXMLContainer.RequestBuilder.Append("<EMailAddress>" & _EmailAddressesArray(x) & "</EMailAddress>")
                Next

                If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.UndeliverableEmailAddress <> "" Then _BuildXMLContainer.RequestBuilder.Append("<UndeliverableEMailAddress>" & _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.UndeliverableEmailAddress & "</UndeliverableEMailAddress>")
                ' For notification codes other than ReturnNotification, ValidateEmailNotifications
                ' blanked EmailFromAddress and EmailSubject, so those elements appear only with a
                ' return notification.
                If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailFromAddress <> "" Then _BuildXMLContainer.RequestBuilder.Append("<FromEMailAddress>" & _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailFromAddress & "</FromEMailAddress>")
                If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailFromName <> "" Then _BuildXMLContainer.RequestBuilder.Append("<FromName>" & _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailFromName & "</FromName>")
                If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailMemo <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Memo>" & _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailMemo & "</Memo>")
                If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailSubject <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Subject>" & _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailSubject & "</Subject>")
                ' The subject code is written only when one other than None is chosen, using
                ' TranslateEmailSubjectCode.
                If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailSubjectCode <> _PQVEmailNotificationContainer.QVSubjectCodes.None Then _BuildXMLContainer.RequestBuilder.Append("<SubjectCode>" & _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.TranslateEmailSubjectCode & "</SubjectCode>")

                _BuildXMLContainer.RequestBuilder.Append("</EMailMessage>")
                _BuildXMLContainer.RequestBuilder.Append("</Notification>")


            End If
            ' Closes the ShipmentServiceOptions element opened above, after all optional children.
            _BuildXMLContainer.RequestBuilder.Append("</ShipmentServiceOptions>")
        End If
        'END OF SHIPMENTSERVICEOPTIONS


        'Write each package information to memory
        'Package X
        '-------------------------------------------
        'loop through each package
        Dim p As Integer
        Dim _Pkg As Package

        ' ProcessShipConfirm rejects a shipment with zero packages, so the loop runs at least once
        ' and the request holds one Package element per package, in index order.
        For p = 0 To _ShippingTransaction.GetTotalPackageCountInShipment - 1

            ' Packages are read by index through GetPackageDetailFromShipment;
            ' SanitizeShippingTransaction reached the same packages through the _packages list.
            _Pkg = _ShippingTransaction.GetPackageDetailFromShipment(p)

            _BuildXMLContainer.RequestBuilder.Append("<Package>")
            _BuildXMLContainer.RequestBuilder.Append("<PackagingType>")
            ' The packaging code is concatenated with &, so an enum value would go out as its
            ' number.
            _BuildXMLContainer.RequestBuilder.Append("<Code>" & _Pkg.packagecodes & "</Code>")
            _BuildXMLContainer.RequestBuilder.Append("</PackagingType>")

            'OPTIONAL PACKAGE DESCRIPTION
            If _Pkg.Description <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Description>" & _Pkg.Description & "</Description>")
            'conditionally required, only 1 dim is no dim, if 1 dim is present all dims required
            If _Pkg.DimensionHeight <> 0 OrElse _Pkg.DimensionLength <> 0 OrElse _Pkg.DimensionWidth <> 0 Then

                ' Dimensions are sent when any one dimension is non-zero, and then all three are
                ' written, zeros included. Example: length 10, width 0, height 0 sends Length 10,
                ' Width 0, Height 0.
                _BuildXMLContainer.RequestBuilder.Append("<Dimensions>")

                _BuildXMLContainer.RequestBuilder.Append("<UnitOfMeasurement>")
                _BuildXMLContainer.RequestBuilder.Append("<Code>")

                ' INCHES maps to IN, and every other dimensional unit maps to CM.
                If _Pkg.DimensionalUnitOfMeasure = Package.DimensionalUnitOfMeasures.INCHES Then
                    _BuildXMLContainer.RequestBuilder.Append("IN")
                Else
                    _BuildXMLContainer.RequestBuilder.Append("CM")
                End If
                _BuildXMLContainer.RequestBuilder.Append("</Code>")
                _BuildXMLContainer.RequestBuilder.Append("</UnitOfMeasurement>")

                _BuildXMLContainer.RequestBuilder.Append("<Length>" & _Pkg.DimensionLength & "</Length>")
                _BuildXMLContainer.RequestBuilder.Append("<Width>" & _Pkg.DimensionWidth & "</Width>")
                _BuildXMLContainer.RequestBuilder.Append("<Height>" & _Pkg.DimensionHeight & "</Height>")

                _BuildXMLContainer.RequestBuilder.Append("</Dimensions>")
            End If

            ' Package weight is written for every package, with the unit by enum name and the
            ' required weight value.
            _BuildXMLContainer.RequestBuilder.Append("<PackageWeight>")
            _BuildXMLContainer.RequestBuilder.Append("<UnitOfMeasurement>")

            _BuildXMLContainer.RequestBuilder.Append("<Code>" & _Pkg.WeightUnitOfMeasure.ToString & "</Code>")


            _BuildXMLContainer.RequestBuilder.Append("</UnitOfMeasurement>")
            _BuildXMLContainer.RequestBuilder.Append("<Weight>" & _Pkg.Weight_Required & "</Weight>")
            _BuildXMLContainer.RequestBuilder.Append("</PackageWeight>")

            'OPTIONAL
            If _Pkg.OverSizeIndicator = Package.OverSizeIndicators.LargePackage Then
                ' LargePackageIndicator is added only for the LargePackage oversize value; other
                ' oversize values send nothing.
                _BuildXMLContainer.RequestBuilder.Append("<LargePackageIndicator />")
            End If


            ' A package reference is written only when its value is filled; at package level the
            ' Code element precedes Value, the reverse of the shipment references.
            If _Pkg.ReferenceField1.ReferenceNumberValue <> "" Then

                _BuildXMLContainer.RequestBuilder.Append("<ReferenceNumber>")
                ' The package bar-code indicator uses the same return-service choice as the
                ' shipment references, matched against PackageReferenceField1.
                If _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True AndAlso _ShippingTransaction.ReturnServiceInformation.ReferenceValueToBarCode = _PReturnServiceContainer.ReferenceFields.PackageReferenceField1 Then
                    _BuildXMLContainer.RequestBuilder.Append("<BarCodeIndicator/>")
                End If
                If _Pkg.ReferenceField1.ReferenceNumberCode <> "" Then
                    _BuildXMLContainer.RequestBuilder.Append("<Code>" & _Pkg.ReferenceField1.ReferenceNumberCode & "</Code>")
                End If
                _BuildXMLContainer.RequestBuilder.Append("<Value>" & _Pkg.ReferenceField1.ReferenceNumberValue & "</Value>")
                _BuildXMLContainer.RequestBuilder.Append("</ReferenceNumber>")

            End If

            ' The second package reference mirrors the first and is keyed to
            ' PackageReferenceField2 for the bar-code choice.
            If _Pkg.ReferenceField2.ReferenceNumberValue <> "" Then
                _BuildXMLContainer.RequestBuilder.Append("<ReferenceNumber>")
                If _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True AndAlso _ShippingTransaction.ReturnServiceInformation.ReferenceValueToBarCode = _PReturnServiceContainer.ReferenceFields.PackageReferenceField2 Then
                    _BuildXMLContainer.RequestBuilder.Append("<BarCodeIndicator/>")
                End If
                If _Pkg.ReferenceField2.ReferenceNumberCode <> "" Then
                    _BuildXMLContainer.RequestBuilder.Append("<Code>" & _Pkg.ReferenceField2.ReferenceNumberCode & "</Code>")
                End If
                _BuildXMLContainer.RequestBuilder.Append("<Value>" & _Pkg.ReferenceField2.ReferenceNumberValue & "</Value>")
                _BuildXMLContainer.RequestBuilder.Append("</ReferenceNumber>")
            End If

            'OPTIONAL FIELD CHECKED
            If _Pkg.AdditionalHandlingRequiredFlag = True Then
                ' Additional handling is an empty element sent only when the package flag is True.
                _BuildXMLContainer.RequestBuilder.Append("<AdditionalHandling/>")
            End If

            'PACKAGE SERVICE OPTIONS (NODE 4)
            If _Pkg.ServiceOptions.DeliveryConfirmationInformation.DeliveryConfirmationOption <> _PDeliveryConfirmationContainer.DeliveryConfirmationOptions.None OrElse _Pkg.ServiceOptions.InsuredMonetaryValue <> 0 OrElse _Pkg.ServiceOptions.CODInformation.CODOptionFlag = True OrElse _Pkg.ServiceOptions.VerbalConfirmation.VerbalConfirmationFlag = True OrElse _Pkg.ServiceOptions.ShipperReleaseFlag = True OrElse _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.ReceiverReturnNotificationFlag = True Then
                ' The condition lists the same tests as the blocks inside, so
                ' PackageServiceOptions is opened only when it will hold content. The receiver
                ' return notification is a transaction-level flag, but validation ties it to a
                ' return service, which allows only one package, so it lands on that single
                ' package.
                _BuildXMLContainer.RequestBuilder.Append("<PackageServiceOptions>")
                'DELIVERY CONFIRMATION
                If _Pkg.ServiceOptions.DeliveryConfirmationInformation.DeliveryConfirmationOption <> _PDeliveryConfirmationContainer.DeliveryConfirmationOptions.None Then
                    _BuildXMLContainer.RequestBuilder.Append("<DeliveryConfirmation>")
                    ' The delivery confirmation option is concatenated with &, which sends the
                    ' enum's underlying number; the control number follows only when filled.
                    _BuildXMLContainer.RequestBuilder.Append("<DCISType>" & _Pkg.ServiceOptions.DeliveryConfirmationInformation.DeliveryConfirmationOption & "</DCISType>")
                    If _Pkg.ServiceOptions.DeliveryConfirmationInformation.DeliveryConfirmationControlNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<DCISNumber>" & _Pkg.ServiceOptions.DeliveryConfirmationInformation.DeliveryConfirmationControlNumber & "</DCISNumber>")
                    _BuildXMLContainer.RequestBuilder.Append("</DeliveryConfirmation>")
                End If
                'INSURED VALUE ( 0 = NO INSURED VALUE )
                If _Pkg.ServiceOptions.InsuredMonetaryValue <> 0 Then
                    ' Zero means no insurance; any other amount writes the currency by enum name
                    ' and the amount.
                    _BuildXMLContainer.RequestBuilder.Append("<InsuredValue>")
                    _BuildXMLContainer.RequestBuilder.Append("<CurrencyCode>" & _Pkg.ServiceOptions.InsuredMonetaryValueCurrencyCode.ToString & "</CurrencyCode>")
                    _BuildXMLContainer.RequestBuilder.Append("<MonetaryValue>" & _Pkg.ServiceOptions.InsuredMonetaryValue & "</MonetaryValue>")
                    _BuildXMLContainer.RequestBuilder.Append("</InsuredValue>")
                End If

                'PACKAGE-LEVEL COD
                If _Pkg.ServiceOptions.CODInformation.CODOptionFlag = True Then
                    ' Package-level COD writes the same fixed CODCode as the shipment-level block,
                    ' with its own fund, currency and amount values.
                    _BuildXMLContainer.RequestBuilder.Append("<COD>")
                    _BuildXMLContainer.RequestBuilder.Append("<CODCode>3</CODCode>")  'Package-level cod
                    _BuildXMLContainer.RequestBuilder.Append("<CODFundsCode>")

                    ' The fund type maps to a fund code here: Check sends 0 and every other fund
                    ' type sends 8.
                    If _Pkg.ServiceOptions.CODInformation.CODFundType_Required = _PPackageCODContainer.CODFundTypes.Check Then
                        _BuildXMLContainer.RequestBuilder.Append("0")
                    Else
                        _BuildXMLContainer.RequestBuilder.Append("8")
                    End If


                    _BuildXMLContainer.RequestBuilder.Append("</CODFundsCode>")

                    _BuildXMLContainer.RequestBuilder.Append("<CODAmount>")

                    ' Currency and amount come from the package's required COD fields, with no
                    ' further checks here.
                    _BuildXMLContainer.RequestBuilder.Append("<CurrencyCode>" & _Pkg.ServiceOptions.CODInformation.CODCurrencyCode_Required.ToString & "</CurrencyCode>")
                    _BuildXMLContainer.RequestBuilder.Append("<MonetaryValue>" & _Pkg.ServiceOptions.CODInformation.CODMonetaryValue_Required & "</MonetaryValue>")

                    _BuildXMLContainer.RequestBuilder.Append("</CODAmount>")

                    _BuildXMLContainer.RequestBuilder.Append("</COD>")
                End If


                'VERBAL CONFIRMATION
                If _Pkg.ServiceOptions.VerbalConfirmation.VerbalConfirmationFlag = True Then
                    ' ContactInfo is written only when a name or phone is present, so a verbal
                    ' confirmation with neither sends an empty VerbalConfirmation element.
                    _BuildXMLContainer.RequestBuilder.Append("<VerbalConfirmation>")
                    If _Pkg.ServiceOptions.VerbalConfirmation.ContactName <> "" OrElse _Pkg.ServiceOptions.VerbalConfirmation.ContactPhoneNumber <> "" Then
                        _BuildXMLContainer.RequestBuilder.Append("<ContactInfo>")
                        If _Pkg.ServiceOptions.VerbalConfirmation.ContactName <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Name>" & _Pkg.ServiceOptions.VerbalConfirmation.ContactName & "</Name>")
                        'OPTIONAL FIELD
                        'CHECKED
                        If _Pkg.ServiceOptions.VerbalConfirmation.ContactPhoneNumber <> "" Then _BuildXMLContainer.RequestBuilder.Append("<PhoneNumber>" & _Pkg.ServiceOptions.VerbalConfirmation.ContactPhoneNumber & "</PhoneNumber>")
                        _BuildXMLContainer.RequestBuilder.Append("</ContactInfo>")
                    End If
                    _BuildXMLContainer.RequestBuilder.Append("</VerbalConfirmation>")
                End If
                '
                'OPTIONAL PACKAGE-SERVICESERVICEOPTION (SHIPPER RELEASE)
                If _Pkg.ServiceOptions.ShipperReleaseFlag = True Then
                    ' The shipper release indicator is an empty element sent only when the flag is
                    ' True.
                    _BuildXMLContainer.RequestBuilder.Append("<ShipperReleaseIndicator/>")
                End If

                'UNW 9C980
                'Electronic Return Notification to Receiver (Email option)
                If _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.ReceiverReturnNotificationFlag = True Then
                    ' The receiver return notification sends a fixed notification code.
                    ' ValidateEmailNotifications has reduced the addresses to at most two valid
                    ' ones and required a from address and a return service.
                    _BuildXMLContainer.RequestBuilder.Append("<Notification>")
                    _BuildXMLContainer.RequestBuilder.Append("<NotificationCode>3</NotificationCode>") 'hard code based on disclaimer
                    _BuildXMLContainer.RequestBuilder.Append("<EMailMessage>")
                    'UNW-z57F62
                    'EMAIL ADDRESSES
                    Dim _EmailAddressesArray() As String = _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailAddresses_Required.Split(";"c)
                    ' One EMailAddress per entry of the semicolon-joined list that validation
                    ' rebuilt, so at most two elements are written here.
                    For x As Integer = 0 To _EmailAddressesArray.Length - 1
                        _BuildXMLContainer.RequestBuilder.Append("<EMailAddress>" & _EmailAddressesArray(x) & "</EMailAddress>")
                    Next


                    'UNW-93084
                    'UNDELIVERABLE EMAIL ADDRESS
                    If _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.UndeliverableEmailAddress <> "" Then _BuildXMLContainer.RequestBuilder.Append("<UndeliverableEMailAddress>" & _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.UndeliverableEmailAddress & "</UndeliverableEMailAddress>")

                    'UNW-IP-36F72
                    'FROM EMAIL ADDRESS
                    _BuildXMLContainer.RequestBuilder.Append("<FromEMailAddress>" & _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailFromAddress_Required & "</FromEMailAddress>")

                    'UNW-IP-9A7D5
                    'FROM NAME
                    If _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailFromName <> "" Then _BuildXMLContainer.RequestBuilder.Append("<FromName>" & _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailFromName & "</FromName>")
                    'UNW-9CC91
                    'MEMO
                    If _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailMemo <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Memo>" & _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailMemo & "</Memo>")
                    'UNW-IP-5BB10
                    'SUBJECT
                    If _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailSubject <> "" Then _BuildXMLContainer.RequestBuilder.Append("<Subject>" & _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailSubject & "</Subject>")

                    ' Closes the e-mail message and notification elements opened for the receiver
                    ' return notification.
                    _BuildXMLContainer.RequestBuilder.Append("</EMailMessage>")
                    _BuildXMLContainer.RequestBuilder.Append("</Notification>")
                End If

                ' Closes PackageServiceOptions inside the same If that opened it.
                _BuildXMLContainer.RequestBuilder.Append("</PackageServiceOptions>")
            End If

            ' Each package is closed before the loop moves to the next index.
            _BuildXMLContainer.RequestBuilder.Append("</Package>")
        Next p


        ' Closing Shipment and then ShipmentConfirmRequest ends the second document in the buffer;
        ' the AccessRequest document was closed earlier.
        _BuildXMLContainer.RequestBuilder.Append("</Shipment>")
        _BuildXMLContainer.RequestBuilder.Append("</ShipmentConfirmRequest>")

    End Sub


    'SHIP CONFIRM
    Private Sub BuildShipConfirmErrorObject(ByVal _BuildXMLContainer As ResponseBase, ByRef _ShipConfirmResponse As ShipConfirmResponse)

        ' A new object is created because _ShipConfirmResponse may be Nothing when validation
        ' failed before the confirm was sent.
        _ShipConfirmResponse = New ShipConfirmResponse

        ' Only the message and code are copied. TransactionErrorCode is set in this class only by
        ' the GenericParse methods from the carrier's reply, so local validation failures carry a
        ' message and whatever code ResponseBase starts with.
        _ShipConfirmResponse._transactionErrorMessage = _BuildXMLContainer.TransactionErrorMessage
        _ShipConfirmResponse._transactionErrorCode = _BuildXMLContainer.TransactionErrorCode
        _ShipConfirmResponse._transactionSuccessful = False

    End Sub

    'VOID
    Private Sub BuildVoidErrorObject(ByVal _BuildXMLContainer As ResponseBase, ByRef _VoidResponse As VoidResponse)

        ' A fresh VoidResponse replaces the one ProcessVoid created, so any status fields set
        ' before the error are dropped; the copied message and code are all the caller gets.
        _VoidResponse = New VoidResponse
        _VoidResponse._Error = _BuildXMLContainer.TransactionErrorMessage
        _VoidResponse._ErrorCode = _BuildXMLContainer.TransactionErrorCode
        _VoidResponse._TransactionSuccess = False

    End Sub

    'SHIP ACCEPT
    Friend Function ProcessShipAccept(ByVal _AccessRequestServiceSettings As UPSLicenseCredentials, ByVal _ShipConfirmResponse As ShipConfirmResponse, ByVal _DLL As LicenseChecker, ByVal _UseTestServers As Boolean) As ShipmentResponse
        'This function is called when the application wants to ship the package using the recently generated digest value

        Dim _ShipmentResponse As ShipmentResponse
        ' One ResponseBase carries the request text, reply and error state through the checks, the
        ' post and both parse steps. _ShipmentResponse stays Nothing unless the checks pass, and
        ' BuildAcceptErrorObject creates one through its ByRef parameter when they fail.
        Dim _BuildXMLContainer As New ResponseBase

        'check to see if the end user unlocked the dll
        _DLL.LockController()

        'validates we have a _ShipConfirmResponse class sent from client side
        If IsNothing(_ShipConfirmResponse) Then
            ' Checked first, so every later branch can read _ShipConfirmResponse without a null test.
            _BuildXMLContainer.IsError = True
            ' The test for Nothing comes first, so each later ElseIf can read _ShipConfirmResponse
            ' members safely from the language's point of view.
            _BuildXMLContainer.TransactionErrorMessage = "INVALID SHIP CONFIRM RESPONSE OBJECT"

            'makes sure we are not processing a failed ship confirm response
        ElseIf _ShipConfirmResponse.TransactionSuccessful = False Then
            ' A confirm that failed, including one that came back with an error object from
            ' ProcessShipConfirm, is refused before anything is posted.
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "SHIP CONFIRM RESPONSE TRANSACTION WAS NOT SUCCESSFUL"

            'a test ship confirm response can only be accepted by the test servers
        ElseIf _ShipConfirmResponse._confirmationFlag = True AndAlso _UseTestServers = False Then
            ' _confirmationFlag holds the _UseTestServers value ProcessShipConfirm used. A test
            ' confirm sent to production is refused here; a production confirm sent to the test
            ' servers passes this check.
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "SHIP CONFIRM TEST RESPONSE CAN ONLY BE PROCESSED BY SHIP ACCEPT TEST REQUEST FUNCTION"


            'VARIOUS CHECKS
        ElseIf _AccessRequestServiceSettings.Validate(_BuildXMLContainer.TransactionErrorMessage) = False Then
            ' Only IsError is set here; the message is whatever text the settings' Validate method
            ' leaves in the TransactionErrorMessage argument.
            _BuildXMLContainer.IsError = True
        ElseIf ShippingUtilities.Config.ValidateAllProperties(_BuildXMLContainer.TransactionErrorMessage) = False Then
            _BuildXMLContainer.IsError = True
        ElseIf _DLL.IsDLLUnlocked = False Then
            ' The unlocked check comes after the configuration checks, while LockController was
            ' called at the start of the function.
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "DLL HAS NOT BEEN UNLOCKED"

        Else
            'The transaction is valid and approved, now build the XML shipment code
            _ShipmentResponse = New ShipmentResponse

            ' Builds the access request plus the ShipmentAcceptRequest carrying the confirm's
            ' digest into the container's RequestBuilder.
            BuildAccessRequestServiceXMLForShipment(_AccessRequestServiceSettings, _BuildXMLContainer, _ShipConfirmResponse)

            If _UseTestServers = True Then
                ' PostUpsRequest posts the buffer and fills XMLResponse or the error state; the
                ' parse step after it runs only if IsError is still False.
                ShippingUtilities.PostUpsRequest(_BuildXMLContainer, _ShipAcceptURLTest)
            Else
                ShippingUtilities.PostUpsRequest(_BuildXMLContainer, _ShipAcceptURL)
            End If

            ' GenericParseAcceptXML sets IsError when the status description is missing or not
            ' SUCCESS, and BuildAcceptResponseObject then returns without copying anything.
            GenericParseAcceptXML(_BuildXMLContainer)
            'Build the results object to return the shipping documents and values of how much things cost
            BuildAcceptResponseObject(_BuildXMLContainer, _ShipmentResponse)

        End If

        ' On success the flag is set on the object BuildAcceptResponseObject filled. On error
        ' BuildAcceptErrorObject replaces that object, dropping any values already copied into it.
        If _BuildXMLContainer.IsError = False Then
            _ShipmentResponse._transactionSuccessful = True
        Else
            BuildAcceptErrorObject(_BuildXMLContainer, _ShipmentResponse)
        End If

        'Prepare the response to the application that called us
        _ShipmentResponse._requestXmlDoc = _BuildXMLContainer.RequestBuilder.ToString
        ' The request text and OuterXml of the reply are stored for every path, including
        ' validation failures where nothing was posted and RequestBuilder is still empty.
        _ShipmentResponse._responseXmlDoc = _BuildXMLContainer.XMLResponse.OuterXml

        ' The returned object always exists here: either the one built on success or the one
        ' BuildAcceptErrorObject created.
        Return _ShipmentResponse

    End Function

    'ACCEPT
    Private Sub BuildAcceptErrorObject(ByVal _BuildXMLContainer As ResponseBase, ByRef _ShipmentResponse As ShipmentResponse)

        ' A fresh object is created because _ShipmentResponse is Nothing when a guard check failed
        ' before the accept was built.
        _ShipmentResponse = New ShipmentResponse

        ' Message and code are copied from the container; the code is set only when the accept
        ' reply held an ErrorCode node.
        _ShipmentResponse._transactionErrorMessage = _BuildXMLContainer.TransactionErrorMessage
        _ShipmentResponse._transactionErrorCode = _BuildXMLContainer.TransactionErrorCode
        _ShipmentResponse._transactionSuccessful = False

    End Sub

    'ACCEPT
    'Builds the response object
    Private Sub BuildAcceptResponseObject(ByVal _BuildXMLContainer As ResponseBase, ByVal _ShipmentResponse As ShipmentResponse)
        'Only build if we have no errors to date
        If _BuildXMLContainer.IsError = True Then
            ' Exiting early keeps the response free of partial values when a guard check, the post
            ' or the status parse already failed.
            Exit Sub
        End If

        'MONETARY  VALUES
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/TransportationCharges/MonetaryValue").Count <> 0 Then
            _ShipmentResponse._transportationCharge = CType(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/TransportationCharges/MonetaryValue").InnerText, Decimal)
        End If
        ' Currency codes are copied as raw text, without trimming or case changes.
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/TransportationCharges/CurrencyCode").Count <> 0 Then
            _ShipmentResponse._transportationChargeCurrency = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/TransportationCharges/CurrencyCode").InnerText
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/ServiceOptionsCharges/MonetaryValue").Count <> 0 Then
            _ShipmentResponse._serviceOptionCharge = CType(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/ServiceOptionsCharges/MonetaryValue").InnerText, Decimal)
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/ServiceOptionsCharges/CurrencyCode").Count <> 0 Then
            _ShipmentResponse._serviceOptionChargeCurrency = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/ServiceOptionsCharges/CurrencyCode").InnerText
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/TotalCharges/MonetaryValue").Count <> 0 Then
            _ShipmentResponse._totalShipmentCharge = CType(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/TotalCharges/MonetaryValue").InnerText, Decimal)
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/TotalCharges/CurrencyCode").Count <> 0 Then
            _ShipmentResponse._totalShipmentChargeCurrency = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/ShipmentCharges/TotalCharges/CurrencyCode").InnerText
        End If
        ' The billing weight is converted to Decimal and its unit code copied as text, following
        ' the same node-exists rule.
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/BillingWeight/Weight").Count <> 0 Then
            _ShipmentResponse._billingWeight = CType(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/BillingWeight/Weight").InnerText, Decimal)
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/BillingWeight/UnitOfMeasurement/Code").Count <> 0 Then
            _ShipmentResponse._billingWeightUnit = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/BillingWeight/UnitOfMeasurement/Code").InnerText
        End If
        ' The shipment identification number is the value ProcessVoid later takes to void the
        ' shipment.
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/ShipmentIdentificationNumber").Count <> 0 Then
            _ShipmentResponse._shipmentIdentificationNumber = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/ShipmentIdentificationNumber").InnerText
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/PickupRequestNumber").Count <> 0 Then
            _ShipmentResponse._pickupRequestNumber = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/PickupRequestNumber").InnerText
        End If
        ' Negotiated totals appear only when the reply holds them, typically after
        ' RateInformation/NegotiatedRatesIndicator was sent on the confirm.
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/NegotiatedRates/NetSummaryCharges/GrandTotal/MonetaryValue").Count <> 0 Then
            _ShipmentResponse._negotiatedRatesCharge = CType(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/NegotiatedRates/NetSummaryCharges/GrandTotal/MonetaryValue").InnerText, Decimal)
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/NegotiatedRates/NetSummaryCharges/GrandTotal/CurrencyCode").Count <> 0 Then
            _ShipmentResponse._negotiatedRatesCurrency = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/NegotiatedRates/NetSummaryCharges/GrandTotal/CurrencyCode").InnerText
        End If

        'PACKAGE RESULTS
        Dim _ShipmentResultNodeList As XmlNodeList = _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/PackageResults")
        ' The package array is sized to the number of PackageResults nodes; with none,
        ' _packageResults is left as it was and the loop below does not run.
        If _ShipmentResultNodeList.Count <> 0 Then
            ReDim _ShipmentResponse._packageResults(_ShipmentResultNodeList.Count - 1)
        End If

        ' Results are stored by node index, so the array order follows the order of PackageResults
        ' in the reply.
        For i As Integer = 0 To _ShipmentResultNodeList.Count - 1
            Dim packageResultNode As XmlNode = _ShipmentResultNodeList.Item(i)
            Dim _PackageResult As New PackageResult

            ' Each package field is read relative to its own PackageResults node through the ./
            ' paths, so values never mix between packages.
            If packageResultNode.SelectNodes("./TrackingNumber").Count <> 0 Then
                _PackageResult.TrackingNumber = packageResultNode.SelectSingleNode("./TrackingNumber").InnerText
            End If
            If packageResultNode.SelectNodes("./ServiceOptionsCharges/MonetaryValue").Count <> 0 Then
                _PackageResult.ServiceOptionsChargesMonetaryValue = CType(packageResultNode.SelectSingleNode("./ServiceOptionsCharges/MonetaryValue").InnerText, Decimal)
            End If
            If packageResultNode.SelectNodes("./ServiceOptionsCharges/CurrencyCode").Count <> 0 Then
                _PackageResult.ServiceOptionsChargesCurrencyCode = packageResultNode.SelectSingleNode("./ServiceOptionsCharges/CurrencyCode").InnerText
            End If
            If packageResultNode.SelectNodes("./LabelImage/LabelImageFormat/Code").Count <> 0 Then
                ' The format code and description are trimmed and upper-cased before being stored.
                _PackageResult.GraphicImageFormatCode = packageResultNode.SelectSingleNode("./LabelImage/LabelImageFormat/Code").InnerText.Trim.ToUpper

            End If
            If packageResultNode.SelectNodes("./LabelImage/LabelImageFormat/Description").Count <> 0 Then
                _PackageResult.GraphicImageFormatDescription = packageResultNode.SelectSingleNode("./LabelImage/LabelImageFormat/Description").InnerText.Trim.ToUpper
            End If
            If packageResultNode.SelectNodes("./LabelImage/GraphicImage").Count <> 0 Then
                ' The branch depends on the PackageResult's LabelFormat value: GIF decodes the
                ' base64 text into an Image, every other value decodes it to an ASCII string.
                If _PackageResult.LabelFormat = "GIF" Then


                    ' The MemoryStream is left open because Image.FromStream needs its stream for
                    ' the life of the image.
                    _PackageResult.GraphicImageGIF = Drawing.Image.FromStream(New IO.MemoryStream(Convert.FromBase64String(packageResultNode.SelectSingleNode("./LabelImage/GraphicImage").InnerText)))
                    _PackageResult.GraphicImageIsGIF = True

                Else
                    'Decode the string from base64Binary: if the labels are EPL or ZPL, ASCII will read correctly.  If they are GIF, however, 
                    'bit pattern translation gets messed up if ASCII is used, so GIF labels are decoded into an image above
                    _PackageResult.GraphicImage = System.Text.Encoding.ASCII.GetString(Convert.FromBase64String(packageResultNode.SelectSingleNode("./LabelImage/GraphicImage").InnerText))
                End If

            End If
            'INTERNATIONAL SIGNATURE
            If packageResultNode.SelectNodes("./LabelImage/InternationalSignatureGraphicImage").Count <> 0 Then
                ' The international signature image is stored on the shipment, not the package, so
                ' when several packages carry one, the last package read wins.
                _ShipmentResponse._internationalShippingNotice = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(packageResultNode.SelectSingleNode("./LabelImage/InternationalSignatureGraphicImage").InnerText))
            End If
            'HTML
            If packageResultNode.SelectNodes("./LabelImage/HTMLImage").Count <> 0 Then
                ' HTML labels, receipts and most documents below are decoded from base64 as UTF-8
                ' text.
                _PackageResult.HTMLImage = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(packageResultNode.SelectSingleNode("./LabelImage/HTMLImage").InnerText))
            End If

            If packageResultNode.SelectNodes("./Receipt/Image/GraphicImage").Count <> 0 Then
                _PackageResult.Receipt = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(packageResultNode.SelectSingleNode("./Receipt/Image/GraphicImage").InnerText))
            End If

            If packageResultNode.SelectNodes("./Receipt/Image/ImageFormat/Code").Count <> 0 Then
                _PackageResult.ReceiptImageFormatCode = packageResultNode.SelectSingleNode("./Receipt/Image/ImageFormat/Code").InnerText
            End If

            ' The result object is stored even when none of its nodes were present, leaving its
            ' fields at their defaults.
            _ShipmentResponse._packageResults(i) = _PackageResult

        Next

        'CONTROL LOG RECEIPT
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/ControlLogReceipt/GraphicImage").Count <> 0 Then
            ' The control log receipt is decoded as UTF-8 text; its format code is read only when
            ' the image itself was present.
            _ShipmentResponse._highValueReportData = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/ControlLogReceipt/GraphicImage").InnerText))

            If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/ControlLogReceipt/ImageFormat/Code").Count <> 0 Then
                _ShipmentResponse._highValueReportFormat = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/ControlLogReceipt/ImageFormat/Code").InnerText.Trim.ToUpper
            End If
        End If


        'INTERNATIONAL SHIPMENT RECEIPT
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/Form/Image/GraphicImage").Count <> 0 Then
            ' The international form image is kept as raw bytes rather than decoded to text,
            ' unlike the other documents in this reply.
            _ShipmentResponse._internationalDocumentData = Convert.FromBase64String(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/Form/Image/GraphicImage").InnerText)
        End If

        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/Form/Image/ImageFormat/Code").Count <> 0 Then
            _ShipmentResponse._internationalDocumentFormat = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/Form/Image/ImageFormat/Code").InnerText
        End If

        ' The COD turn-in page is decoded to text, and its format code is read separately, even
        ' when the image node is missing.
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/CODTurnInPage/Image/GraphicImage").Count <> 0 Then
            _ShipmentResponse._codTurnInPageData = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/CODTurnInPage/Image/GraphicImage").InnerText))
        End If

        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/ShipmentResults/CODTurnInPage/Image/ImageFormat/Code").Count <> 0 Then
            _ShipmentResponse._codTurnInPageFormat = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/ShipmentResults/CODTurnInPage/Image/ImageFormat/Code").InnerText
        End If

    End Sub

    'VALIDATION
    'If the string is blank when all spaces are removed, return false
    Private Function ValidateString(ByRef S As String) As Boolean

        ' S is ByRef, so the caller's variable is replaced with the cleaned text before the blank
        ' test. Example: " ab c " becomes "ABC", which passes; "   " becomes "" and fails.
        S = RemoveSpacesAndUnprintableCharacters(S)

        ' A string that is blank after cleaning, including one that was Nothing, returns False.
        If S = "" Then Return False


        Return True

    End Function

    'VALIDATION
    'Validates an array of strings and also removes any unnecessary information
    Private Sub ValidateStringArray(ByRef Sarray() As String)
        ' Nothing becomes an empty array, so BuildAccessRequestServiceXMLForVoid can read Length
        ' without a null test.
        If IsNothing(Sarray) = True Then
            ReDim Sarray(-1)

            'Validate the array of strings and also remove any unnecessary information
        Else
            ' Non-empty arrays are cleaned element by element and compacted by ValidateArray.
            ValidateArray(Sarray)

        End If
    End Sub

    'VALIDATION
    'Validates an array of strings and also removes any unnecessary information
    Private Sub ValidateArray(ByRef Sarray() As String)

        ' The ArrayList collects only the entries that are non-empty after cleaning, preserving
        ' their order.
        Dim result As New ArrayList
        For i As Integer = 0 To Sarray.Length - 1


            ' Each element is overwritten in place before the ReDim. Because an array is a
            ' reference, a caller's array passed in ByVal still sees its elements replaced with
            ' the cleaned text, though its length stays the same.
            Sarray(i) = RemoveSpacesAndUnprintableCharacters(Sarray(i))

            'Only add the string if it is meaningful
            If Sarray(i) <> "" Then
                result.Add(Sarray(i))

            End If

        Next

        ' When every entry was blank the result is an empty array; otherwise a new array sized to
        ' the kept entries replaces the parameter. Example: {" ", "x y"} becomes {"XY"}.
        If result.Count = 0 Then
            ReDim Sarray(-1)
        Else
            ReDim Sarray(result.Count - 1)
            result.CopyTo(Sarray, 0)

        End If

    End Sub

    'Converts invalid keyed string values to a valid string.  The return string is also converted to uppercase for general consistency of data retained in the transaction's data properties
    Private Function RemoveSpacesAndUnprintableCharacters(ByVal S As String) As String
        'Convert invalid string objects to blank/empty string

        If IsNothing(S) Then S = ""

        'Make sure we have a valid string.  We convert to uppercase in case we need to manipulate any codes
        S = S.ToUpper.Trim.Replace(" ", String.Empty)
        ' Nothing becomes "", then the text is upper-cased and trimmed, and every space character
        ' is removed. Tabs or other characters inside the string are not removed by Replace. The
        ' result is then passed to ShippingUtilities.EscapeXmlEntities before being returned.
        ShippingUtilities.EscapeXmlEntities(S)
        Return S
    End Function

    'VOID
    Friend Function ProcessVoid(ByVal _VoidShipmentIdentificationNumber As String, ByVal _AccessRequestServiceSettings As UPSLicenseCredentials, ByVal _DLL As LicenseChecker, ByVal _UseTestServers As Boolean, ByVal _VirtualLadingTrackingNumbers As String()) As VoidResponse
        'Purpose:
        'Perform a void shipment on the specified UPS Package Tracking Number request operation 

        Dim _BuildXMLContainer As New ResponseBase
        ' The response object is created up front, so BuildVoidResponseObject has a target. On
        ' error BuildVoidErrorObject replaces it with a fresh one.
        Dim _VoidResponse As New VoidResponse

        'check to see if the end user unlocked the dll
        _DLL.LockController()
        ' The tracking numbers are cleaned before any other check, so even a failing call rewrites
        ' the elements of the caller's array.
        ValidateStringArray(_VirtualLadingTrackingNumbers)


        ' The Nothing test and the blank test below give the same message; ValidateString would
        ' also turn Nothing into a blank string.
        If IsNothing(_VoidShipmentIdentificationNumber) = True Then
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "INVALID SHIPMENT IDENTIFICATION NUMBER"

        ElseIf ValidateString(_VoidShipmentIdentificationNumber) = False Then
            ' ValidateString works on this ByVal parameter through its ByRef argument, so the
            ' cleaned identification number, not the caller's text, goes into the request.
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "INVALID SHIPMENT IDENTIFICATION NUMBER"

        ElseIf _AccessRequestServiceSettings.Validate(_BuildXMLContainer.TransactionErrorMessage) = False Then
            ' Only IsError is set; the message is whatever Validate leaves in the
            ' TransactionErrorMessage argument.
            _BuildXMLContainer.IsError = True

        ElseIf ShippingUtilities.Config.ValidateAllProperties(_BuildXMLContainer.TransactionErrorMessage) = False Then
            _BuildXMLContainer.IsError = True

        ElseIf _DLL.IsDLLUnlocked = False Then
            _BuildXMLContainer.IsError = True
            ' The unlock check runs last among the guards, after LockController at the start of
            ' the function.
            _BuildXMLContainer.TransactionErrorMessage = "DLL HAS NOT BEEN UNLOCKED"


        Else
            ' Builds the access request plus the VoidShipmentRequest with the cleaned
            ' identification number and tracking numbers.
            BuildAccessRequestServiceXMLForVoid(_AccessRequestServiceSettings, _VoidShipmentIdentificationNumber, _BuildXMLContainer, _VirtualLadingTrackingNumbers)

            If _UseTestServers = True Then
                ' Posting fills XMLResponse or the error state; GenericParseVoidXML runs next and
                ' sets IsError unless the status code is 1.
                ShippingUtilities.PostUpsRequest(_BuildXMLContainer, _VoidShipmentURLTest)
            Else
                ShippingUtilities.PostUpsRequest(_BuildXMLContainer, _VoidShipmentURL)
            End If

            ' BuildVoidResponseObject returns at once when IsError is set, so a failed void leaves
            ' no status fields on the response.
            GenericParseVoidXML(_BuildXMLContainer)
            'Build the results object to return the status of the void
            BuildVoidResponseObject(_BuildXMLContainer, _VoidResponse)


        End If

        ' Success is marked on the object BuildVoidResponseObject filled; on error a fresh object
        ' with the message and code replaces it.
        If _BuildXMLContainer.IsError = False Then
            _VoidResponse._TransactionSuccess = True
        Else
            BuildVoidErrorObject(_BuildXMLContainer, _VoidResponse)
        End If


        'Prepare the response to the application that called us
        _VoidResponse.SOAPRequest = _BuildXMLContainer.RequestBuilder.ToString
        ' Request text and raw reply are stored for every path, including guard failures where
        ' nothing was posted.
        _VoidResponse.SOAPResponse = _BuildXMLContainer.XMLResponse.OuterXml

        Return _VoidResponse

    End Function

    'SHIP CONFIRM
    Friend Function ProcessShipConfirm(ByVal _ShippingTransaction As ShippingTransaction, ByVal _AccessRequestServiceSettings As UPSLicenseCredentials, ByVal _DLL As LicenseChecker, ByVal _UseTestServers As Boolean) As ShipConfirmResponse
        'This function is called when the application wants to confirm the shipment and receive a digest value for the ship accept

        Dim _ShipConfirmResponse As ShipConfirmResponse
        ' ValidatedServiceCode is filled through the ByRef argument of GetShippingServiceCode and
        ' later passed to BuildShipConfirmXML.
        Dim ValidatedServiceCode As String
        Dim _BuildXMLContainer As New ResponseBase

        ValidatedServiceCode = ""

        'check to see if the end user unlocked the dll
        _DLL.LockController()

        ' The Nothing test comes first, so every later ElseIf can read members of the transaction.
        If IsNothing(_ShippingTransaction) Then
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "INVALID SHIPPING TRANSACTION"

        ElseIf _ShippingTransaction.LabelFormat = UPSShippingService.LabelFormats.GIF AndAlso _ShippingTransaction.HTTPUserAgent = "" Then
            ' GIF labels need an HTTP user agent because BuildShipConfirmXML writes HTTPUserAgent
            ' for non-EPL, non-SPL formats; other formats may leave it blank.
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "HTTP USER AGENT IS REQUIRED FOR LABEL PRINT METHOD GIF (EX. Mozilla/5.0)"

        ElseIf _ShippingTransaction.GetTotalPackageCountInShipment = 0 Then
            ' A shipment with no packages is refused here, which also lets
            ' ValidateReturnServiceInformation read package 0 safely.
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "NO PACKAGES TO SHIP"

        ElseIf GetShippingServiceCode(_ShippingTransaction, ValidatedServiceCode, _ShippingTransaction.Service) = False Then
            ' GetShippingServiceCode maps the service to a code for the origin country. An empty
            ' code means the service has no code for that origin, and the confirm stops with
            ' INVALID SERVICE.
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "INVALID SERVICE"

        ElseIf ValidateCreditCardInformation(_ShippingTransaction, _BuildXMLContainer) = True OrElse ValidateReturnServiceInformation(_ShippingTransaction, _BuildXMLContainer) = True OrElse ValidateEmailNotifications(_ShippingTransaction, _BuildXMLContainer) = True OrElse ValidateInternationalForms(_ShippingTransaction, _BuildXMLContainer) = True OrElse ValidateOnCallAirInformation(_ShippingTransaction, _BuildXMLContainer) = True Then
            'the validators have already set the error message

            'VARIOUS CHECKS
        ElseIf _AccessRequestServiceSettings.Validate(_BuildXMLContainer.TransactionErrorMessage) = False Then
            ' Reached only when each validator in the chain above returned False. The chain uses
            ' OrElse, so it stops at the first one that sets an error, in the order credit card,
            ' return service, e-mail, international forms, On Call Air.
            ' ValidateEmailNotifications, which rewrites the e-mail lists, therefore runs only
            ' when the first two passed.
            _BuildXMLContainer.IsError = True
        ElseIf ShippingUtilities.Config.ValidateAllProperties(_BuildXMLContainer.TransactionErrorMessage) = False Then
            _BuildXMLContainer.IsError = True
        ElseIf _DLL.IsDLLUnlocked = False Then
            _BuildXMLContainer.IsError = True
            ' The unlock check is the last guard before the request is built.
            _BuildXMLContainer.TransactionErrorMessage = "DLL HAS NOT BEEN UNLOCKED"

        Else
            'The transaction is valid and approved, now build the XML shipment code
            _ShipConfirmResponse = New ShipConfirmResponse

            ' Sanitizing runs after every validator, so the validators saw the caller's raw
            ' values. It changes the caller's ShippingTransaction in place, including the origin
            ' country codes that ResolveCountryAlias replaces.
            SanitizeShippingTransaction(_ShippingTransaction)
            ' BuildShipConfirmXML writes the full request into the container's buffer, with the
            ' validated service code.
            BuildShipConfirmXML(_AccessRequestServiceSettings, _ShippingTransaction, ValidatedServiceCode, _BuildXMLContainer)

            If _UseTestServers = True Then
                ShippingUtilities.PostUpsRequest(_BuildXMLContainer, _ShipConfirmURLTest)
            Else
                ShippingUtilities.PostUpsRequest(_BuildXMLContainer, _ShipConfirmURL)
            End If

            ' GenericParseConfirmXML sets IsError unless the status description is SUCCESS, and
            ' BuildConfirmResponseObject then skips the mapping.
            GenericParseConfirmXML(_BuildXMLContainer)
            ' On success this copies charges, billing weight, shipment id and the digest that
            ' ProcessShipAccept needs.
            BuildConfirmResponseObject(_BuildXMLContainer, _ShipConfirmResponse)

        End If

        ' Success is marked on the mapped object; on error BuildShipConfirmErrorObject replaces
        ' the reference.
        If _BuildXMLContainer.IsError = False Then
            _ShipConfirmResponse._transactionSuccessful = True
        Else
            ' BuildShipConfirmErrorObject creates a new ShipConfirmResponse, which also covers the
            ' case where validation failed and _ShipConfirmResponse was never created.
            BuildShipConfirmErrorObject(_BuildXMLContainer, _ShipConfirmResponse)
        End If

        'Prepare the response to the application that called us
        _ShipConfirmResponse._requestXmlDoc = _BuildXMLContainer.RequestBuilder.ToString
        ' These lines run after any error object has replaced _ShipConfirmResponse, so the request
        ' text, the reply and the test-server flag are kept on failed confirms too.
        ' ProcessShipAccept reads _confirmationFlag to refuse a confirm that was made on the test
        ' servers.
        _ShipConfirmResponse._responseXmlDoc = _BuildXMLContainer.XMLResponse.OuterXml
        'remember whether the test servers were used
        _ShipConfirmResponse._confirmationFlag = _UseTestServers

        ' The returned object is never Nothing: it was either created in the success branch or by
        ' BuildShipConfirmErrorObject.
        Return _ShipConfirmResponse

    End Function

    'SHIP CONFIRM
    'Escapes the free text fields of the transaction before they are written to the request
    Private Sub SanitizeShippingTransaction(ByVal _ShippingTransaction As ShippingTransaction)

        ' Escapes the free-text fields BuildShipConfirmXML writes, following the same flags the
        ' builder uses, so only sections that will be sent are touched. Address objects are
        ' handled by their own SanitizeXmlFields. Origin country codes go through
        ' ResolveCountryAlias instead. Fields not named here, such as the On Call Air ready times
        ' and the e-mail address lists, reach the builder unchanged.
        Dim _Pkg As Package
        Dim p As Integer

        ' The alternate ship-from address is escaped only when its flag is set, matching when
        ' BuildShipConfirmXML writes ShipFrom.
        If _ShippingTransaction.AlternateShipFromInformation.AlternateShipFromFlag = True Then
            _ShippingTransaction.AlternateShipFromInformation._address.SanitizeXmlFields()
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.AlternateShipFromInformation.TaxIDNumber)
        End If

        'CONSIGNEE
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ConsigneeInformation.LocationID)
        ' The consignee fields are escaped for every shipment because ShipTo is always written.
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ConsigneeInformation.TaxIDNumber)
        _ShippingTransaction.ConsigneeInformation._address.SanitizeXmlFields()

        ' The user agent and shipment description are escaped without a flag check, since the
        ' builder may write either.
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.HTTPUserAgent)
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalAttributes.ShipmentDescription)

        'SOLD TO
        If _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True OrElse _ShippingTransaction.InternationalForms.InvoiceForm.InvoiceFormFlag = True Then
            ' Sold-to data is escaped under the same NAFTA-or-invoice condition that makes the
            ' builder write SoldTo.
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SoldToObject.TaxIDNumber)
            _ShippingTransaction.InternationalForms.SoldToObject._address.SanitizeXmlFields()
        End If

        'CO FORM
        If _ShippingTransaction.InternationalForms.COForm.COFormFlag = True Then
            ' The CO form's exporting carrier and descriptions are escaped only when the CO form
            ' is set; the SED form's shared carrier is escaped in the SED block.
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.COForm.ExportingCarrier_Required_Shared)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.DescriptionField1_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.DescriptionField2)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.DescriptionField3)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.ProductMarksAndNumbers)
        End If

        'INVOICE FORM
        If _ShippingTransaction.InternationalForms.InvoiceForm.InvoiceFormFlag = True Then
            ' The invoice's free-text fields and commodity contents are escaped when the invoice
            ' form is set.
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.Comments)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.DeclarationStatement)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.InvoiceNumber)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.OtherChargesDescription)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.PurchaseOrderNumber)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.ReasonForExport_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.CommodityCode)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.DescriptionField1_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.DescriptionField2)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.DescriptionField3)
            ' The origin country code goes through UpsShippingHelpers.ResolveCountryAlias instead of
            ' being escaped, and the result replaces the caller's value.
            _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductOriginCountryCode_Required = UpsShippingHelpers.ResolveCountryAlias(_ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductOriginCountryCode_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductPartNumber)
        End If

        'NAFTA CO FORM
        If _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True Then
            ' NAFTA commodity and producer fields are escaped, and its optional origin country
            ' goes through ResolveCountryAlias like the invoice's.
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.CommodityCode_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.DescriptionField1_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.DescriptionField2)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.DescriptionField3)
            ' The resolved NAFTA origin country replaces the caller's value on the transaction.
            _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.ProductOriginCountryCode = UpsShippingHelpers.ResolveCountryAlias(_ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.ProductOriginCountryCode)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.NaftaCOForm.ProducerInformation_Required.TaxIdentificationNumber)
            _ShippingTransaction.InternationalForms.NaftaCOForm.ProducerInformation_Required._address.SanitizeXmlFields()
        End If

        'SED FORM
        If _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True Then
            ' The SED form's free-text fields are escaped only when the SED flag is set.
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.CarrierID)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.ECCNNumber)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.EntryNumber)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.ExportingCarrier_Shared)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.LicenseNumber)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.LoadingPier)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.PointOfOrigin_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.PortOfExport)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.PortOfUnloading)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.DescriptionField1_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.DescriptionField2)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.DescriptionField3)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ScheduleBNumber_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.VehicleID)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.InternationalForms.SEDForm.ForwardingAgentInformation.TaxIdentificationNumber_Required)
            ' All three SED address objects are sanitized regardless of their own flags, though
            ' the builder writes the forwarding agent and intermediate consignee only when
            ' flagged.
            _ShippingTransaction.InternationalForms.SEDForm.ForwardingAgentInformation._address.SanitizeXmlFields()
            _ShippingTransaction.InternationalForms.SEDForm.IntermediateConsigneeInformation._address.SanitizeXmlFields()
            _ShippingTransaction.InternationalForms.SEDForm.UltimateConsigneeInformation_Required._address.SanitizeXmlFields()
        End If

        'RETURN SERVICE
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailFromName)
        ' The return-service e-mail texts are escaped on every shipment, whether or not a return
        ' service is set.
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailMemo)
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailSubject)
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailFromName)
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailMemo)
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailSubject)

        'PAYMENT INFORMATION
        If _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.TransportationChargesPaymentOption = _TransportationPaymentContainer.TransportationPaymentOptions.BillReceiver Then
            ' Payment fields are escaped only for the payer option that the builder will write,
            ' and each block tests the same option as its Case in BuildShipConfirmXML.
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.BillReceiverBillingInformation.PostalCode)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.BillReceiverBillingInformation.UPSAccountNumber)
        End If

        If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.DutiesAndTaxesPaymentOption = _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.BillReceiver Then
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.BillReceiverBillingInformation.PostalCode)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.BillReceiverBillingInformation.UPSAccountNumber)
        End If

        If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.DutiesAndTaxesPaymentOption = _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.BillThirdPartyConsignee Then
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.ThirdPartyConsigneeBillingInformation.PostalCode)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.ThirdPartyConsigneeBillingInformation.UPSAccountNumber)
        End If

        If _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.TransportationChargesPaymentOption = _TransportationPaymentContainer.TransportationPaymentOptions.BillThirdPartyShipper Then
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.ThirdPartyShipperBillingInformation.PostalCode)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.ThirdPartyShipperBillingInformation.UPSAccountNumber)
        End If

        ' Card number, security code and billing address are escaped only for a prepaid charge
        ' billed to a card; an account-billed prepaid charge writes the shipper account, which is
        ' escaped with the shipper below.
        If _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.TransportationChargesPaymentOption = _TransportationPaymentContainer.TransportationPaymentOptions.Prepaid AndAlso _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.PrePaidBillingOption = _PPrePaidContainer.PrePaidBillingOptions.BillCreditCard Then
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.CreditCardNumber_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.CreditCardSecurityCode)
            _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard._billingAddress.SanitizeXmlFields()
        End If

        ' The duties card is handled the same way as the transportation card, from its own prepaid
        ' settings.
        If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.DutiesAndTaxesPaymentOption = _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.Prepaid AndAlso _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.PrePaidBillingOption = _PPrePaidContainer.PrePaidBillingOptions.BillCreditCard Then
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.CreditCardNumber_Required)
            ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.CreditCardSecurityCode)
            _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard._billingAddress.SanitizeXmlFields()
        End If

        'SHIPMENT REFERENCE NUMBERS
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentReferenceField1.ReferenceNumberCode)
        ' The shipment reference codes and values are escaped on every shipment, whether filled or
        ' not.
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentReferenceField1.ReferenceNumberValue)
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentReferenceField2.ReferenceNumberCode)
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentReferenceField2.ReferenceNumberValue)

        'ON CALL AIR
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.ContactName_Required)
        ' The On Call Air text fields are escaped; its ready times are not.
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.PickUpFloor)
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.PickUpLocation)
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.PickUpSuiteRoom)

        'QV EMAIL NOTIFICATION
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailFromName)
        ' QV e-mail name, memo and subject are escaped; the address list is rebuilt by
        ' ValidateEmailNotifications instead.
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailMemo)
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailSubject)

        'SHIPPER
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipperInformation_Required.TaxIDNumber)
        ' The shipper account number is escaped here and is the same value the builder writes as
        ' ShipperNumber and as the billed account.
        ShippingUtilities.EscapeXmlEntities(_ShippingTransaction.ShipperInformation_Required.UPSAccountNumber_Required)
        _ShippingTransaction.ShipperInformation_Required._address.SanitizeXmlFields()

        'PACKAGES
        For p = 0 To _ShippingTransaction.GetTotalPackageCountInShipment - 1
            ' Packages are read from the _packages list and cast to Package, then each one escapes
            ' its own fields.
            _Pkg = CType(_ShippingTransaction._packages(p), Package)
            _Pkg.SanitizeXmlFields()
        Next p

    End Sub

    'VALIDATION
    'International forms
    Private Function ValidateInternationalForms(ByVal _ShippingTransaction As ShippingTransaction, ByVal _BuildXMLContainer As ResponseBase) As Boolean

        'CO FORM
        If _ShippingTransaction.InternationalForms.COForm.COFormFlag = True Then
            ' CO checks run first; they require a description, forbid any return service and
            ' require an export date and carrier, either on the CO form or, when a SED form is
            ' present, on the SED form.
            If _ShippingTransaction.InternationalForms.COForm.CommodityContents_Required.DescriptionField1_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "CO INTERNATIONAL FORM REQUIRES COMMODITY CONTENTS/DESCRIPTION FIELD1"
            ElseIf _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True Then
                ' Every form except the invoice is refused with a return service, and the same
                ' message repeats in the NAFTA and SED blocks.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ONLY INVOICE INTERNATIONAL FORM CAN BE ASSOCIATED WITH A RETURN SERVICE"
            ElseIf _ShippingTransaction.InternationalForms.COForm.HasExportDateBeenEntered = False AndAlso _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = False Then
                ' A CO form without its own export date and without a SED form has no date to fall
                ' back on.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "CO FORM EXPORT DATE IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.COForm.HasExportDateBeenEntered = False AndAlso _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True AndAlso _ShippingTransaction.InternationalForms.SEDForm.HasExportDateBeenEntered = False Then
                ' Example: CO without a date plus SED with a date passes; CO without a date plus
                ' SED without a date fails here.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "CO FORM EXPORT DATE IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.COForm.ExportingCarrier_Required_Shared = "" AndAlso _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = False Then
                ' The exporting carrier follows the same fallback rule as the export date.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "CO FORM EXPORTING CARRIER IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.COForm.ExportingCarrier_Required_Shared = "" AndAlso _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True AndAlso _ShippingTransaction.InternationalForms.SEDForm.ExportingCarrier_Shared = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "CO FORM EXPORTING CARRIER IS REQUIRED"
            End If
        End If

        'INVOICE FORM
        If _BuildXMLContainer.IsError = False AndAlso _ShippingTransaction.InternationalForms.InvoiceForm.InvoiceFormFlag = True Then
            ' Every later form block starts with _BuildXMLContainer.IsError = False, so the first failing form
            ' decides the message.
            If _ShippingTransaction.InternationalForms.InvoiceForm.CommodityContents_Required.DescriptionField1_Required = "" Then
                ' The invoice form requires its first description, and an invoice date unless it
                ' belongs to a return service.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INVOICE FORM REQUIRES COMMODITY CONTENTS/DESCRIPTION FIELD1"
            ElseIf _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = False AndAlso _ShippingTransaction.InternationalForms.InvoiceForm.HasInvoiceDateBeenEntered = False Then
                ' Return services may omit the invoice date; forward shipments may not.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INVOICE FORM REQUIRES INVOICE DATE FOR ALL FORWARD SHIPMENT(S)"
            ElseIf _ShippingTransaction.InternationalForms.InvoiceForm.ReasonForExport_Required = "" Then
                ' The reason for export is required because BuildShipConfirmXML writes it without
                ' a blank check.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INVOICE FORM REQUIRES REASON FOR EXPORT"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.CompanyOrName = "" Then
                ' The sold-to company, attention, phone, street, city and country are required for
                ' any invoice, matching the unconditional elements the builder writes.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLD TO/COMPANY NAME IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.AttentionTo = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLD TO/ATTENTION TO IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.PhoneNumber = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLD TO/PHONE NUMBER IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.StreetAddress = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLD TO/STREET ADDRESS IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.City = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLD TO/CITY IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.CountryCode = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLDTO/COUNTRY CODE IS REQUIRED"
            End If
        End If

        'NAFTA CO FORM
        If _BuildXMLContainer.IsError = False AndAlso _ShippingTransaction.InternationalForms.NaftaCOForm.NaftaCOFormFlag = True Then
            ' NAFTA checks start only when earlier forms passed, beginning with the first
            ' description and the return-service restriction.
            If _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.DescriptionField1_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INVOICE INTERNATIONAL FORM REQUIRES COMMODITY CONTENTS/DESCRIPTION FIELD1"
            ElseIf _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ONLY INVOICE INTERNATIONAL FORM CAN BE ASSOCIATED WITH A RETURN SERVICE"
            ElseIf (_ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.HasProductNetCostDateRangeBeginBeenEntered = True AndAlso _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.HasProductNetCostDateRangeEndBeenEntered = False) OrElse (_ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.HasProductNetCostDateRangeBeginBeenEntered = False AndAlso _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.HasProductNetCostDateRangeEndBeenEntered = True) Then
                ' The net cost dates must be both entered or both absent, so the builder can test
                ' only the begin flag.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "NAFTA CO FORM  NET COST BEGIN/END DATES MUST BE PRESENT"
            ElseIf _ShippingTransaction.InternationalForms.NaftaCOForm.HasBlanketPeriodBeginDateBeenEntered = False OrElse _ShippingTransaction.InternationalForms.NaftaCOForm.HasBlanketPeriodEndDateBeenEntered = False Then
                ' Both blanket period dates are required because the builder writes them
                ' unconditionally.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "NAFTA CO FORM BLANKET BEGIN/END DATES ARE REQUIRED"
            ElseIf ValidateNaftaSoldToInformation(_ShippingTransaction, _BuildXMLContainer) = False AndAlso ValidateNaftaProducerInformation(_ShippingTransaction, _BuildXMLContainer) = False AndAlso _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.JointProductionIndicator = False AndAlso _ShippingTransaction.InternationalForms.NaftaCOForm.CommodityContents_Required.ProductOriginCountryCode = "" Then
                ' The AndAlso chain does three jobs. The sold-to check runs first; if it sets an
                ' error the chain stops with its message. Otherwise the producer check runs and
                ' may stop it the same way. Only when both pass is a missing origin country an
                ' error, and joint production excuses it.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "NAFTA CO FORM PRODUCT ORIGIN COUNTRY CODE IS REQUIRED"
            End If
        End If

        'SED FORM
        If _BuildXMLContainer.IsError = False AndAlso _ShippingTransaction.InternationalForms.SEDForm.SEDFormFlag = True Then
            ' SED checks start only when all earlier forms passed.
            If _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.DescriptionField1_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "SED FORM REQUIRES COMMODITY CONTENTS/DESCRIPTION FIELD1"
            ElseIf _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ONLY INVOICE INTERNATIONAL FORM CAN BE ASSOCIATED WITH A RETURN SERVICE"
            ElseIf _ShippingTransaction.InternationalForms.COForm.COFormFlag = False AndAlso _ShippingTransaction.InternationalForms.SEDForm.HasExportDateBeenEntered = False Then
                ' SED needs its own export date and carrier only without a CO form; with a CO form
                ' the CO block already settled which date and carrier are sent.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "SED FORM EXPORT DATE IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.COForm.COFormFlag = False AndAlso _ShippingTransaction.InternationalForms.SEDForm.ExportingCarrier_Shared = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "SED FORM EXPORTING CARRIER IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ScheduleBNumber_Required = "" Then
                ' The Schedule B number is required and its quantity must be non-zero for every
                ' unit except X.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "SED FORM REQUIRES COMMODITY CONTENTS/SCHEDULE B NUMBER"
            ElseIf _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ScheduleBUnitOfMeasure_Required <> _PSEDCommodityContentContainer.ScheduleBUnitOfMeasures.X AndAlso _ShippingTransaction.InternationalForms.SEDForm.CommodityContents_Required.ScheduleBQuantity = 0 Then
                ' Example: unit X with quantity 0 passes; any other unit with quantity 0 fails
                ' here.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "SED FORM REQUIRES COMMODITY CONTENTS/SCHEDULE B QUANTITY"
            ElseIf _ShippingTransaction.InternationalForms.SEDForm.PointOfOrigin_Required = "" Then
                ' The point of origin is required because it is written unconditionally.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "SED FORM REQUIRES POINT OF ORIGIN"
            ElseIf _ShippingTransaction.InternationalForms.SEDForm.LicenseExceptionCode = _PSEDForm.LicenseExceptionCodes.None AndAlso _ShippingTransaction.InternationalForms.SEDForm.LicenseNumber = "" Then
                ' Without an exception code the licence number and licence date are both required,
                ' matching the License branch in PopulateInternationalForms.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "LICENSE EXCEPTION CODE OR LICENSE NUMBER IS REQUIRED FOR FORM SED"
            ElseIf _ShippingTransaction.InternationalForms.SEDForm.LicenseExceptionCode = _PSEDForm.LicenseExceptionCodes.None AndAlso _ShippingTransaction.InternationalForms.SEDForm.HasLicenseDateBeenEntered = False Then
                ' The date check runs only after the number passed, so a form missing both reports
                ' only the number.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "SED FORM LICENSE DATE IS REQUIRED"
            ElseIf ValidateSEDUltimateConsignee(_ShippingTransaction, _BuildXMLContainer) Then
                'the ultimate consignee validation has set the error message
            End If
        End If

        ' The result mirrors IsError, which may already have been True from an earlier validator
        ' in the caller's chain.
        Return _BuildXMLContainer.IsError

    End Function

    'VALIDATION
    'SED ultimate consignee
    Private Function ValidateSEDUltimateConsignee(ByVal _ShippingTransaction As ShippingTransaction, ByVal _BuildXMLContainer As ResponseBase) As Object

        ' Checks the ultimate consignee fields in the order city, street, company, country,
        ' stopping at the first blank. The result is IsError boxed as Object, which the caller's
        ' ElseIf converts back to Boolean.
        If _ShippingTransaction.InternationalForms.SEDForm.UltimateConsigneeInformation_Required.City_Required = "" Then
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL FORM/SED/ULTIMATE CONSIGNEE CITY IS REQUIRED"
        ElseIf _ShippingTransaction.InternationalForms.SEDForm.UltimateConsigneeInformation_Required.StreetAddress_Required = "" Then
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL FORM/SED/ULTIMATE CONSIGNEE STREET ADDRESS IS REQUIRED"
        ElseIf _ShippingTransaction.InternationalForms.SEDForm.UltimateConsigneeInformation_Required.CompanyOrName_Required = "" Then
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL FORM/SED/ULTIMATE CONSIGNEE COMPANY OR NAME IS REQUIRED"
        ElseIf _ShippingTransaction.InternationalForms.SEDForm.UltimateConsigneeInformation_Required.CountryCode_Required = "" Then
            _BuildXMLContainer.IsError = True
            _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL FORM/SED/ULTIMATE CONSIGNEE COUNTRY CODE IS REQUIRED"
        End If

        ' Returns the container's error flag, which is True if this or any earlier check set it.
        Return _BuildXMLContainer.IsError

    End Function

    'VALIDATION
    'NAFTA CO producer
    Private Function ValidateNaftaProducerInformation(ByVal _ShippingTransaction As ShippingTransaction, ByVal _BuildXMLContainer As ResponseBase) As Boolean

        ' Producer address fields are required only when no producer option is chosen; with an
        ' option the builder sends only Option.
        If _ShippingTransaction.InternationalForms.NaftaCOForm.ProducerInformation_Required.ProducerOption_Required = _PProducerData.ProducerOptions.NONE Then
            If _ShippingTransaction.InternationalForms.NaftaCOForm.ProducerInformation_Required.CompanyOrName = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL FORM/NAFTA CO/PRODUCER INFORMATION/COMPANY NAME IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.NaftaCOForm.ProducerInformation_Required.StreetAddress = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL FORM/NAFTA CO/PRODUCER INFORMATION/STREET ADDRESS IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.NaftaCOForm.ProducerInformation_Required.City = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL FORM/NAFTA CO/PRODUCER INFORMATION/CITY IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.NaftaCOForm.ProducerInformation_Required.CountryCode = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL FORM/NAFTA CO/PRODUCER INFORMATION/COUNTRY CODE IS REQUIRED"
            End If
        End If

        ' Returns the shared error flag rather than a result of this function alone.
        Return _BuildXMLContainer.IsError

    End Function

    'VALIDATION
    'NAFTA CO sold to
    Private Function ValidateNaftaSoldToInformation(ByVal _ShippingTransaction As ShippingTransaction, ByVal _BuildXMLContainer As ResponseBase) As Boolean

        ' Sold-to address fields are checked only when no sold-to option is chosen, mirroring the
        ' NAFTA part of the SoldTo condition in the builder.
        If _ShippingTransaction.InternationalForms.SoldToObject.SoldToOption = _PSoldToContainer.SoldToOptions.None Then
            If _ShippingTransaction.InternationalForms.SoldToObject.CompanyOrName = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLD TO/COMPANY NAME IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.AttentionTo = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLD TO/ATTENTION TO IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.PhoneNumber = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLD TO/PHONE NUMBER IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.StreetAddress = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLD TO/STREET ADDRESS IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.City = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLD TO/CITY IS REQUIRED"
            ElseIf _ShippingTransaction.InternationalForms.SoldToObject.CountryCode = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "INTERNATIONAL ATTRIBUTES/SOLDTO/COUNTRY CODE IS REQUIRED"
            End If
        End If

        ' Returns the shared error flag.
        Return _BuildXMLContainer.IsError

    End Function

    'VALIDATION
    'On call air pickup
    Private Function ValidateOnCallAirInformation(ByVal _ShippingTransaction As ShippingTransaction, ByVal _BuildXMLContainer As ResponseBase) As Boolean

        ' Every On Call Air field the builder writes without a check is required here, and so is
        ' the pickup date, although the builder treats it as optional.
        If _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.OnCallAirFlag = True Then
            If _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.ContactName_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ON CALL AIR CONTACT NAME IS REQUIRED"
            ElseIf _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.ContactPhoneNumber_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ON CALL AIR CONTACT PHONE NUMBER IS REQUIRED"
            ElseIf _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.EarliestTimeReady_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ON CALL AIR EARLIEST TIME READY IS REQUIRED"
            ElseIf _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.LatestTimeReady_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ON CALL AIR LATEST TIME READY IS REQUIRED"
            ElseIf _ShippingTransaction.ShipmentServiceOptions.OnCallAirInformation.HasPickUpDateBeenEntered = False Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ON CALL AIR PICK UP DATE IS REQUIRED"
            End If
        End If

        ' Returns the shared error flag.
        Return _BuildXMLContainer.IsError

    End Function

    'VALIDATION
    'Credit card billing
    Private Function ValidateCreditCardInformation(ByVal _ShippingTransaction As ShippingTransaction, ByVal _BuildXMLContainer As ResponseBase) As Boolean

        ' A prepaid transportation charge billed to a card needs an expiration date and a card
        ' number.
        If _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.TransportationChargesPaymentOption = _TransportationPaymentContainer.TransportationPaymentOptions.Prepaid AndAlso _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.PrePaidBillingOption = _PPrePaidContainer.PrePaidBillingOptions.BillCreditCard Then
            If _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.HasExpirationDateBeenEntered = False Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "CREDIT CARD EXPIRATION DATE IS REQUIRED"
            ElseIf _ShippingTransaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.CreditCardNumber_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "CREDIT CARD NUMBER IS REQUIRED"
            End If
        End If

        ' The duties card is checked even when the transportation check already failed, and its
        ' message then replaces the first one.
        If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.DutiesAndTaxesPaymentOption = _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.Prepaid AndAlso _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.PrePaidBillingOption = _PPrePaidContainer.PrePaidBillingOptions.BillCreditCard Then
            If _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.HasExpirationDateBeenEntered = False Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "CREDIT CARD EXPIRATION DATE IS REQUIRED"
            ElseIf _ShippingTransaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.CreditCardNumber_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "CREDIT CARD NUMBER IS REQUIRED"
            End If
        End If

        ' Returns the shared error flag.
        Return _BuildXMLContainer.IsError

    End Function

    'VALIDATION
    'Return service
    Private Function ValidateReturnServiceInformation(ByVal _ShippingTransaction As ShippingTransaction, ByVal _BuildXMLContainer As ResponseBase) As Boolean

        ' A return service needs an alternate ship-from address, exactly one package, a package
        ' description and matching shipper and consignee country codes.
        If _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True Then
            If _ShippingTransaction.AlternateShipFromInformation.AlternateShipFromFlag = False Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ALTERNATE SHIP FROM (CUSTOMER ADDRESS) IS REQUIRED WHEN USING RETURN SERVICE"
            ElseIf _ShippingTransaction.GetTotalPackageCountInShipment > 1 Then
                ' More than one package is refused; zero packages never reach this function, so
                ' package 0 exists below.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "RETURN SERVICE TRANSACTIONS CAN HAVE ONLY 1 PACKAGE IN SHIPMENT"
            ElseIf _ShippingTransaction.GetPackageDetailFromShipment(0).Description = "" Then
                ' Reading package 0 relies on ProcessShipConfirm having rejected a shipment
                ' without packages.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "PACKAGE LEVEL DESCRIPTION IS REQUIRED WHEN USING RETURN SERVICE"
            ElseIf _ShippingTransaction.ConsigneeInformation.CountryCode <> _ShippingTransaction.ShipperInformation_Required.CountryCode Then
                ' The country codes are compared as plain strings.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "SHIPPER AND CONSIGNEE COUNTRY CODE MUST MATCH"
            End If
        End If

        Return _BuildXMLContainer.IsError

    End Function

    'VALIDATION
    'Email notifications, also keeps only the valid email addresses
    Private Function ValidateEmailNotifications(ByVal _ShippingTransaction As ShippingTransaction, ByVal _BuildXMLContainer As ResponseBase) As Boolean

        ' The maximum number of QV addresses depends on the notification code.
        Dim _MaxEmailAddresses As Integer
        Dim _EmailAddressesArray() As String
        Dim x As Integer
        Dim _ReceiverEmailAddressesArray() As String
        Dim y As Integer

        'QV EMAIL NOTIFICATION
        If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.QVEmailNotificationFlag = True Then
            ' The list is split on semicolons and then cleared, so it can be rebuilt from valid
            ' entries only; the rebuilt list is what BuildShipConfirmXML later splits again.
            _EmailAddressesArray = _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailAddresses_Required.Split(";"c)
            _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailAddresses_Required = ""

            If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.QVNotificationCode = _PQVEmailNotificationContainer.QVNotificationCodes.ReturnNotification Then
                ' A return notification allows two addresses, every other notification code five.
                _MaxEmailAddresses = 2
            Else
                _MaxEmailAddresses = 5
            End If

            For x = 0 To _EmailAddressesArray.Length - 1
                ' The limit counts raw entries, invalid ones included. Example: with a maximum of
                ' 2 and the entries invalid, valid, valid, only the first two are examined and one
                ' address is kept.
                If x = _MaxEmailAddresses Then Exit For
                _EmailAddressesArray(x) = _EmailAddressesArray(x).Trim
                ' Each trimmed entry must pass IsValidEmail; ExtractEmail then supplies the text
                ' that is appended, separated by semicolons.
                If ShippingUtilities.IsValidEmail(_EmailAddressesArray(x)) Then
                    If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailAddresses_Required <> "" Then
                        _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailAddresses_Required &= ";"
                    End If
                    _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailAddresses_Required &= ShippingUtilities.ExtractEmail(_EmailAddressesArray(x))
                End If
            Next

            ' No valid address left is an error, whatever the notification code.
            If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailAddresses_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "QV EMAIL ADDRESS IS REQUIRED"
            ElseIf _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.QVNotificationCode = _PQVEmailNotificationContainer.QVNotificationCodes.ReturnNotification Then
                ' A return notification needs a from address and a return service of type RS1 or
                ' RS3.
                If _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailFromAddress = "" Then
                    _BuildXMLContainer.IsError = True
                    _BuildXMLContainer.TransactionErrorMessage = "QV FROM EMAIL ADDRESS IS REQUIRED WHEN USING RETURN NOTIFICATION"
                ElseIf _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = False Then
                    _BuildXMLContainer.IsError = True
                    _BuildXMLContainer.TransactionErrorMessage = "QV RETURN NOTIFICATION MUST BE COMBINED WITH RS1 OR RS3 RETURN SERVICE"
                ElseIf _ShippingTransaction.ReturnServiceInformation.ReturnServiceCode <> _PReturnServiceContainer.ReturnServiceCodes.ReturnService1 AndAlso _ShippingTransaction.ReturnServiceInformation.ReturnServiceCode <> _PReturnServiceContainer.ReturnServiceCodes.ReturnService3 Then
                    ' Any other return service code is refused with the same message as a missing
                    ' return service.
                    _BuildXMLContainer.IsError = True
                    _BuildXMLContainer.TransactionErrorMessage = "QV RETURN NOTIFICATION MUST BE COMBINED WITH RS1 OR RS3 RETURN SERVICE"
                End If
            ElseIf _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True Then
                ' Any other QV notification code cannot be combined with a return service at all.
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "SELECTED QV SERVICE CANNOT BE COMBINED WITH RETURN SERVICE"
            End If

            'subject and from address are only sent with a return notification
            If _BuildXMLContainer.IsError = False AndAlso _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.QVNotificationCode <> _PQVEmailNotificationContainer.QVNotificationCodes.ReturnNotification Then
                ' For codes other than ReturnNotification the subject and from address are cleared
                ' on the caller's transaction, so the builder leaves them out.
                _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailSubject = ""
                _ShippingTransaction.ShipmentServiceOptions.QVEmailNotificationInformation.EmailFromAddress = ""
            End If
        End If

        'RECEIVER RETURN NOTIFICATION
        If _BuildXMLContainer.IsError = False AndAlso _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.ReceiverReturnNotificationFlag = True Then
            ' The receiver list is split, cleared and rebuilt the same way as the QV list, with a
            ' fixed limit of two entries.
            _ReceiverEmailAddressesArray = _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailAddresses_Required.Split(";"c)
            _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailAddresses_Required = ""

            For y = 0 To _ReceiverEmailAddressesArray.Length - 1
                ' As with QV, the limit counts raw entries, so an invalid first entry leaves room
                ' for only one more.
                If y = 2 Then Exit For
                _ReceiverEmailAddressesArray(y) = _ReceiverEmailAddressesArray(y).Trim
                If ShippingUtilities.IsValidEmail(_ReceiverEmailAddressesArray(y)) Then
                    If _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailAddresses_Required <> "" Then
                        _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailAddresses_Required &= ";"
                    End If
                    _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailAddresses_Required &= ShippingUtilities.ExtractEmail(_ReceiverEmailAddressesArray(y))
                End If
            Next

            ' A receiver notification requires a return service, at least one valid address and a
            ' from address, checked in that order.
            If _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = False Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "RECEIVER RETURN NOTIFICATION MUST BE COMBINED WITH RETURN SERVICE"
            ElseIf _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailAddresses_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "RECEIVER RETURN NOTIFICATION EMAIL ADDRESS IS REQUIRED"
            ElseIf _ShippingTransaction.ReturnServiceInformation.ReceiverReturnNotification.EmailFromAddress_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "RECEIVER RETURN NOTIFICATION EMAIL FROM ADDRESS IS REQUIRED"
            End If
        End If

        'ELECTRONIC RETURN LABEL
        If _BuildXMLContainer.IsError = False AndAlso _ShippingTransaction.ReturnServiceInformation.ReturnServiceFlag = True AndAlso _ShippingTransaction.ReturnServiceInformation.ReturnServiceCode = _PReturnServiceContainer.ReturnServiceCodes.ElectronicReturnLabel Then
            ' An electronic return label needs a recipient address and a from address, since the
            ' builder writes both without checks.
            If _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailAddress_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ELECTRONIC RETURN LABEL EMAIL ADDRESS IS REQUIRED"
            ElseIf _ShippingTransaction.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailFromAddress_Required = "" Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "ELECTRONIC RETURN LABEL EMAIL FROM ADDRESS IS REQUIRED"
            End If
        End If

        ' Returns the shared error flag that the caller's OrElse chain tests.
        Return _BuildXMLContainer.IsError

    End Function

    'SHIP CONFIRM
    Private Sub GenericParseConfirmXML(ByVal _BuildXMLContainer As ResponseBase)

        'Check to see if UPS approved the shipment (success) or if there are any errors
        If _BuildXMLContainer.IsError = False Then
            ' A reply without ResponseStatusDescription is treated as failure with a fixed
            ' message, and the method exits at once.
            If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/Response/ResponseStatusDescription").Count = 0 Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "RESPONSE STATUS DESCRIPTION NOT FOUND"
                Exit Sub
            End If

            Dim xml_node As XmlNode = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/Response/ResponseStatusDescription")
            ' The comparison upper-cases the reply text, so any letter case of SUCCESS is
            ' accepted.
            If xml_node.InnerText.ToUpper <> "SUCCESS" Then
                _BuildXMLContainer.IsError = True

                ' The carrier's description replaces the message only when present; otherwise the
                ' message stays as it was.
                If (_BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/Response/Error/ErrorDescription").Count <> 0) Then

                    _BuildXMLContainer.TransactionErrorMessage = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/Response/Error/ErrorDescription").InnerText

                End If

                ' The error code is copied when present and is what BuildShipConfirmErrorObject
                ' passes on.
                If (_BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/Response/Error/ErrorCode").Count <> 0) Then

                    _BuildXMLContainer.TransactionErrorCode = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/Response/Error/ErrorCode").InnerText

                End If

            End If
        End If

    End Sub

    'SHIP ACCEPT
    'Checks for success and also error messages returned
    Private Sub GenericParseAcceptXML(ByVal _BuildXMLContainer As ResponseBase)

        'Check to see if UPS approved the shipment (success) or if there are any errors
        If _BuildXMLContainer.IsError = False Then

            ' Accept replies are checked the same way as confirm replies, under the
            ' ShipmentAcceptResponse root.
            If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/Response/ResponseStatusDescription").Count = 0 Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "RESPONSE STATUS DESCRIPTION NOT FOUND"
                Exit Sub
            End If

            Dim xml_node As XmlNode = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/Response/ResponseStatusDescription")
            ' Any status description other than SUCCESS, after upper-casing, marks the accept as
            ' failed.
            If xml_node.InnerText.ToUpper <> "SUCCESS" Then
                _BuildXMLContainer.IsError = True

                ' The carrier's description and code are copied only when their nodes exist.
                If (_BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/Response/Error/ErrorDescription").Count <> 0) Then

                    _BuildXMLContainer.TransactionErrorMessage = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/Response/Error/ErrorDescription").InnerText

                End If

                If (_BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentAcceptResponse/Response/Error/ErrorCode").Count <> 0) Then

                    _BuildXMLContainer.TransactionErrorCode = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentAcceptResponse/Response/Error/ErrorCode").InnerText

                End If
            End If
        End If

    End Sub

    'VOID
    'Checks for success and also error messages returned
    Private Sub GenericParseVoidXML(ByVal _BuildXMLContainer As ResponseBase)

        'Check to see if UPS approved the void (success) or if there are any errors
        If _BuildXMLContainer.IsError = False Then
            ' Void replies are judged by ResponseStatusCode rather than by the description used
            ' for confirm and accept.
            If _BuildXMLContainer.XMLResponse.SelectNodes("//VoidShipmentResponse/Response/ResponseStatusCode").Count = 0 Then
                _BuildXMLContainer.IsError = True
                _BuildXMLContainer.TransactionErrorMessage = "RESPONSE STATUS CODE NOT FOUND"
                Exit Sub
            End If

            Dim xml_node As XmlNode = _BuildXMLContainer.XMLResponse.SelectSingleNode("//VoidShipmentResponse/Response/ResponseStatusCode")

            ' The status text, trimmed, must equal 1; any other value marks the void as failed and
            ' copies the error description and code when present.
            If xml_node.InnerText.Trim.ToUpper <> "1" Then
                _BuildXMLContainer.IsError = True
                If (_BuildXMLContainer.XMLResponse.SelectNodes("//VoidShipmentResponse/Response/Error/ErrorDescription").Count <> 0) Then

                    _BuildXMLContainer.TransactionErrorMessage = _BuildXMLContainer.XMLResponse.SelectSingleNode("//VoidShipmentResponse/Response/Error/ErrorDescription").InnerText

                End If

                If (_BuildXMLContainer.XMLResponse.SelectNodes("//VoidShipmentResponse/Response/Error/ErrorCode").Count <> 0) Then

                    _BuildXMLContainer.TransactionErrorCode = _BuildXMLContainer.XMLResponse.SelectSingleNode("//VoidShipmentResponse/Response/Error/ErrorCode").InnerText

                End If
            End If
        End If

    End Sub

    'VOID
    'Builds the response object
    Private Sub BuildVoidResponseObject(ByVal _BuildXMLContainer As ResponseBase, ByVal _VoidResponse As VoidResponse)
        'Only build if we have no errors to date
        If _BuildXMLContainer.IsError = True Then
            ' Nothing is mapped after an error, leaving the fresh object from ProcessVoid to be
            ' replaced by BuildVoidErrorObject.
            Exit Sub
        End If
        ' The shipment-level status code and description are copied only when their nodes exist.
        If _BuildXMLContainer.XMLResponse.SelectNodes("//VoidShipmentResponse/Status/StatusCode/Code").Count <> 0 Then
            _VoidResponse._StatusCode = _BuildXMLContainer.XMLResponse.SelectSingleNode("//VoidShipmentResponse/Status/StatusCode/Code").InnerText
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//VoidShipmentResponse/Status/StatusCode/Description").Count <> 0 Then
            _VoidResponse._StatusDescription = _BuildXMLContainer.XMLResponse.SelectSingleNode("//VoidShipmentResponse/Status/StatusCode/Description").InnerText
        End If

        'PACKAGE RESULTS
        Dim _PackageVoidTagResults As XmlNodeList = _BuildXMLContainer.XMLResponse.SelectNodes("//VoidShipmentResponse/PackageLevelResults")
        ' The package result array is sized to the PackageLevelResults node count; with none it is
        ' left as it was.
        If _PackageVoidTagResults.Count <> 0 Then
            ReDim _VoidResponse._VoidPackageResult(_PackageVoidTagResults.Count - 1)
        End If

        Dim _VoidPackageLevel As XmlNode

        For i As Integer = 0 To _PackageVoidTagResults.Count - 1
            ' Each slot gets a new VoidPackageResult before its fields are filled, so every slot
            ' is non-null even when its nodes are missing.
            _VoidResponse._VoidPackageResult(i) = New VoidPackageResult
            _VoidPackageLevel = _PackageVoidTagResults.Item(i)

            If _VoidPackageLevel.SelectNodes("./TrackingNumber").Count <> 0 Then
                _VoidResponse._VoidPackageResult(i)._TrackingNumber = _VoidPackageLevel.SelectSingleNode("./TrackingNumber").InnerText
            End If
            If _VoidPackageLevel.SelectNodes("./StatusCode/Code").Count <> 0 Then
                _VoidResponse._VoidPackageResult(i)._StatusCode = _VoidPackageLevel.SelectSingleNode("./StatusCode/Code").InnerText
            End If
            If _VoidPackageLevel.SelectNodes("./StatusCode/Description").Count <> 0 Then
                _VoidResponse._VoidPackageResult(i)._StatusDescription = _VoidPackageLevel.SelectSingleNode("./StatusCode/Description").InnerText
            End If

        Next

    End Sub

    'SHIP CONFIRM
    'Builds the response object
    Private Sub BuildConfirmResponseObject(ByVal _BuildXMLContainer As ResponseBase, ByVal _ShipConfirmResponse As ShipConfirmResponse)
        'Only build if we have no errors to date
        If _BuildXMLContainer.IsError = True Then
            ' Nothing is mapped after an error; BuildShipConfirmErrorObject then replaces the
            ' object.
            Exit Sub
        End If

        'MONETARY - PRICING CONTAINER
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/ShipmentCharges/TransportationCharges/MonetaryValue").Count <> 0 Then
            _ShipConfirmResponse._transportationCharge = CType(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/ShipmentCharges/TransportationCharges/MonetaryValue").InnerText, Decimal)
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/ShipmentCharges/TransportationCharges/CurrencyCode").Count <> 0 Then
            _ShipConfirmResponse._transportationChargeCurrency = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/ShipmentCharges/TransportationCharges/CurrencyCode").InnerText
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/ShipmentCharges/ServiceOptionsCharges/MonetaryValue").Count <> 0 Then
            _ShipConfirmResponse._serviceOptionCharge = CType(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/ShipmentCharges/ServiceOptionsCharges/MonetaryValue").InnerText, Decimal)
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/ShipmentCharges/ServiceOptionsCharges/CurrencyCode").Count <> 0 Then
            _ShipConfirmResponse._serviceOptionChargeCurrency = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/ShipmentCharges/ServiceOptionsCharges/CurrencyCode").InnerText
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/ShipmentCharges/TotalCharges/MonetaryValue").Count <> 0 Then
            _ShipConfirmResponse._totalShipmentCharge = CType(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/ShipmentCharges/TotalCharges/MonetaryValue").InnerText, Decimal)
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/ShipmentCharges/TotalCharges/CurrencyCode").Count <> 0 Then
            _ShipConfirmResponse._totalShipmentChargeCurrency = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/ShipmentCharges/TotalCharges/CurrencyCode").InnerText
        End If
        'NEGOTIATED RATES RESULTS
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/NegotiatedRates/NetSummaryCharges/GrandTotal/MonetaryValue").Count <> 0 Then
            _ShipConfirmResponse._negotiatedRatesCharge = CType(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/NegotiatedRates/NetSummaryCharges/GrandTotal/MonetaryValue").InnerText, Decimal)
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/NegotiatedRates/NetSummaryCharges/GrandTotal/CurrencyCode").Count <> 0 Then
            _ShipConfirmResponse._negotiatedRatesCurrency = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/NegotiatedRates/NetSummaryCharges/GrandTotal/CurrencyCode").InnerText
        End If


        ' The billing weight and its unit follow the same node-exists rule.
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/BillingWeight/Weight").Count <> 0 Then
            _ShipConfirmResponse._billingWeight = CType(_BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/BillingWeight/Weight").InnerText, Decimal)
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/BillingWeight/UnitOfMeasurement/Code").Count <> 0 Then
            _ShipConfirmResponse._billingWeightUnit = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/BillingWeight/UnitOfMeasurement/Code").InnerText
        End If

        'TRACKING INFORMATION
        'Shipment ID
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/ShipmentIdentificationNumber").Count <> 0 Then
            ' The shipment identification number is copied from the confirm reply when present.
            _ShipConfirmResponse._shipmentIdentificationNumber = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/ShipmentIdentificationNumber").InnerText
        End If
        If _BuildXMLContainer.XMLResponse.SelectNodes("//ShipmentConfirmResponse/ShipmentDigest").Count <> 0 Then
            ' The digest is stored in _responseNotes, which
            ' BuildAccessRequestServiceXMLForShipment sends back as ShipmentDigest; without it the
            ' accept request would carry an empty digest.
            _ShipConfirmResponse._responseNotes = _BuildXMLContainer.XMLResponse.SelectSingleNode("//ShipmentConfirmResponse/ShipmentDigest").InnerText
        End If


    End Sub


    'SHIP CONFIRM
    Private Function GetShippingServiceCode(ByVal _ShippingTransaction As ShippingTransaction, ByRef _ServiceCode As String, ByVal _Service As ShippingTransaction.ServiceTypes) As Boolean
        'Purpose:
        'Convert the Service Types Enumeration into a string
        'Check the shipper's country code to know whether or not it is a domestic or international service

        Dim _CountryCode As String = ""
        ' The origin is the alternate ship-from country when that flag is set, otherwise the
        ' shipper's country. Example: a Canadian shipper with a flagged US ship-from address uses
        ' the US table.
        If _ShippingTransaction.AlternateShipFromInformation.AlternateShipFromFlag = True Then
            _CountryCode = _ShippingTransaction.AlternateShipFromInformation.CountryCode
        Else
            _CountryCode = _ShippingTransaction.ShipperInformation_Required.CountryCode
        End If

        ' US, Canada, Mexico and Puerto Rico have their own tables, followed by a European Union
        ' check and a worldwide table for every other country.
        If _CountryCode = "US" Then
            _ServiceCode = UpsShippingHelpers.GetUSOriginServiceCode(_Service)
        ElseIf _CountryCode = "CA" Then
            _ServiceCode = UpsShippingHelpers.GetCanadaOriginServiceCode(_Service)
        ElseIf _CountryCode = "MX" Then
            _ServiceCode = UpsShippingHelpers.GetMexicoOriginServiceCode(_Service)
        ElseIf _CountryCode = "PR" Then
            _ServiceCode = UpsShippingHelpers.GetPuertoRicoOriginServiceCode(_Service)
        ElseIf UpsShippingHelpers.IsEuropeanUnionCountry(_CountryCode) Then
            ' The EU table also receives the country code, unlike the other tables.
            _ServiceCode = UpsShippingHelpers.GetEuropeanUnionOriginServiceCode(_Service, _CountryCode)
        Else
            _ServiceCode = UpsShippingHelpers.GetWorldWideServiceCode(_Service)
        End If

        ' An empty code from any table makes the function return False, which ProcessShipConfirm
        ' reports as INVALID SERVICE.
        If _ServiceCode = "" Then
            Return False
        End If

        Return True
    End Function


End Class
