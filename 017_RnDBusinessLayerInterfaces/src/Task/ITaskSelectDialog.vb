' Declares select-dialog operations for a task. They compute the dialog result from a task id,
' version and substitution string, prepare a task definition when the dialog opens from an info
' field on an info card, and fetch the task's SQL statement.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Task
    Public Interface ITaskSelectDialog

        Function GetSelectDialogResult(ByVal aTaskId As Decimal, aVersion As Decimal, ByVal aSubstitutionValues As String) As String
        Function OnOpenDialog(ByVal aTaskId As Decimal, aInfoFieldId As Decimal, aInfoFieldNodeNumber As Decimal, aInfoCardId As Decimal, aInfoCardNodeNumber As Decimal, aRootDTO As IHasInfoCards) As TaskDefinitionFullDTO
        Function GetSqlStatement(ByVal aTaskId As Decimal, ByVal aVersion As Decimal) As String
    End Interface
End Namespace
