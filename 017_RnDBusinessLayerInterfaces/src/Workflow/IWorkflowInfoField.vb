' Reads the fields of one workflow info card and saves changes to single fields, to lists of
' fields and to field documents; each write takes new and old DTOs.
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Workflow
    Public Interface IWorkflowInfoField
        ''' <summary>
        ''' aFetchValueList is optional and defaults to True when the caller leaves it out.
        ''' </summary>
        Function GetLazy(aSpecId As Decimal, ByVal aInfoCardNodeNumber As Decimal, Optional ByVal aFetchValueList As Boolean = True) As IQueryable(Of InfoFieldFullDTO)
        Sub Update(ByVal aNewInfoFieldDTO As InfoFieldDTO, ByVal aOldInfoFieldDTO As InfoFieldDTO)
        Sub UpdateInfoFields(ByVal aNewInfoFields As IEnumerable(Of InfoFieldDTO), ByVal aOldInfoFields As IEnumerable(Of InfoFieldDTO))
        Sub UpdateInfoFieldDocuments(ByVal aNewInfoFieldDto As InfoFieldDTO, ByVal aOldInfoFieldDto As InfoFieldDTO)



    End Interface
End Namespace
