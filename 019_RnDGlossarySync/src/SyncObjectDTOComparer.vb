' Orders SyncObjectDTO items by a fixed rank per object type, so sorting puts, for example,
' countries and regulations ahead of components, layouts and tasks.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Public Class SyncObjectDTOComparer
    Implements IComparer(Of SyncObjectDTO)

    ''' <summary>
    ''' Ranks run from 1 for Country to 30 for UsersGroup; a type missing from this table makes
    ''' Compare throw KeyNotFoundException.
    ''' </summary>
    Private mComparerValues As New Dictionary(Of ObjectType, Short) From
            {{ObjectType.Country, 1}, {ObjectType.Regulation, 2}, {ObjectType.Synonym, 3},
            {ObjectType.CustomerDefinedLink, 4},
            {ObjectType.Component, 5}, {ObjectType.ParameterProfile, 6}, {ObjectType.MaterialSpec, 7},
            {ObjectType.MaterialSpecSubstance, 8},
            {ObjectType.SpecVersion, 9},
            {ObjectType.DnTaskTemplate, 10}, {ObjectType.Layout, 11},
            {ObjectType.DnProject, 12},
            {ObjectType.DnMilestone, 13},
            {ObjectType.DnkdWorkflow, 14}, {ObjectType.DnWorkflowTaskNode, 15},
            {ObjectType.InfoProfile, 16}, {ObjectType.Formula, 17},
            {ObjectType.DnReportTemplate, 18}, {ObjectType.DnTaskReport, 19},
            {ObjectType.Resource, 20}, {ObjectType.Location, 21},
            {ObjectType.DocumentTemplate, 22}, {ObjectType.DocumentInstance, 23},
            {ObjectType.Portfolio, 24},
            {ObjectType.RefDoc, 25}, {ObjectType.ReferenceSpec, 26},
            {ObjectType.Task, 27},
            {ObjectType.ExtensionDn, 28}, {ObjectType.ExtensionLn, 29},
            {ObjectType.UsersGroup, 30}}

    Public Function Compare(x As SyncObjectDTO, y As SyncObjectDTO) As Integer Implements IComparer(Of SyncObjectDTO).Compare
        ' Component (5) against Layout (11) gives a negative result, so the component sorts first;
        ' two DTOs of the same type compare as 0 regardless of their other fields.
        Return mComparerValues(x.Type).CompareTo(mComparerValues(y.Type))
    End Function
End Class
