' Holds the e-mail settings for notifying the receiver about a return: recipients, sender name and
' address, subject, memo, an undeliverable-mail address and an on/off flag. Each setter ignores
' Nothing and keeps the prior value.
Option Strict On
Option Explicit On
Public Class _PReceiverReturnNotificationContainer
    Private _UndeliverableEmailAddressValue As String = ""
    Private _EmailSubjectValue As String = ""
    Private _EmailAddresses_Value As String = ""
    Private _EmailMemoValue As String = ""
    Private _EmailFromNameValue As String = ""
    Private _EmailFromAddressValue As String = ""
    Public Property EmailSubject() As String
        Get
            Return _EmailSubjectValue
        End Get
        Set(ByVal Value As String)
            ' The subject is stored exactly as given, without the trimming the other text setters
            ' apply.
            If IsNothing(Value) Then Exit Property
            _EmailSubjectValue = Value
        End Set
    End Property
    Public Property UndeliverableEmailAddress() As String
        Get
            Return _UndeliverableEmailAddressValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            ' The trimmed value goes through ShippingUtilities.ExtractEmail, so the stored value
            ' is that helper's result rather than the text passed in; EmailFromAddress_Required
            ' works the same way.
            _UndeliverableEmailAddressValue = ShippingUtilities.ExtractEmail(Value.Trim)
        End Set
    End Property
    ''SPECIFIES WHERE THE OUTBOUND EMAIL IS TO BE SENT
    Public Property EmailAddresses_Required() As String
        Get
            Return _EmailAddresses_Value
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            ' Only trimmed, with no ExtractEmail step, unlike the single-address properties.
            _EmailAddresses_Value = Value.Trim
        End Set
    End Property

    Public Property EmailMemo() As String
        Get
            Return _EmailMemoValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _EmailMemoValue = Value.Trim
        End Set
    End Property
    Public Property EmailFromName() As String
        Get
            Return _EmailFromNameValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _EmailFromNameValue = Value.Trim
        End Set
    End Property
    Public Property EmailFromAddress_Required() As String

        Get
            Return _EmailFromAddressValue
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) Then Exit Property
            _EmailFromAddressValue = ShippingUtilities.ExtractEmail(Value.Trim)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to False.
    ''' </summary>
    Private _ReceiverReturnNotificationFlagValue As Boolean = False
    Public Property ReceiverReturnNotificationFlag() As Boolean
        Get
            Return _ReceiverReturnNotificationFlagValue
        End Get
        Set(ByVal Value As Boolean)
            If IsNothing(Value) Then Exit Property
            _ReceiverReturnNotificationFlagValue = Value
        End Set
    End Property
End Class
