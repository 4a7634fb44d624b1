' Snapshots a task key DTO into an ITaskKeyDefinition. The identity and display fields are fixed
' at construction, while the default value and the flags can still be set afterward.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model

Namespace Task

Public Class TaskKeyDefinition
    Implements ITaskKeyDefinition

    ''' <summary>
    ''' Every value is read from the DTO once, so later changes to the DTO are not reflected here,
    ''' and a DTO of Nothing throws at the first access.
    ''' </summary>
    Sub New(aTaskKeyDto As TaskKeyDTO)
        ' The underscore fields are the backing fields of the read-only auto-properties, which can
        ' only be assigned in the constructor.
        Me._TaskId = aTaskKeyDto.Task
        Me._Version = aTaskKeyDto.Version
        ' The DTO's ColumnID becomes the key identifier.
        Me._TaskKeyId = aTaskKeyDto.ColumnID
        Me._Sequence = aTaskKeyDto.Sequence
        Me._DisplayTitle = aTaskKeyDto.DisplayTitle
        Me.DefaultValue = aTaskKeyDto.DefaultValue
        Me.IsHidden = aTaskKeyDto.IsHidden
        Me.IsProtected = aTaskKeyDto.IsProtected
        Me.IsMandatory = aTaskKeyDto.IsMandatory
        Me.UseMultilanguage = aTaskKeyDto.UseMultilanguage
        Me.SqlStatement = aTaskKeyDto.SqlStatement
    End Sub

    Public ReadOnly Property TaskId() As Decimal? Implements ITaskKeyDefinition.TaskId

    Public ReadOnly Property Version() As Decimal? Implements ITaskKeyDefinition.Version

    Public ReadOnly Property TaskKeyId() As String Implements ITaskKeyDefinition.TaskKeyId

    Public ReadOnly Property Sequence() As Decimal Implements ITaskKeyDefinition.Sequence

    Public ReadOnly Property DisplayTitle() As String Implements ITaskKeyDefinition.DisplayTitle

    Public Property DefaultValue() As String Implements ITaskKeyDefinition.DefaultValue

    Public Property IsHidden() As Boolean Implements ITaskKeyDefinition.IsHidden

    Public Property IsProtected() As Boolean Implements ITaskKeyDefinition.IsProtected

    Public Property IsMandatory() As Boolean Implements ITaskKeyDefinition.IsMandatory

    Public Property UseMultilanguage() As Boolean Implements ITaskKeyDefinition.UseMultilanguage

    Public Property SqlStatement() As String Implements ITaskKeyDefinition.SqlStatement

End Class

End Namespace
