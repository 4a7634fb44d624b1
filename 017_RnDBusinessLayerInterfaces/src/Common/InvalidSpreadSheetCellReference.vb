' Defines a serializable exception whose three constructors pass an optional message and inner
' exception straight to Exception.
Namespace Common
    <Serializable()>
    Public Class InvalidSpreadSheetCellReference
        Inherits Exception

        Public Sub New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String,
                       innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class
End Namespace
