' Shared helpers for a shipping client: regex checks and extractors for postal codes, ten-digit
' numbers and e-mail text, digit stripping and date formatting, XML entity escaping and character
' stripping, and three HTTP senders. Each sender reads the request text from a ResponseBase's
' RequestBuilder, applies the module-wide Config proxy settings and TimeoutMilliseconds, and loads
' the reply into that object's XMLResponse. The senders do nothing once IsError is set, so a
' caller can run several in sequence and check IsError and TransactionErrorMessage once at the
' end.
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.IO
Imports System.Net
Imports System.Reflection

Module ShippingUtilities

#Region "Regular Expression Patterns"

    ''' <summary>
    ''' Unlike the other patterns this one has no end anchor, so it matches any text that starts
    ''' with five digits: "12345-6789" passes IsValidFiveDigitZip, and ExtractFiveDigitZip returns
    ''' "12345".
    ''' </summary>
    Private Const FiveDigitZipPattern As String = "^(\d{5})(?x)"
    Private Const FourDigitPattern As String = "^(\d{4})(?x)$"
    Private Const ZipPlusFourPattern As String = "^(\d{5})-(\d{4})(?x)$"
    Private Const NineDigitPattern As String = "^(\d{9})(?x)$"
    ''' <summary>
    ''' It has no anchors and is used with IgnoreCase, so it finds an address-shaped run anywhere in
    ''' the text, ending in a dot followed by two to four letters.
    ''' </summary>
    Private Const EmailPattern As String = "[A-Z0-9._%-]+@[A-Z0-9._%-]+\.[A-Z]{2,4}"
    Private Const TenDigitPattern As String = "^(\d{10})(?x)$"

#End Region

#Region "Master Regex Expressions"

    Private MasterRegex As Regex

#End Region

    ''' <summary>
    ''' Proxy settings that all three senders read on every call, so a change takes effect on the
    ''' next request.
    ''' </summary>
    Friend Config As New ConnectionSettings
    ''' <summary>
    ''' Applied as WebRequest.Timeout to every request; 60000 ms is sixty seconds.
    ''' </summary>
    Friend TimeoutMilliseconds As Integer = 60000

    ''' <summary>
    ''' Produces a two-digit month followed by a four-digit year with no separator; for example,
    ''' month 7 gives "07" in front of the year.
    ''' </summary>
    Friend Function FormatMonthYear(ByVal value As DateTime) As String

        If IsNothing(value) Then
            Return ""
        End If

        Return Format(value, "MMyyyy")

    End Function

    ''' <summary>
    ''' Produces year, month and day with no separators, eight characters for four-digit years, so
    ''' the strings sort in date order.
    ''' </summary>
    Friend Function FormatDateCompact(ByVal value As DateTime) As String

        If IsNothing(value) Then
            Return ""
        End If

        Return Format(value, "yyyyMMdd")

    End Function

    ''' <summary>
    ''' Keeps only the characters that Char.IsDigit accepts, in their original order, and returns ""
    ''' for Nothing; for example, "(555) 123-4567" becomes "5551234567", which then passes
    ''' IsValidTenDigit.
    ''' </summary>
    Friend Function ExtractDigits(ByVal value As String) As String

        Dim digits As String = ""
        Dim i As Integer

        If IsNothing(value) Then
            Return digits
        End If

        For i = 0 To value.Length - 1
            If Char.IsDigit(value.Chars(i)) Then
                digits &= value.Chars(i)
            End If
        Next

        Return digits

    End Function

#Region "Validation Functions"

    ''' <summary>
    ''' The Regex calls in this region pass the value straight through, so Nothing raises
    ''' ArgumentNullException; run a Nothing check or ExtractDigits first.
    ''' </summary>
    Friend Function IsValidTenDigit(ByVal value As String) As Boolean
        Return Regex.IsMatch(value, TenDigitPattern)
    End Function

    ''' <summary>
    ''' Returns the first match only, or "" when there is none, because a failed Match converts to
    ''' an empty string.
    ''' </summary>
    Friend Function ExtractEmail(ByVal value As String) As String
        Return Regex.Match(value, EmailPattern, RegexOptions.IgnoreCase).ToString
    End Function

    Friend Function IsValidEmail(ByVal value As String) As Boolean

        If Regex.IsMatch(value, EmailPattern, RegexOptions.IgnoreCase) Then
            Return True
        End If

        Return False

    End Function

    Friend Function ExtractNineDigit(ByVal value As String) As String
        Return Regex.Match(value, NineDigitPattern).ToString
    End Function

    Friend Function IsValidNineDigit(ByVal value As String) As Boolean
        Return Regex.IsMatch(value, NineDigitPattern)
    End Function

    Friend Function ExtractZipPlusFour(ByVal value As String) As String
        Return Regex.Match(value, ZipPlusFourPattern).ToString
    End Function

    Friend Function IsValidZipPlusFour(ByVal value As String) As Boolean
        Return Regex.IsMatch(value, ZipPlusFourPattern)
    End Function

    Friend Function IsValidFiveDigitZip(ByVal value As String) As Boolean
        Return Regex.IsMatch(value, FiveDigitZipPattern)
    End Function

    Friend Function ExtractFiveDigitZip(ByVal value As String) As String
        Return Regex.Match(value, FiveDigitZipPattern).ToString
    End Function

    Friend Function ExtractFourDigit(ByVal value As String) As String
        Return Regex.Match(value, FourDigitPattern).ToString
    End Function

    Friend Function IsValidFourDigit(ByVal value As String) As Boolean
        Return Regex.IsMatch(value, FourDigitPattern)
    End Function

#End Region

#Region "Networking Functions"

    ''' <summary>
    ''' Sends a GET whose full URL is the RequestBuilder text. It is skipped when the transaction
    ''' has already failed, so a chain of calls stops at the first error.
    ''' </summary>
    Friend Sub SendUspsRequest(ByVal transaction As ResponseBase)

        If transaction.IsError Then Exit Sub

        Try
            ' The whole request, including any query string, is the RequestBuilder text, so that
            ' text must already be a complete, escaped URL.
            Dim request As WebRequest = WebRequest.Create(transaction.RequestBuilder.ToString)
            request.Timeout = TimeoutMilliseconds

            If Config.ProxyEnabled Then
                Dim credentials As NetworkCredential
                ' An empty ProxyDomain selects the two-argument credential, and a ProxyPort of 0
                ' below means the address is used without an explicit port.
                If Config.ProxyDomain <> "" Then
                    credentials = New NetworkCredential(Config.ProxyID, Config.ProxyPassword, Config.ProxyDomain)
                Else
                    credentials = New NetworkCredential(Config.ProxyID, Config.ProxyPassword)
                End If

                Dim proxy As WebProxy
                If Config.ProxyPort <> 0 Then
                    proxy = New WebProxy(Config.ProxyAddress, Config.ProxyPort)
                Else
                    proxy = New WebProxy(Config.ProxyAddress)
                End If
                proxy.Credentials = credentials
                request.Proxy = proxy
            End If

            Dim reader As StreamReader = New StreamReader(request.GetResponse.GetResponseStream())

            ' The reply body must be well-formed XML; if LoadXml throws here, the error goes to
            ' the same catch as a network failure.
            transaction.XMLResponse.LoadXml(reader.ReadToEnd())

            reader.Close()
        Catch ex As Exception
            ' Any failure, from URL creation to XML parsing, ends here: the transaction is flagged
            ' and given a fixed message, and its XMLResponse is replaced with an empty document so
            ' later readers find no partial reply.
            transaction.IsError = True
            transaction.TransactionErrorMessage = "ERROR COMMUNICATING WITH USPS"
            transaction.XMLResponse = New XmlDocument()
        End Try

    End Sub

    Friend Sub PostUpsRequest(ByVal transaction As ResponseBase, ByVal url As String)

        ' Follows the same skip-on-error rule as SendUspsRequest; the body is posted to url as
        ' form data.
        If transaction.IsError Then Exit Sub

        Try
            Dim request As WebRequest = WebRequest.Create(url)
            request.Timeout = TimeoutMilliseconds
            request.Method = "POST"
            ' ContentLength must be set before GetRequestStream and must equal the bytes written;
            ' StreamWriter writes UTF-8 by default, so counting UTF-8 bytes keeps the two equal,
            ' e.g. "é" counts as two.
            request.ContentLength = System.Text.Encoding.UTF8.GetByteCount(transaction.RequestBuilder.ToString)
            request.ContentType = "application/x-www-form-urlencoded"

            If Config.ProxyEnabled Then
                Dim credentials As NetworkCredential
                If Config.ProxyDomain <> "" Then
                    credentials = New NetworkCredential(Config.ProxyID, Config.ProxyPassword, Config.ProxyDomain)
                Else
                    credentials = New NetworkCredential(Config.ProxyID, Config.ProxyPassword)
                End If

                Dim proxy As WebProxy
                If Config.ProxyPort <> 0 Then
                    proxy = New WebProxy(Config.ProxyAddress, Config.ProxyPort)
                Else
                    proxy = New WebProxy(Config.ProxyAddress)
                End If
                proxy.Credentials = credentials
                request.Proxy = proxy
            End If

            Dim writer As New StreamWriter(request.GetRequestStream())

            writer.Write(transaction.RequestBuilder.ToString)
            ' Closing the writer flushes and ends the body, which must be complete before
            ' GetResponse below is called.
            writer.Close()

            Dim reader As StreamReader = New StreamReader(request.GetResponse.GetResponseStream())

            transaction.XMLResponse.LoadXml(reader.ReadToEnd())
            reader.Close()

        Catch ex As Exception

            transaction.IsError = True
            transaction.TransactionErrorMessage = "ERROR COMMUNICATING WITH UPS"
            transaction.XMLResponse = New XmlDocument()

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as PostUpsRequest; only the error message differs.
    ''' </summary>
    Friend Sub PostDhlRequest(ByVal transaction As ResponseBase, ByVal url As String)

        If transaction.IsError Then Exit Sub

        Try
            Dim request As WebRequest = WebRequest.Create(url)
            request.Timeout = TimeoutMilliseconds
            request.Method = "POST"
            request.ContentLength = System.Text.Encoding.UTF8.GetByteCount(transaction.RequestBuilder.ToString)
            request.ContentType = "application/x-www-form-urlencoded"

            If Config.ProxyEnabled Then
                Dim credentials As NetworkCredential
                If Config.ProxyDomain <> "" Then
                    credentials = New NetworkCredential(Config.ProxyID, Config.ProxyPassword, Config.ProxyDomain)
                Else
                    credentials = New NetworkCredential(Config.ProxyID, Config.ProxyPassword)
                End If

                Dim proxy As WebProxy
                If Config.ProxyPort <> 0 Then
                    proxy = New WebProxy(Config.ProxyAddress, Config.ProxyPort)
                Else
                    proxy = New WebProxy(Config.ProxyAddress)
                End If
                proxy.Credentials = credentials
                request.Proxy = proxy
            End If

            Dim writer As New StreamWriter(request.GetRequestStream())

            writer.Write(transaction.RequestBuilder.ToString)
            writer.Close()

            Dim reader As StreamReader = New StreamReader(request.GetResponse.GetResponseStream())

            transaction.XMLResponse.LoadXml(reader.ReadToEnd())
            reader.Close()

        Catch ex As Exception

            transaction.IsError = True
            transaction.TransactionErrorMessage = "ERROR COMMUNICATING WITH DHL"
            transaction.XMLResponse = New XmlDocument()

        End Try

    End Sub

