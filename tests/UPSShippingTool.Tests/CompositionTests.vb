''' <summary>
''' Tests how a ShippingTransaction holds its package list and how one multi-package international
''' shipment passes through ShipTestRequest. Packages go in through AddPackageToShipment and come
''' back through GetPackageDetailFromShipment by zero-based index. The assertions expect both
''' directions to hand over separate objects, so later edits to the caller's package or to a
''' returned package leave the stored one alone until UpdatePackageInShipment is called. Reads
''' outside the list return a blank Package instead of failing, and the list stops accepting
''' packages at 200. The last test sends the same shipment repeatedly, fixing one field per call, to
''' show which payment and invoice checks report before the licence check.
''' </summary>
Public Class CompositionTests
    <Fact>
    Public Sub PackagesAreStoredAsCopiesAndReadBackByIndex()
        Dim service As New UPSShippingService()
        Dim transaction As New ShippingTransaction()
        Dim box As New Package()
        box.Description = "Books"
        box.Weight_Required = 12.5D
        box.DimensionLength = 10
        box.ReferenceField1.ReferenceNumberValue = "INV-1"
        box.ServiceOptions.CODInformation.CODMonetaryValue_Required = 40
        box.ServiceOptions.DeliveryConfirmationInformation.DeliveryConfirmationOption = _PDeliveryConfirmationContainer.DeliveryConfirmationOptions.SignatureRequired
        ' The package carries nested containers (reference field, COD and delivery confirmation).
        ' The edits below reach into each of them, so the test expects none of those containers to
        ' be shared with the stored package.
        Assert.True(transaction.AddPackageToShipment(box))

        box.Description = "Changed"
        box.ReferenceField1.ReferenceNumberValue = "Changed"
        box.ServiceOptions.CODInformation.CODMonetaryValue_Required = 1
        box.ServiceOptions.DeliveryConfirmationInformation.DeliveryConfirmationOption = _PDeliveryConfirmationContainer.DeliveryConfirmationOptions.None

        ' Index 0 must still show the values captured when the package was added, even though box
        ' was changed at every level after that.
        Dim stored As Package = transaction.GetPackageDetailFromShipment(0)
        Assert.Equal("Books", stored.Description)
        Assert.Equal(12.5D, stored.Weight_Required)
        Assert.Equal(10D, stored.DimensionLength)
        Assert.Equal("INV-1", stored.ReferenceField1.ReferenceNumberValue)
        Assert.Equal(40D, stored.ServiceOptions.CODInformation.CODMonetaryValue_Required)
        Assert.Equal(_PDeliveryConfirmationContainer.DeliveryConfirmationOptions.SignatureRequired, stored.ServiceOptions.DeliveryConfirmationInformation.DeliveryConfirmationOption)
        ' Editing the returned package must not write back either. Each
        ' GetPackageDetailFromShipment call gives out its own object, which is why the next read
        ' still sees "Books".
        stored.Description = "Edited copy"
        Assert.Equal("Books", transaction.GetPackageDetailFromShipment(0).Description)

        ' UpdatePackageInShipment is the only way the "Changed" values reach the list. With one
        ' package stored, index 1 is out of range and returns False, and a Nothing package also
        ' returns False.
        Assert.True(transaction.UpdatePackageInShipment(0, box))
        Assert.Equal("Changed", transaction.GetPackageDetailFromShipment(0).Description)
        Assert.False(transaction.UpdatePackageInShipment(1, box))
        Assert.False(transaction.UpdatePackageInShipment(0, Nothing))

        Assert.True(transaction.AddPackageToShipment(New Package()))
        Assert.Equal(2, transaction.GetTotalPackageCountInShipment)
        ' Removing index 0 shifts the blank package added just above into slot 0, so the empty
        ' Description is read from it. With one package left, index 1 and any negative index are
        ' refused.
        Assert.True(transaction.RemovePackageFromShipment(0))
        Assert.Equal("", transaction.GetPackageDetailFromShipment(0).Description)
        Assert.False(transaction.RemovePackageFromShipment(1))
        Assert.False(transaction.RemovePackageFromShipment(-1))
        transaction.RemoveAllPackagesFromShipment()
        Assert.Equal(0, transaction.GetTotalPackageCountInShipment)
    End Sub

    <Fact>
    Public Sub PackageListHoldsAtMostTwoHundredAndMissesReadAsBlankPackages()
        Dim service As New UPSShippingService()
        Dim transaction As New ShippingTransaction()
        Dim box As New Package()
        box.Description = "Box"
        ' The same box object is added 200 times and each add succeeds, so repeating one object is
        ' allowed up to the cap.
        For i As Integer = 1 To 200
            Assert.True(transaction.AddPackageToShipment(box))
        Next
        ' The 201st add fails at the cap, and a Nothing package fails too, so the count stays at
        ' 200.
        Assert.False(transaction.AddPackageToShipment(box))
        Assert.False(transaction.AddPackageToShipment(Nothing))
        Assert.Equal(200, transaction.GetTotalPackageCountInShipment)
        ' Valid indexes run from 0 to 199. Index 200 and index -1 both fall outside and read back
        ' as a blank package with an empty Description instead of raising.
        Assert.Equal("", transaction.GetPackageDetailFromShipment(200).Description)
        Assert.Equal("", transaction.GetPackageDetailFromShipment(-1).Description)
        Assert.Equal("Box", transaction.GetPackageDetailFromShipment(199).Description)
    End Sub

    <Fact>
    Public Sub PackageSanitizingEscapesItsFreeText()
        Dim box As New Package()
        box.Description = "Tools <heavy> & parts"
        box.ReferenceField1.ReferenceNumberValue = "A&B"
        box.ServiceOptions.VerbalConfirmation.ContactName = "O'Neil"
        ' SanitizeXmlFields rewrites the free text in place, replacing <, >, & and the apostrophe
        ' with XML entities. It also reaches nested containers such as the reference field and the
        ' verbal confirmation contact, and keeps the original letter case.
        box.SanitizeXmlFields()
        Assert.Equal("Tools &lt;heavy&gt; &amp; parts", box.Description)
        Assert.Equal("A&amp;B", box.ReferenceField1.ReferenceNumberValue)
        Assert.Equal("O&apos;Neil", box.ServiceOptions.VerbalConfirmation.ContactName)
    End Sub

    <Fact>
    Public Sub ShipmentWithInternationalPaymentAndInvoiceIsCheckedToTheLicence()
        ' Two packages, transportation billed to a third party, duties to a credit card.
        Dim service As UPSShippingService = NewServiceWithCredentials()
        ' The starting shipment already holds one package at index 0, so the package added below
        ' lands at index 1, where the last assertions read it.
        Dim transaction As ShippingTransaction = NewDomesticShipment()
        transaction.ConsigneeInformation.CountryCode = "Canada"
        transaction.ConsigneeInformation.StateProvinceCode = "ON"
        transaction.Service = ShippingTransaction.ServiceTypes.Standard
        Dim second As New Package()
        second.Description = "Second box"
        second.Weight_Required = 3
        Assert.True(transaction.AddPackageToShipment(second))
        With transaction.ShipmentPaymentInformation
            ' The third-party account, postal code and country are all filled in, so no
            ' third-party billing message appears among the expected errors.
            .TransportationPaymentInformation_Required.TransportationChargesPaymentOption = _TransportationPaymentContainer.TransportationPaymentOptions.BillThirdPartyShipper
            .TransportationPaymentInformation_Required.ThirdPartyShipperBillingInformation.UPSAccountNumber = "x9y8z7"
            .TransportationPaymentInformation_Required.ThirdPartyShipperBillingInformation.PostalCode = "30303"
            .TransportationPaymentInformation_Required.ThirdPartyShipperBillingInformation.CountryCode = "US"
            ' Duties are prepaid by credit card, but only the card number is set. That missing
            ' expiration date is the first message returned.
            .DutiesAndTaxesPaymentInformation.DutiesAndTaxesPaymentOption = _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.Prepaid
            .DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.PrePaidBillingOption = _PPrePaidContainer.PrePaidBillingOptions.BillCreditCard
            .DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.CreditCardNumber_Required = "4111111111111111"
        End With
        With transaction.InternationalForms
            .InvoiceForm.InvoiceFormFlag = True
            .InvoiceForm.InvoiceDate = New Date(2026, 12, 1)
            .InvoiceForm.CommodityContents_Required.DescriptionField1_Required = "Books"
            .SoldToObject.CompanyOrName = "Buyer Ltd"
            .SoldToObject.AttentionTo = "Accounts"
            .SoldToObject.PhoneNumber = "416 555 0100"
            .SoldToObject.StreetAddress = "1 King St"
            .SoldToObject.City = "Toronto"
            .SoldToObject.CountryCode = "Canada"
        End With

        ' Each call reports only the first failing check, so the messages arrive one per call:
        ' first the card expiration date, then the invoice's reason for export. Only when both are
        ' supplied does the request reach the licence check, which returns the Locked message.
        Assert.Equal("CREDIT CARD EXPIRATION DATE IS REQUIRED", service.ShipTestRequest(transaction).TransactionErrorMessage)
        transaction.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation.PrepaidBillingInformation.BillShipperCreditCard.CreditCardExpirationDate_Required = New Date(2030, 6, 1)
        Assert.Equal("INVOICE FORM REQUIRES REASON FOR EXPORT", service.ShipTestRequest(transaction).TransactionErrorMessage)
        ' The reason is padded and lower-case on purpose: the assertion after the request expects
        ' the stored value to be trimmed and upper-cased to "SALE".
        transaction.InternationalForms.InvoiceForm.ReasonForExport_Required = " sale "
        Assert.Equal(Locked, service.ShipTestRequest(transaction).TransactionErrorMessage)
        Assert.Equal("SALE", transaction.InternationalForms.InvoiceForm.ReasonForExport_Required)
        ' The second package comes through the repeated validation passes unchanged at index 1.
        Assert.Equal("Second box", transaction.GetPackageDetailFromShipment(1).Description)
        Assert.Equal(3D, transaction.GetPackageDetailFromShipment(1).Weight_Required)
    End Sub
End Class
