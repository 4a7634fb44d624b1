' Pairs a user id with a flag that says whether that user must approve.
Namespace Model
    Public Interface IUserCustomApproval

        Property UserID As Decimal
        Property MustApprove As Boolean


    End Interface
End Namespace
