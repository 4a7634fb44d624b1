Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History

''' <summary>Represents a detail of a history of changes.</summary>
Public Class RndvEnIcHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity


    ''' <summary>Gets or sets the ID of the containing document whose details is changed.</summary>
    ''' <returns></returns>
    <Attributes.EntityKey(1)>
    Public Property EN As Decimal
    ''' <summary>
    ''' Same three-part key as RndvEnIcHs: EN, IC, ICNODE in that order. TR_SEQ and EV_SEQ are
    ''' outside the key.
    ''' </summary>
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    ''' <summary>
    ''' ICNODE is a key part here, unlike in RndvEnIcAuHsDetails. Keep the two classes' keys in mind
    ''' when changing either.
    ''' </summary>
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal


    ''' <summary>Gets or sets the ID of the log holding this detail.</summary>
    ''' <returns></returns>
    Public Property TR_SEQ As Decimal

	''' <summary>Gets or sets the ID of the event triggered this change.</summary>
	''' <returns></returns>
	Public Property EV_SEQ As Decimal

	''' <summary>Gets or sets the name of the changed property of the <see cref='RnD.Common.Entities.Units.IUnit'/>.</summary>
	''' <returns></returns>
	Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY

	''' <summary>Gets or sets the value of the changed property before the change.</summary>
	''' <returns></returns>
	Public Property [OLD_VALUE] As String Implements IExtendedAuditEntity.OLD_VALUE

	''' <summary>Gets or sets the value of the changed property after the change.</summary>
	''' <returns></returns>
	Public Property [NEW_VALUE] As String Implements IExtendedAuditEntity.NEW_VALUE

#Region "Overrides"

	''' <summary>
	''' Output comes from RnDConnection.GetStringFunction, shared by every entity here.
	''' </summary>
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

#End Region

End Class
