''' <summary>
''' Covers service-level settings: the connection timeout range, the proxy settings and where they
''' are checked, the reported version, saving the international document, and two
''' ShippingTransaction helpers. The timeout assertions show the value is shared between service
''' instances. That is why the tests that change the timeout or the proxy restore them in a Finally
''' block.
''' </summary>
Public Class SettingsTests
    <Fact>
    Public Sub TimeoutAcceptsFiveToOneHundredSeconds()
        Dim service As New UPSShippingService()
        Try
            service.ConnectionTimeout = 30
            Assert.Equal(30, service.ConnectionTimeout)
            ' 4 and 101 fall just outside the accepted 5 to 100 range and are ignored without
            ' error, leaving the previous 30. The next steps show 5 and 100 are both accepted.
            service.ConnectionTimeout = 4
            service.ConnectionTimeout = 101
            Assert.Equal(30, service.ConnectionTimeout)
            service.ConnectionTimeout = 5
            Assert.Equal(5, service.ConnectionTimeout)
            service.ConnectionTimeout = 100
            ' A new service instance reads 100, so the timeout outlives the instance that set it,
            ' which is why Finally restores it.
            Assert.Equal(100, New UPSShippingService().ConnectionTimeout)
        Finally
            service.ConnectionTimeout = 60
        End Try
    End Sub

    <Fact>
    Public Sub ProxySettingsAreCheckedBeforeTheLicence()
        Dim service As UPSShippingService = NewServiceWithCredentials()
        Try
            service.ProxyEnabled = True
            ' With the proxy enabled and no address, both the void and the ship request fail on
            ' the proxy address before they reach the licence check.
            Assert.Equal("INVALID PROXY ADDRESS IN CONNECTION SETTINGS", service.VoidRequest("1Z12345E0390817264").TransactionErrorMessage)
            Assert.Equal("INVALID PROXY ADDRESS IN CONNECTION SETTINGS", service.ShipTestRequest(NewDomesticShipment()).TransactionErrorMessage)
            service.ProxyAddress = " proxy.local "
            Assert.Equal("proxy.local", service.ProxyAddress)
            ' The setter takes 65536 and -1, but the requests report them as invalid ports, and
            ' ShipAcceptRequest makes the same check. Port 0 passes, as the next step shows.
            service.ProxyPort = 65536
            Assert.Equal("INVALID PROXY PORT IN CONNECTION SETTINGS", service.VoidRequest("1Z1").TransactionErrorMessage)
            service.ProxyPort = -1
            Assert.Equal("INVALID PROXY PORT IN CONNECTION SETTINGS", service.VoidRequest("1Z1").TransactionErrorMessage)
            Dim confirm As New ShipConfirmResponse()
            confirm._transactionSuccessful = True
            Assert.Equal("INVALID PROXY PORT IN CONNECTION SETTINGS", service.ShipAcceptRequest(confirm).TransactionErrorMessage)
            service.ProxyPort = 0
            Assert.Equal(Locked, service.VoidRequest("1Z1").TransactionErrorMessage)
            service.ProxyPort = 8080
            ' Proxy user, password and domain do not change the outcome; the request still reaches
            ' the licence check.
            service.ProxyID = "proxyuser"
            service.ProxyPassword = "proxypass"
            service.ProxyDomain = "CORP"
            Assert.Equal(Locked, service.ShipTestRequest(NewDomesticShipment()).TransactionErrorMessage)
            service.ProxyEnabled = False
            ' With the proxy disabled, an empty address is no longer checked.
            service.ProxyAddress = ""
            Assert.Equal(Locked, service.VoidRequest("1Z1").TransactionErrorMessage)
        Finally
            service.ProxyEnabled = False
            service.ProxyAddress = ""
            service.ProxyPort = 0
        End Try
    End Sub

    <Fact>
    Public Sub VersionIsMajorDotMinorOfTheBuiltAssembly()
        Dim info As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(GetType(UPSShippingService).Assembly.Location)
        Dim version As String = New UPSShippingService().Version
        Assert.Matches("^\d+\.\d+$", version)
        Assert.Equal(info.ProductMajorPart & "." & info.ProductMinorPart, version)
    End Sub

    <Fact>
    Public Sub InternationalDocumentIsSavedOnlyFromASuccessfulResponseWithData()
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ups-intl-doc-test.pdf")
        Dim response As New ShipmentResponse()
        response._internationalDocumentData = New Byte() {37, 80, 68, 70}
        ' The save is refused while the response is not successful, even though it holds data.
        Assert.False(response.InternationalDocumentDataSaveToFile(path))
        response._transactionSuccessful = True
        ' Once the response is successful, blank and Nothing paths are refused, and a padded path
        ' is trimmed before the file is written.
        Assert.False(response.InternationalDocumentDataSaveToFile("   "))
        Assert.False(response.InternationalDocumentDataSaveToFile(Nothing))
        Try
            Assert.True(response.InternationalDocumentDataSaveToFile(" " & path & " "))
            Assert.Equal(New Byte() {37, 80, 68, 70}, System.IO.File.ReadAllBytes(path))
        Finally
            System.IO.File.Delete(path)
        End Try
        ' An empty byte array counts as no data, so the save fails even on a successful response.
        response._internationalDocumentData = New Byte() {}
        Assert.False(response.InternationalDocumentDataSaveToFile(path))
    End Sub

    <Fact>
    Public Sub EmailCheckAndUserAgentList()
        Dim transaction As New ShippingTransaction()
        Assert.True(transaction.IsEmailAddressValid("jane.doe@example.com"))
        ' The email check accepts an address with a display name and in any case, and rejects one
        ' with no @.
        Assert.True(transaction.IsEmailAddressValid("Jane <JANE@EXAMPLE.ORG>"))
        Assert.False(transaction.IsEmailAddressValid("jane.doe.example.com"))
        Assert.False(transaction.IsEmailAddressValid(Nothing))
        Dim agents As String() = transaction.GetAvailableUserAgentValues()
        ' The user-agent list is fixed at 22 entries, with its first and last entries pinned by
        ' position.
        Assert.Equal(22, agents.Length)
        Assert.Equal("Mozilla/4.05", agents(0))
        Assert.Equal("MSIE 7.0", agents(21))
        Assert.Contains("Mozilla/5.0", agents)
    End Sub
End Class
