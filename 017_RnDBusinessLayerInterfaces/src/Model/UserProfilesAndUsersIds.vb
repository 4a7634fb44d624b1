' Uses public fields; CountUp? As Decimal makes CountUp a nullable Decimal, like Seq.
Namespace Model
Public Class UserProfilesAndUsersIds
    Public Seq As Decimal?
    Public Ss As Decimal
    Public Up As Decimal?
    Public Us As Decimal?
    Public CountUp? As Decimal
    Public Description As String
    Public StatusDescription As String
End Class
End Namespace
