' Extends the full request DTO with one extra save flag, backed by a private field.
Namespace Model
    Public Class RequestGridRowDTO
        Inherits RequestFullDTO

        ''' <summary>
        ''' Starts as True, so a row counts as savable unless a caller clears the flag.
        ''' </summary>
        Private _ShouldSaveChanges As Boolean = True
        Public Property ShouldSaveChanges As Boolean
            Get
                Return _ShouldSaveChanges
            End Get
            Set(value As Boolean)
                _ShouldSaveChanges = value
            End Set
        End Property
    End Class
End Namespace
