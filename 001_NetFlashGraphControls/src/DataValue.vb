' Holds one graph data point: a label, a decimal value, a URL, a popup label and an optional
' color. Every field is a plain read/write property with no validation, so any value, including
' Nothing strings, is stored as given.
Option Explicit On 
Option Strict On
Public Class DataValue

	Private _Label As String
	Private _Value As Decimal
	Private _URL As String
	Private _PopupLabel As String
	''' <summary>
	''' Starts as Color.Empty, which lets code tell an unset color from a chosen one; neither
	''' constructor sets it.
	''' </summary>
	Private _ItemColor As System.Drawing.Color = Drawing.Color.Empty

	Public Sub New()
	End Sub

	''' <summary>
	''' Leaves ItemColor at Color.Empty; the DataValues Add overload that takes a color sets it
	''' afterwards.
	''' </summary>
	Public Sub New(ByVal label As String, ByVal value As Decimal, ByVal url As String, ByVal popupLabel As String)
		Me._Label = label
		Me._Value = value
		Me._URL = url
		Me._PopupLabel = popupLabel
	End Sub

	Public Property ItemColor() As System.Drawing.Color
		Get
			Return Me._ItemColor
		End Get
		Set(ByVal Value As System.Drawing.Color)
			Me._ItemColor = Value
		End Set
	End Property

	Public Property Label() As String
		Get
			Return Me._Label
		End Get
		Set(ByVal Value As String)
			Me._Label = Value
		End Set
	End Property

	Public Property Value() As Decimal
		Get
			Return Me._Value
		End Get
		Set(ByVal Value As Decimal)
			Me._Value = Value
		End Set
	End Property

	Public Property URL() As String
		Get
			Return Me._URL
		End Get
		Set(ByVal Value As String)
			Me._URL = Value
		End Set
	End Property

	Public Property PopupLabel() As String
		Get
			Return Me._PopupLabel
		End Get
		Set(ByVal Value As String)
			Me._PopupLabel = Value
		End Set
	End Property

End Class
