' Field-only containers for workflow approval data. They hold lists of user profiles and users,
' and approval variants add an approval date and a signed flag for each user. Because each
' approval type inherits its plain Info type, an approval record can be passed wherever the plain
' record is expected. ApprovalStatusInfo and UserStatusApproval attach an SS code and its
' description.
Namespace Model

	Public Class UserProfilesAndUsersInfo
		Public UserProfiles As List(Of UserProfileInfo)
		Public Users As List(Of UserInfo)
	End Class

	Public Class UserProfileInfo
		Public SEQ As Decimal?
		Public ID As Decimal
		Public Version As Decimal
		Public Description As String
		Public Number As Decimal?
		Public MaxNumber As Decimal
	End Class

	Public Class UserInfo
		Public SEQ As Decimal?
		Public ID As Decimal
		Public UserName As String
		Public Title As String
		Public FirstName As String
		Public MiddleName As String
		Public LastName As String
		Public Email As String

		''' <summary>
		''' Built again on each read from the three name fields through
		''' ContactHeaderDTO.GetFullName, so it follows any change to those fields and is never
		''' stored.
		''' </summary>
		Public ReadOnly Property FullName As String
			Get
				Return ContactHeaderDTO.GetFullName(FirstName, MiddleName, LastName)
			End Get
		End Property
	End Class

	Public Class UserApprovalInfo
		Inherits UserInfo

		Public ApprovalDate As DateTimeOffset?
		Public Signed As Boolean
	End Class

	Public Class UserProfileApprovalInfo
		Inherits UserProfileInfo

		Public Users As List(Of UserApprovalInfo)
	End Class

	Public Class ApprovalInfo
		Public UserProfilesApproval As List(Of UserProfileApprovalInfo)
		Public UsersApproval As List(Of UserApprovalInfo)
	End Class

	Public Class ApprovalStatusInfo
		Inherits UserProfilesAndUsersInfo

		Public SS As Decimal
		Public SS_Description As String
	End Class

	Public Class UserStatusApproval
		Public SS As Decimal
		Public SS_Description As String
		Public Users As List(Of UserApprovalInfo)
	End Class

End Namespace
