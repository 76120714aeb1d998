''' <summary>
''' Covers the reference tables behind the country, US state, Canadian province and reference-code
''' lookups, and the setters that rely on them. Validity checks accept a full name or an
''' abbreviation in any case with surrounding spaces, and refuse unknown values and Nothing. The
''' list getters return the tables themselves, so their lengths pin each table's size. The later
''' tests show setters storing codes, digit-only phone and fax numbers and a bare email address, and
''' show address sanitizing rewriting ZIP codes, state names and company text.
''' </summary>
Public Class LookupTests
    <Fact>
    Public Sub ReferenceLookupsAnswerFromTheirTables()
        Dim service As New UPSShippingService()
        Assert.True(service.IsCountryValid(" canada "))
        Assert.True(service.IsCountryValid("gb"))
        Assert.False(service.IsCountryValid("ATLANTIS"))
        Assert.False(service.IsCountryValid(Nothing))
        Assert.Contains("UNITED STATES", service.GetListOfCountryNames())
        ' The names list and the abbreviations list both hold 221 entries, so a country added to
        ' one table alone breaks this pair of checks.
        Assert.Equal(221, service.GetListOfCountryNames().Length)
        Assert.Equal(221, service.GetListOfCountryAbbreviations().Length)

        Assert.True(service.IsUSStateValid("new york"))
        Assert.True(service.IsUSStateValid("tx"))
        Assert.False(service.IsUSStateValid("ONTARIO"))
        Assert.Equal(51, service.GetListOfUSStateAbbreviations().Length)
        Assert.Equal(51, service.GetListOfUSStateNames().Length)

        Assert.True(service.IsCanadaProvinceValid("Quebec"))
        Assert.True(service.IsCanadaProvinceValid(" bc "))
        Assert.False(service.IsCanadaProvinceValid("TEXAS"))
        ' The whole array is compared, so the abbreviations must come back in exactly this order,
        ' not just contain these values.
        Assert.Equal(New String() {"AB", "BC", "MB", "NB", "NL", "NS", "NT", "NU", "ON", "PE", "QC", "SK", "YT"}, service.GetListOfCanadaProvinceAbbreviations())
        Assert.Equal(13, service.GetListOfCanadaProvinceNames().Length)

        Dim codes As String() = service.GetListingOfValidReferenceCodes()
        ' The 22 codes and their friendly names come from separate getters. The setter test below
        ' shows the friendly name "purchase order number" being turned into "PO".
        Assert.Equal(22, codes.Length)
        Assert.Contains("PO", codes)
        Assert.Contains("PURCHASE ORDER NUMBER", service.GetListingOfValidReferenceCodeFriendlyNames())
    End Sub

    <Fact>
    Public Sub SettersTurnNamesIntoCodesAndKeepDigitsAndAddresses()
        Dim service As New UPSShippingService()
        Dim transaction As New ShippingTransaction()
        ' Setters normalize on assignment. Padded country names in any case become two-letter
        ' codes, phone and fax keep only their digits (so "+1" leaves its 1 in front), and an
        ' email written with a display name keeps only the address inside the angle brackets.
        transaction.ShipperInformation_Required.CountryCode = " united states "
        transaction.ShipperInformation_Required.PhoneNumber = "(404) 555-0100"
        transaction.ConsigneeInformation.CountryCode = "Canada"
        transaction.ConsigneeInformation.EmailAddress = "Contact: Jane <jane.doe@example.com>"
        transaction.ConsigneeInformation.FaxNumber = "+1 212.555.0199"
        transaction.ShipmentReferenceField1.ReferenceNumberCode = "purchase order number"
        ' An unknown reference code such as "zz" is not refused; it is only upper-cased.
        transaction.ShipmentReferenceField2.ReferenceNumberCode = "zz"
        transaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.ThirdPartyShipperBillingInformation.CountryCode = "mexico"
        ' The same name-to-code conversion applies to country fields deep inside the payment and
        ' invoice containers.
        transaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductOriginCountryCode_Required = "Germany"

        Assert.Equal("US", transaction.ShipperInformation_Required.CountryCode)
        Assert.Equal("4045550100", transaction.ShipperInformation_Required.PhoneNumber)
        Assert.Equal("CA", transaction.ConsigneeInformation.CountryCode)
        Assert.Equal("jane.doe@example.com", transaction.ConsigneeInformation.EmailAddress)
        Assert.Equal("12125550199", transaction.ConsigneeInformation.FaxNumber)
        Assert.Equal("PO", transaction.ShipmentReferenceField1.ReferenceNumberCode)
        Assert.Equal("ZZ", transaction.ShipmentReferenceField2.ReferenceNumberCode)
        Assert.Equal("MX", transaction.ShipmentPaymentInformation.TransportationPaymentInformation_Required.ThirdPartyShipperBillingInformation.CountryCode)
        Assert.Equal("DE", transaction.InternationalForms.InvoiceForm.CommodityContents_Required.ProductOriginCountryCode_Required)
    End Sub

    <Fact>
    Public Sub AddressSanitizingShortensUSZipsAndResolvesStatesAndProvinces()
        Dim service As New UPSShippingService()
        Dim fiveDigits As New _PConsigneeData()
        fiveDigits.CountryCode = "US"
        fiveDigits.PostalCode = "12345"
        ' SanitizeXmlFields is called on the consignee's inner _address. A five-digit US ZIP
        ' passes through unchanged.
        fiveDigits._address.SanitizeXmlFields()
        Assert.Equal("12345", fiveDigits.PostalCode)

        Dim nineDigits As New _PConsigneeData()
        nineDigits.CountryCode = "United States"
        ' Sanitizing strips the padding and the hyphen from this ZIP, giving "123456789". The
        ' country is given as a name here and is still treated as US, the state name becomes "NY",
        ' and the company is both upper-cased and escaped.
        nineDigits.PostalCode = " 12345-6789 "
        nineDigits.StateProvinceCode = "new york"
        nineDigits.CompanyOrName_Required = "Smith & Sons"
        nineDigits._address.SanitizeXmlFields()
        Assert.Equal("123456789", nineDigits.PostalCode)
        Assert.Equal("NY", nineDigits.StateProvinceCode)
        Assert.Equal("SMITH &amp; SONS", nineDigits.CompanyOrName_Required)

        Dim canadian As New _PConsigneeData()
        canadian.CountryCode = "canada"
        canadian.StateProvinceCode = "ontario"
        ' For Canada the province name becomes "ON", and the postal code is upper-cased but keeps
        ' its inner space, whereas the US ZIP loses its hyphen.
        canadian.PostalCode = "k1a 0b1"
        canadian._address.SanitizeXmlFields()
        Assert.Equal("ON", canadian.StateProvinceCode)
        Assert.Equal("K1A 0B1", canadian.PostalCode)
    End Sub
End Class
