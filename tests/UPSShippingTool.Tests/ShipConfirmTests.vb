''' <summary>
''' Tests the ship-confirm checks of UPSShippingService by passing ShippingTransaction objects to
''' ShipConfirmTestRequest and reading the TransactionErrorMessage it returns. Most tests start from
''' NewDomesticShipment, which passes every check before the licence. They then break one rule,
''' assert its message, and repair it until the call ends at the Locked message. A confirm reports
''' one failing check at a time, so the order of repairs matters: each fix uncovers the next check
''' in line. Some checks also rewrite fields of the transaction, such as the QV email list and phone
''' numbers, and the tests read those back after confirming.
''' </summary>
Public Class ShipConfirmTests
    ''' <summary>
    ''' A complete shipment with credentials fails only at the licence, and the failure shows up in
    ''' the response properties, the status table and the confirmation table.
    ''' </summary>
    <Fact>
    Public Sub ConfirmOfACompleteShipmentStopsAtTheLicenceAndReportsInItsTables()
        Dim service As UPSShippingService = NewServiceWithCredentials()
        Dim response As ShipConfirmResponse = service.ShipConfirmTestRequest(NewDomesticShipment())
        Assert.False(response.TransactionSuccessful)
        Assert.Equal(Locked, response.TransactionErrorMessage)
        ' The status table holds a single row that repeats TransactionSuccessful and
        ' TransactionErrorMessage as columns.
        Dim status As DataTable = response.GetTransactionStatusDataTable()
        Assert.Equal(1, status.Rows.Count)
        Assert.Equal(Locked, status.Rows(0)("TransactionErrorMessage"))
        Assert.Equal(False, status.Rows(0)("TransactionSuccessful"))
        ' Even a failed confirm yields one row in the confirmation table.
        Assert.Equal(1, response.GetShipConfirmationResponseDataTable().Rows.Count)
        ' The non-test ShipConfirmRequest stops at the same licence message.
        Assert.Equal(Locked, service.ShipConfirmRequest(NewDomesticShipment()).TransactionErrorMessage)
    End Sub

    ''' <summary>
    ''' One transaction starts with a fault for every check, and fixes(i) repairs only the fault
    ''' behind expected(i), so message i+1 appears only once all earlier checks pass.
    ''' </summary>
    <Fact>
    Public Sub ConfirmChecksRunInTheirFixedOrder()
        Dim service As New UPSShippingService()
        ' An enabled proxy with a blank address arms the proxy check, which comes after the
        ' credentials and just before the licence.
        service.ProxyEnabled = True
        service.ProxyAddress = ""
        Try
            ' A null transaction is refused before any other check runs.
            Assert.Equal("INVALID SHIPPING TRANSACTION", service.ShipConfirmTestRequest(Nothing).TransactionErrorMessage)
            Dim t As New ShippingTransaction()
            ' With CA as the origin and no service chosen, the service check fails until fixes(2)
            ' picks Standard, which the CA table accepts.
            t.ShipperInformation_Required.CountryCode = "CA"
            ' GIF labels make HTTPUserAgent mandatory, and that is the first check that fails
            ' here.
            t.LabelFormat = UPSShippingService.LabelFormats.GIF
            With t.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation
                .PrePaidBillingOption = _PPrePaidContainer.PrePaidBillingOptions.BillCreditCard
            End With
            t.ReturnServiceInformation.ReturnServiceFlag = True
            t.ShipmentServiceOptions.QVEmailNotificationInformation.QVEmailNotificationFlag = True
            t.InternationalForms.InvoiceForm.InvoiceFormFlag = True
            t.ShipmentServiceOptions.OnCallAirInformation.OnCallAirFlag = True

            ' There are twelve messages but eleven fixes, because the last message, Locked, has
            ' nothing to repair.
            Dim expected As String() = {
                "HTTP USER AGENT IS REQUIRED FOR LABEL PRINT METHOD GIF (EX. MOZILLA/5.0)",
                "NO PACKAGES TO SHIP",
                "INVALID SERVICE",
                "CREDIT CARD EXPIRATION DATE IS REQUIRED",
                "CREDIT CARD NUMBER IS REQUIRED",
                "ALTERNATE SHIP FROM (CUSTOMER ADDRESS) IS REQUIRED WHEN USING RETURN SERVICE",
                "QV EMAIL ADDRESS IS REQUIRED",
                "INVOICE FORM REQUIRES COMMODITY CONTENTS/DESCRIPTION FIELD1",
                "ON CALL AIR CONTACT NAME IS REQUIRED",
                "INVALID UPS USER ID IN LICENSE OBJECT",
                "INVALID PROXY ADDRESS IN CONNECTION SETTINGS",
                Locked}
            Dim fixes As Action() = {
                Sub() t.HTTPUserAgent = "Mozilla/5.0",
                Sub() t.AddPackageToShipment(New Package()),
                Sub() t.Service = ShippingTransaction.ServiceTypes.Standard,
                Sub() t.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.CreditCardExpirationDate_Required = New Date(2030, 1, 1),
                Sub() t.ShipmentPaymentInformation.TransportationPaymentInformation_Required.PrepaidBillingInformation.BillShipperCreditCard.CreditCardNumber_Required = "4111111111111111",
                Sub() t.ReturnServiceInformation.ReturnServiceFlag = False,
                Sub() t.ShipmentServiceOptions.QVEmailNotificationInformation.QVEmailNotificationFlag = False,
                Sub() t.InternationalForms.InvoiceForm.InvoiceFormFlag = False,
                Sub() t.ShipmentServiceOptions.OnCallAirInformation.OnCallAirFlag = False,
                Sub()
                    ' Credentials live on the service rather than on the transaction, so this fix
                    ' changes the service that every later loop pass reuses.
                    service.UPSUserID = "user"
                    service.UPSPassword = "secret"
                    service.UPSAccessLicenseNumber = "ACCESS1"
                End Sub,
                Sub() service.ProxyEnabled = False}
            ' For example, at i = 3 the transport card has no expiry date, so the expiry message
            ' shows; fixes(3) sets a date, and at i = 4 the number check fails next.
            For i As Integer = 0 To expected.Length - 1
                Assert.Equal(expected(i), service.ShipConfirmTestRequest(t).TransactionErrorMessage)
                ' The guard skips the fix for the final index 11, where Locked is expected.
                If i < fixes.Length Then fixes(i)()
            Next
        Finally
            ' The proxy is turned off again even if an assertion throws, so later tests do not
            ' start with an armed proxy check.
            service.ProxyEnabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Each case names an origin country, a service, and whether that country's table allows it.
    ''' True means confirm reaches Locked, and False means INVALID SERVICE. For example, Ground
    ''' passes from US but not CA, and TodayStandard passes from PL but not DE.
    ''' </summary>
    <Fact>
    Public Sub ServiceCodeTableFollowsTheOriginCountry()
        Dim cases As Object()() = {
            New Object() {"US", ShippingTransaction.ServiceTypes.Ground, True},
            New Object() {"US", ShippingTransaction.ServiceTypes.Express, False},
            New Object() {"CA", ShippingTransaction.ServiceTypes.Express, True},
            New Object() {"CA", ShippingTransaction.ServiceTypes.Ground, False},
            New Object() {"MX", ShippingTransaction.ServiceTypes.ExpressPlus, True},
            New Object() {"MX", ShippingTransaction.ServiceTypes.WorldWideExpress, False},
            New Object() {"PR", ShippingTransaction.ServiceTypes.NextDayAir, True},
            New Object() {"PR", ShippingTransaction.ServiceTypes.Standard, False},
            New Object() {"PL", ShippingTransaction.ServiceTypes.TodayStandard, True},
            New Object() {"DE", ShippingTransaction.ServiceTypes.TodayStandard, False},
            New Object() {"DE", ShippingTransaction.ServiceTypes.Standard, True},
            New Object() {"JP", ShippingTransaction.ServiceTypes.Saver, True},
            New Object() {"JP", ShippingTransaction.ServiceTypes.Standard, False}}
        For Each c As Object() In cases
            Dim t As ShippingTransaction = NewDomesticShipment()
            t.ShipperInformation_Required.CountryCode = CStr(c(0))
            t.Service = CType(c(1), ShippingTransaction.ServiceTypes)
            Dim expected As String = If(CBool(c(2)), Locked, "INVALID SERVICE")
            ' The failure message names the country and service of the failing case.
            Assert.True(expected = ConfirmMessage(t), CStr(c(0)) & " " & c(1).ToString())
        Next

        ' The alternate ship-from, when used, decides instead of the shipper.
        Dim fromCanada As ShippingTransaction = NewDomesticShipment()
        fromCanada.AlternateShipFromInformation.AlternateShipFromFlag = True
        ' The shipper stays US with Ground, a pair that passes above, so the INVALID SERVICE
        ' result comes from the alternate ship-from country.
        fromCanada.AlternateShipFromInformation.CountryCode = "canada"
        Assert.Equal("INVALID SERVICE", ConfirmMessage(fromCanada))
    End Sub

    ''' <summary>
    ''' Duties prepaid by credit card go through the same expiry-then-number checks as the transport
    ''' card.
    ''' </summary>
    <Fact>
    Public Sub DutiesCreditCardNeedsExpiryAndNumber()
        Dim t As ShippingTransaction = NewDomesticShipment()
        With t.ShipmentPaymentInformation.DutiesAndTaxesPaymentInformation
            .DutiesAndTaxesPaymentOption = _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.Prepaid
            .PrepaidBillingInformation.PrePaidBillingOption = _PPrePaidContainer.PrePaidBillingOptions.BillCreditCard
            Assert.Equal("CREDIT CARD EXPIRATION DATE IS REQUIRED", ConfirmMessage(t))
            .PrepaidBillingInformation.BillShipperCreditCard.CreditCardExpirationDate_Required = New Date(2030, 1, 1)
            Assert.Equal("CREDIT CARD NUMBER IS REQUIRED", ConfirmMessage(t))
            .PrepaidBillingInformation.BillShipperCreditCard.CreditCardNumber_Required = "4111111111111111"
            Assert.Equal(Locked, ConfirmMessage(t))
            ' A card that is not the chosen payer is not checked.
            .PrepaidBillingInformation.BillShipperCreditCard.CreditCardNumber_Required = ""
            .DutiesAndTaxesPaymentOption = _DutyTaxesPaymentContainer.DutiesAndTaxesPaymentOptions.BillReceiver
            Assert.Equal(Locked, ConfirmMessage(t))
        End With
    End Sub

    ''' <summary>
    ''' Return service checks run in this order: alternate ship-from, single package, package
    ''' description, then matching countries.
    ''' </summary>
    <Fact>
    Public Sub ReturnServiceNeedsShipFromOnePackageDescriptionAndOneCountry()
        Dim t As ShippingTransaction = NewDomesticShipment()
        t.ReturnServiceInformation.ReturnServiceFlag = True
        t.ReturnServiceInformation.ReturnServiceCode = _PReturnServiceContainer.ReturnServiceCodes.ReturnService1
        Assert.Equal("ALTERNATE SHIP FROM (CUSTOMER ADDRESS) IS REQUIRED WHEN USING RETURN SERVICE", ConfirmMessage(t))
        t.AlternateShipFromInformation.AlternateShipFromFlag = True
        t.AlternateShipFromInformation.CountryCode = "US"
        ' NewDomesticShipment already holds one package, so adding a second trips the one-package
        ' rule.
        t.AddPackageToShipment(New Package())
        Assert.Equal("RETURN SERVICE TRANSACTIONS CAN HAVE ONLY 1 PACKAGE IN SHIPMENT", ConfirmMessage(t))
        ' Removing index 0 drops the described "Books" package and leaves the new undescribed one,
        ' which trips the description check.
        t.RemovePackageFromShipment(0)
        Assert.Equal("PACKAGE LEVEL DESCRIPTION IS REQUIRED WHEN USING RETURN SERVICE", ConfirmMessage(t))
        Dim described As New Package()
        described.Description = "Return"
        ' UpdatePackageInShipment replaces the package at index 0 with a described one.
        t.UpdatePackageInShipment(0, described)
        ' The consignee in CA against the US shipper trips the country-match rule.
        t.ConsigneeInformation.CountryCode = "CA"
        Assert.Equal("SHIPPER AND CONSIGNEE COUNTRY CODE MUST MATCH", ConfirmMessage(t))
        t.ConsigneeInformation.CountryCode = "US"
        Assert.Equal(Locked, ConfirmMessage(t))
    End Sub

    <Fact>
    Public Sub QVNotificationKeepsValidAddressesAndMatchesTheReturnService()
        Dim t As ShippingTransaction = NewDomesticShipment()
        Dim qv As _PQVEmailNotificationContainer = t.ShipmentServiceOptions.QVEmailNotificationInformation
        qv.QVEmailNotificationFlag = True
        qv.EmailAddresses_Required = "not-an-address"
        ' A string with no @ leaves no usable address, which counts as missing.
        Assert.Equal("QV EMAIL ADDRESS IS REQUIRED", ConfirmMessage(t))

        qv.EmailAddresses_Required = "a@x.com; junk ;Mail <b@y.org>;c@z.net;d@z.net;e@z.net;f@z.net"
        qv.EmailSubject = "Your parcel"
        Assert.Equal(Locked, ConfirmMessage(t))
        Assert.Equal("a@x.com;b@y.org;c@z.net;d@z.net", qv.EmailAddresses_Required)
        Assert.Equal("", qv.EmailSubject)

        ' PrintAndMail with the default QV notification code is a combination that confirm
        ' refuses.
        Dim r As ShippingTransaction = MakeReturnShipment(NewDomesticShipment(), _PReturnServiceContainer.ReturnServiceCodes.PrintAndMail)
        Dim rqv As _PQVEmailNotificationContainer = r.ShipmentServiceOptions.QVEmailNotificationInformation
        rqv.QVEmailNotificationFlag = True
        rqv.EmailAddresses_Required = "a@x.com;b@y.org;c@z.net"
        Assert.Equal("SELECTED QV SERVICE CANNOT BE COMBINED WITH RETURN SERVICE", ConfirmMessage(r))
        rqv.QVNotificationCode = _PQVEmailNotificationContainer.QVNotificationCodes.ReturnNotification
        Assert.Equal("QV FROM EMAIL ADDRESS IS REQUIRED WHEN USING RETURN NOTIFICATION", ConfirmMessage(r))
        ' With ReturnNotification the three addresses are cut to the first two.
        Assert.Equal("a@x.com;b@y.org", rqv.EmailAddresses_Required)
        ' The "From: " prefix does not stop this value from passing the from-address check.
        rqv.EmailFromAddress = "From: shop@x.com"
        ' PrintAndMail is neither RS1 nor RS3, so return notification is still refused.
        Assert.Equal("QV RETURN NOTIFICATION MUST BE COMBINED WITH RS1 OR RS3 RETURN SERVICE", ConfirmMessage(r))
        r.ReturnServiceInformation.ReturnServiceCode = _PReturnServiceContainer.ReturnServiceCodes.ReturnService3
        Assert.Equal(Locked, ConfirmMessage(r))
        ' Turning return service off brings back the RS1/RS3 message rather than passing.
        r.ReturnServiceInformation.ReturnServiceFlag = False
        Assert.Equal("QV RETURN NOTIFICATION MUST BE COMBINED WITH RS1 OR RS3 RETURN SERVICE", ConfirmMessage(r))
    End Sub

    ''' <summary>
    ''' Receiver notification needs return service, then an email address, then a from address. An
    ''' electronic return label needs its own address pair, in the same order.
    ''' </summary>
    <Fact>
    Public Sub ReceiverNotificationAndElectronicReturnLabelNeedTheirAddresses()
        Dim t As ShippingTransaction = NewDomesticShipment()
        Dim receiver As _PReceiverReturnNotificationContainer = t.ReturnServiceInformation.ReceiverReturnNotification
        receiver.ReceiverReturnNotificationFlag = True
        Assert.Equal("RECEIVER RETURN NOTIFICATION MUST BE COMBINED WITH RETURN SERVICE", ConfirmMessage(t))

        Dim r As ShippingTransaction = MakeReturnShipment(NewDomesticShipment())
        receiver = r.ReturnServiceInformation.ReceiverReturnNotification
        receiver.ReceiverReturnNotificationFlag = True
        ' "nobody" has no @, so it fails like a missing address.
        receiver.EmailAddresses_Required = "nobody"
        Assert.Equal("RECEIVER RETURN NOTIFICATION EMAIL ADDRESS IS REQUIRED", ConfirmMessage(r))
        receiver.EmailAddresses_Required = "a@x.com"
        Assert.Equal("RECEIVER RETURN NOTIFICATION EMAIL FROM ADDRESS IS REQUIRED", ConfirmMessage(r))
        receiver.EmailFromAddress_Required = "shop@x.com"
        Assert.Equal(Locked, ConfirmMessage(r))

        Dim erl As ShippingTransaction = MakeReturnShipment(NewDomesticShipment(), _PReturnServiceContainer.ReturnServiceCodes.ElectronicReturnLabel)
        Assert.Equal("ELECTRONIC RETURN LABEL EMAIL ADDRESS IS REQUIRED", ConfirmMessage(erl))
        erl.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailAddress_Required = "buyer@x.com"
        Assert.Equal("ELECTRONIC RETURN LABEL EMAIL FROM ADDRESS IS REQUIRED", ConfirmMessage(erl))
        erl.ReturnServiceInformation.ElectronicReturnLabelInformation.EmailFromAddress_Required = "shop@x.com"
        Assert.Equal(Locked, ConfirmMessage(erl))
    End Sub

    <Fact>
    Public Sub OnCallAirNeedsContactTimesAndDate()
        Dim t As ShippingTransaction = NewDomesticShipment()
        Dim pickup As _POnCallAirContainer = t.ShipmentServiceOptions.OnCallAirInformation
        pickup.OnCallAirFlag = True
        ' AssertSteps asserts each message and then runs the step at the same index. The five
        ' fields are checked in the listed order, and Locked is expected at the end.
        AssertSteps(t,
            {"ON CALL AIR CONTACT NAME IS REQUIRED", "ON CALL AIR CONTACT PHONE NUMBER IS REQUIRED",
             "ON CALL AIR EARLIEST TIME READY IS REQUIRED", "ON CALL AIR LATEST TIME READY IS REQUIRED", "ON CALL AIR PICK UP DATE IS REQUIRED"},
            {Sub() pickup.ContactName_Required = "Dock",
             Sub() pickup.ContactPhoneNumber_Required = "404-555-0100",
             Sub() pickup.EarliestTimeReady_Required = "0900",
             Sub() pickup.LatestTimeReady_Required = "1700",
             Sub() pickup.PickUpDate_Required = New Date(2026, 12, 20)})
        ' After the confirms, the contact phone reads back with its dashes stripped.
        Assert.Equal("4045550100", pickup.ContactPhoneNumber_Required)
    End Sub
End Class
