' Pairs a description text with a name-keyed bag of values.
Namespace Attribute
    Public Class AttributeAuditDetails
        Public Property What As String
        Public Property Values As Dictionary(Of String, Object)
    End Class
End Namespace
