' Typed list of DataValue items built on CollectionBase. Each Add overload funnels into the first,
' which appends the item and returns it so the caller can keep setting its properties.
Option Explicit On 
Option Strict On
Public Class DataValues
	Inherits CollectionBase

	Default Public ReadOnly Property Item(ByVal index As Integer) As DataValue
		Get
			Return CType(InnerList(index), DataValue)
		End Get
	End Property

	Public Function Add(ByVal dataValue As DataValue) As DataValue
		' Goes straight to InnerList, so CollectionBase's OnInsert hooks are not raised and
		' Nothing is accepted.
		InnerList.Add(dataValue)
		Return dataValue
	End Function

	Public Function Add(ByVal label As String, ByVal value As Decimal, ByVal url As String, ByVal popupLabel As String) As DataValue

		Dim dv As New DataValue(label, value, url, popupLabel)
		Return Add(dv)

	End Function

	Public Function Add(ByVal label As String, ByVal value As Decimal, ByVal url As String, ByVal popupLabel As String, ByVal itemColor As System.Drawing.Color) As DataValue

		Dim dv As New DataValue(label, value, url, popupLabel)
		dv.ItemColor = itemColor
		Return Add(dv)

	End Function

	''' <summary>
	''' Reverses the order in place, e.g. items A,B,C at indexes 0 to 2 become C,B,A.
	''' </summary>
	Public Sub Reverse()
		InnerList.Reverse()
	End Sub
End Class
