' Declares code generation from a mask and evaluation of a value, both optionally scoped by object
' id and object type.
Namespace Common
    Public Interface IUniqueCodeGenerator
        ''' <summary>
        ''' Generate accepts a null reference date, whereas Evaluate requires one; both default the
        ''' object type to "rq".
        ''' </summary>
        Function Generate(aUniqueCodeMask As String, aReferenceDate As Nullable(Of DateTimeOffset), Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq") As String
        Function Evaluate(aValue As String, aReferenceDate As DateTimeOffset, Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq") As String
    End Interface
End Namespace
