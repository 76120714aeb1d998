Option Strict On
Option Explicit On
Imports System.Xml
Imports System.Text
''' <summary>
''' Carries one response document with its error state and the request text. The error code and
''' message start as "" rather than Nothing.
''' </summary>
Friend Class ResponseBase

    Private _RequestBuilder As New StringBuilder

    Private _IsError As Boolean = False

    'this object represents an xml response from UPS
    Private _XMLResponse As New XmlDocument

    Private _TransactionErrorMessage As String = ""
    Private _TransactionErrorCodeValue As String = ""

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property TransactionErrorCode() As String
        Get
            Return _TransactionErrorCodeValue
        End Get
        Set(ByVal value As String)
            If IsNothing(value) = True Then Exit Property
            _TransactionErrorCodeValue = value.Trim
        End Set
    End Property

    Public Property TransactionErrorMessage() As String
        Get
            Return _TransactionErrorMessage
        End Get
        Set(ByVal Value As String)
            If IsNothing(Value) = True Then Exit Property
            ' The message is trimmed and upper-cased, so any comparison against it must use
            ' upper-case text.
            _TransactionErrorMessage = Value.Trim.ToUpper
        End Set
    End Property

    Public Property XMLResponse() As XmlDocument
        Get
            Return _XMLResponse
        End Get
        Set(ByVal Value As XmlDocument)
            ' Assigning Nothing keeps the current document, so XMLResponse never returns Nothing.
            If IsNothing(Value) = True Then Exit Property
            _XMLResponse = Value
        End Set
    End Property

    Public Property IsError() As Boolean
        Get
            Return _IsError
        End Get
        Set(ByVal Value As Boolean)
            If IsNothing(Value) = True Then Exit Property
            _IsError = Value
        End Set
    End Property

    Public Property RequestBuilder() As StringBuilder
        Get
            Return _RequestBuilder
        End Get
        Set(ByVal Value As StringBuilder)
            ' Unlike the other setters this one has no Nothing check, so RequestBuilder can be set
            ' to Nothing.
            _RequestBuilder = Value
        End Set
    End Property
End Class
