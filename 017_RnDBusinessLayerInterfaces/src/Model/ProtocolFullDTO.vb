' Extends the protocol header with the protocol's child collections, so one object carries the
' header fields together with access rights, attributes, cell and info profiles, sample types,
' condition sets and time points.
Imports RnD.Common.Attributes
Imports System.ComponentModel.DataAnnotations

Namespace Model
<HasUpshotModel("Validation.Protocol")>
Public Class ProtocolFullDTO
    Inherits ProtocolHeaderDTO

    ''' <summary>
    ''' AccessRights is typed as a List, unlike the other collections, which are exposed only as
    ''' IEnumerable.
    ''' </summary>
    Public Property AccessRights As List(Of AccessRightDTO)
    Public Property Attributes As IEnumerable(Of AttributeDTO)
    Public Property CellInfoProfiles As IEnumerable(Of ProtocolCellInfoProfileDTO)
    Public Property CellParameterProfiles As IEnumerable(Of ProtocolCellParameterProfileDTO)
    Public Property CellSampleTypes As IEnumerable(Of ProtocolCellSampleTypeFullDTO)
    ''' <summary>
    ''' Condition sets and their conditions are two separate flat sequences, not nested, so any link
    ''' between them has to come from data each item carries.
    ''' </summary>
    Public Property ConditionSets As IEnumerable(Of ProtocolConditionSetDTO)
    Public Property ConditionSetConditions As IEnumerable(Of ProtocolConditionSetConditionDTO)
    Public Property InfoProfiles As IEnumerable(Of ProtocolInfoProfileDTO)
    Public Property TimePoints As IEnumerable(Of ProtocolTimePointDTO)
End Class
End Namespace
