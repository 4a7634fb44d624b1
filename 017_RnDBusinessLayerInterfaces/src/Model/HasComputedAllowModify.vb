Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
	Public Class HasComputedAllowModify
		Inherits BaseDTO
		Implements IHasComputedAllowModify

		''' <summary>
		''' ComputedAllowModify returns any value other than NoModify unchanged; NoModify, the
		''' initial value, makes it compose the result instead.
		''' </summary>
		Private mAllowModify As AllowModify = AllowModify.NoModify

		''' <summary>
		''' The ALLOW_MODIFY of the object's status, which the business layer copies from the stored
		''' record; IHasAllowModify.AllowModify reaches it too.
		''' </summary>
		<IgnoreCompare>
		Public Property StatusAllowModify As AllowModify Implements IHasAllowModify.AllowModify

		''' <summary>
		''' The object's own value, which ComputedAllowModify composes from when it is NoModify.
		''' </summary>
		Public Overridable Property AllowModify As AllowModify
			Get
				Return mAllowModify
			End Get
			Set(value As AllowModify)
				mAllowModify = value
			End Set
		End Property

		Public Overridable Property AccessRight As AccessRight Implements IHasAccessRights.AccessRight

		<IgnoreCompare>
		Public ReadOnly Property ComputedAllowModify As AllowModify Implements IHasComputedAllowModify.ComputedAllowModify
			Get
				Dim mComputedAllowModify As AllowModify
				If mAllowModify = AllowModify.NoModify Then
					mComputedAllowModify = InterfaceFunctions.ComputedAllowModify.GetComposedAllowModify(Me)
				Else
					mComputedAllowModify = mAllowModify
				End If
				Return mComputedAllowModify
			End Get
		End Property

	End Class
End Namespace
