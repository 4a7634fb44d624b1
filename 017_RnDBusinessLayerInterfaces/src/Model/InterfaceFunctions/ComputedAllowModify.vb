Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums

Namespace Model.InterfaceFunctions
	Public Class ComputedAllowModify

		''' <param name="aHasComposedAllowModify">If Access rights is read => nomodify</param>
		Public Shared Function GetComposedAllowModify(aHasComposedAllowModify As IHasComputedAllowModify) As AllowModify

			' Starts at Modify, and later checks never set Modify again. The NoModify check runs
			' last, so it overrides the rest. For example, AccessRight Read with AllowModify
			' Modify gives VisibleChildsModify; with AllowModify NoModify it gives NoModify.
			Dim mComposedAllowModify As AllowModify = AllowModify.Modify

			If aHasComposedAllowModify.AccessRight = AccessRight.Read Then
				mComposedAllowModify = AllowModify.VisibleChildsModify
			End If

			'------ Ausnahme - das Kind kann schreibgeschützt sein

			If aHasComposedAllowModify.AllowModify = AllowModify.ReadOnly _
				OrElse aHasComposedAllowModify.AllowModify = AllowModify.VisibleChildsModify _
				OrElse aHasComposedAllowModify.AllowModify = AllowModify.NoModify Then
				mComposedAllowModify = AllowModify.VisibleChildsModify
			End If

			'-------- wenn das Kind ein No Modify hat (weil Report) muss es auch diese Grundeinstllung abbekommen
			'         Oder wenn das KInd oder der Master die Access right = NoModify hat...

			If aHasComposedAllowModify.AllowModify = AllowModify.NoModify OrElse
				aHasComposedAllowModify.AccessRight = AccessRight.NoModify Then
				mComposedAllowModify = AllowModify.NoModify
			End If

			Return mComposedAllowModify
		End Function

	End Class
End Namespace
