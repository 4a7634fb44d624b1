''' <summary>
''' Holds error details: number, severity, state, procedure, line and message. The numeric fields
''' are Nullable, so missing values read as Nothing rather than zero.
''' </summary>
Public Class RndprCreateExternalLoginUser_Result

Public Property ErrorNumber As Nullable(Of Integer)
Public Property ErrorSeverity As Nullable(Of Integer)
Public Property ErrorState As Nullable(Of Integer)
Public Property ErrorProcedure As String
Public Property ErrorLine As Nullable(Of Integer)
Public Property ErrorMessage As String

End Class
