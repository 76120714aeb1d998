''' <summary>
''' Tests the void path of UPSShippingService: checks on the shipment identification number, the
''' order of the credential checks, and how VoidResponse turns its results into DataTables. Each
''' request either fails one of these checks with a fixed message or reaches the Locked licence
''' message.
''' </summary>
Public Class VoidTests
    ''' <summary>
    ''' A blank number fails in the response properties and in the one-row status table, and leaves
    ''' the package result table empty.
    ''' </summary>
    <Fact>
    Public Sub VoidRefusesABlankShipmentNumberAndStopsAtTheLicenceOtherwise()
        Dim service As UPSShippingService = NewServiceWithCredentials()
        Dim blank As VoidResponse = service.VoidTestRequest("")
        Assert.False(blank.TransactionSuccessful)
        Assert.Equal("INVALID SHIPMENT IDENTIFICATION NUMBER", blank.TransactionErrorMessage)
        Dim status As DataTable = blank.GetTransactionStatusDataTable()
        Assert.Equal(1, status.Rows.Count)
        Assert.Equal("INVALID SHIPMENT IDENTIFICATION NUMBER", status.Rows(0)("TransactionErrorMessage"))
        Assert.Equal(False, status.Rows(0)("TransactionSuccessful"))
        Assert.Equal(0, blank.GetPackageResultDataTable().Rows.Count)

        ' Spaces and unprintable padding are removed before the number is judged.
        Assert.Equal("INVALID SHIPMENT IDENTIFICATION NUMBER", service.VoidRequest("   ").TransactionErrorMessage)
        ' Package numbers do not replace a missing shipment number.
        Assert.Equal("INVALID SHIPMENT IDENTIFICATION NUMBER", service.VoidTestRequest(Nothing, New String() {"1Z1"}).TransactionErrorMessage)
        ' Lower-case letters also pass, so this padded number reaches the licence.
        Assert.Equal(Locked, service.VoidTestRequest(" 1z 1234 5e03 9081 7264 ").TransactionErrorMessage)
        ' Package numbers may come as one semicolon-separated string, as a null array, or as a
        ' single value.
        Assert.Equal(Locked, service.VoidTestRequest("1Z12345E0390817264", "1Z1;1Z2").TransactionErrorMessage)
        Assert.Equal(Locked, service.VoidRequest("1Z12345E0390817264", CType(Nothing, String())).TransactionErrorMessage)
        Assert.Equal(Locked, service.VoidRequest("1Z12345E0390817264", "1Z1").TransactionErrorMessage)
        For Each request As UPSShippingService.TestVoidRequests In [Enum].GetValues(GetType(UPSShippingService.TestVoidRequests))
            Assert.Equal(Locked, service.PreDefinedVoidTestRequest(request).TransactionErrorMessage)
        Next
        ' A value the call does not handle returns Nothing instead of a response.
        Assert.Null(service.PreDefinedVoidTestRequest(CType(9, UPSShippingService.TestVoidRequests)))
    End Sub

    ''' <summary>
    ''' Each credential is checked only once the one before it is set.
    ''' </summary>
    <Fact>
    Public Sub CredentialsAreCheckedUserIdThenLicenceNumberThenPassword()
        Dim service As New UPSShippingService()
        Assert.Equal("INVALID UPS USER ID IN LICENSE OBJECT", service.VoidTestRequest("1Z1").TransactionErrorMessage)
        service.UPSUserID = "user"
        Assert.Equal("INVALID UPS ACCESS LICENSE NUMBER IN LICENSE OBJECT", service.VoidTestRequest("1Z1").TransactionErrorMessage)
        service.UPSAccessLicenseNumber = "ACCESS1"
        Assert.Equal("INVALID UPS PASSWORD IN LICENSE OBJECT", service.VoidTestRequest("1Z1").TransactionErrorMessage)
        ' A password of spaces only counts as missing.
        service.UPSPassword = "   "
        Assert.Equal("INVALID UPS PASSWORD IN LICENSE OBJECT", service.VoidTestRequest("1Z1").TransactionErrorMessage)
        service.UPSPassword = "secret"
        Assert.Equal(Locked, service.VoidTestRequest("1Z1").TransactionErrorMessage)
    End Sub

    ''' <summary>
    ''' The table gets one row per VoidPackageResult, in array order.
    ''' </summary>
    <Fact>
    Public Sub VoidPackageResultsFillOneRowEach()
        Dim response As New VoidResponse()
        Dim voided As New VoidPackageResult()
        voided._TrackingNumber = "1Z0001"
        voided._StatusCode = "1"
        voided._StatusDescription = "Voided"
        response._VoidPackageResult = New VoidPackageResult() {voided, New VoidPackageResult()}
        Dim table As DataTable = response.GetPackageResultDataTable()
        Assert.Equal(2, table.Rows.Count)
        Assert.Equal("1Z0001", table.Rows(0)("TrackingNumber"))
        Assert.Equal("1", table.Rows(0)("StatusCode"))
        Assert.Equal("Voided", table.Rows(0)("StatusDescription"))
        ' A result whose fields were never set gives empty strings rather than DBNull.
        Assert.Equal("", table.Rows(1)("StatusCode"))
    End Sub
End Class
