''' <summary>
''' Keys of the BusinessExceptions resource that the specifications hand to GetTranslatedException.
''' </summary>
Public NotInheritable Class ExceptionLocalization
    Public Const SpecificationContext As String = "SpecificationContext"
End Class
