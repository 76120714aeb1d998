''' <summary>
''' Covers the two-step confirm-then-accept flow and the one-call ship request, following each call
''' as far as the licence check. Accept checks its input in this order: the confirm object, whether
''' it succeeded, whether a test confirm was sent to the live call, then the UPS credentials, and
''' only then the licence. A failed one-call ship still fills its response tables, and the package
''' results table exposes its columns under names that differ from the property names.
''' </summary>
Public Class ShipAcceptTests
    <Fact>
    Public Sub AcceptRefusesMissingFailedAndMisroutedConfirmsThenStopsAtTheLicence()
        Dim service As New UPSShippingService()
        Assert.Equal("INVALID SHIP CONFIRM RESPONSE OBJECT", service.ShipAcceptTestRequest(Nothing).TransactionErrorMessage)
        ' A confirm from a service with no credentials comes back unsuccessful, which is all this
        ' step needs.
        Dim failed As ShipConfirmResponse = service.ShipConfirmTestRequest(NewDomesticShipment())
        Assert.Equal("SHIP CONFIRM RESPONSE TRANSACTION WAS NOT SUCCESSFUL", service.ShipAcceptTestRequest(failed).TransactionErrorMessage)

        Dim testConfirm As New ShipConfirmResponse()
        testConfirm._transactionSuccessful = True
        testConfirm._confirmationFlag = True
        ' _confirmationFlag marks a confirm that came from the test call. The live
        ' ShipAcceptRequest refuses it, while ShipAcceptTestRequest moves on to the credential
        ' checks, starting with the user ID.
        Assert.Equal("SHIP CONFIRM TEST RESPONSE CAN ONLY BE PROCESSED BY SHIP ACCEPT TEST REQUEST FUNCTION", service.ShipAcceptRequest(testConfirm).TransactionErrorMessage)
        Assert.Equal("INVALID UPS USER ID IN LICENSE OBJECT", service.ShipAcceptTestRequest(testConfirm).TransactionErrorMessage)
        service.UPSUserID = "user"
        service.UPSAccessLicenseNumber = "ACCESS1"
        service.UPSPassword = "secret"
        Dim accepted As ShipmentResponse = service.ShipAcceptTestRequest(testConfirm)
        Assert.False(accepted.TransactionSuccessful)
        Assert.Equal(Locked, accepted.TransactionErrorMessage)
        testConfirm._confirmationFlag = False
        ' With the flag cleared, the live accept gets past the routing check and stops at the same
        ' licence check.
        Assert.Equal(Locked, service.ShipAcceptRequest(testConfirm).TransactionErrorMessage)
    End Sub

    <Fact>
    Public Sub ShipInOneCallCarriesTheConfirmFailureIntoItsTables()
        Dim service As UPSShippingService = NewServiceWithCredentials()
        Dim response As ShipmentResponse = service.ShipTestRequest(NewDomesticShipment())
        Assert.False(response.TransactionSuccessful)
        Assert.Equal(Locked, response.TransactionErrorMessage)
        ' The status table has one row carrying the same error message, and the shipment table has
        ' one row. The package table is empty because no package results came back.
        Dim status As DataTable = response.GetTransactionStatusDataTable()
        Assert.Equal(1, status.Rows.Count)
        Assert.Equal(Locked, status.Rows(0)("TransactionErrorMessage"))
        Assert.Equal(1, response.GetShipmentResponseDataTable().Rows.Count)
        Assert.Equal(0, response.GetPackageResultDataTable().Rows.Count)
        ' A transaction without packages fails first with its own message.
        Assert.Equal("NO PACKAGES TO SHIP", service.ShipRequest(New ShippingTransaction()).TransactionErrorMessage)
    End Sub

    <Fact>
    Public Sub PackageResultTableReadsEachPackageUnderTheReadersNames()
        Dim response As New ShipmentResponse()
        Dim first As New PackageResult()
        first.TrackingNumber = "1Z0001"
        first.GraphicImageFormatCode = "EPL"
        first.GraphicImageFormatDescription = "EPL2"
        first.ServiceOptionsChargesMonetaryValue = 2.5D
        first.ServiceOptionsChargesCurrencyCode = "USD"
        ' Each entry in _packageResults becomes one table row, including the blank one.
        response._packageResults = New PackageResult() {first, New PackageResult()}
        Dim table As DataTable = response.GetPackageResultDataTable()
        Assert.Equal(2, table.Rows.Count)
        ' Columns are read under their own names: GraphicImageFormatCode appears as LabelFormat
        ' and the service options charge as ServiceOptionCharge. A blank result gives an empty
        ' TrackingNumber string.
        Assert.Equal("EPL", table.Rows(0)("LabelFormat"))
        Assert.Equal("EPL2", table.Rows(0)("LabelFormatDescription"))
        Assert.Equal(2.5D, table.Rows(0)("ServiceOptionCharge"))
        Assert.Equal("USD", table.Rows(0)("ServiceOptionChargeCurrencyCode"))
        Assert.Equal("1Z0001", table.Rows(0)("TrackingNumber"))
        Assert.Equal("", table.Rows(1)("TrackingNumber"))
    End Sub
End Class
