' Defines one key of a task version, ordered by sequence, with a display title, default value, an
' SQL statement and flags for hidden, protected, mandatory and multilanguage use.
Imports RnD.Common.Enums

Namespace Model

    Public Interface ITaskKeyDefinition

        ReadOnly Property TaskId As Nullable(Of Decimal)

        ReadOnly Property Version As Nullable(Of Decimal)

        ReadOnly Property TaskKeyId As String

        ReadOnly Property Sequence As Decimal

        ReadOnly Property DisplayTitle As String

        Property DefaultValue As String

        Property IsHidden As Boolean

        Property IsProtected As Boolean

        Property IsMandatory As Boolean

        Property UseMultilanguage As Boolean

        Property SqlStatement As String

    End Interface
End Namespace
