''' <summary>
''' Class containing code used to interact with the UPS web service
''' </summary>
Public Class UPSShippingService


    ''' <summary>
    ''' Enum values are explicit numbers. The default of an unset field is 0, which is EPL here,
    ''' LBS for weight and USD for currency.
    ''' </summary>
    Public Enum LabelFormats As Integer
        EPL = 0
        GIF = 1
        SPL = 2
    End Enum
    Public Enum WeightUnitOfMeasure As Integer
        LBS = 0
        KGS = 1
    End Enum
    ''' <summary>
    ''' Members are not in alphabetical order, and each has a fixed number. Reordering members
    ''' keeps their values, and any new member needs a number not already used.
    ''' </summary>
    Public Enum CurrencyCodes As Integer
        USD = 0
        DIN = 1
        ADP = 2
        AUD = 3
        ATS = 4
        PTE = 5
        BHD = 6
        BEF = 7
        XOF = 8
        BAD = 9
        BWP = 10
        BND = 11
        BIF = 12
        RIE = 13
        XAF = 14
        CAD = 15
        PES = 16
        CVE = 17
        DOL = 18
        GBP = 19
        NZD = 20
        HRK = 21
        CYP = 22
        CSK = 23
        ZRN = 24
        DKK = 25
        DJF = 26
        EGP = 27
        ETB = 28
        FJD = 29
        FIM = 30
        FRF = 31
        XPF = 32
        GMD = 33
        DEM = 34
        GIP = 35
        GRD = 36
        GNF = 37
        NLG = 38
        HKD = 39
        HUF = 40
        ISK = 41
        INR = 42
        IRR = 43
        ITL = 44
        JPY = 45
        JOD = 46
        KWD = 47
        LSL = 48
        LRD = 49
        CHF = 50
        LUF = 51
        MOP = 52
        MGF = 53
        MWK = 54
        MYR = 55
        MVR = 56
        MTL = 57
        MXP = 58
        MAD = 59
        MZM = 60
        ZAR = 61
        NGN = 62
        KPW = 63
        UKL = 64
        NOK = 65
        OMR = 66
        PGK = 67
        QAR = 68
        IEP = 69
        YER = 70
        RWF = 71
        SAR = 72
        YUN = 73
        SCR = 74
        SLL = 75
        SGD = 76
        SBD = 77
        ESP = 78
        SDP = 79
        SZL = 80
        SEK = 81
        SYP = 82
        XWD = 83
        XZS = 84
        XHB = 85
        XOP = 86
        UGS = 87
        AED = 88
        VUV = 89
        IXL = 90
        WSX = 91
        ZMK = 92
        EUR = 93
    End Enum
    ''' <summary>
    ''' Processor, credentials and licence checker are created per instance. The lookup tables,
    ''' timeout and proxy settings are shared across instances.
    ''' </summary>
    Private p_ShipmentProcessor As UpsShipmentProcessor
    Private p_Credentials As UPSLicenseCredentials
    Private p_Key As LicenseChecker
    Private p_Version As String
    Private Const p_RegistryBaseString As String = "SOFTWARE\UPSShippingTool\Settings"
    Private Const p_Key_Original As String = "YOUR_LICENSE_KEY_SALT"
    ''' <summary>
    ''' Each instance gets its own licence checker, so the unlock state is read through this
    ''' instance's p_Key. The same p_Key is passed to every service and print call.
    ''' </summary>
    Public Sub New()
        p_ShipmentProcessor = New UpsShipmentProcessor()
        p_Credentials = New UPSLicenseCredentials()
        p_Key = New LicenseChecker("YOUR_LICENSE_KEY_SALT", "SOFTWARE\UPSShippingTool\Settings")
        p_Version = ShippingUtilities.GetAssemblyVersion()
        ' The label printer must exist before any printer property is read. It is created
        ' here, although the field is declared at the end of the class.
        p_LabelPrinter = New LabelPrinter()
    End Sub
    ''' <summary>
    ''' The shared constructor runs once, before the first use of the class. Each table must be
    ''' created before its initializer runs, because the initializers call Add on the shared
    ''' field. Add throws on a duplicate key, so a repeated name in any initializer makes the
    ''' type initializer fail, and every later use of the class throws a
    ''' TypeInitializationException.
    ''' </summary>
    Shared Sub New()
        s_referenceCodesHash = Hashtable.Synchronized(New Hashtable())
        p_Initialize_ReferenceCodes()
        ' Each table is handed to the helper alias of the same name. The province check and
        ' province lists read CanadaProvinceAliases, so they see the same table as
        ' s_canadaProvincesHash.
        UpsShippingHelpers.ReferenceCodeAliases = s_referenceCodesHash

        s_usStatesHash = Hashtable.Synchronized(New Hashtable())
        p_Initialize_USStates()
        UpsShippingHelpers.USStateAliases = s_usStatesHash

        s_countriesHash = Hashtable.Synchronized(New Hashtable())
        p_Initialize_Countries()
        UpsShippingHelpers.CountryAliases = s_countriesHash

        s_canadaProvincesHash = Hashtable.Synchronized(New Hashtable())
        p_Initialize_CanadaProvinces()
        UpsShippingHelpers.CanadaProvinceAliases = s_canadaProvincesHash

    End Sub
    ''' <summary>
    ''' True if the name of province or its associated 2 character abbreviation is supported by this 
    ''' service's hash table that stores Canada provinces
    ''' </summary>
    ''' <param name="ProvinceNameOrAbbreviation"></param>
    ''' <returns></returns>
    ''' <remarks>Handles both lowercase and uppercase 
    ''' Does not care about leading or trailing whitespace
    ''' Handles EMPTY STRINGS with aplomb</remarks>
    Public Function IsCanadaProvinceValid(ByVal ProvinceNameOrAbbreviation As String) As Boolean
        Dim ProvinceIsSupported As Boolean
        ProvinceIsSupported = False

        'Handles Nothing
        If IsNothing(ProvinceNameOrAbbreviation) Then
            'Do nothing else
        Else
            ' Keys and values are stored uppercase, so the input is trimmed and uppercased
            ' before lookup. Nothing and "" both return False. An abbreviation match uses
            ' ContainsValue, which walks the whole table.
            ProvinceNameOrAbbreviation = ProvinceNameOrAbbreviation.Trim().ToUpper()
            If UpsShippingHelpers.CanadaProvinceAliases.ContainsKey(ProvinceNameOrAbbreviation) Then
                ProvinceIsSupported = True
            ElseIf UpsShippingHelpers.CanadaProvinceAliases.ContainsValue(ProvinceNameOrAbbreviation) Then
                ProvinceIsSupported = True
            End If
        End If

        Return ProvinceIsSupported
    End Function
    ''' <summary>
    ''' Returns string array containing list of canada provinces (english names) sorted alphabetically
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetListOfCanadaProvinceNames() As String()
        Dim ListOfAvailableProvinces As String()
        ListOfAvailableProvinces = New String() {}

        If UpsShippingHelpers.CanadaProvinceAliases.Keys.Count = 0 Then
            'leave as empty array
        Else
            ' ReDim to Count - 1 yields exactly Count slots, which CopyTo fills from index 0.
            ReDim ListOfAvailableProvinces(UpsShippingHelpers.CanadaProvinceAliases.Keys.Count - 1)
            UpsShippingHelpers.CanadaProvinceAliases.Keys.CopyTo(ListOfAvailableProvinces, 0)
            System.Array.Sort(ListOfAvailableProvinces)
        End If
        'When no provinces were defined, an empty array is returned
        Return ListOfAvailableProvinces
    End Function
    ''' <summary>
    ''' Returns string array containing list of canada provinces (2 letter abbreviations) sorted alphabetically
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetListOfCanadaProvinceAbbreviations() As String()
        Dim ListOfAvailableProvinceAbbrs As String()
        ListOfAvailableProvinceAbbrs = New String() {}

        If UpsShippingHelpers.CanadaProvinceAliases.Values.Count = 0 Then
            'leave as empty array
        Else
            ReDim ListOfAvailableProvinceAbbrs(UpsShippingHelpers.CanadaProvinceAliases.Values.Count - 1)
            UpsShippingHelpers.CanadaProvinceAliases.Values.CopyTo(ListOfAvailableProvinceAbbrs, 0)
            ' Province codes are all distinct, so this array has exactly as many entries as
            ' the name list. It is still sorted on its own, and NL sorts before NS although
            ' NEWFOUNDLAND AND LABRADOR follows NOVA SCOTIA.
            System.Array.Sort(ListOfAvailableProvinceAbbrs)
        End If
        'When no provinces were defined, an empty array is returned
        Return ListOfAvailableProvinceAbbrs
    End Function
    ''' <summary>
    ''' Private utility function used to fill a hash table with the Canada Provinces used by this class
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub p_Initialize_CanadaProvinces()
        ' Each name maps to its own code, so no code repeats in this table.
        s_canadaProvincesHash.Add("ALBERTA", "AB")
        s_canadaProvincesHash.Add("BRITISH COLUMBIA", "BC")
        s_canadaProvincesHash.Add("MANITOBA", "MB")
        s_canadaProvincesHash.Add("NEW BRUNSWICK", "NB")
        s_canadaProvincesHash.Add("NEWFOUNDLAND AND LABRADOR", "NL")
        s_canadaProvincesHash.Add("NORTHWEST TERRITORIES", "NT")
        s_canadaProvincesHash.Add("NOVA SCOTIA", "NS")
        s_canadaProvincesHash.Add("NUNAVUT", "NU")
        s_canadaProvincesHash.Add("ONTARIO", "ON")
        s_canadaProvincesHash.Add("PRINCE EDWARD ISLAND", "PE")
        s_canadaProvincesHash.Add("QUEBEC", "QC")
        s_canadaProvincesHash.Add("SASKATCHEWAN", "SK")
        s_canadaProvincesHash.Add("YUKON", "YT")
    End Sub
    ''' <summary>
    ''' True if the country name or 2 character abbreviation is supported by UPS and this class
    ''' </summary>
    ''' <param name="CountryNameOrAbbreviation"></param>
    ''' <returns></returns>
    ''' <remarks>Handles both lowercase and uppercase 
    ''' Does not care about leading or trailing whitespace
    ''' Handles EMPTY STRINGS with aplomb</remarks>
    Public Function IsCountryValid(ByVal CountryNameOrAbbreviation As String) As Boolean
        Dim CountryIsSupported As Boolean
        CountryIsSupported = False

        'Handles Nothing
        If IsNothing(CountryNameOrAbbreviation) Then
            'Do nothing else
        Else
            CountryNameOrAbbreviation = CountryNameOrAbbreviation.Trim().ToUpper()
            ' For example, " canada " matches the key CANADA and "ca" matches the value CA.
            ' Here CA means Canada, while in the state table it means California; each check
            ' only consults its own table.
            If s_countriesHash.ContainsKey(CountryNameOrAbbreviation) Then
                CountryIsSupported = True
            ElseIf s_countriesHash.ContainsValue(CountryNameOrAbbreviation) Then
                CountryIsSupported = True
            End If
        End If

        Return CountryIsSupported
    End Function
    ''' <summary>
    ''' Returns string array containing list of countries (english names) sorted alphabetically
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetListOfCountryNames() As String()
        Dim ListOfAvailableCountries As String()
        ListOfAvailableCountries = New String() {}

        If s_countriesHash.Keys.Count = 0 Then
            'leave as empty array
        Else
            ReDim ListOfAvailableCountries(s_countriesHash.Keys.Count - 1)
            s_countriesHash.Keys.CopyTo(ListOfAvailableCountries, 0)
            ' Keys include alias entries such as BARBUDA, TOBAGO and N MARIANA ISLANDS beside
            ' their partners. This list is therefore longer than the set of distinct codes,
            ' and some names here are halves of one country.
            System.Array.Sort(ListOfAvailableCountries)
        End If
        'When no countries were defined, an empty array is returned
        Return ListOfAvailableCountries
    End Function
    ''' <summary>
    ''' Returns string array containing list of countries (2 letter abbreviations) sorted alphabetically
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetListOfCountryAbbreviations() As String()
        Dim ListOfAvailableCountryAbbrs As String()
        ListOfAvailableCountryAbbrs = New String() {}

        If s_countriesHash.Values.Count = 0 Then
            'leave as empty array
        Else
            ' The values contain repeats because several names share one code: AG, PF, MP, CS,
            ' KN, LC, VC, TT, TC, VI and WF. The returned array holds each repeat, so "AG"
            ' appears twice.
            ReDim ListOfAvailableCountryAbbrs(s_countriesHash.Values.Count - 1)
            s_countriesHash.Values.CopyTo(ListOfAvailableCountryAbbrs, 0)
            System.Array.Sort(ListOfAvailableCountryAbbrs)
        End If
        'When no countries were defined, an empty array is returned
        Return ListOfAvailableCountryAbbrs
    End Function
    ''' <summary>
    ''' Private utility function used to fill a hash table with the countries used by this class
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub p_Initialize_Countries()
        ' Several names share one code, which Hashtable allows for values. Keys must stay
        ' unique and uppercase, or lookups after Trim().ToUpper() will miss them.
        s_countriesHash.Add("ALBANIA", "AL")
        s_countriesHash.Add("ALGERIA", "DZ")
        s_countriesHash.Add("ANDORRA", "AD")
        s_countriesHash.Add("ANGOLA", "AO")
        s_countriesHash.Add("ANGUILLA", "AI")
        s_countriesHash.Add("ANTIGUA", "AG")
        s_countriesHash.Add("BARBUDA", "AG")
        s_countriesHash.Add("ARGENTINA", "AR")
        s_countriesHash.Add("ARMENIA", "AM")
        s_countriesHash.Add("ARUBA", "AW")
        s_countriesHash.Add("AUSTRALIA", "AU")
        s_countriesHash.Add("AUSTRIA", "AT")
        s_countriesHash.Add("AZERBAIJAN", "AZ")
        s_countriesHash.Add("BAHAMAS", "BS")
        s_countriesHash.Add("BAHRAIN", "BH")
        s_countriesHash.Add("BANGLADESH", "BD")
        s_countriesHash.Add("BARBADOS", "BB")
        s_countriesHash.Add("BELARUS", "BY")
        s_countriesHash.Add("BELGIUM", "BE")
        s_countriesHash.Add("BELIZE", "BZ")
        s_countriesHash.Add("BENIN", "BJ")
        s_countriesHash.Add("BERMUDA", "BM")
        s_countriesHash.Add("BOLIVIA", "BO")
        s_countriesHash.Add("BOSNIA", "BA")
        s_countriesHash.Add("BOTSWANA", "BW")
        s_countriesHash.Add("BRAZIL", "BR")
        s_countriesHash.Add("BRITISH VIRGIN ISLES", "VG")
        s_countriesHash.Add("BRUNEI", "BN")
        s_countriesHash.Add("BULGARIA", "BG")
        s_countriesHash.Add("BURKINA FASO", "BF")
        s_countriesHash.Add("BURUNDI", "BI")
        s_countriesHash.Add("CAMBODIA", "KH")
        s_countriesHash.Add("CAMEROON", "CM")
        s_countriesHash.Add("CANADA", "CA")
        s_countriesHash.Add("CAPE VERDE", "CV")
        s_countriesHash.Add("CAYMAN ISLANDS", "KY")
        s_countriesHash.Add("CENTRAL AFRICAN REP", "CF")
        s_countriesHash.Add("CHAD", "TD")
        s_countriesHash.Add("CHANNEL ISLANDS", "CD")
        s_countriesHash.Add("CHILE", "CL")
        s_countriesHash.Add("CHINA", "CN")
        s_countriesHash.Add("COLOMBIA", "CO")
        s_countriesHash.Add("CONGO", "CG")
        s_countriesHash.Add("COOK ISLANDS", "CK")
        s_countriesHash.Add("COSTA RICA", "CR")
        s_countriesHash.Add("CROATIA", "HR")
        s_countriesHash.Add("CYPRUS", "CY")
        s_countriesHash.Add("CZECH REPUBLIC", "CZ")
        s_countriesHash.Add("DEM REP OF CONGO", "ZR")
        s_countriesHash.Add("DENMARK", "DK")
        s_countriesHash.Add("DJIBOUTI", "DJ")
        s_countriesHash.Add("DOMINICA", "DM")
        s_countriesHash.Add("DOMINICAN REPUBLIC", "DO")
        s_countriesHash.Add("ECUADOR", "EC")
        s_countriesHash.Add("EGYPT", "EG")
        s_countriesHash.Add("EL SALVADOR", "SV")
        s_countriesHash.Add("EQUATORIAL GUINEA", "GQ")
        s_countriesHash.Add("ERITREA", "ER")
        s_countriesHash.Add("ESTONIA", "EE")
        s_countriesHash.Add("ETHIOPIA", "ET")
        s_countriesHash.Add("FAEROE ISLANDS", "FO")
        s_countriesHash.Add("FIJI", "FJ")
        s_countriesHash.Add("FINLAND", "FI")
        s_countriesHash.Add("FRANCE", "FR")
        s_countriesHash.Add("FRENCH GUIANA", "GF")
        s_countriesHash.Add("FRENCH POLYNESIA", "PF")
        s_countriesHash.Add("TAHITI", "PF")
        s_countriesHash.Add("GABON", "GA")
        s_countriesHash.Add("GAMBIA", "GM")
        s_countriesHash.Add("GEORGIA", "GE")
        s_countriesHash.Add("GERMANY", "DE")
        s_countriesHash.Add("GHANA", "GH")
        s_countriesHash.Add("GIBRALTAR", "GI")
        s_countriesHash.Add("GREECE", "GR")
        s_countriesHash.Add("GREENLAND", "GL")
        s_countriesHash.Add("GRENADA", "GD")
        s_countriesHash.Add("GUADELOUPE", "GP")
        s_countriesHash.Add("GUAM", "GU")
        s_countriesHash.Add("GUATEMALA", "GT")
        s_countriesHash.Add("GUINEA", "GN")
        s_countriesHash.Add("GUINEA-BISSAU", "GW")
        s_countriesHash.Add("GUYANA", "GY")
        s_countriesHash.Add("HAITI", "HT")
        s_countriesHash.Add("HONDURAS", "HN")
        s_countriesHash.Add("HONG KONG", "HK")
        s_countriesHash.Add("HUNGARY", "HU")
        s_countriesHash.Add("ICELAND", "IS")
        s_countriesHash.Add("INDIA", "IN")
        s_countriesHash.Add("INDONESIA", "ID")
        s_countriesHash.Add("IRAN", "IR")
        s_countriesHash.Add("IRAQ", "IQ")
        s_countriesHash.Add("IRELAND", "IE")
        s_countriesHash.Add("ISRAEL", "IL")
        s_countriesHash.Add("ITALY", "IT")
        s_countriesHash.Add("IVORY COAST", "CI")
        s_countriesHash.Add("JAMAICA", "JM")
        s_countriesHash.Add("JAPAN", "JP")
        s_countriesHash.Add("JORDAN", "JO")
        s_countriesHash.Add("KAZAKHSTAN", "KZ")
        s_countriesHash.Add("KENYA", "KE")
        s_countriesHash.Add("KIRIBATI", "KI")
        s_countriesHash.Add("KUWAIT", "KW")
        s_countriesHash.Add("KYRGYZSTAN", "KG")
        s_countriesHash.Add("LAOS", "LA")
        s_countriesHash.Add("LATVIA", "LV")
        s_countriesHash.Add("LEBANON", "LB")
        s_countriesHash.Add("LESOTHO", "LS")
        s_countriesHash.Add("LIBERIA", "LR")
        s_countriesHash.Add("LIBYA", "LY")
        s_countriesHash.Add("LIECHTENSTEIN", "LI")
        s_countriesHash.Add("LITHUANIA", "LT")
        s_countriesHash.Add("LUXEMBOURG", "LU")
        s_countriesHash.Add("MACAU", "MO")
        s_countriesHash.Add("MACEDONIA", "MK")
        s_countriesHash.Add("MADAGASCAR", "MG")
        s_countriesHash.Add("MALAWI", "MW")
        s_countriesHash.Add("MALAYSIA", "MY")
        s_countriesHash.Add("MALDIVES", "MV")
        s_countriesHash.Add("MALI", "ML")
        s_countriesHash.Add("MALTA", "MT")
        s_countriesHash.Add("MARSHALL ISLANDS", "MH")
        s_countriesHash.Add("MARTINIQUE", "MQ")
        s_countriesHash.Add("MAURITANIA", "MR")
        s_countriesHash.Add("MAURITIUS", "MU")
        s_countriesHash.Add("MEXICO", "MX")
        s_countriesHash.Add("MICRONESIA", "FM")
        s_countriesHash.Add("MOLDOVA", "MD")
        s_countriesHash.Add("MONACO", "MC")
        s_countriesHash.Add("MONGOLIA", "MN")
        s_countriesHash.Add("MONTSERRAT", "MS")
        s_countriesHash.Add("MOROCCO", "MA")
        s_countriesHash.Add("MOZAMBIQUE", "MZ")
        s_countriesHash.Add("MYANMAR", "MM")
        s_countriesHash.Add("N. MARIANA ISLANDS", "MP")
        s_countriesHash.Add("N MARIANA ISLANDS", "MP")
        s_countriesHash.Add("NAMIBIA", "NA")
        s_countriesHash.Add("NEPAL", "NP")
        s_countriesHash.Add("NETHERLANDS", "NL")
        s_countriesHash.Add("NETHERLANDS ANTILLES", "AN")
        s_countriesHash.Add("NEW CALEDONIA", "NC")
        s_countriesHash.Add("NEW ZEALAND", "NZ")
        s_countriesHash.Add("NICARAGUA", "NI")
        s_countriesHash.Add("NIGER", "NE")
        s_countriesHash.Add("NIGERIA", "NG")
        s_countriesHash.Add("NORFOLK ISLAND", "NF")
        s_countriesHash.Add("NORWAY", "NO")
        s_countriesHash.Add("OMAN", "OM")
        s_countriesHash.Add("PAKISTAN", "PK")
        s_countriesHash.Add("PALAU", "PW")
        s_countriesHash.Add("PANAMA", "PA")
        s_countriesHash.Add("PAPUA NEW GUINEA", "PG")
        s_countriesHash.Add("PARAGUAY", "PY")
        s_countriesHash.Add("PERU", "PE")
        s_countriesHash.Add("PHILIPPINES", "PH")
        s_countriesHash.Add("POLAND", "PL")
        s_countriesHash.Add("PORTUGAL", "PT")
        s_countriesHash.Add("PUERTO RICO", "PR")
        s_countriesHash.Add("QATAR", "QA")
        s_countriesHash.Add("REUNION IS.", "RE")
        s_countriesHash.Add("ROMANIA", "RO")
        s_countriesHash.Add("RUSSIA", "RU")
        s_countriesHash.Add("RWANDA", "RW")
        s_countriesHash.Add("SAN MARINO", "SM")
        s_countriesHash.Add("SAUDI ARABIA", "SA")
        s_countriesHash.Add("SENEGAL", "SN")
        s_countriesHash.Add("SERBIA", "CS")
        s_countriesHash.Add("MONTENEGRO", "CS")
        s_countriesHash.Add("SEYCHELLES", "SC")
        s_countriesHash.Add("SIERRA LEONE", "SL")
        s_countriesHash.Add("SINGAPORE", "SG")
        s_countriesHash.Add("SLOVAKIA", "SK")
        s_countriesHash.Add("SLOVENIA", "SI")
        s_countriesHash.Add("SOLOMON ISLANDS", "SB")
        s_countriesHash.Add("SOUTH AFRICA", "ZA")
        s_countriesHash.Add("SOUTH KOREA", "KR")
        s_countriesHash.Add("SPAIN", "ES")
        s_countriesHash.Add("SRI LANKA", "LK")
        s_countriesHash.Add("ST. CHRISTOPHER", "KN")
        s_countriesHash.Add("ST CHRISTOPHER", "KN")
        s_countriesHash.Add("ST. LUCIA", "LC")
        s_countriesHash.Add("ST LUCIA", "LC")
        s_countriesHash.Add("ST. VINCENT", "VC")
        s_countriesHash.Add("GRENADINES", "VC")
        s_countriesHash.Add("SUDAN", "SD")
        s_countriesHash.Add("SURINAME", "SR")
        s_countriesHash.Add("SWAZILAND", "SZ")
        s_countriesHash.Add("SWEDEN", "SE")
        s_countriesHash.Add("SWITZERLAND", "CH")
        s_countriesHash.Add("SYRIA", "SY")
        s_countriesHash.Add("TAIWAN", "TW")
        s_countriesHash.Add("TAJIKISTAN", "TJ")
        s_countriesHash.Add("TANZANIA", "TZ")
        s_countriesHash.Add("THAILAND", "TH")
        s_countriesHash.Add("TOGO", "TG")
        s_countriesHash.Add("TONGA", "TO")
        s_countriesHash.Add("TRINIDAD", "TT")
        s_countriesHash.Add("TOBAGO", "TT")
        s_countriesHash.Add("TUNISIA", "TN")
        s_countriesHash.Add("TURKEY", "TR")
        s_countriesHash.Add("TURKMENISTAN", "TM")
        s_countriesHash.Add("TURKS IS.", "TC")
        s_countriesHash.Add("CAICOS IS.", "TC")
        s_countriesHash.Add("TUVALU", "TV")
        s_countriesHash.Add("UGANDA", "UG")
        s_countriesHash.Add("UKRAINE", "UA")
        s_countriesHash.Add("UNITED ARAB EMIRATES", "AE")
        s_countriesHash.Add("UNITED KINGDOM", "GB")
        s_countriesHash.Add("UNITED STATES", "US")
        s_countriesHash.Add("URUGUAY", "UY")
        s_countriesHash.Add("US VIRGIN ISLANDS", "VI")
        s_countriesHash.Add("VIRGIN ISLANDS", "VI")
        s_countriesHash.Add("UZBEKISTAN", "UZ")
        s_countriesHash.Add("VANUATU", "VU")
        s_countriesHash.Add("VENEZUELA", "VE")
        s_countriesHash.Add("VIETNAM", "VN")
        s_countriesHash.Add("WAKE ISLAND", "WK")
        s_countriesHash.Add("WALLIS ISLE", "WF")
        s_countriesHash.Add("FUTUNA ISLE", "WF")
        s_countriesHash.Add("YEMEN", "YE")
        s_countriesHash.Add("ZAMBIA", "ZM")
        s_countriesHash.Add("ZIMBABWE", "ZW")
    End Sub
    ''' <summary>
    ''' True if the State name or 2 character abbreviation is supported by UPS and this class
    ''' </summary>
    ''' <param name="StateNameOrAbbreviation"></param>
    ''' <returns></returns>
    ''' <remarks>Handles both lowercase and uppercase 
    ''' Does not care about leading or trailing whitespace
    ''' Handles EMPTY STRINGS with aplomb</remarks>
    Public Function IsUSStateValid(ByVal StateNameOrAbbreviation As String) As Boolean
        Dim StateIsSupported As Boolean
        StateIsSupported = False

        'Handles Nothing
        If IsNothing(StateNameOrAbbreviation) Then
            'Do nothing else
        Else
            StateNameOrAbbreviation = StateNameOrAbbreviation.Trim().ToUpper()
            ' Names and codes shared with other tables, such as GEORGIA or the code "IN",
            ' return True here and also in the country check. A True here does not imply the
            ' input was meant as a US state.
            If s_usStatesHash.ContainsKey(StateNameOrAbbreviation) Then
                StateIsSupported = True
            ElseIf s_usStatesHash.ContainsValue(StateNameOrAbbreviation) Then
                StateIsSupported = True
            End If
        End If

        Return StateIsSupported
    End Function
    ''' <summary>
    ''' Returns string array containing list of states (english names) sorted alphabetically
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetListOfUSStateNames() As String()
        Dim ListOfAvailableStates As String()
        ListOfAvailableStates = New String() {}

        If s_usStatesHash.Keys.Count = 0 Then
            'leave as empty array
        Else
            ReDim ListOfAvailableStates(s_usStatesHash.Keys.Count - 1)
            s_usStatesHash.Keys.CopyTo(ListOfAvailableStates, 0)
            ' Names and abbreviations are sorted separately. Index i of this array is not the
            ' state at index i of the abbreviation list; for example, ALASKA comes second but
            ' AK sorts first.
            System.Array.Sort(ListOfAvailableStates)
        End If
        'When no states were defined, an empty array is returned
        Return ListOfAvailableStates
    End Function
    ''' <summary>
    ''' Returns string array containing list of states (2 letter abbreviations) sorted alphabetically
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetListOfUSStateAbbreviations() As String()
        Dim ListOfAvailableStateAbbrs As String()
        ListOfAvailableStateAbbrs = New String() {}

        If s_usStatesHash.Values.Count = 0 Then
            'leave as empty array
        Else
            ReDim ListOfAvailableStateAbbrs(s_usStatesHash.Values.Count - 1)
            s_usStatesHash.Values.CopyTo(ListOfAvailableStateAbbrs, 0)
            System.Array.Sort(ListOfAvailableStateAbbrs)
        End If
        'When no states were defined, an empty array is returned
        Return ListOfAvailableStateAbbrs
    End Function
    ''' <summary>
    ''' Private utility function used to fill a hash table with the U.S. states used by this class
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub p_Initialize_USStates()
        ' Keys are the uppercase state names and values are two-letter codes. The lists and
        ' the validity check depend on both being uppercase.
        s_usStatesHash.Add("ALABAMA", "AL")
        s_usStatesHash.Add("ALASKA", "AK")
        s_usStatesHash.Add("ARIZONA", "AZ")
        s_usStatesHash.Add("ARKANSAS", "AR")
        s_usStatesHash.Add("CALIFORNIA", "CA")
        s_usStatesHash.Add("COLORADO", "CO")
        s_usStatesHash.Add("CONNECTICUT", "CT")
        s_usStatesHash.Add("DELAWARE", "DE")
        s_usStatesHash.Add("DISTRICT OF COLUMBIA", "DC")
        s_usStatesHash.Add("FLORIDA", "FL")
        s_usStatesHash.Add("GEORGIA", "GA")
        s_usStatesHash.Add("HAWAII", "HI")
        s_usStatesHash.Add("IDAHO", "ID")
        s_usStatesHash.Add("ILLINOIS", "IL")
        s_usStatesHash.Add("INDIANA", "IN")
        s_usStatesHash.Add("IOWA", "IA")
        s_usStatesHash.Add("KANSAS", "KS")
        s_usStatesHash.Add("KENTUCKY", "KY")
        s_usStatesHash.Add("LOUISIANA", "LA")
        s_usStatesHash.Add("MAINE", "ME")
        s_usStatesHash.Add("MARYLAND", "MD")
        s_usStatesHash.Add("MASSACHUSETTS", "MA")
        s_usStatesHash.Add("MICHIGAN", "MI")
        s_usStatesHash.Add("MINNESOTA", "MN")
        s_usStatesHash.Add("MISSISSIPPI", "MS")
        s_usStatesHash.Add("MISSOURI", "MO")
        s_usStatesHash.Add("MONTANA", "MT")
        s_usStatesHash.Add("NEBRASKA", "NE")
        s_usStatesHash.Add("NEVADA", "NV")
        s_usStatesHash.Add("NEW HAMPSHIRE", "NH")
        s_usStatesHash.Add("NEW JERSEY", "NJ")
        s_usStatesHash.Add("NEW MEXICO", "NM")
        s_usStatesHash.Add("NEW YORK", "NY")
        s_usStatesHash.Add("NORTH CAROLINA", "NC")
        s_usStatesHash.Add("NORTH DAKOTA", "ND")
        s_usStatesHash.Add("OHIO", "OH")
        s_usStatesHash.Add("OKLAHOMA", "OK")
        s_usStatesHash.Add("OREGON", "OR")
        s_usStatesHash.Add("PENNSYLVANIA", "PA")
        s_usStatesHash.Add("RHODE ISLAND", "RI")
        s_usStatesHash.Add("SOUTH CAROLINA", "SC")
        s_usStatesHash.Add("SOUTH DAKOTA", "SD")
        s_usStatesHash.Add("TENNESSEE", "TN")
        s_usStatesHash.Add("TEXAS", "TX")
        s_usStatesHash.Add("UTAH", "UT")
        s_usStatesHash.Add("VERMONT", "VT")
        s_usStatesHash.Add("VIRGINIA", "VA")
        s_usStatesHash.Add("WASHINGTON", "WA")
        s_usStatesHash.Add("WEST VIRGINIA", "WV")
        s_usStatesHash.Add("WISCONSIN", "WI")
        s_usStatesHash.Add("WYOMING", "WY")
    End Sub

    ''' <summary>
    ''' Private utility function used to fill a hash table with the uniquely identifying reference codes used by this class
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub p_Initialize_ReferenceCodes()
        ' Friendly names are uppercased on insert so they match input normalized the same way.
        ' Codes are stored as written. Keys must remain unique after uppercasing, since Add
        ' throws on a repeat.
        s_referenceCodesHash.Add("Acct. Rec. Customer Acct.".ToUpper(), "AJ")
        s_referenceCodesHash.Add("Appropriation Number".ToUpper(), "AT")
        s_referenceCodesHash.Add("Bill of Lading Number".ToUpper(), "BM")
        s_referenceCodesHash.Add("COD Number".ToUpper(), "9V")
        s_referenceCodesHash.Add("Dealer Order Number".ToUpper(), "ON")
        s_referenceCodesHash.Add("Department Number".ToUpper(), "DP")
        s_referenceCodesHash.Add("Employer's ID Number".ToUpper(), "EI")
        s_referenceCodesHash.Add("FDA Product Code".ToUpper(), "3Q")
        s_referenceCodesHash.Add("Federal Taxpayer ID No.".ToUpper(), "TJ")
        s_referenceCodesHash.Add("Invoice Number".ToUpper(), "IK")
        s_referenceCodesHash.Add("Manifest Key Number".ToUpper(), "MK")
        s_referenceCodesHash.Add("Model Number".ToUpper(), "MJ")
        s_referenceCodesHash.Add("Part Number".ToUpper(), "PM")
        s_referenceCodesHash.Add("Production Code".ToUpper(), "PC")
        s_referenceCodesHash.Add("Purchase Order Number".ToUpper(), "PO")
        s_referenceCodesHash.Add("Purchase Req. Number".ToUpper(), "RQ")
        s_referenceCodesHash.Add("Return Authorization No.".ToUpper(), "RZ")
        s_referenceCodesHash.Add("Salesperson Number".ToUpper(), "SA")
        s_referenceCodesHash.Add("Serial Number".ToUpper(), "SE")
        s_referenceCodesHash.Add("Social Security Number".ToUpper(), "SY")
        s_referenceCodesHash.Add("Store Number".ToUpper(), "ST")
        s_referenceCodesHash.Add("Transaction Ref. No.".ToUpper(), "TN")
    End Sub
    ''' <summary>
    ''' These tables are declared after the methods that use them, but they are only touched
    ''' once the shared constructor has created and filled them. This class writes to them only
    ''' inside the initializers.
    ''' </summary>
    Private Shared s_referenceCodesHash As Hashtable
    Private Shared s_usStatesHash As Hashtable
    Private Shared s_countriesHash As Hashtable
    Private Shared s_canadaProvincesHash As Hashtable

    ''' <summary>
    ''' Returns string array containing list of valid reference codes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetListingOfValidReferenceCodes() As String()
        Dim ListOfAvailableReferenceCodes As String()
        ListOfAvailableReferenceCodes = New String() {}

        If s_referenceCodesHash.Values.Count = 0 Then
            'leave as empty array
        Else
            ' Count of the whole table equals the number of values, so the array holds one
            ' slot per entry, repeats included.
            ReDim ListOfAvailableReferenceCodes(s_referenceCodesHash.Count - 1)
            ' Codes and friendly names are sorted independently. Index i of this array does
            ' not pair with index i of the friendly-name list, so look pairs up through the
            ' table, not by position.
            s_referenceCodesHash.Values.CopyTo(ListOfAvailableReferenceCodes, 0)
            System.Array.Sort(ListOfAvailableReferenceCodes)
        End If
        'When no reference codes were defined, an empty array is returned
        Return ListOfAvailableReferenceCodes
    End Function
    ''' <summary>
    ''' Returns string array containing list of friendly names of the valid reference codes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetListingOfValidReferenceCodeFriendlyNames() As String()
        Dim ListOfAvailableReferenceCodes As String()
        ListOfAvailableReferenceCodes = New String() {}

        If s_referenceCodesHash.Keys.Count = 0 Then
            'leave as empty array
        Else
            ReDim ListOfAvailableReferenceCodes(s_referenceCodesHash.Count - 1)
            ' Names come back uppercase because they were uppercased on insert. They are
            ' sorted independently of the code list, so positions in the two arrays do not
            ' correspond.
            s_referenceCodesHash.Keys.CopyTo(ListOfAvailableReferenceCodes, 0)
            System.Array.Sort(ListOfAvailableReferenceCodes)
        End If
        'When no reference codes were defined, an empty array is returned
        Return ListOfAvailableReferenceCodes
    End Function

    Public Function VoidRequest(ByVal ShipmentIdentificationNumber As String) As VoidResponse
        Dim TrackingNumbers As String()
        TrackingNumbers = New String() {}
        ' An empty array means no package tracking numbers are sent, only the shipment number.
        ' False selects the non-test path.
        Return p_ShipmentProcessor.ProcessVoid(ShipmentIdentificationNumber, p_Credentials, p_Key, False, TrackingNumbers)
    End Function

    Public Function VoidRequest(ByVal ShipmentIdentificationNumber As String, ByVal TrackingNumbers() As String) As VoidResponse
        ' A Nothing array is replaced with an empty one, so this overload behaves like the
        ' single-argument form.
        If IsNothing(TrackingNumbers) Then
            TrackingNumbers = New String() {}
        End If
        Return p_ShipmentProcessor.ProcessVoid(ShipmentIdentificationNumber, p_Credentials, p_Key, False, TrackingNumbers)
    End Function
    ''' <summary>
    ''' Deprecated, will become removed in the future.
    ''' </summary>
    ''' <param name="ShipmentIdentificationNumber"></param>
    ''' <param name="TrackingNumbers"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VoidRequest(ByVal ShipmentIdentificationNumber As String, ByVal TrackingNumbers As String) As VoidResponse
        If IsNothing(TrackingNumbers) Then
            TrackingNumbers = ""
        End If
        Dim TestTrackingNumbers As String
        TestTrackingNumbers = TrackingNumbers
        ' Split always returns at least one element. A Nothing or "" input becomes {""}, not
        ' the empty array that the other overloads send. "A;B;" yields three entries, the last
        ' one "". Entries are not trimmed, so "A; B" sends " B" with its leading space.
        Return p_ShipmentProcessor.ProcessVoid(ShipmentIdentificationNumber, p_Credentials, p_Key, False, TestTrackingNumbers.Split(";"c))
    End Function

    Public Function VoidTestRequest(ByVal ShipmentIdentificationNumber As String, ByVal TrackingNumbers As String) As VoidResponse
        If IsNothing(TrackingNumbers) Then
            TrackingNumbers = ""
        End If
        Dim TestTrackingNumbers As String
        TestTrackingNumbers = TrackingNumbers
        ' Same splitting as VoidRequest. An empty or Nothing string still sends one "" entry,
        ' and spaces around ';' stay in the entries.
        Return p_ShipmentProcessor.ProcessVoid(ShipmentIdentificationNumber, p_Credentials, p_Key, True, TestTrackingNumbers.Split(";"c))
    End Function
    Public Function VoidTestRequest(ByVal ShipmentIdentificationNumber As String, ByVal TrackingNumbers() As String) As VoidResponse
        ' A Nothing array becomes empty, matching the single-argument test overload, unlike
        ' the string overload, which sends {""}.
        If IsNothing(TrackingNumbers) Then
            TrackingNumbers = New String() {}
        End If
        Return p_ShipmentProcessor.ProcessVoid(ShipmentIdentificationNumber, p_Credentials, p_Key, True, TrackingNumbers)
    End Function
    Public Function VoidTestRequest(ByVal ShipmentIdentificationNumber As String) As VoidResponse
        Dim TrackingNumbers As String()
        TrackingNumbers = New String() {}
        Return p_ShipmentProcessor.ProcessVoid(ShipmentIdentificationNumber, p_Credentials, p_Key, True, TrackingNumbers)
    End Function

    ''' <summary>
    ''' Member PreDefinedVoidRequestN has the value N - 1. PreDefinedVoidTestRequest selects by
    ''' member, not by position.
    ''' </summary>
    Public Enum TestVoidRequests As Integer
        PreDefinedVoidRequest1 = 0
        PreDefinedVoidRequest2 = 1
        PreDefinedVoidRequest3 = 2
        PreDefinedVoidRequest4 = 3
        PreDefinedVoidRequest5 = 4
        PreDefinedVoidRequest6 = 5
        PreDefinedVoidRequest7 = 6
        PreDefinedVoidRequest8 = 7
        PreDefinedVoidRequest9 = 8
    End Enum

    ''' <summary>
    ''' Predefined test void requests using UPS documented expected values which will succeed
    ''' The follow shippments and associated tracking numbers can be voided
    '''       Request            Expected Result      Expected Free Format Error Message
    '''     1 PMS987654321098765 Success              No error message is returned but the shipping label will include a “VOID” message
    '''                            Tracking Number 1Z12345E0390817264 has been voided.
    '''     2 PMS987654321098765 Success              No error message is returned but the shipping label will include a “VOID” message
    '''                            Tracking Number 1Z12345E0193075279 has been voided.
    '''     3 PMS987654321098765 Success              No error message is returned but the shipping label will include a “VOID” message
    '''                            Tracking Number 1Z12345E0392508488 has been voided.
    '''     4 PMS987654321098765 Success              No error message is returned but the shipping label will include a “VOID” message
    '''                              Tracking Number 1Z12345E1290420899 has been voided.
    ''' </summary>
    ''' <param name="TestVoidRequest"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PreDefinedVoidTestRequest(ByVal TestVoidRequest As TestVoidRequests) As VoidResponse
        Dim VoidResp As VoidResponse = Nothing
        Dim TrackingNumbers As String()
        TrackingNumbers = New String() {}
        If IsNothing(TestVoidRequest) Then
            TestVoidRequest = TestVoidRequests.PreDefinedVoidRequest1
        End If
        ' Every case goes to the test service. Cases 1 to 4 void by shipment number with an
        ' empty tracking list. Cases 5 to 9 also send package tracking numbers, which may
        ' differ from the shipment number passed first.
        Select Case TestVoidRequest
            Case TestVoidRequests.PreDefinedVoidRequest1
                VoidResp = p_ShipmentProcessor.ProcessVoid("1Z12345E0390817264", p_Credentials, p_Key, True, TrackingNumbers)
            Case TestVoidRequests.PreDefinedVoidRequest2
                VoidResp = p_ShipmentProcessor.ProcessVoid("1Z12345E0193075279", p_Credentials, p_Key, True, TrackingNumbers)
            Case TestVoidRequests.PreDefinedVoidRequest3
                VoidResp = p_ShipmentProcessor.ProcessVoid("1Z12345E0392508488", p_Credentials, p_Key, True, TrackingNumbers)
            Case TestVoidRequests.PreDefinedVoidRequest4
                VoidResp = p_ShipmentProcessor.ProcessVoid("1Z12345E1290420899", p_Credentials, p_Key, True, TrackingNumbers)
            Case TestVoidRequests.PreDefinedVoidRequest5
                TrackingNumbers = New String() {"1Z12345E1234567890"}
                VoidResp = p_ShipmentProcessor.ProcessVoid("1Z12345E1234567890", p_Credentials, p_Key, True, TrackingNumbers)
            Case TestVoidRequests.PreDefinedVoidRequest6
                TrackingNumbers = New String() {"1Z12345E0193072168"}
                VoidResp = p_ShipmentProcessor.ProcessVoid("1Z12345E2318693258", p_Credentials, p_Key, True, TrackingNumbers)
            Case TestVoidRequests.PreDefinedVoidRequest7
                TrackingNumbers = New String() {"1Z12345E8635481269", "1Z12345E1593518308"}
                VoidResp = p_ShipmentProcessor.ProcessVoid("1Z12345E1234567890", p_Credentials, p_Key, True, TrackingNumbers)
            Case TestVoidRequests.PreDefinedVoidRequest8
                TrackingNumbers = New String() {"1Z12345E0390819985", "1Z12345E0193078536"}
                VoidResp = p_ShipmentProcessor.ProcessVoid("1Z12345E2318693258", p_Credentials, p_Key, True, TrackingNumbers)
            Case TestVoidRequests.PreDefinedVoidRequest9
                TrackingNumbers = New String() {"1Z12345E0392508253"}
                VoidResp = p_ShipmentProcessor.ProcessVoid("1Z12345E1234567890", p_Credentials, p_Key, True, TrackingNumbers)
        End Select
        ' A TestVoidRequests value outside 0 to 8, which is possible through a cast, matches
        ' no Case. In that case Nothing is returned rather than a VoidResponse.
        Return VoidResp
    End Function
    Public Function ShipConfirmRequest(ByVal ShippingTransaction As ShippingTransaction) As ShipConfirmResponse
        Return p_ShipmentProcessor.ProcessShipConfirm(ShippingTransaction, p_Credentials, p_Key, False)
    End Function
    Public Function ShipConfirmTestRequest(ByVal ShippingTransaction As ShippingTransaction) As ShipConfirmResponse
        Return p_ShipmentProcessor.ProcessShipConfirm(ShippingTransaction, p_Credentials, p_Key, True)
    End Function
    Public Function ShipAcceptRequest(ByVal ShipConfirmRecord As ShipConfirmResponse) As ShipmentResponse
        ' No check of ShipConfirmRecord.TransactionSuccessful is made here. ShipRequest makes
        ' that check itself before calling accept.
        Return p_ShipmentProcessor.ProcessShipAccept(p_Credentials, ShipConfirmRecord, p_Key, False)
    End Function
    Public Function ShipAcceptTestRequest(ByVal ShipConfirmRecord As ShipConfirmResponse) As ShipmentResponse
        Return p_ShipmentProcessor.ProcessShipAccept(p_Credentials, ShipConfirmRecord, p_Key, True)
    End Function
    ''' <summary>
    ''' Performs both ship confirm and ship accept request
    ''' </summary>
    ''' <param name="ShippingTransaction"></param>
    ''' <returns>Returns Shipment Response populated with request/response xml doc and success/error information</returns>
    ''' <remarks>If any failure is encountered it can be detected
    ''' using the TransactionSuccessful boolean value on the ShipmentResponse object.
    ''' </remarks>
    Public Function ShipRequest(ByVal ShippingTransaction As ShippingTransaction) As ShipmentResponse
        Dim ShipConfirmResponse As ShipConfirmResponse
        ' Confirm and accept both pass False, so both steps of one shipment go through the
        ' same non-test path.
        ShipConfirmResponse = p_ShipmentProcessor.ProcessShipConfirm(ShippingTransaction, p_Credentials, p_Key, False)
        If ShipConfirmResponse.TransactionSuccessful Then
            Dim ShipAcceptResponse As ShipmentResponse
            ShipAcceptResponse = p_ShipmentProcessor.ProcessShipAccept(p_Credentials, ShipConfirmResponse, p_Key, False)
            ' The accept response keeps its own response XML, but its request XML is replaced
            ' with the confirm request. A caller reading RequestXMLDoc therefore sees the
            ' confirm request, never the accept request.
            ShipAcceptResponse._requestXmlDoc = ShipConfirmResponse.RequestXMLDoc
            Return ShipAcceptResponse
        Else
            ' Accept is never sent when confirm fails. A new ShipmentResponse carries the
            ' confirm request, response, error message and code with success set False, so
            ' callers only need to check TransactionSuccessful.
            Dim ShipmentResp As New ShipmentResponse
            ShipmentResp._requestXmlDoc = ShipConfirmResponse.RequestXMLDoc
            ShipmentResp._responseXmlDoc = ShipConfirmResponse.ResponseXMLDoc
            ShipmentResp._transactionErrorMessage = ShipConfirmResponse.TransactionErrorMessage
            ShipmentResp._transactionErrorCode = ShipConfirmResponse.TransactionErrorCode
            ShipmentResp._transactionSuccessful = False
            Return ShipmentResp
        End If
    End Function

    ''' <summary>
    ''' Performs both ship confirm and ship accept request for the UPS test shipment request service
    ''' </summary>
    ''' <param name="ShippingTransaction"></param>
    ''' <returns>Returns Shipment Response populated with request/response xml doc and success/error information</returns>
    ''' <remarks>If any failure is encountered it can be detected
    ''' using the TransactionSuccessful boolean value on the ShipmentResponse object.
    ''' </remarks>
    Public Function ShipTestRequest(ByVal ShippingTransaction As ShippingTransaction) As ShipmentResponse
        Dim ShipConfirmResponse As ShipConfirmResponse
        ' Both steps pass True, so confirm and accept of one shipment stay on the test path
        ' together.
        ShipConfirmResponse = p_ShipmentProcessor.ProcessShipConfirm(ShippingTransaction, p_Credentials, p_Key, True)
        If ShipConfirmResponse.TransactionSuccessful Then
            Dim ShipAcceptResponse As ShipmentResponse
            ShipAcceptResponse = p_ShipmentProcessor.ProcessShipAccept(p_Credentials, ShipConfirmResponse, p_Key, True)
            ' As in ShipRequest, RequestXMLDoc on the returned object is the confirm request,
            ' while ResponseXMLDoc is the accept response.
            ShipAcceptResponse._requestXmlDoc = ShipConfirmResponse.RequestXMLDoc
            Return ShipAcceptResponse
        Else
            ' Confirm failed, so no test accept is sent. The confirm request, response and
            ' error details are copied across with success False.
            Dim ShipmentResp As New ShipmentResponse
            ShipmentResp._requestXmlDoc = ShipConfirmResponse.RequestXMLDoc
            ShipmentResp._responseXmlDoc = ShipConfirmResponse.ResponseXMLDoc
            ShipmentResp._transactionErrorMessage = ShipConfirmResponse.TransactionErrorMessage
            ShipmentResp._transactionErrorCode = ShipConfirmResponse.TransactionErrorCode
            ShipmentResp._transactionSuccessful = False
            Return ShipmentResp
        End If
    End Function
    ''' <summary>
    ''' Unlocks the full version of the class using the given key
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UnlockComponent(ByVal Key As String) As Boolean
        ' The result and the unlocked state come from this instance's LicenseChecker.
        ' IsUnlocked reads the same object.
        Return p_Key.UnlockDll(Key)
    End Function

    ''' <summary>
    ''' Returns true if the class has been initialized to a full version via the use of the UnlockComponent Call, false otherwise.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsUnlocked() As Boolean
        Get
            Return p_Key.IsDLLUnlocked
        End Get
    End Property

#Region "UPS Service Properties"

    ''' <summary>
    ''' Credentials are stored on this instance's settings object, which is handed to every
    ''' confirm, accept and void call. Two instances can use different accounts.
    ''' </summary>
    Public Property UPSPassword() As String
        Get
            Return p_Credentials.UPSPassword
        End Get
        Set(ByVal Value As String)
            p_Credentials.UPSPassword = Value
        End Set
    End Property
    Public Property UPSUserID() As String
        Get
            Return p_Credentials.UPSUserID
        End Get
        Set(ByVal Value As String)
            p_Credentials.UPSUserID = Value
        End Set
    End Property
    Public Property UPSAccessLicenseNumber() As String
        Get
            Return p_Credentials.UPSAccessLicenseNumber
        End Get
        Set(ByVal Value As String)
            p_Credentials.UPSAccessLicenseNumber = Value
        End Set
    End Property
    Public ReadOnly Property Version() As String
        Get
            Return p_Version
        End Get
    End Property
    ''' <summary>
    ''' Establishes the number of seconds to wait for a UPS response
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Can be set to a value between 5 and 100</remarks>
    Public Property ConnectionTimeout() As Integer
        Get
            ' The stored value is milliseconds, and CInt rounds the division to the nearest
            ' even integer on a tie. For example, 30000 reads back as 30, and a stored 2500
            ' would read back as 2.
            Return CInt(ShippingUtilities.TimeoutMilliseconds / 1000)
        End Get
        Set(ByVal value As Integer)
            ' Values outside 5 to 100 are silently ignored, and the previous timeout stays in
            ' force. For example, 3 or 120 changes nothing, while 30 stores 30000.
            If IsNothing(value) OrElse value < 5 OrElse value > 100 Then
            Else
                ' The timeout is held on ShippingUtilities by type name, not on this instance,
                ' so setting it on one UPSShippingService changes it for all of them.
                ShippingUtilities.TimeoutMilliseconds = value * 1000
            End If
        End Set
    End Property
    ''' <summary>
    ''' Tests if assigned printer value is valid printer as indicated by that printer being among the list of currently available printers
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>A printer value can be assigned using the AssignPrinter call</remarks>
    Public ReadOnly Property IsAssignedPrinterValid() As Boolean
        Get
            Return p_LabelPrinter.IsAssignedPrinterValid
        End Get
    End Property
#End Region

#Region "Printing Methods"

    ''' <summary>
    ''' Prints the International Shipping Notice
    ''' </summary>
    ''' <param name="ShipmentResponse"></param>
    ''' <param name="ErrorMessage"></param>
    ''' <returns>True for Success, False for Failure (information about success or failure stored in ErrorMessage)</returns>
    ''' <remarks></remarks>
    Public Function PrintInternationalShippingNotice(ByVal ShipmentResponse As ShipmentResponse, ByRef ErrorMessage As String) As Boolean
        ' The licence checker is passed to every print call along with the shipment data.
        ' Failure details come back through ErrorMessage, not an exception from this method.
        Return p_LabelPrinter.PrintInternationalNotice(ShipmentResponse, ErrorMessage, p_Key)
    End Function
    ''' <summary>
    ''' Prints the High Value Report
    ''' </summary>
    ''' <param name="ShipmentResponse"></param>
    ''' <param name="ErrorMessage"></param>
    ''' <returns>True for Success, False for Failure (information about success or failure stored in ErrorMessage)</returns>
    ''' <remarks></remarks>
    Public Function PrintHighValueReport(ByVal ShipmentResponse As ShipmentResponse, ByRef ErrorMessage As String) As Boolean
        Return p_LabelPrinter.PrintHighValueReport(ShipmentResponse, ErrorMessage, p_Key)
    End Function

    ''' <summary>
    ''' Prints the label for a single package Result Object
    ''' </summary>
    ''' <param name="PackageResult"></param>
    ''' <param name="ErrorMessage"></param>
    ''' <returns>True for Success, False for Failure (information about success or failure stored in ErrorMessage)</returns>
    ''' <remarks></remarks>
    Public Function PrintLabel(ByVal PackageResult As PackageResult, ByRef ErrorMessage As String) As Boolean
        Return p_LabelPrinter.PrintLabel(PackageResult, ErrorMessage, p_Key)
    End Function
    ''' <summary>
    ''' Prints labels for an array of package result objects
    ''' </summary>
    ''' <param name="PackageResults"></param>
    ''' <param name="ErrorMessage"></param>
    ''' <returns>True for Success, False for Failure (information about success or failure stored in ErrorMessage)</returns>
    ''' <remarks></remarks>
    Public Function PrintLabels(ByVal PackageResults() As PackageResult, ByRef ErrorMessage As String) As Boolean
        Return p_LabelPrinter.PrintLabels(PackageResults, ErrorMessage, p_Key)
    End Function


    Public Function PrintLabels(ByVal ShipmentResponse As ShipmentResponse, ByRef ErrorMessage As String) As Boolean
        ' This overload prints from a whole ShipmentResponse, while the array overload prints
        ' the given package results only.
        Return p_LabelPrinter.PrintShipment(ShipmentResponse, ErrorMessage, p_Key)
    End Function

#End Region
    ''' <summary>
    ''' Returns array of strings representing the currently installed printers.
    ''' </summary>
    ''' <returns>Returns array of strings representing the currently installed printers.</returns>
    ''' <remarks></remarks>
    Public Function GetListOfAvailablePrinters() As String()
        Return p_LabelPrinter.GetInstalledPrinters()
    End Function
    ''' <summary>
    ''' Sets the assigned printer value to the empty string
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UnAssignPrinter()
        ' Clearing the printer does not recalculate the machine hash, unlike AssignPrinter.
        ' IsPrinterAssigned reports False afterwards.
        p_LabelPrinter.AssignedPrinter = ""
    End Sub
    ''' <summary>
    ''' Assigns a string the class can later use to use a particular printer for Shipping Label printing
    ''' </summary>
    ''' <param name="PrinterNameToAssign"></param>
    ''' <remarks></remarks>
    Public Sub AssignPrinter(ByVal PrinterNameToAssign As String)
        ' The machine hash is recalculated on every assignment, before the new name is stored.
        ' The name itself is not checked here; IsAssignedPrinterValid compares it to the
        ' installed printers later.
        p_Key.ReCalculateMachineHash()
        p_LabelPrinter.AssignedPrinter = PrinterNameToAssign
    End Sub
    ''' <summary>
    ''' Tests if assigned printer value is empty string
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsPrinterAssigned() As Boolean
        Get
            Return p_LabelPrinter.IsPrinterAssigned
        End Get
    End Property
    Public ReadOnly Property GetAssignedPrinterName() As String
        Get
            Return p_LabelPrinter.GetAssignedPrinterName
        End Get
    End Property

    Public Property ProxyPort() As Integer
        Get
            ' Proxy settings live on ShippingUtilities.Config, reached by type name. All
            ' instances therefore share one proxy configuration, unlike the UPS credentials,
            ' which belong to each instance.
            Return ShippingUtilities.Config.ProxyPort
        End Get
        Set(ByVal value As Integer)
            ShippingUtilities.Config.ProxyPort = value
        End Set
    End Property
    Public Property ProxyPassword() As String
        Get
            Return ShippingUtilities.Config.ProxyPassword
        End Get
        Set(ByVal value As String)
            ShippingUtilities.Config.ProxyPassword = value
        End Set
    End Property
    Public Property ProxyID() As String
        Get
            Return ShippingUtilities.Config.ProxyID
        End Get
        Set(ByVal value As String)
            ShippingUtilities.Config.ProxyID = value
        End Set
    End Property
    Public Property ProxyEnabled() As Boolean
        Get
            Return ShippingUtilities.Config.ProxyEnabled
        End Get
        Set(ByVal value As Boolean)
            ShippingUtilities.Config.ProxyEnabled = value
        End Set
    End Property
    Public Property ProxyDomain() As String
        Get
            Return ShippingUtilities.Config.ProxyDomain
        End Get
        Set(ByVal value As String)
            ShippingUtilities.Config.ProxyDomain = value
        End Set
    End Property
    Public Property ProxyAddress() As String
        Get
            Return ShippingUtilities.Config.ProxyAddress
        End Get
        Set(ByVal value As String)
            ShippingUtilities.Config.ProxyAddress = value
        End Set
    End Property

    Private p_LabelPrinter As LabelPrinter
End Class
