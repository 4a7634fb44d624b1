' Extends the competence header with its trainings, training details and an assigned document. The
' document property fulfils IHasDocument, and YAXLib serialises the class under the name
' Competence.
Imports RnD.BusinessLayer.Interfaces.Validation
Imports RnD.Model.SimpleCache
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports YAXLib

Namespace Model

    <YAXSerializeAs("Competence")>
    Public Class CompetenceFullDTO
        Inherits CompetenceHeaderDTO
        Implements IHasDocument

        Property Trainings As IEnumerable(Of RequestTemplateHeaderDTO)
        Property AssignedDocument As DocumentHeaderDTO Implements IHasDocument.AssignedDocument
        Property TrainingsDetails As IEnumerable(Of TrainingTemplateDetailsDTO)

    End Class
End Namespace
