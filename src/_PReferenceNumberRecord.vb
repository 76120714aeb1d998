Option Strict On
Option Explicit On
''' <summary>
''' Holds one reference number as a code and a value; the code setter stores whatever
''' UpsShippingHelpers.ResolveReferenceCodeAlias returns, while the value setter trims its input.
''' </summary>
Public Class _PReferenceNumberRecord

    ''' <summary>
    ''' Starts empty, so the getter returns an empty string until a non-Nothing value is set.
    ''' </summary>
    Friend _referenceNumberValue As String = ""
    Friend _referenceNumberCode As String = ""

    Public Sub New()
        MyBase.New()
    End Sub
    Public Property ReferenceNumberCode() As String
        Get
            Return _referenceNumberCode
        End Get
        Set(ByVal Value As String)
            ' Unlike ReferenceNumberValue there is no Nothing check here; whatever
            ' ResolveReferenceCodeAlias returns for the input is stored.
            _referenceNumberCode = UpsShippingHelpers.ResolveReferenceCodeAlias(Value)
        End Set
    End Property
    Public Property ReferenceNumberValue() As String
        Get
            Return _referenceNumberValue
        End Get
        Set(ByVal Value As String)
            ' Assigning Nothing keeps the earlier value rather than clearing it.
            If IsNothing(Value) Then Exit Property
            _referenceNumberValue = Value.Trim
        End Set
    End Property
End Class
