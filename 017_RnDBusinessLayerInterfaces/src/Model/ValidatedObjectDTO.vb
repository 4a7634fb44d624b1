' Names an object by type, ID and version, together with its short and long descriptions.
Imports RnD.Common.Enums

Namespace Model
    Public Class ValidatedObjectDTO

        Public Property ObjectType As ObjectType

        Public Property ShortDescription As String

        Public Property Description As String

        Public Property ID As Decimal

        Public Property Version As Decimal

    End Class
End Namespace
