' Extends the shared action bar button metadata with one string, CustomFunction, kept in a private
' backing field.
Imports RnD.Common.Model.ActionBarButtons

Namespace Model
Public Class ActionBarButtonMetadataDTO
    Inherits ActionBarButtonMetadata


    Private _CustomFunction As String
    Public Property CustomFunction As String
        Get
            Return _CustomFunction
        End Get
        Set(value As String)
            _CustomFunction = value
        End Set
    End Property
End Class
End Namespace
