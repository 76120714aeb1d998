''' <summary>
''' Walks each international form through its validation messages by turning on one form's flag on a
''' domestic shipment and then supplying fields one at a time. The message list and the action list
''' passed to AssertSteps have the same length and line up by position, with each action supplying
''' what the message beside it asks for. The message lists therefore follow the order in which the
''' checks report. After a form is complete, MakeReturnShipment and ConfirmMessage show that the CO,
''' NAFTA CO and SED forms are each refused on a return service.
''' </summary>
Public Class InternationalFormsTests
    <Fact>
    Public Sub COFormNeedsDescriptionDateAndCarrierFromItselfOrTheSED()
        Dim t As ShippingTransaction = NewDomesticShipment()
        Dim co As _PCOForm = t.InternationalForms.COForm
        Dim sed As _PSEDForm = t.InternationalForms.SEDForm
        co.COFormFlag = True
        ' The CO form's export date and carrier messages are cleared at first by filling the SED's
        ' shared fields, not the CO's own. Once they pass, the SED's missing description is
        ' reported. Turning the SED off instead of filling it brings back the CO date and carrier
        ' messages, and only the CO's own fields clear them.
        AssertSteps(t,
            {"CO INTERNATIONAL FORM REQUIRES COMMODITY CONTENTS/DESCRIPTION FIELD1", "CO FORM EXPORT DATE IS REQUIRED",
             "CO FORM EXPORTING CARRIER IS REQUIRED", "SED FORM REQUIRES COMMODITY CONTENTS/DESCRIPTION FIELD1",
             "CO FORM EXPORT DATE IS REQUIRED", "CO FORM EXPORTING CARRIER IS REQUIRED"},
            {Sub()
                 co.CommodityContents_Required.DescriptionField1_Required = "Machine parts"
                 ' The CO description and the SED flag change in one step, so the next check
                 ' already accepts the SED as the source of the CO's date and carrier.
                 sed.SEDFormFlag = True
             End Sub,
             Sub() sed.ExportDate_Required_Shared = New Date(2026, 12, 20),
             Sub() sed.ExportingCarrier_Shared = "UPS",
             Sub() sed.SEDFormFlag = False,
             Sub() co.ExportDate_Required_Shared = New Date(2026, 12, 20),
             Sub() co.ExportingCarrier_Required_Shared = "UPS"})
        ' The CO form is now complete, yet making the shipment a return turns the result into the
        ' refusal that allows only the invoice form.
        MakeReturnShipment(t)
        Assert.Equal("ONLY INVOICE INTERNATIONAL FORM CAN BE ASSOCIATED WITH A RETURN SERVICE", ConfirmMessage(t))
    End Sub

    <Fact>
    Public Sub InvoiceNeedsDescriptionDateReasonAndSoldTo()
        Dim t As ShippingTransaction = NewDomesticShipment()
        Dim invoice As _PInvoiceForm = t.InternationalForms.InvoiceForm
        Dim soldTo As _PSoldToContainer = t.InternationalForms.SoldToObject
        invoice.InvoiceFormFlag = True
        ' The invoice checks its own fields first (description, invoice date, reason for export),
        ' then the sold-to party's company, attention, phone, street, city and country, in that
        ' order. The country message spells SOLDTO without a slash and has to be matched exactly
        ' as written.
        AssertSteps(t,
            {"INVOICE FORM REQUIRES COMMODITY CONTENTS/DESCRIPTION FIELD1", "INVOICE FORM REQUIRES INVOICE DATE FOR ALL FORWARD SHIPMENT(S)",
             "INVOICE FORM REQUIRES REASON FOR EXPORT", "INTERNATIONAL ATTRIBUTES/SOLD TO/COMPANY NAME IS REQUIRED",
             "INTERNATIONAL ATTRIBUTES/SOLD TO/ATTENTION TO IS REQUIRED", "INTERNATIONAL ATTRIBUTES/SOLD TO/PHONE NUMBER IS REQUIRED",
             "INTERNATIONAL ATTRIBUTES/SOLD TO/STREET ADDRESS IS REQUIRED", "INTERNATIONAL ATTRIBUTES/SOLD TO/CITY IS REQUIRED",
             "INTERNATIONAL ATTRIBUTES/SOLDTO/COUNTRY CODE IS REQUIRED"},
            {Sub() invoice.CommodityContents_Required.DescriptionField1_Required = "Books",
             Sub() invoice.InvoiceDate = New Date(2026, 12, 1),
             Sub() invoice.ReasonForExport_Required = "sale",
             Sub() soldTo.CompanyOrName = "Buyer Ltd",
             Sub() soldTo.AttentionTo = "Accounts",
             Sub() soldTo.PhoneNumber = "416 555 0100",
             Sub() soldTo.StreetAddress = "1 King St",
             Sub() soldTo.City = "Toronto",
             Sub() soldTo.CountryCode = "Canada"})
    End Sub

    <Fact>
    Public Sub NaftaCONeedsDatesSoldToProducerAndOrigin()
        Dim t As ShippingTransaction = NewDomesticShipment()
        Dim nafta As _PNaftaCOForm = t.InternationalForms.NaftaCOForm
        Dim goods As _PNaftaCOCommodityContentContainer = nafta.CommodityContents_Required
        nafta.NaftaCOFormFlag = True
        ' The description message says INVOICE even though the NAFTA CO form is the one flagged,
        ' and the net-cost message contains a double space; both are matched as written. Setting
        ' only the net-cost begin date swaps the blanket-dates message for one that asks for both
        ' net-cost dates. Once that pair is complete, the blanket dates are asked for again. The
        ' sold-to and producer company messages are not answered with names but cleared by
        ' choosing the Various and SameAsExporter options.
        AssertSteps(t,
            {"INVOICE INTERNATIONAL FORM REQUIRES COMMODITY CONTENTS/DESCRIPTION FIELD1", "NAFTA CO FORM BLANKET BEGIN/END DATES ARE REQUIRED",
             "NAFTA CO FORM  NET COST BEGIN/END DATES MUST BE PRESENT", "NAFTA CO FORM BLANKET BEGIN/END DATES ARE REQUIRED",
             "INTERNATIONAL ATTRIBUTES/SOLD TO/COMPANY NAME IS REQUIRED", "INTERNATIONAL FORM/NAFTA CO/PRODUCER INFORMATION/COMPANY NAME IS REQUIRED",
             "NAFTA CO FORM PRODUCT ORIGIN COUNTRY CODE IS REQUIRED"},
            {Sub() goods.DescriptionField1_Required = "Steel",
             Sub() goods.ProductNetCostDateRangeBegin = New Date(2026, 1, 1),
             Sub() goods.ProductNetCostDateRangeEnd = New Date(2026, 12, 31),
             Sub()
                 nafta.BlanketPeriodBeginDate_Required = New Date(2026, 1, 1)
                 nafta.BlanketPeriodEndDate_Required = New Date(2026, 12, 31)
             End Sub,
             Sub() t.InternationalForms.SoldToObject.SoldToOption = _PSoldToContainer.SoldToOptions.Various,
             Sub() nafta.ProducerInformation_Required.ProducerOption_Required = _PProducerData.ProducerOptions.SameAsExporter,
             Sub() goods.ProductOriginCountryCode = "mexico"})
        ' The origin was given as a lower-case country name and is stored as its two-letter code.
        Assert.Equal("MX", goods.ProductOriginCountryCode)
        MakeReturnShipment(t)
        Assert.Equal("ONLY INVOICE INTERNATIONAL FORM CAN BE ASSOCIATED WITH A RETURN SERVICE", ConfirmMessage(t))
    End Sub

    <Fact>
    Public Sub SEDNeedsItsFieldsLicenceAndUltimateConsignee()
        Dim t As ShippingTransaction = NewDomesticShipment()
        Dim sed As _PSEDForm = t.InternationalForms.SEDForm
        Dim goods As _PSEDCommodityContentContainer = sed.CommodityContents_Required
        Dim consignee As _PUltimateConsigneeData = sed.UltimateConsigneeInformation_Required
        sed.SEDFormFlag = True
        ' The Schedule B number step also sets the KG unit, which makes the quantity the next
        ' requirement. A licence number then brings in the licence date. The ultimate consignee
        ' checks run city, street, company and country, in that order.
        AssertSteps(t,
            {"SED FORM REQUIRES COMMODITY CONTENTS/DESCRIPTION FIELD1", "SED FORM EXPORT DATE IS REQUIRED", "SED FORM EXPORTING CARRIER IS REQUIRED",
             "SED FORM REQUIRES COMMODITY CONTENTS/SCHEDULE B NUMBER", "SED FORM REQUIRES COMMODITY CONTENTS/SCHEDULE B QUANTITY",
             "SED FORM REQUIRES POINT OF ORIGIN", "LICENSE EXCEPTION CODE OR LICENSE NUMBER IS REQUIRED FOR FORM SED",
             "SED FORM LICENSE DATE IS REQUIRED", "INTERNATIONAL FORM/SED/ULTIMATE CONSIGNEE CITY IS REQUIRED",
             "INTERNATIONAL FORM/SED/ULTIMATE CONSIGNEE STREET ADDRESS IS REQUIRED", "INTERNATIONAL FORM/SED/ULTIMATE CONSIGNEE COMPANY OR NAME IS REQUIRED",
             "INTERNATIONAL FORM/SED/ULTIMATE CONSIGNEE COUNTRY CODE IS REQUIRED"},
            {Sub() goods.DescriptionField1_Required = "Engines",
             Sub() sed.ExportDate_Required_Shared = New Date(2026, 12, 20),
             Sub() sed.ExportingCarrier_Shared = "UPS",
             Sub()
                 goods.ScheduleBNumber_Required = "8407.10"
                 goods.ScheduleBUnitOfMeasure_Required = _PSEDCommodityContentContainer.ScheduleBUnitOfMeasures.KG
             End Sub,
             Sub() goods.ScheduleBQuantity = 40,
             Sub() sed.PointOfOrigin_Required = "ga",
             Sub() sed.LicenseNumber = "L-1",
             Sub() sed.LicenseDate = New Date(2026, 6, 1),
             Sub() consignee.City_Required = "Paris",
             Sub() consignee.StreetAddress_Required = "1 Rue de Rivoli",
             Sub() consignee.CompanyOrName_Required = "Acheteur SA",
             Sub() consignee.CountryCode_Required = "France"})
        ' The consignee country given as "France" is stored as its two-letter code, the same
        ' conversion the address setters use.
        Assert.Equal("FR", consignee.CountryCode_Required)
        ' Unit X needs no quantity, and an exception code replaces the licence number and date.
        goods.ScheduleBQuantity = 0
        goods.ScheduleBUnitOfMeasure_Required = _PSEDCommodityContentContainer.ScheduleBUnitOfMeasures.X
        sed.LicenseNumber = ""
        sed.LicenseExceptionCode = _PSEDForm.LicenseExceptionCodes.NLR
        ' Every SED check now passes, so confirmation reaches the licence check and returns the
        ' Locked message.
        Assert.Equal(Locked, ConfirmMessage(t))
        MakeReturnShipment(t)
        ' The same complete shipment made into a return gets the return-service refusal, as the CO
        ' and NAFTA CO forms do.
        Assert.Equal("ONLY INVOICE INTERNATIONAL FORM CAN BE ASSOCIATED WITH A RETURN SERVICE", ConfirmMessage(t))
    End Sub
End Class
