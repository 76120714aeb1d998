''' <summary>
''' Converts parsed UPS shipment, ship-confirm and void responses into ADO.NET DataTables,
''' normalizes user-entered codes through four shared alias Hashtables, and maps ServiceTypes values
''' to two-character service codes according to the shipment's origin. Each table is built in two
''' steps: a private Create function defines a fixed schema of read-only columns, then a public
''' function fills it with one row per array element or a single row for a header or status. The
''' Resolve functions need their Hashtable assigned and filled first; while a field is still
''' Nothing, indexing it throws NullReferenceException. Service-code lookups return "" for any type
''' the chosen origin does not offer.
''' </summary>
Module UpsShippingHelpers

#Region "Public Dictionaries"

    ''' <summary>
    ''' These lookup tables are keyed by trimmed, upper-cased input, so keys must be stored that way
    ''' or no lookup will hit; they must be assigned and filled before any Resolve function runs.
    ''' </summary>
    Friend USStateAliases As Hashtable
    Friend CountryAliases As Hashtable
    Friend ReferenceCodeAliases As Hashtable
    Friend CanadaProvinceAliases As Hashtable

#End Region

#Region "Table Structures"

    ''' <summary>
    ''' Columns are created read-only, which ADO.NET enforces once a row is in a table: values must
    ''' be set on the detached row between NewRow and Rows.Add, as every Build function here does,
    ''' and later edits throw ReadOnlyException.
    ''' </summary>
    Private Function CreateColumn(ByVal columnName As String, ByVal typeName As String) As DataColumn

        Dim column As New DataColumn

        ' The names passed are core library types such as "System.Decimal", which Type.GetType
        ' resolves without an assembly qualifier.
        column.DataType = System.Type.GetType(typeName)
        column.ColumnName = columnName
        column.ReadOnly = True
        ' Uniqueness is off and nulls are allowed, so values repeated across rows, such as the
        ' same status code, and DBNull fields are both accepted.
        column.Unique = False
        column.AllowDBNull = True

        Return column

    End Function

    ''' <summary>
    ''' Schema for void results: three string columns, with one row per voided package.
    ''' </summary>
    Private Function CreateVoidTable() As DataTable
        ' standard void package result table strucuture
        Dim table As New DataTable("UPS Shipping - Void Data")

        ' These column names must match the keys used in BuildVoidTable exactly, because rows are
        ' filled by name.
        table.Columns.Add(CreateColumn("StatusCode", "System.String"))
        table.Columns.Add(CreateColumn("StatusDescription", "System.String"))
        table.Columns.Add(CreateColumn("TrackingNumber", "System.String"))

        Return table

    End Function

    ''' <summary>
    ''' Shared by the void, shipment and ship-confirm status functions, so all three status tables
    ''' have identical columns.
    ''' </summary>
    Private Function CreateTransactionStatusTable() As DataTable
        ' standard shipping transaction response struture
        Dim table As New DataTable("UPS Shipping - Transaction Status Data")

        ' TransactionSuccessful is Boolean, the only column in the status schema that is not a
        ' string.
        table.Columns.Add(CreateColumn("TransactionErrorCode", "System.String"))
        table.Columns.Add(CreateColumn("TransactionErrorMessage", "System.String"))
        table.Columns.Add(CreateColumn("TransactionSuccessful", "System.Boolean"))

        Return table

    End Function

    ''' <summary>
    ''' Header-level schema in which each Decimal amount sits beside a currency-code column with the
    ''' same prefix.
    ''' </summary>
    Private Function CreateShipmentResponseTable() As DataTable
        ' standard shipment response header structure
        Dim table As New DataTable("UPS Shipping - Shipment Response Data")

        ' BillingWeight is paired with a separate unit column; no unit conversion happens here.
        table.Columns.Add(CreateColumn("BillingWeight", "System.Decimal"))
        table.Columns.Add(CreateColumn("BillingWeightUnitOfMeasure", "System.String"))
        table.Columns.Add(CreateColumn("NegotiatedRatesShipmentCharge", "System.Decimal"))
        table.Columns.Add(CreateColumn("NegotiatedRatesShipmentChargeCurrencyCode", "System.String"))
        table.Columns.Add(CreateColumn("PickupRequestNumber", "System.String"))
        table.Columns.Add(CreateColumn("ServiceOptionCharge", "System.Decimal"))
        table.Columns.Add(CreateColumn("ServiceOptionChargeCurrencyCode", "System.String"))
        table.Columns.Add(CreateColumn("ShipmentIdentificationNumber", "System.String"))
        table.Columns.Add(CreateColumn("TotalShipmentCharge", "System.Decimal"))
        table.Columns.Add(CreateColumn("TotalShipmentChargeCurrencyCode", "System.String"))
        table.Columns.Add(CreateColumn("TransportationCharge", "System.Decimal"))
        table.Columns.Add(CreateColumn("TransportationChargeCurrencyCode", "System.String"))

        Return table

    End Function

    ''' <summary>
    ''' Per-package schema, filled with one row per PackageResult by BuildPackageResultTable.
    ''' </summary>
    Private Function CreatePackageResultTable() As DataTable
        ' standard package result table strucuture
        Dim table As New DataTable("UPS Shipping - Package Result Data")

        table.Columns.Add(CreateColumn("LabelFormat", "System.String"))
        table.Columns.Add(CreateColumn("LabelFormatDescription", "System.String"))
        table.Columns.Add(CreateColumn("ServiceOptionCharge", "System.Decimal"))
        table.Columns.Add(CreateColumn("ServiceOptionChargeCurrencyCode", "System.String"))
        table.Columns.Add(CreateColumn("TrackingNumber", "System.String"))

        Return table

    End Function

    ''' <summary>
    ''' Same columns as the shipment response schema except PickupRequestNumber, which is absent
    ''' here.
    ''' </summary>
    Private Function CreateShipConfirmResponseTable() As DataTable
        ' standard ship confirm response header struture
        Dim table As New DataTable("UPS Shipping - Ship Confirmation Response Data")

        table.Columns.Add(CreateColumn("BillingWeight", "System.Decimal"))
        table.Columns.Add(CreateColumn("BillingWeightUnitOfMeasure", "System.String"))
        table.Columns.Add(CreateColumn("NegotiatedRatesShipmentCharge", "System.Decimal"))
        table.Columns.Add(CreateColumn("NegotiatedRatesShipmentChargeCurrencyCode", "System.String"))
        table.Columns.Add(CreateColumn("ServiceOptionCharge", "System.Decimal"))
        table.Columns.Add(CreateColumn("ServiceOptionChargeCurrencyCode", "System.String"))
        table.Columns.Add(CreateColumn("ShipmentIdentificationNumber", "System.String"))
        table.Columns.Add(CreateColumn("TotalShipmentCharge", "System.Decimal"))
        table.Columns.Add(CreateColumn("TotalShipmentChargeCurrencyCode", "System.String"))
        table.Columns.Add(CreateColumn("TransportationCharge", "System.Decimal"))
        table.Columns.Add(CreateColumn("TransportationChargeCurrencyCode", "System.String"))

        Return table

    End Function

#End Region

#Region "Populate Tables"

    ''' <summary>
    ''' Adds one row per array element, in array order; an empty array yields a table with columns
    ''' but no rows, and a Nothing array throws when Length is read.
    ''' </summary>
    Friend Function BuildVoidTable(ByVal results As VoidPackageResult()) As DataTable

        Dim table As DataTable = CreateVoidTable()
        Dim result As VoidPackageResult
        Dim row As DataRow
        Dim i As Integer

        ' Row values come from the element at the same index, and a Nothing element would throw
        ' when its fields are read.
        For i = 0 To results.Length - 1

            row = table.NewRow()

            result = results(i)

            row("StatusCode") = result.StatusCode
            row("StatusDescription") = result.StatusDescription
            row("TrackingNumber") = result.TrackingNumber

            table.Rows.Add(row)

        Next

        Return table

    End Function

    ''' <summary>
    ''' Every status table holds exactly one row, copied from the response.
    ''' </summary>
    Friend Function VoidTransactionStatusTable(ByVal response As VoidResponse) As DataTable

        Dim table As DataTable = CreateTransactionStatusTable()
        Dim row As DataRow

        row = table.NewRow()

        row("TransactionErrorCode") = response.TransactionErrorCode
        row("TransactionErrorMessage") = response.TransactionErrorMessage
        row("TransactionSuccessful") = response.TransactionSuccessful
        table.Rows.Add(row)

        Return table

    End Function

    Friend Function ShipmentTransactionStatusTable(ByVal response As ShipmentResponse) As DataTable

        Dim table As DataTable = CreateTransactionStatusTable()
        Dim row As DataRow

        row = table.NewRow()

        row("TransactionErrorCode") = response.TransactionErrorCode
        row("TransactionErrorMessage") = response.TransactionErrorMessage
        row("TransactionSuccessful") = response.TransactionSuccessful
        table.Rows.Add(row)

        Return table

    End Function

    ''' <summary>
    ''' Always a single row; values assigned to the Decimal columns must be convertible to Decimal,
    ''' or the row assignment throws.
    ''' </summary>
    Friend Function BuildShipmentResponseTable(ByVal response As ShipmentResponse) As DataTable

        Dim table As DataTable = CreateShipmentResponseTable()
        Dim row As DataRow

        row = table.NewRow()

        row("BillingWeight") = response.BillingWeight
        row("BillingWeightUnitOfMeasure") = response.BillingWeightUnitOfMeasure
        row("NegotiatedRatesShipmentCharge") = response.NegotiatedRatesShipmentCharge
        row("NegotiatedRatesShipmentChargeCurrencyCode") = response.NegotiatedRatesShipmentChargeCurrencyCode
        row("PickupRequestNumber") = response.PickupRequestNumber
        row("ServiceOptionCharge") = response.ServiceOptionCharge
        row("ServiceOptionChargeCurrencyCode") = response.ServiceOptionChargeCurrencyCode
        row("ShipmentIdentificationNumber") = response.ShipmentIdentificationNumber
        row("TotalShipmentCharge") = response.TotalShipmentCharge
        row("TotalShipmentChargeCurrencyCode") = response.TotalShipmentChargeCurrencyCode
        row("TransportationCharge") = response.TransportationCharge
        row("TransportationChargeCurrencyCode") = response.TransportationChargeCurrencyCode
        table.Rows.Add(row)

        Return table

    End Function

    ''' <summary>
    ''' Same one-row-per-element pattern as BuildVoidTable, keeping the package order.
    ''' </summary>
    Friend Function BuildPackageResultTable(ByVal results As PackageResult()) As DataTable

        Dim table As DataTable = CreatePackageResultTable()
        Dim result As PackageResult
        Dim row As DataRow
        Dim i As Integer

        For i = 0 To results.Length - 1

            row = table.NewRow()

            result = results(i)

            row("LabelFormat") = result.LabelFormat
            row("LabelFormatDescription") = result.LabelFormatDescription
            row("ServiceOptionCharge") = result.ServiceOptionCharge
            row("ServiceOptionChargeCurrencyCode") = result.ServiceOptionChargeCurrencyCode
            row("TrackingNumber") = result.TrackingNumber

            table.Rows.Add(row)

        Next

        Return table

    End Function

    ''' <summary>
    ''' Identical to the other status builders, but reads a ShipConfirmResponse.
    ''' </summary>
    Friend Function ShipConfirmTransactionStatusTable(ByVal response As ShipConfirmResponse) As DataTable

        Dim table As DataTable = CreateTransactionStatusTable()
        Dim row As DataRow

        row = table.NewRow()

        row("TransactionErrorCode") = response.TransactionErrorCode
        row("TransactionErrorMessage") = response.TransactionErrorMessage
        row("TransactionSuccessful") = response.TransactionSuccessful
        table.Rows.Add(row)

        Return table

    End Function

    ''' <summary>
    ''' Single header row; unlike the shipment table, there is no pickup request number to copy.
    ''' </summary>
    Friend Function BuildShipConfirmResponseTable(ByVal response As ShipConfirmResponse) As DataTable

        Dim table As DataTable = CreateShipConfirmResponseTable()
        Dim row As DataRow

        row = table.NewRow()

        row("BillingWeight") = response.BillingWeight
        row("BillingWeightUnitOfMeasure") = response.BillingWeightUnitOfMeasure
        row("NegotiatedRatesShipmentCharge") = response.NegotiatedRatesShipmentCharge
        row("NegotiatedRatesShipmentChargeCurrencyCode") = response.NegotiatedRatesShipmentChargeCurrencyCode
        row("ServiceOptionCharge") = response.ServiceOptionCharge
        row("ServiceOptionChargeCurrencyCode") = response.ServiceOptionChargeCurrencyCode
        row("ShipmentIdentificationNumber") = response.ShipmentIdentificationNumber
        row("TotalShipmentCharge") = response.TotalShipmentCharge
        row("TotalShipmentChargeCurrencyCode") = response.TotalShipmentChargeCurrencyCode
        row("TransportationCharge") = response.TransportationCharge
        row("TransportationChargeCurrencyCode") = response.TransportationChargeCurrencyCode
        table.Rows.Add(row)

        Return table

    End Function

#End Region

#Region "UPS Data Element Translation"

    ''' <summary>
    ''' Nothing returns ""; otherwise the value is trimmed and upper-cased before the lookup, and
    ''' that normalized form is returned when no non-empty alias exists.
    ''' </summary>
    Friend Function ResolveCanadaProvinceAlias(ByVal value As String) As String

        If IsNothing(value) Then
            Return ""
        End If

        value = value.Trim()
        value = value.ToUpper()

        Dim result As String

        ' The Hashtable indexer returns Nothing for a missing key, and CStr(Nothing) compares
        ' equal to "" in VB, so the test below sends unknown keys and empty mappings back as the
        ' normalized input; for example, " qc " with no "QC" entry returns "QC".
        result = CStr(CanadaProvinceAliases(value))

        If result = "" Then
            Return value
        End If

        Return result

    End Function

    ''' <summary>
    ''' Same rules as ResolveCanadaProvinceAlias, applied to ReferenceCodeAliases.
    ''' </summary>
    Friend Function ResolveReferenceCodeAlias(ByVal value As String) As String

        If IsNothing(value) Then
            Return ""
        End If

        value = value.Trim()
        value = value.ToUpper()

        Dim result As String

        ' A reference code with no entry, or one mapped to "", is returned in its normalized form
        ' rather than as "".
        result = CStr(ReferenceCodeAliases(value))

        If result = "" Then
            Return value
        End If

        Return result

    End Function

    ''' <summary>
    ''' Same rules as ResolveCanadaProvinceAlias, applied to CountryAliases.
    ''' </summary>
    Friend Function ResolveCountryAlias(ByVal value As String) As String

        If IsNothing(value) Then
            Return ""
        End If

        value = value.Trim()
        value = value.ToUpper()

        Dim result As String

        ' A code missing from CountryAliases passes through normalized; for example, " us "
        ' returns "US" when there is no "US" entry.
        result = CStr(CountryAliases(value))

        If result = "" Then
            Return value
        End If

        Return result

    End Function

    ''' <summary>
    ''' Same rules as ResolveCanadaProvinceAlias, applied to USStateAliases.
    ''' </summary>
    Friend Function ResolveUSStateAlias(ByVal value As String) As String

        If IsNothing(value) Then
            Return ""
        End If

        value = value.Trim()
        value = value.ToUpper()

        Dim result As String

        ' Text that is not a key is returned upper-cased rather than rejected, so callers cannot
        ' tell an unknown state from a valid one by the result alone.
        result = CStr(USStateAliases(value))

        If result = "" Then
            Return value
        End If

        Return result

    End Function

