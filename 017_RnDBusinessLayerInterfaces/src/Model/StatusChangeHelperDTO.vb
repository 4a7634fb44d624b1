Namespace Model

    ''' <summary>
    ''' DTO that encapsulates logic to change status
    ''' </summary>
    Public Class StatusChangeHelperDTO
        ''' <summary>
        ''' Plain public fields with no defaults. Each one is Nothing until a caller assigns it.
        ''' </summary>
        Public Objects As List(Of String)
        Public Comment As String
        Public NextStatus As Decimal?
        Public Credentials As UserCredentialsDTO

    End Class
End Namespace
