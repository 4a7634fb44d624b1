' Exposes workspace operations to API callers by delegating to the business object factory and its
' EF context. Most operations come in pairs: the short-description overload resolves the RndvWp
' row through TryGetWorkspaceByShortDescription and forwards its WP value to the id overload. A
' missing workspace therefore raises a BusinessException before any change is made. Customisation
' objects are converted to DTOs and passed to the factory in one call, while plain assignable
' items are attached one at a time against the looked-up RndvWp entity. Updates and attribute
' changes work on DTOs taken from the API wrapper objects.
Imports RnD.API.Procedures
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.ExtensionMethods
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF.ExtensionMethods

Namespace API.Procedures
  Friend Class WorkspaceProcedures
    Inherits Procedure
    Implements IWorkspaceProcedures

    Public Sub New(aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
      MyBase.New(aBusinessFactorySession)
    End Sub

    Public Sub CreateWorkspace(aShortDescription As String, Optional aLifecycleId As Decimal? = Nothing,
                               Optional aLifecycleVersion As Decimal? = Nothing) _
      Implements IWorkspaceProcedures.CreateWorkspace

      ' Lifecycle id and version are optional and are passed on as Nothing when the caller omits
      ' them.
      BusinessObjectFactory.Workspaces.CreateWorkspace(aShortDescription, aLifecycleId, aLifecycleVersion)
    End Sub

    Public Function GetWorkspace(aWorkspaceId As Decimal) As IWorkspace _
      Implements IWorkspaceProcedures.GetWorkspace

      ' Loads the full workspace by id and wraps it in the API-facing Workspace together with the
      ' API reference, so the caller gets an object bound to this API instance.
      Dim lWorkspace = BusinessObjectFactory.Workspaces.GetFull(aWorkspaceId)
      Return New Workspace(lWorkspace, API)
    End Function

    Public Function GetWorkspace(aWorkspaceShortDescription As String) As IWorkspace _
      Implements IWorkspaceProcedures.GetWorkspace

      ' Two lookups happen here: the short description is first resolved to an RndvWp row, then
      ' its WP value is used to load the full workspace.
      Dim lDbEntity = TryGetWorkspaceByShortDescription(aWorkspaceShortDescription)
      Return New Workspace(BusinessObjectFactory.Workspaces.GetFull(lDbEntity.WP), API)
    End Function

    Public Sub DeleteWorkspace(aWorkspaceShortDescription As String) Implements IWorkspaceProcedures.DeleteWorkspace
      Dim lDbEntity = TryGetWorkspaceByShortDescription(aWorkspaceShortDescription)
      DeleteWorkspace(lDbEntity.WP)
    End Sub

    Public Sub DeleteWorkspace(aWorkspaceId As Decimal) Implements IWorkspaceProcedures.DeleteWorkspace
      ' Deletion by id is carried out through the factory's DeactivateWorkspace call, and the
      ' short-description overload ends up here as well.
      BusinessObjectFactory.Workspaces.DeactivateWorkspace(aWorkspaceId)
    End Sub

    Public Sub AssignToWorkspace(aWorkspaceShortDescription As String,
                                 aItems As List(Of ICustomisationObjectAssignableToWorkspace)) _
      Implements IWorkspaceProcedures.AssignToWorkspace

      Dim lDbEntity = TryGetWorkspaceByShortDescription(aWorkspaceShortDescription)
      AssignToWorkspace(lDbEntity.WP, aItems)
    End Sub

    Public Sub AssignToWorkspace(aWorkspaceId As Decimal,
                                 aItems As List(Of ICustomisationObjectAssignableToWorkspace)) _
      Implements IWorkspaceProcedures.AssignToWorkspace
      ' The whole list is converted up front and handed to the factory in a single call, so an
      ' empty list still reaches the factory as an empty DTO list.
      Dim lDtoList = GetDTOInstanceToAssign(aItems)
      BusinessObjectFactory.Workspaces.AssignToWorkspace(aWorkspaceId, lDtoList)
    End Sub

    Public Sub AssignToWorkspace(aWorkspaceShortDescription As String, aItems As List(Of IAssignableToWorkspace)) _
      Implements IWorkspaceProcedures.AssignToWorkspace
      Dim lDbEntity = TryGetWorkspaceByShortDescription(aWorkspaceShortDescription)
      AssignToWorkspace(lDbEntity.WP, aItems)
    End Sub

    Public Sub AssignToWorkspace(aWorkspaceId As Decimal, aItems As List(Of IAssignableToWorkspace)) _
      Implements IWorkspaceProcedures.AssignToWorkspace

      ' A separate Workspaces business layer is built on the shared generic session, so it works
      ' against the same EF context used for the FindFast lookup below.
      Dim lWorkspaceBusinessLayer As New BusinessLayer.EF.Workspace.Workspaces(BusinessObjectFactory.GenericFactorySession)
      ' The RndvWp entity is looked up once and reused for every item in the loop.
      Dim lWorkspace = BusinessObjectFactory.GenericFactorySession.Context.RndvWp.FindFast(BusinessObjectFactory.GenericFactorySession.Context,
                                                                            aWorkspaceId
                                                                            )
      ' Items are assigned one by one in list order; with an empty list only the lookup above
      ' runs.
      For Each item In aItems
        lWorkspaceBusinessLayer.AssignToWorkspace(lWorkspace, item)
      Next
    End Sub

    Public Sub RemoveFromWorkspace(aWorkspaceShortDescription As String,
                                   aItems As List(Of ICustomisationObjectAssignableToWorkspace)) _
      Implements IWorkspaceProcedures.RemoveFromWorkspace

      Dim lDbEntity = TryGetWorkspaceByShortDescription(aWorkspaceShortDescription)
      RemoveFromWorkspace(lDbEntity.WP, aItems)
    End Sub

    Public Sub RemoveFromWorkspace(aWorkspaceId As Decimal,
                                   aItems As List(Of ICustomisationObjectAssignableToWorkspace)) _
      Implements IWorkspaceProcedures.RemoveFromWorkspace
      ' Uses the same DTO conversion as assignment, so both directions identify objects the same
      ' way.
      Dim lDtoList = GetDTOInstanceToAssign(aItems)
      BusinessObjectFactory.Workspaces.RemoveFromWorkspace(aWorkspaceId, lDtoList)
    End Sub

    Public Sub RemoveFromWorkspace(aWorkspaceShortDescription As String, aItems As List(Of IAssignableToWorkspace)) _
      Implements IWorkspaceProcedures.RemoveFromWorkspace
      Dim lDbEntity = TryGetWorkspaceByShortDescription(aWorkspaceShortDescription)
      RemoveFromWorkspace(lDbEntity.WP, aItems)
    End Sub

    Public Sub RemoveFromWorkspace(aWorkspaceId As Decimal, aItems As List(Of IAssignableToWorkspace)) _
      Implements IWorkspaceProcedures.RemoveFromWorkspace
      Dim lWorkspaceBusinessLayer As New BusinessLayer.EF.Workspace.Workspaces(BusinessObjectFactory.GenericFactorySession)
      Dim lWorkspace = BusinessObjectFactory.GenericFactorySession.Context.RndvWp.FindFast(BusinessObjectFactory.GenericFactorySession.Context,
                                                                             aWorkspaceId
                                                                             )

      ' Removal mirrors the assignment overload: one entity lookup, then one call per item in list
      ' order.
      For Each item In aItems
        lWorkspaceBusinessLayer.RemoveFromWorkspace(lWorkspace, item)
      Next
    End Sub

    Public Sub UpdateWorkspace(aWorkspace As IWorkspace) Implements IWorkspaceProcedures.UpdateWorkspace
      Dim lWorkspaceLayer As New BusinessLayer.EF.Workspace.Workspaces(BusinessObjectFactory.GenericFactorySession)

      ' Both the initially loaded state and the current state are read from the wrapper, so the
      ' business layer receives the edited DTO together with the original one.
      Dim lInternalDTO = aWorkspace.GetInitialInternalDTO(Of BusinessLayer.Interfaces.Model.WorkspaceFullDTO)
      Dim lDTOToUpdate = aWorkspace.GetInternalDTO(Of BusinessLayer.Interfaces.Model.WorkspaceFullDTO)

      lWorkspaceLayer.UpdateWorkspaces(lDTOToUpdate, lInternalDTO)
    End Sub

    Public Sub AssignAttribute(aWorkspace As IWorkspace, aAttribute As IAttribute) Implements IWorkspaceProcedures.AssignAttribute
      Dim lDTO = aAttribute.GetInternalDTO(Of BusinessLayer.Interfaces.Model.AttributeDTO)()
      ' Setting ParentId to the workspace ID is what ties the attribute DTO to this workspace
      ' before the factory call.
      lDTO.ParentId = aWorkspace.ID

      BusinessObjectFactory.WorkspaceAttributes.AssignAttribute(lDTO)
    End Sub

    Public Sub RemoveAttribute(aWorkspace As IWorkspace, aAttribute As IAttribute) Implements IWorkspaceProcedures.RemoveAttribute
      Dim lDTO = aAttribute.GetInternalDTO(Of BusinessLayer.Interfaces.Model.AttributeDTO)()
      ' Same parent link as in AssignAttribute, so the delete is addressed to the attribute under
      ' this workspace.
      lDTO.ParentId = aWorkspace.ID
      ' Sequence is taken from aAttribute itself.
      lDTO.Sequence = aAttribute.Sequence
      BusinessObjectFactory.WorkspaceAttributes.DeleteAttribute(lDTO)
    End Sub

    ''' <summary>
    ''' Builds one DTO per input object by testing its runtime type against the supported
    ''' customisation kinds in a fixed order. The first matching branch decides which full DTO type
    ''' BusinessLayerAPI.GetInstance creates. The output keeps the input order, so position n in the
    ''' result corresponds to item n of aItems.
    ''' </summary>
    Private Function GetDTOInstanceToAssign(aItems As IEnumerable(Of ICustomisationObjectAssignableToWorkspace)) _
      As List(Of IAssignableToWorkspaceDTO)
      Dim lResult As New List(Of IAssignableToWorkspaceDTO)
      For Each lCustomizationObject In aItems
        Dim lCustomizationObjectDto As IAssignableToWorkspaceDTO = Nothing
        ' The sample type branch tests for the SampleType class and then casts to ISampleType for
        ' the DTO call.
        If TypeOf lCustomizationObject Is SampleType Then
          Dim lItem = DirectCast(lCustomizationObject, ISampleType)
          lCustomizationObjectDto = BusinessLayerAPI.GetInstance(Of BusinessLayer.Interfaces.Model.SampleTypeFullDTO)(lItem)
        ElseIf TypeOf lCustomizationObject Is ISample Then
          Dim lItem = DirectCast(lCustomizationObject, ISample)
          lCustomizationObjectDto = BusinessLayerAPI.GetInstance(Of BusinessLayer.Interfaces.Model.SampleFullDTO)(lItem)
        ElseIf TypeOf lCustomizationObject Is IRequestType Then
          Dim lItem = DirectCast(lCustomizationObject, IRequestType)
          lCustomizationObjectDto = BusinessLayerAPI.GetInstance(Of BusinessLayer.Interfaces.Model.RequestTemplateFullDTO)(lItem)
        ElseIf TypeOf lCustomizationObject Is IRequest Then
          Dim lItem = DirectCast(lCustomizationObject, IRequest)
          lCustomizationObjectDto = BusinessLayerAPI.GetInstance(Of BusinessLayer.Interfaces.Model.RequestFullDTO)(lItem)
        ElseIf TypeOf lCustomizationObject Is IWorksheet Then
          Dim lItem = DirectCast(lCustomizationObject, IWorksheet)
          lCustomizationObjectDto = BusinessLayerAPI.GetInstance(Of BusinessLayer.Interfaces.Model.WorksheetFullDTO)(lItem)
        ElseIf TypeOf lCustomizationObject Is ISpecification Then
          Dim lItem = DirectCast(lCustomizationObject, ISpecification)
          ' Specifications use the full DTO type from the Belmebex model namespace rather than the
          ' general model namespace.
          lCustomizationObjectDto = BusinessLayerAPI.GetInstance(Of BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO)(lItem)
        End If
        lResult.Add(lCustomizationObjectDto)
      Next


      Return lResult
    End Function

    ''' <summary>
    ''' Throws instead of returning Nothing, so every caller can read WP without a null check.
    ''' </summary>
    Private Function TryGetWorkspaceByShortDescription(aWorkspaceShortDescription As String) As Model.EF.RndvWp
      ' Matches SHORT_DESC by equality; if several rows share a short description, FirstOrDefault
      ' takes whichever row the query returns first.
      Dim lWorkspace = BusinessObjectFactory.GenericFactorySession.Context.RndvWp.FirstOrDefault(Function(x) x.SHORT_DESC = aWorkspaceShortDescription)
      ' The message includes the searched text, e.g. a call with "Lab A" reports No workspace with
      ' short description 'Lab A' found in database!
      If lWorkspace Is Nothing Then Throw New BusinessException($"No workspace with short description '{aWorkspaceShortDescription}' found in database!")
      Return lWorkspace
    End Function
  End Class
End Namespace
