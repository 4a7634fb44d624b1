' Declares lookup, creation, update and versioning for components, plus component attribute
' queries. GetFull needs both id and version, while GetActive needs only the id. CreateNewVersion
' and GetEditableVersion take nullable keys.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Belmebex.Component

Public Interface IComponent

    Function GetHeaders() As IQueryable(Of ComponentHeaderDTO)
    ''' <summary>
    ''' This paged overload takes task filters and an order string and returns an ODataWrapper.
    ''' aIncludeCount defaults to False.
    ''' </summary>
    Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aIncludeCount As Boolean = False) As ODataWrapper(Of ComponentHeaderDTO)
    Function GetFull(id As Decimal, version As Decimal) As ComponentFullDTO
    Function GetActive(id As Decimal) As ComponentFullDTO

    ''' <summary>
    ''' Returns a list, so a short description is not treated as unique.
    ''' </summary>
    Function GetComponentFullDto(shortDescription As String) As List(Of ComponentFullDTO)

    ''' <summary>
    ''' The new component comes first and the old one second.
    ''' </summary>
    Sub UpdateComponent(aNewComponent As ComponentFullDTO, aOldComponent As ComponentFullDTO)

    Function CreateComponent() As ComponentFullDTO

    ''' <summary>
    ''' Both keys are nullable, and a new component DTO is returned.
    ''' </summary>
    Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As ComponentFullDTO
    Function GetEditableVersion(aId As Decimal?) As ComponentFullDTO
    Sub LoadDetails(aComponentDetails As FWB.Model.FormulationComponentDetailsDTO)

End Interface

Public Interface IComponentAttributes
    Function GetFull(aComponentId As Decimal?, aComponentVersion As Decimal?) As IQueryable(Of AttributeDTO)
    ''' <summary>
    ''' aWithValueList defaults to False, and both keys are nullable.
    ''' </summary>
    Function GetHeaders(aComponentId As Nullable(Of Decimal), aComponentVersion As Nullable(Of Decimal), 
                        Optional aWithValueList As Boolean = False) As IQueryable(Of AttributeDTO)
End Interface

End Namespace
