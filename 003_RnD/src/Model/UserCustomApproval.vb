Imports RnD.Common.CustomFunctions

Namespace Model
Public Class UserCustomApproval
    Implements IUserCustomApproval

    ''' <summary>
    ''' MustApprove defaults to True, so a user given only an ID is treated as needing approval
    ''' rather than as an error case.
    ''' </summary>
    Public Sub New(ByVal aUserID As Decimal, Optional aMustApprove As Boolean = True)
        Me.UserID = aUserID
        Me.MustApprove = aMustApprove
    End Sub

#Region "Properties"

    Public Property UserID As Decimal Implements IUserCustomApproval.UserID

    ''' <summary>
    ''' In case the permission is denied, the custom function needs to specify if the approvals
    ''' are required or not. 
    ''' True = The user cannot edit, since the value has to be approved.
    ''' False= The user cannot edit, esle a big error occrrured (eq. Superviser not set for the user)
    ''' </summary>
    Public Property MustApprove As Boolean Implements IUserCustomApproval.MustApprove

#End Region
End Class
End Namespace
