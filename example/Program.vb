' Uses the library as a caller would: two look-ups, then one test shipment from fixed sample
' values. Arguments: [country name] [user id] [password] [access license number].
Module Program
    Sub Main(ByVal args As String())
        Dim service As New UPSShippingService()
        ' Without arguments the country check runs on "Canada"; the first argument replaces it,
        ' and the same array later supplies the three credentials.
        Dim country As String = If(args.Length > 0, args(0), "Canada")
        Console.WriteLine("Country '" & country & "' valid: " & service.IsCountryValid(country))
        Console.WriteLine("US states known: " & service.GetListOfUSStateAbbreviations().Length)

        Dim transaction As New ShippingTransaction()
        ' The sample mixes full names ("Georgia", "United States") on the shipper with a code
        ' ("US") on the consignee, so both forms of input go through the same test shipment.
        With transaction.ShipperInformation_Required
            .CompanyOrName_Required = "Sample Shipper Inc"
            .StreetAddress_Required = "100 Peachtree Street"
            .City_Required = "Atlanta"
            .StateProvinceCode = "Georgia"
            .PostalCode = "30303"
            .CountryCode = "United States"
            .PhoneNumber = "(404) 555-0100"
            .UPSAccountNumber_Required = "A1B2C3"
        End With
        With transaction.ConsigneeInformation
            .CompanyOrName_Required = "Sample Consignee LLC"
            .AttentionTo = "Receiving"
            .StreetAddress_Required = "200 Broadway"
            .City = "New York"
            .StateProvinceCode = "New York"
            .PostalCode = "10007"
            .CountryCode = "US"
            .PhoneNumber = "212-555-0199"
        End With
        Dim box As New Package()
        box.Description = "Books"
        box.Weight_Required = 5
        ' The box is filled completely before this call; since the shipment keeps its own copy of
        ' the package, changes made to box after this line would not reach the shipment.
        transaction.AddPackageToShipment(box)

        ' Credentials are set only when four or more arguments are given, a country plus all three
        ' values; with fewer, the three properties are left untouched and the test request is
        ' still sent.
        If args.Length > 3 Then
            service.UPSUserID = args(1)
            service.UPSPassword = args(2)
            service.UPSAccessLicenseNumber = args(3)
        End If
        Dim response As ShipmentResponse = service.ShipTestRequest(transaction)
        Console.WriteLine("TransactionSuccessful: " & response.TransactionSuccessful)
        Console.WriteLine("TransactionErrorMessage: " & response.TransactionErrorMessage)
        Console.WriteLine("IsUnlocked: " & service.IsUnlocked)
    End Sub
End Module
