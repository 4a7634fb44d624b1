' Plain holder for login data: username, password, an IsUMC flag, a claim and a signature.
Namespace Model

    Public Class UserCredentialsDTO
        Public Property Username As String
        Public Property Password As String
        Public Property IsUMC As Boolean
        Public Property Claim As String
        Public Property Signature As String
    End Class


End Namespace
