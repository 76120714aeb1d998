Public Class LookupTests
    <Fact>
    Public Sub CountryLookupAcceptsNamesAndCodes()
        Dim service As New UPSShippingService()
        Assert.True(service.IsCountryValid(" canada "))
        Assert.True(service.IsCountryValid("ca"))
        Assert.False(service.IsCountryValid("ATLANTIS"))
    End Sub
End Class
