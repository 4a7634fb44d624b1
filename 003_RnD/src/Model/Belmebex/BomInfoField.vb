' Holds the optional info card and info field ids and node numbers that a caller links to a BOM,
' just as they are passed in.
Namespace Model.Belmebex
	Public Class BomInfoField
		Public Sub New(ByVal infoCardId As Decimal?, ByVal infoCardNodeNumber As Decimal?, ByVal infoFieldId As Decimal?, ByVal infoFieldNodeNumber As Decimal?)
			Me.InfoCardId = infoCardId
			Me.InfoCardNodeNumber = infoCardNodeNumber
			Me.InfoFieldId = infoFieldId
			Me.InfoFieldNodeNumber = infoFieldNodeNumber
		End Sub

		Public Property InfoCardId As Decimal?
		Public Property InfoCardNodeNumber As Decimal?
		Public Property InfoFieldId As Decimal?
		Public Property InfoFieldNodeNumber As Decimal?
	End Class
End Namespace
