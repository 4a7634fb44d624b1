' Declares reading the layouts assigned to a request template version and updating them by
' comparing a new list with an old one.
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Namespace FWB.FormulationType
    Public Interface IFormulationTypeAssignedLayouts

        Function GetAssignedLayouts(aRequestTemplate As Decimal, aRequestTemplateVersion As Decimal) As AssignedFormulationTypeLayouts

        ''' <summary>
        ''' Template id and version are nullable here, unlike in GetAssignedLayouts.
        ''' </summary>
        Sub Update(aNewList As AssignedFormulationTypeLayouts, aOldList As AssignedFormulationTypeLayouts, aRtId As Nullable(Of Decimal), aRtVersion As Nullable(Of Decimal))

    End Interface
End Namespace
