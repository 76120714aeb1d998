' Sends printer command strings to a named Windows printer as raw spooler jobs, one job per
' string. The public print methods each call UpsiiSession.ValidateSession and check their input.
' They then pass strings through PrintString, which copies the text into unmanaged ANSI memory.
' SendStringToPrinter then wraps that memory in an open, start-doc, start-page, write and close
' sequence through winspool. AssignedPrinter stores the target printer name and also points
' PrintDocument1's settings at it, so IsAssignedPrinterValid can check it. Each print method
' returns a Boolean and sets a ByRef error string, where an empty string means success.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Threading

Friend Class LabelPrinter
    ''' <summary>
    ''' Sequential layout with the three string fields in this order matches the spooler's level-1
    ''' document info structure, which StartDocPrinter is told to expect by passing level 1.
    ''' Reordering the fields would hand the spooler the wrong strings.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure DOCINFOW
        <MarshalAs(UnmanagedType.LPWStr)> Public pDocName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public pOutputFile As String
        <MarshalAs(UnmanagedType.LPWStr)> Public pDataType As String
    End Structure
    ''' <summary>
    ''' The winspool entry points below use the wide-character names and set SetLastError, so the
    ''' spooler's error code stays available after a call fails. Each returns False on failure.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="OpenPrinterW", SetLastError:=True, CharSet:=CharSet.Unicode, _
     ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function OpenPrinter(ByVal p0 As String, ByRef p1 As IntPtr, ByVal p2 As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="ClosePrinter", SetLastError:=True, CharSet:=CharSet.Unicode, _
     ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function ClosePrinter(ByVal p0 As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="StartDocPrinterW", SetLastError:=True, CharSet:=CharSet.Unicode, _
     ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function StartDocPrinter(ByVal p0 As IntPtr, ByVal p1 As Integer, ByRef p2 As DOCINFOW) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="EndDocPrinter", SetLastError:=True, CharSet:=CharSet.Unicode, _
     ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function EndDocPrinter(ByVal p0 As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="StartPagePrinter", SetLastError:=True, CharSet:=CharSet.Unicode, _
     ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function StartPagePrinter(ByVal p0 As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="EndPagePrinter", SetLastError:=True, CharSet:=CharSet.Unicode, _
     ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function EndPagePrinter(ByVal p0 As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="WritePrinter", SetLastError:=True, CharSet:=CharSet.Unicode, _
     ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function WritePrinter(ByVal p0 As IntPtr, ByVal p1 As IntPtr, ByVal p2 As Integer, ByRef p3 As Integer) As Boolean
    End Function
    ''' <summary>
    ''' Used mainly for its PrinterSettings. AssignedPrinter points these at the chosen printer and
    ''' IsAssignedPrinterValid queries them.
    ''' </summary>
    Private WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' An empty string means no printer is assigned. The stored name is always trimmed, because
    ''' AssignedPrinter trims it before storing.
    ''' </summary>
    Private m_strAssignedPrinterName As String
    ''' <summary>
    ''' This mutex is unnamed and created per instance, so it serialises print jobs only among
    ''' threads that share this LabelPrinter object.
    ''' </summary>
    Private PrintingMutex As Mutex
    Private imageToPrint As System.Drawing.Image
    ''' <summary>
    ''' The number of times a high-value report is sent by PrintShipment and by
    ''' PrintHighValueReport.
    ''' </summary>
    Private Const HighValueReportCopies As Integer = 2
    Public Sub New()
        PrintDocument1 = New PrintDocument()
        m_strAssignedPrinterName = ""
        PrintingMutex = New Mutex()
    End Sub
    ''' <summary>
    ''' Returns True only when WritePrinter succeeds. The end-page, end-doc and close calls are made
    ''' for cleanup, and their results are not checked. Each step runs only if the one before it
    ''' succeeded, and every successful open is matched by a close, so the printer handle is
    ''' released.
    ''' </summary>
    Private Function SendStringToPrinter(ByVal szString As IntPtr, ByVal nSize As Integer) As Boolean
        Dim pPrinter As IntPtr
        Dim pi As DOCINFOW
        pi = New DOCINFOW()
        ' The RAW data type makes the spooler pass the bytes to the printer without driver
        ' rendering, so the string must already be in the printer's command language. pOutputFile
        ' is left Nothing, so output goes to the printer's own port.
        pi.pDocName = "My Visual Basic .NET RAW Document"
        pi.pDataType = "RAW"
        Dim bSuccess As Boolean
        bSuccess = False
        ' Open the printer.
        Dim dwWritten As Integer
        ' IntPtr.Zero requests default access settings. If the open fails, nothing else is called
        ' and False is returned.
        If OpenPrinter(m_strAssignedPrinterName, pPrinter, IntPtr.Zero) = True Then
            If StartDocPrinter(pPrinter, 1, pi) = True Then
                ' Start a page.
                If StartPagePrinter(pPrinter) = True Then
                    ' dwWritten receives the number of bytes actually written, but it is not
                    ' compared with nSize.
                    bSuccess = WritePrinter(pPrinter, szString, nSize, dwWritten)
                    EndPagePrinter(pPrinter)
                End If
                EndDocPrinter(pPrinter)
            End If
            ClosePrinter(pPrinter)
        End If
        Return bSuccess
    End Function

    ''' <summary>
    ''' Returns False for Nothing or empty input without touching the printer. Otherwise the string
    ''' is converted to single-byte ANSI text in unmanaged memory, and its character count is passed
    ''' as the byte count. The memory is freed after the send.
    ''' </summary>
    Private Function PrintString(ByVal s As String) As Boolean
        If IsNothing(s) OrElse s = "" Then Return False
        Dim nSize As Integer
        nSize = s.Length
        Dim ptrString As IntPtr
        ptrString = Marshal.StringToCoTaskMemAnsi(s)
        Dim bSuccess As Boolean
        bSuccess = SendStringToPrinter(ptrString, nSize)
        Marshal.FreeCoTaskMem(ptrString)
        Return bSuccess
    End Function
    ''' <summary>
    ''' Draws imageToPrint at the top-left corner of the page margins, at the image's own width and
    ''' height. This runs only when PrintDocument1 is printed.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        e.Graphics.DrawImage(imageToPrint, e.MarginBounds.Left, e.MarginBounds.Top, imageToPrint.Width, imageToPrint.Height)
    End Sub

    ''' <summary>
    ''' If a check fails, the method exits before taking the mutex and returns the default value,
    ''' False. rstrError then names the first check that failed, in the order shown. Printing runs
    ''' under PrintingMutex, and the Finally block releases the mutex even if printing throws.
    ''' </summary>
    Friend Function PrintLabel(ByVal prPackageResult As PackageResult, ByRef rstrError As String, ByVal UpsiiSession As LicenseChecker) As Boolean
        rstrError = ""
        UpsiiSession.ValidateSession()
        If IsNothing(prPackageResult) Then
            rstrError = "INVALID PACKAGE RESULT"
            Exit Function
        ElseIf IsPrinterAssigned = False Then
            rstrError = "PRINTER IS NOT ASSIGNED"
            Exit Function
        ElseIf IsAssignedPrinterValid = False Then
            rstrError = "ASSIGNED PRINTER '" & m_strAssignedPrinterName & "' IS NOT VALID"
            Exit Function
        ElseIf UpsiiSession.IsDLLUnlocked = False Then
            rstrError = "DLL HAS NOT BEEN UNLOCKED"
            Exit Function
        End If 'Thread is about to block, wait for mutex to unlock
        PrintingMutex.WaitOne()
        Try
            ' An empty LabelPrinterCode is reported as an error rather than skipped.
            If prPackageResult.LabelPrinterCode <> "" Then
                If PrintString(prPackageResult.LabelPrinterCode) = False Then
                    rstrError = "ERROR IN PRINT REQUEST"

                End If
            Else
                rstrError = "LABEL PRINTER CODE NOT FOUND"

            End If
        Catch w As Win32Exception
            ' A Win32Exception is treated as a communication failure, and the message names the
            ' printer held in PrintDocument1's settings.
            rstrError = "DOCUMENT FAILED TO PRINT: ERROR COMMUNICATING WITH PRINTER (" & PrintDocument1.PrinterSettings.PrinterName & ")"
        Catch ex As Exception
            rstrError = "DOCUMENT FAILED TO PRINT: " & ex.ToString
        Finally 'Release mutex
            PrintingMutex.ReleaseMutex()

        End Try 'Return true/false to indicate success or failure 
        ' Success is judged only by whether rstrError is still empty.
        PrintLabel = (rstrError = "")

    End Function

    ''' <summary>
    ''' Runs the same checks as PrintLabel, plus a check that the array is not empty. It then tries
    ''' every element under a single hold of the mutex, and a bad element does not stop the rest.
    ''' Per-element errors are joined with commas. For example, three results where index 1 is
    ''' Nothing and index 2 has an empty code give "INVALID PACKAGE RESULT AT INDEX 1,LABEL PRINTER
    ''' CODE NOT FOUND AT INDEX 2" and a False result.
    ''' </summary>
    Friend Function PrintLabels(ByVal arrayPackageResults() As PackageResult, _
    ByRef rstrError As String, ByVal UpsiiSession As LicenseChecker) As Boolean
        rstrError = ""
        UpsiiSession.ValidateSession()
        If IsNothing(arrayPackageResults) Then
            rstrError = "INVALID PACKAGE RESULT ARRAY"
            Exit Function
        ElseIf arrayPackageResults.Length = 0 Then
            rstrError = "NO PACKAGES TO PRINT"
            Exit Function
        ElseIf IsPrinterAssigned = False Then
            rstrError = "PRINTER IS NOT ASSIGNED"
            Exit Function
        ElseIf IsAssignedPrinterValid = False Then
            rstrError = "ASSIGNED PRINTER '" & m_strAssignedPrinterName & "' IS NOT VALID"
            Exit Function
        ElseIf UpsiiSession.IsDLLUnlocked = False Then
            rstrError = "DLL HAS NOT BEEN UNLOCKED"
            Exit Function 'Thread is about to block, wait for mutex to unlock

        End If
        PrintingMutex.WaitOne()
        Try
            Dim prPackageResult As PackageResult
            Dim i As Integer

            For i = 0 To arrayPackageResults.Length - 1
                prPackageResult = arrayPackageResults(i)
                If IsNothing(prPackageResult) Then
                    If rstrError <> "" Then rstrError &= ","
                    rstrError &= "INVALID PACKAGE RESULT AT INDEX " & i
                ElseIf prPackageResult.LabelPrinterCode <> "" Then
                    If PrintString(prPackageResult.LabelPrinterCode) = False Then
                        If rstrError <> "" Then rstrError &= ","
                        rstrError &= "ERROR IN PRINT REQUEST AT INDEX " & i
                    End If
                Else
                    If rstrError <> "" Then rstrError &= ","
                    rstrError &= "LABEL PRINTER CODE NOT FOUND AT INDEX " & i

                End If
            Next i
        Catch w As Win32Exception
            ' An exception ends the loop and replaces any per-element errors collected so far, so
            ' later elements are not printed.
            rstrError = "DOCUMENT FAILED TO PRINT: ERROR COMMUNICATING WITH PRINTER (" & PrintDocument1.PrinterSettings.PrinterName & ")"
        Catch ex As Exception
            rstrError = "DOCUMENT FAILED TO PRINT: " & ex.ToString
        Finally 'Release mutex
            PrintingMutex.ReleaseMutex()

        End Try 'Return true/false to indicate success or failure 
        PrintLabels = (rstrError = "")

    End Function

    ''' <summary>
    ''' Prints in a fixed order: high-value report copies, then the international notice, then the
    ''' package labels. Each stage runs only if rstrError is still empty after the stages before it.
    ''' Missing report data or a missing notice is skipped here without error, unlike in the
    ''' single-purpose methods.
    ''' </summary>
    Friend Function PrintShipment(ByVal ShipmentResponse As ShipmentResponse, _
    ByRef rstrError As String, ByVal UpsiiSession As LicenseChecker) As Boolean
        rstrError = ""
        UpsiiSession.ValidateSession()
        If IsNothing(ShipmentResponse) Then
            rstrError = "INVALID SHIPMENT RESPONSE"
        ElseIf ShipmentResponse.TransactionSuccessful = False Then
            rstrError = "SHIPMENT RESPONSE WAS NOT SUCCESSFUL"
        Else 'attempt to print high value reports
            ' Reports in any format other than EPL or SPL are skipped without error.
            If (ShipmentResponse.HighValueReportFormat = "EPL" OrElse ShipmentResponse.HighValueReportFormat = "SPL") Then
                If ShipmentResponse.HighValueReportData <> "" Then
                    Dim i As Integer

                    ' Sends HighValueReportCopies, which is 2, separate jobs. The first failure
                    ' stops any further copies.
                    For i = 1 To HighValueReportCopies
                        If PrintString(ShipmentResponse.HighValueReportData) = False Then
                            rstrError = "ERROR IN PRINT REQUEST"
                            Exit For
                        End If
                    Next i
                End If
            End If
            If rstrError = "" Then ' attempt to print international shipping notice
                If ShipmentResponse.InternationalShippingNotice <> "" Then
                    If PrintString(ShipmentResponse.InternationalShippingNotice) = False Then
                        rstrError = "ERROR IN PRINT REQUEST"
                    End If
                End If
            End If
            If rstrError = "" Then ' attempt to print all package labels
                ' PrintLabels clears rstrError and repeats the session, printer and unlock checks
                ' itself, so its messages become this method's result. For example, a Nothing
                ' PackageResults array gives "INVALID PACKAGE RESULT ARRAY".
                PrintLabels(ShipmentResponse.PackageResults, rstrError, UpsiiSession)
            End If
        End If
        PrintShipment = (rstrError = "")

    End Function

    ''' <summary>
    ''' Unlike PrintShipment, this method treats a format other than EPL or SPL, or empty report
    ''' data, as an error.
    ''' </summary>
    Friend Function PrintHighValueReport(ByVal ShipmentResponse As ShipmentResponse, _
    ByRef rstrError As String, ByVal UpsiiSession As LicenseChecker) As Boolean
        rstrError = ""
        UpsiiSession.ValidateSession()
        If IsNothing(ShipmentResponse) Then
            rstrError = "INVALID SHIPMENT RESPONSE"
        ElseIf ShipmentResponse.TransactionSuccessful = False Then
            rstrError = "SHIPMENT RESPONSE WAS NOT SUCCESSFUL"
        Else
            If (ShipmentResponse.HighValueReportFormat = "EPL" OrElse ShipmentResponse.HighValueReportFormat = "SPL") Then
                If ShipmentResponse.HighValueReportData <> "" Then
                    Dim i As Integer

                    For i = 1 To HighValueReportCopies
                        If PrintString(ShipmentResponse.HighValueReportData) = False Then
                            rstrError = "ERROR IN PRINT REQUEST"
                            Exit For
                        End If
                    Next i
                Else
                    rstrError = "INVALID HIGH VALUE REPORT FORMAT/NO DATA FOUND"
                End If
            Else
                rstrError = "INVALID HIGH VALUE REPORT FORMAT/NO DATA FOUND"
            End If
        End If
        PrintHighValueReport = (rstrError = "")
    End Function

    ''' <summary>
    ''' Prints only the international notice, and reports an empty notice as an error.
    ''' </summary>
    Friend Function PrintInternationalNotice(ByVal ShipmentResponse As ShipmentResponse, _
    ByRef rstrError As String, ByVal UpsiiSession As LicenseChecker) As Boolean
        rstrError = ""
        UpsiiSession.ValidateSession()
        If IsNothing(ShipmentResponse) Then
            rstrError = "INVALID SHIPMENT RESPONSE"
        ElseIf ShipmentResponse.TransactionSuccessful = False Then
            rstrError = "SHIPMENT RESPONSE WAS NOT SUCCESSFUL"

        ElseIf ShipmentResponse.InternationalShippingNotice <> "" Then
            If PrintString(ShipmentResponse.InternationalShippingNotice) = False Then
                rstrError = "ERROR IN PRINT REQUEST"

            End If

        Else
            rstrError = "INVALID INTERNATIONAL SHIPPING NOTICE/NO DATA FOUND"
        End If
        PrintInternationalNotice = (rstrError = "")

    End Function

    ''' <summary>
    ''' True once a non-blank name has been assigned.
    ''' </summary>
    Friend ReadOnly Property IsPrinterAssigned() As Boolean
        Get
            IsPrinterAssigned = (m_strAssignedPrinterName <> "")
        End Get
    End Property

    ''' <summary>
    ''' Checks assignment first, then whether PrintDocument1's PrinterSettings report a usable
    ''' printer for the name set by AssignedPrinter.
    ''' </summary>
    Friend ReadOnly Property IsAssignedPrinterValid() As Boolean
        Get
            IsAssignedPrinterValid = (IsPrinterAssigned AndAlso PrintDocument1.PrinterSettings.IsValid)
        End Get
    End Property

    Friend ReadOnly Property GetAssignedPrinterName() As String
        Get
            Return m_strAssignedPrinterName
        End Get
    End Property

    ''' <summary>
    ''' Nothing is ignored and keeps the current name. Other values are trimmed, so "  Label1 " is
    ''' stored as "Label1". A blank value clears the assignment but leaves PrintDocument1's printer
    ''' name unchanged; IsPrinterAssigned then returns False.
    ''' </summary>
    Friend Property AssignedPrinter() As String
        Get
            Return m_strAssignedPrinterName
        End Get
        Set(ByVal value As String)

            If Not IsNothing(value) Then
                m_strAssignedPrinterName = value.Trim
                If m_strAssignedPrinterName <> "" Then
                    Try
                        PrintDocument1.PrinterSettings.PrinterName = m_strAssignedPrinterName
                    Catch ex As NullReferenceException
                        ' Mono throws here for a printer it does not list; the name is kept, and
                        ' IsAssignedPrinterValid reports False.
                    End Try
                End If
            End If

        End Set

    End Property

    ''' <summary>
    ''' Copies the names of the printers installed on the machine into a plain array. Returns an
    ''' empty array when there are none.
    ''' </summary>
    Friend Function GetInstalledPrinters() As String()
        Dim theInstalledPrinters As System.Drawing.Printing.PrinterSettings.StringCollection
        theInstalledPrinters = PrinterSettings.InstalledPrinters
        If theInstalledPrinters.Count = 0 Then
            Return New String() {}
        Else
            Dim arrayAvailableNames(theInstalledPrinters.Count - 1) As String
            Dim ctr As Integer
            For ctr = 0 To theInstalledPrinters.Count - 1
                arrayAvailableNames(ctr) = theInstalledPrinters(ctr)
            Next ctr
            Return arrayAvailableNames
        End If
    End Function

End Class