#End Region

#Region "Service Code Conversions"

    ''' <summary>
    ''' Only the four worldwide services map; any other ServiceTypes value, including plain Express,
    ''' returns "". For example, WorldWideExpedited gives "08".
    ''' </summary>
    Friend Function GetWorldWideServiceCode(ByVal serviceType As ShippingTransaction.ServiceTypes) As String

        ' Starts as "", so an unmatched type returns an empty code; every table below follows the
        ' same rule.
        Dim code As String = ""

        Select Case serviceType
            Case ShippingTransaction.ServiceTypes.WorldWideExpress : code = "07"
            Case ShippingTransaction.ServiceTypes.WorldWideExpedited : code = "08"
            Case ShippingTransaction.ServiceTypes.WorldWideExpressPlus : code = "54"
            Case ShippingTransaction.ServiceTypes.Saver : code = "65"
        End Select

        Return code

    End Function

    ''' <summary>
    ''' Express maps to "07" here but to "01" in GetCanadaOriginServiceCode. Use the table that
    ''' matches the shipment's origin.
    ''' </summary>
    Friend Function GetMexicoOriginServiceCode(ByVal serviceType As ShippingTransaction.ServiceTypes) As String

        Dim code As String = ""

        Select Case serviceType
            Case ShippingTransaction.ServiceTypes.Express : code = "07"
            Case ShippingTransaction.ServiceTypes.Expedited : code = "08"
            Case ShippingTransaction.ServiceTypes.ExpressPlus : code = "54"
            Case ShippingTransaction.ServiceTypes.Saver : code = "65"
        End Select

        Return code

    End Function

    ''' <summary>
    ''' Covers the domestic air and ground services plus the worldwide ones; Standard and the
    ''' non-worldwide Express family are absent and return "".
    ''' </summary>
    Friend Function GetPuertoRicoOriginServiceCode(ByVal serviceType As ShippingTransaction.ServiceTypes) As String

        Dim code As String = ""

        Select Case serviceType
            Case ShippingTransaction.ServiceTypes.NextDayAir : code = "01"
            Case ShippingTransaction.ServiceTypes.SecondDayAir : code = "02"
            Case ShippingTransaction.ServiceTypes.Ground : code = "03"
            Case ShippingTransaction.ServiceTypes.WorldWideExpress : code = "07"
            Case ShippingTransaction.ServiceTypes.WorldWideExpedited : code = "08"
            Case ShippingTransaction.ServiceTypes.NextDayAirEAM : code = "14"
            Case ShippingTransaction.ServiceTypes.WorldWideExpressPlus : code = "54"
            Case ShippingTransaction.ServiceTypes.Saver : code = "65"
        End Select

        Return code

    End Function

    ''' <summary>
    ''' countryCode is compared exactly, so the Today services get their codes 82 to 86 only for
    ''' "PL" in upper case with no spaces; "pl" or any other country returns "" for them, while the
    ''' other five services map regardless of country.
    ''' </summary>
    Friend Function GetEuropeanUnionOriginServiceCode(ByVal serviceType As ShippingTransaction.ServiceTypes, ByVal countryCode As String) As String

        Dim code As String = ""

        Select Case serviceType
            Case ShippingTransaction.ServiceTypes.Express : code = "07"
            Case ShippingTransaction.ServiceTypes.Expedited : code = "08"
            Case ShippingTransaction.ServiceTypes.Standard : code = "11"
            Case ShippingTransaction.ServiceTypes.WorldWideExpressPlus : code = "54"
            Case ShippingTransaction.ServiceTypes.Saver : code = "65"
            Case ShippingTransaction.ServiceTypes.TodayStandard
                If countryCode = "PL" Then code = "82"
            Case ShippingTransaction.ServiceTypes.TodayDedicated
                If countryCode = "PL" Then code = "83"
            Case ShippingTransaction.ServiceTypes.TodayInterCity
                If countryCode = "PL" Then code = "84"
            Case ShippingTransaction.ServiceTypes.TodayExpress
                If countryCode = "PL" Then code = "85"
            Case ShippingTransaction.ServiceTypes.TodayExpressSaver
                If countryCode = "PL" Then code = "86"
        End Select

        Return code

    End Function

    ''' <summary>
    ''' Express and Expedited map to "01" and "02" here, unlike the "07" and "08" they get in the
    ''' Mexico and European Union tables.
    ''' </summary>
    Friend Function GetCanadaOriginServiceCode(ByVal serviceType As ShippingTransaction.ServiceTypes) As String
        ' translate service constant to 2 character service code

        Dim code As String = ""

        Select Case serviceType
            Case ShippingTransaction.ServiceTypes.Express : code = "01"
            Case ShippingTransaction.ServiceTypes.Expedited : code = "02"
            ' The worldwide codes 07 and 08 match the US table, so among these only the
            ' non-worldwide Express pair differs by origin.
            Case ShippingTransaction.ServiceTypes.WorldWideExpress : code = "07"
            Case ShippingTransaction.ServiceTypes.WorldWideExpedited : code = "08"
            Case ShippingTransaction.ServiceTypes.Standard : code = "11"
            Case ShippingTransaction.ServiceTypes.ThreeDaySelect : code = "12"
            Case ShippingTransaction.ServiceTypes.Saver : code = "65"
            ' ExpressEAM receives "14", the code that the US and Puerto Rico tables give to
            ' NextDayAirEAM.
            Case ShippingTransaction.ServiceTypes.ExpressEAM : code = "14"
            Case ShippingTransaction.ServiceTypes.WorldWideExpressPlus : code = "54"
        End Select

        Return code

    End Function

    ''' <summary>
    ''' Superset of GetPuertoRicoOriginServiceCode, adding Standard, ThreeDaySelect, NextDayAirSaver and
    ''' SecondDayAirAM.
    ''' </summary>
    Friend Function GetUSOriginServiceCode(ByVal serviceType As ShippingTransaction.ServiceTypes) As String

        Dim code As String = ""

        ' Wherever both tables define a service, the codes here match
        ' GetPuertoRicoOriginServiceCode; for example, Ground is "03" from either origin.
        Select Case serviceType
            Case ShippingTransaction.ServiceTypes.NextDayAir : code = "01"
            Case ShippingTransaction.ServiceTypes.SecondDayAir : code = "02"
            Case ShippingTransaction.ServiceTypes.Ground : code = "03"
            Case ShippingTransaction.ServiceTypes.WorldWideExpress : code = "07"
            Case ShippingTransaction.ServiceTypes.WorldWideExpedited : code = "08"
            Case ShippingTransaction.ServiceTypes.Standard : code = "11"
            Case ShippingTransaction.ServiceTypes.ThreeDaySelect : code = "12"
            Case ShippingTransaction.ServiceTypes.NextDayAirSaver : code = "13"
            Case ShippingTransaction.ServiceTypes.NextDayAirEAM : code = "14"
            Case ShippingTransaction.ServiceTypes.WorldWideExpressPlus : code = "54"
            Case ShippingTransaction.ServiceTypes.SecondDayAirAM : code = "59"
            Case ShippingTransaction.ServiceTypes.Saver : code = "65"
        End Select

        Return code

    End Function

#End Region

    ''' <summary>
    ''' Exact, case-sensitive match against 26 two-letter codes; lower-case or padded input such as
    ''' "gb" or " FR" returns False, so trim and upper-case the value first.
    ''' </summary>
    Friend Function IsEuropeanUnionCountry(ByVal countryCode As String) As Boolean
        ' talk about overkill!!

        Dim isMember As Boolean = False

        ' Membership is defined by this case list alone, so adding or removing a country means
        ' editing these labels.
        Select Case countryCode
            Case "AT", "BE", "CY", "CZ", "DK", "EE", "FI", "FR", "DE", "GR" _
            , "HU", "IE", "IT", "LV", "LT", "LU", "MT", "MC", "NL", "PL", _
            "PT", "SK", "SI", "ES", "SE", "GB"

                isMember = True

        End Select

        Return isMember

    End Function

End Module
