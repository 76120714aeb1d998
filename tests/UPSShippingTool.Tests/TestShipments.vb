' The proxy settings, the timeout and the stored licence key are shared by every instance, so the
' tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds services and shipments the way a caller does: the service first, so that its shared
''' constructor fills the alias tables the setters read.
''' </summary>
Friend Module TestShipments
    Friend Function NewServiceWithCredentials() As UPSShippingService
        Dim service As New UPSShippingService()
        service.UPSUserID = "user"
        service.UPSPassword = "secret"
        service.UPSAccessLicenseNumber = "ACCESS1"
        Return service
    End Function

    ''' <summary>
    ''' A complete domestic shipment, US to US, Ground, one described package, billed to the
    ''' shipper's account: every check before the licence passes.
    ''' </summary>
    Friend Function NewDomesticShipment() As ShippingTransaction
        Dim fillsAliasTables As New UPSShippingService()
        Dim transaction As New ShippingTransaction()
        With transaction.ShipperInformation_Required
            .CompanyOrName_Required = "Shipper Inc"
            .StreetAddress_Required = "100 Peachtree Street"
            .City_Required = "Atlanta"
            .StateProvinceCode = "GA"
            .PostalCode = "30303"
            .CountryCode = "US"
            .UPSAccountNumber_Required = "A1B2C3"
        End With
        With transaction.ConsigneeInformation
            .CompanyOrName_Required = "Consignee LLC"
            .StreetAddress_Required = "200 Broadway"
            .City = "New York"
            .StateProvinceCode = "NY"
            .PostalCode = "10007"
            .CountryCode = "US"
        End With
        Dim box As New Package()
        box.Description = "Books"
        box.Weight_Required = 5
        transaction.AddPackageToShipment(box)
        Return transaction
    End Function

    ''' <summary>
    ''' Turns a shipment into a valid return of its one package: return service on, ship-from in
    ''' the shipper's country.
    ''' </summary>
    Friend Function MakeReturnShipment(ByVal transaction As ShippingTransaction, Optional ByVal code As _PReturnServiceContainer.ReturnServiceCodes = _PReturnServiceContainer.ReturnServiceCodes.ReturnService1) As ShippingTransaction
        transaction.ReturnServiceInformation.ReturnServiceFlag = True
        transaction.ReturnServiceInformation.ReturnServiceCode = code
        transaction.AlternateShipFromInformation.AlternateShipFromFlag = True
        transaction.AlternateShipFromInformation.CountryCode = "US"
        Return transaction
    End Function

    ''' <summary>
    ''' The message a test ship confirm ends with, for a service that has credentials.
    ''' </summary>
    Friend Function ConfirmMessage(ByVal transaction As ShippingTransaction) As String
        Return NewServiceWithCredentials().ShipConfirmTestRequest(transaction).TransactionErrorMessage
    End Function

    ''' <summary>
    ''' Asserts each message in turn, applying the step after it, then the licence message.
    ''' </summary>
    Friend Sub AssertSteps(ByVal t As ShippingTransaction, ByVal messages As String(), ByVal steps As Action())
        For i As Integer = 0 To messages.Length - 1
            Assert.Equal(messages(i), ConfirmMessage(t))
            steps(i)()
        Next
        Assert.Equal(Locked, ConfirmMessage(t))
    End Sub

    Friend Const Locked As String = "DLL HAS NOT BEEN UNLOCKED"
End Module
