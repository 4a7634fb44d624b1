' Extends the scheduler header with a list of access rights, marked PreventCustomExport, and an
' Attributes collection that satisfies IHasAttributes.
#Region "Imports"

Imports RnD.Common.Attributes
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

#End Region

Namespace Model

    Public Class SchedulerFullDTO
        Inherits SchedulerHeaderDTO
        Implements IHasAttributes

#Region "Relation Properties"

        <PreventCustomExport> Public Property AccessRights As List(Of AccessRightDTO)

#End Region

        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

    End Class

End Namespace
