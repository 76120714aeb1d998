''' <summary>
''' Checks printer assignment and the input checks each print method makes. Every print call returns
''' False and writes its reason into the ByRef message. A call first checks its argument, then
''' whether the response was successful, then whether there is data to print. For a single label it
''' checks whether a printer is assigned and installed.
''' </summary>
Public Class PrintingTests
    <Fact>
    Public Sub PrinterChoiceKeepsTheNameAndChecksItAgainstInstalledPrinters()
        Dim service As New UPSShippingService()
        Dim installed As String() = service.GetListOfAvailablePrinters()
        Assert.NotNull(installed)
        Assert.False(service.IsPrinterAssigned)
        ' AssignPrinter trims the name and stores it without looking it up. IsPrinterAssigned only
        ' reports that a name is held, while IsAssignedPrinterValid compares that name with the
        ' installed printers.
        service.AssignPrinter("  No Such Printer ")
        Assert.True(service.IsPrinterAssigned)
        Assert.Equal("No Such Printer", service.GetAssignedPrinterName)
        Assert.Equal(installed.Contains("No Such Printer"), service.IsAssignedPrinterValid)
        service.UnAssignPrinter()
        Assert.False(service.IsPrinterAssigned)
        ' After UnAssignPrinter the validity check is False whatever printers are installed.
        Assert.False(service.IsAssignedPrinterValid)
    End Sub

    <Fact>
    Public Sub PrintCallsRefuseBadInputWithTheirMessages()
        Dim service As New UPSShippingService()
        Dim message As String = ""
        Assert.False(service.PrintLabel(Nothing, message))
        Assert.Equal("INVALID PACKAGE RESULT", message)
        ' A blank PackageResult gets past the argument check and fails only because no printer is
        ' assigned.
        Assert.False(service.PrintLabel(New PackageResult(), message))
        Assert.Equal("PRINTER IS NOT ASSIGNED", message)
        Assert.False(service.PrintLabels(CType(Nothing, PackageResult()), message))
        Assert.Equal("INVALID PACKAGE RESULT ARRAY", message)
        Assert.False(service.PrintLabels(New PackageResult() {}, message))
        Assert.Equal("NO PACKAGES TO PRINT", message)
        Assert.False(service.PrintLabels(CType(Nothing, ShipmentResponse), message))
        Assert.Equal("INVALID SHIPMENT RESPONSE", message)
        Assert.False(service.PrintLabels(New ShipmentResponse(), message))
        Assert.Equal("SHIPMENT RESPONSE WAS NOT SUCCESSFUL", message)
        Assert.False(service.PrintHighValueReport(Nothing, message))
        Assert.Equal("INVALID SHIPMENT RESPONSE", message)
        Assert.False(service.PrintInternationalShippingNotice(New ShipmentResponse(), message))
        Assert.Equal("SHIPMENT RESPONSE WAS NOT SUCCESSFUL", message)

        Dim accepted As New ShipmentResponse()
        accepted._transactionSuccessful = True
        ' A response marked successful but carrying no report, notice or package data fails the
        ' data check in each print call.
        Assert.False(service.PrintHighValueReport(accepted, message))
        Assert.Equal("INVALID HIGH VALUE REPORT FORMAT/NO DATA FOUND", message)
        Assert.False(service.PrintInternationalShippingNotice(accepted, message))
        Assert.Equal("INVALID INTERNATIONAL SHIPPING NOTICE/NO DATA FOUND", message)
        Assert.False(service.PrintLabels(accepted, message))
        Assert.Equal("NO PACKAGES TO PRINT", message)

        ' This branch runs only when no printers are installed, so the invented name cannot match
        ' one. The message quotes the name as it was assigned.
        If service.GetListOfAvailablePrinters().Length = 0 Then
            service.AssignPrinter("No Such Printer")
            Assert.False(service.PrintLabel(New PackageResult(), message))
            Assert.Equal("ASSIGNED PRINTER 'No Such Printer' IS NOT VALID", message)
        End If
    End Sub
End Class