#End Region

#Region "Application Information Services"

    Friend Function GetAssemblyVersion() As String

        ' Reads the file version resource of the executing assembly and joins the product major
        ' and minor parts with a dot; the build and revision parts are dropped.
        Return System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductMinorPart

    End Function

#End Region

#Region "Character Conversion Subroutines"

    ''' <summary>
    ''' Reverses EscapeXmlEntities for the five named entities only; numeric references such as
    ''' "&amp;#60;" are left unchanged, and Nothing returns "".
    ''' </summary>
    Friend Function DecodeXmlEntities(ByVal value As String) As String
        ' converte xml formatted file to true text

        If IsNothing(value) Then
            Return ""
        End If

        value = value.Replace("&lt;", "<")
        value = value.Replace("&gt;", ">")
        value = value.Replace("&apos;", "'")
        value = value.Replace("&quot;", """")
        ' Decoded last, so an escaped entity such as "&amp;lt;" becomes the text "&lt;".
        value = value.Replace("&amp;", "&")

        Return value

    End Function

    ''' <summary>
    ''' Changes the caller's variable in place: "&amp;" becomes a space so adjacent words stay
    ''' apart, and angle brackets are removed, so "A&amp;B &lt;X&gt;" becomes "A B X". A Nothing
    ''' value is left as Nothing.
    ''' </summary>
    Friend Sub SanitizeInput(ByRef value As String)
        ' remove unwated characters for UPS transaction

        If IsNothing(value) Then Exit Sub

        value = value.Replace("&", " ")
        value = value.Replace("<", "")
        value = value.Replace(">", "")

    End Sub

    ''' <summary>
    ''' Applies exactly the same replacements as SanitizeInput.
    ''' </summary>
    Friend Sub SanitizeFieldText(ByRef value As String)
        ' convert addresses to DHL format

        If IsNothing(value) Then Exit Sub

        value = value.Replace("&", " ")
        value = value.Replace("<", "")
        value = value.Replace(">", "")

    End Sub


    Friend Sub EscapeXmlEntities(ByRef value As String)
        ' support for reserved XML characters

        If IsNothing(value) Then Exit Sub

        ' "&" must be replaced first; if it were done later it would re-escape the ampersands of
        ' the entities just added, turning "<" into "&amp;lt;" instead of "&lt;".
        value = value.Replace("&", "&amp;")
        value = value.Replace("<", "&lt;")
        value = value.Replace(">", "&gt;")
        value = value.Replace("'", "&apos;")
        value = value.Replace("""", "&quot;")

    End Sub

#End Region

End Module
