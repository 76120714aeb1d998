''' <summary>
''' Holds a freight-collect account number and postal code; both start empty, each setter trims and
''' upper-cases its input, and assigning Nothing leaves the previous value unchanged.
''' </summary>
Public Class _PFreightCollectContainer

	Private _freightAccountNumber As String = ""
	Private _freightPostalCode As String = ""

	Public Property FreightCollectPostalCode() As String

		Get
			Return _freightPostalCode
		End Get

		Set(ByVal value As String)
			If Not IsNothing(value) Then _freightPostalCode = value.Trim.ToUpper
		End Set
	End Property

	Public Property FreightCollectUPSAccountNumber() As String

		Get
			Return _freightAccountNumber
		End Get

		Set(ByVal value As String)
			If Not IsNothing(value) Then _freightAccountNumber = value.Trim.ToUpper
		End Set
	End Property

End Class
