''' <summary>
''' One package of an accepted shipment. UpsShipmentProcessor fills it; callers and the label
''' printer read it. Where the reply and the readers use two names for one value, both names read
''' the same field.
''' </summary>
Public Class PackageResult
    ''' <summary>
    ''' Strings start at "" and the charge at 0, so a result that the processor never filled reads
    ''' as empty rather than Nothing; only the GIF image starts as Nothing.
    ''' </summary>
    Private _TrackingNumber As String = ""
    Private _ServiceOptionsChargesMonetaryValue As Decimal = 0
    Private _ServiceOptionsChargesCurrencyCode As String = ""
    Private _GraphicImageFormatCode As String = ""
    Private _GraphicImageFormatDescription As String = ""
    Private _GraphicImageGIF As System.Drawing.Image = Nothing
    Private _GraphicImageIsGIF As Boolean = False
    Private _GraphicImage As String = ""
    Private _HTMLImage As String = ""
    Private _Receipt As String = ""
    Private _ReceiptImageFormatCode As String = ""

    Public Property TrackingNumber() As String
        Get
            Return _TrackingNumber
        End Get
        Friend Set(ByVal Value As String)
            _TrackingNumber = Value
        End Set
    End Property
    Public Property ServiceOptionsChargesMonetaryValue() As Decimal
        Get
            Return _ServiceOptionsChargesMonetaryValue
        End Get
        Friend Set(ByVal Value As Decimal)
            _ServiceOptionsChargesMonetaryValue = Value
        End Set
    End Property
    ''' <summary>
    ''' This alias has no setter; its value arrives only through the Friend setter of
    ''' ServiceOptionsChargesMonetaryValue.
    ''' </summary>
    Public ReadOnly Property ServiceOptionCharge() As Decimal
        Get
            Return _ServiceOptionsChargesMonetaryValue
        End Get
    End Property
    Public Property ServiceOptionsChargesCurrencyCode() As String
        Get
            Return _ServiceOptionsChargesCurrencyCode
        End Get
        Friend Set(ByVal Value As String)
            _ServiceOptionsChargesCurrencyCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Alias with no setter; it follows ServiceOptionsChargesCurrencyCode, which holds the code as
    ''' text, not as a CurrencyCodes value.
    ''' </summary>
    Public ReadOnly Property ServiceOptionChargeCurrencyCode() As String
        Get
            Return _ServiceOptionsChargesCurrencyCode
        End Get
    End Property
    Public Property GraphicImageFormatCode() As String
        Get
            Return _GraphicImageFormatCode
        End Get
        Friend Set(ByVal Value As String)
            _GraphicImageFormatCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Alias with no setter over the format code, so LabelFormat and GraphicImageFormatCode can
    ''' never disagree.
    ''' </summary>
    Public ReadOnly Property LabelFormat() As String
        Get
            Return _GraphicImageFormatCode
        End Get
    End Property
    Public Property GraphicImageFormatDescription() As String
        Get
            Return _GraphicImageFormatDescription
        End Get
        Friend Set(ByVal Value As String)
            _GraphicImageFormatDescription = Value
        End Set
    End Property
    Public ReadOnly Property LabelFormatDescription() As String
        Get
            Return _GraphicImageFormatDescription
        End Get
    End Property
    ''' <summary>
    ''' Stays Nothing until the processor assigns an image; callers should check for Nothing before
    ''' drawing it.
    ''' </summary>
    Public Property GraphicImageGIF() As System.Drawing.Image
        Get
            Return _GraphicImageGIF
        End Get
        Friend Set(ByVal Value As System.Drawing.Image)
            _GraphicImageGIF = Value
        End Set
    End Property
    ''' <summary>
    ''' A separate field from the image; setting either one leaves the other unchanged.
    ''' </summary>
    Public Property GraphicImageIsGIF() As Boolean
        Get
            Return _GraphicImageIsGIF
        End Get
        Friend Set(ByVal Value As Boolean)
            _GraphicImageIsGIF = Value
        End Set
    End Property
    ''' <summary>
    ''' The label in the printer's own language (EPL or SPL), sent raw by the label printer.
    ''' </summary>
    Public Property GraphicImage() As String
        Get
            Return _GraphicImage
        End Get
        Friend Set(ByVal Value As String)
            _GraphicImage = Value
        End Set
    End Property
    ''' <summary>
    ''' Alias with no setter over _GraphicImage, so whatever the processor stores as the graphic
    ''' image is what LabelPrinterCode returns.
    ''' </summary>
    Public ReadOnly Property LabelPrinterCode() As String
        Get
            Return _GraphicImage
        End Get
    End Property
    Public Property HTMLImage() As String
        Get
            Return _HTMLImage
        End Get
        Friend Set(ByVal Value As String)
            _HTMLImage = Value
        End Set
    End Property
    ''' <summary>
    ''' Both receipt fields are plain text and stay "" when the reply carries no receipt.
    ''' </summary>
    Public Property Receipt() As String
        Get
            Return _Receipt
        End Get
        Friend Set(ByVal Value As String)
            _Receipt = Value
        End Set
    End Property
    Public Property ReceiptImageFormatCode() As String
        Get
            Return _ReceiptImageFormatCode
        End Get
        Friend Set(ByVal Value As String)
            _ReceiptImageFormatCode = Value
        End Set
    End Property
End Class
