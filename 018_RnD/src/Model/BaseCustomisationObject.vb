' Abstract base for customization objects, with an empty overridable hook for clearing cached
' entity data.
Imports System.Linq.Expressions
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums

Namespace Model

    Public MustInherit Class BaseCustomisationObject

        Friend Overridable Sub Clearentitycache()
        End Sub

    End Class

End Namespace
