' Pairs an untyped sequence of values with a decimal Total.
Namespace Model
    Public Class TaskKeyValueListDTO

        ' Properties
        Public Property Values As IEnumerable(Of Object)
        Public Property Total As Decimal

    End Class
End Namespace
