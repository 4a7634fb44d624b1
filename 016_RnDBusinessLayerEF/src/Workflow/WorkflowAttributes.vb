' Manages the attributes attached to a workflow, as RndvWfAu rows in the entity session, and
' returns them as AttributeDTO lists. It builds lists for callers and assigns, copies, updates and
' removes rows. It overrides AttributeInheriter hooks that supply frame (RndvWfTp) attribute
' candidates, insert a new row, give audit labels and pick the next sequence number. The inherited
' AddAttribute, RemoveAttribute, Update and PopulateAttributesFor are reached through the public
' and Friend members. Several reads merge saved rows with rows only tracked in the context, so
' pending changes show up before saving.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Attribute
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Workflow
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports System.Data.Entity
Imports System.Linq.Expressions

Namespace Workflow
  Public Class WorkflowAttributes
    Inherits AttributeInheriter(Of RndvWfAu, RndvWf, RndvWfTp, RndvWfTp)
    Implements Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflowAttributes

    Friend Sub New(aSession As EF.Interfaces.ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    Public Function GetHeaders(aWorkflowId As Decimal?) As IQueryable(Of AttributeDTO) Implements Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflowAttributes.GetHeaders
      Dim tempAttributes As New List(Of AttributeDTO)
      ' Saved rows for the workflow, sorted by AUSEQ, are materialised into a list so that tracked
      ' rows can be appended to it.
      Dim workflowSpecificAttributes = Session.Context.RndvWfAu.Where(Function(spau) spau.WF = aWorkflowId).OrderBy(Function(spau) spau.AUSEQ).ToList.ToList

      'Because of reduced functionallity of LINQ cant be we check's changes between DB entries and memory entires to cover case specification will be changed before step will be simulated.
      Dim DeletedAttributes = Session.Context.ChangeTracker.Entries().Where(Function(x) x.State = EntityState.Added).Select(Function(x) x.Entity).OfType(Of RndvWfAu).Where(Function(x) x.WF = aWorkflowId)
      ' Rows in the Added state are not yet in the database, so the query above cannot return
      ' them. They are appended after the sorted rows and so always come last, whatever their
      ' AUSEQ.
      workflowSpecificAttributes.AddRange(DeletedAttributes)

      For Each attribute As RndvWfAu In workflowSpecificAttributes
        'Filter II level attributes
        If attribute.RndvAu IsNot Nothing Then
          ' Only rows whose RndvAu navigation is set become DTOs; any row without it is skipped.
          Dim attributeDTO = AttributeAssembler.RndvWfAu_DtoCompiled(attribute)
          ' Without the GMP license, CommentRequired is forced to False whatever the attribute
          ' defines.
          attributeDTO.CommentRequired = If(Session.Licenses.RnDSuiteGMP, attributeDTO.CommentRequired, NullableBool.False) 'For audit trail in RnDSuite only
          attributeDTO = FormatAttributeValueIfPossible(attributeDTO)
          ' Each DTO gets a fresh, empty ValueList, replacing anything the assembler or formatting
          ' set.
          attributeDTO.ValueList = New ValueList(Of ValueListBaseDTO)
          tempAttributes.Add(attributeDTO)
        End If
      Next
      ' The list is already in memory, so any further query on the result runs as LINQ to Objects,
      ' not against the database.
      Return tempAttributes.AsQueryable
    End Function

    Public Sub AssignAttribute(aAttributeDTO As AttributeDTO) Implements Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflowAttributes.AssignAttribute
      ' The parent workflow is found through the DTO's ParentId; if it is not found, a translated
      ' BusinessException is thrown and nothing is added.
      Dim workflow As RndvWf = Session.Context.RndvWf.FindFast(Session.Context, aAttributeDTO.ParentId)
      If workflow Is Nothing Then Throw New BusinessException(GetTranslatedException("WorkflowNotFound"))
      AddAttribute(aAttributeDTO, workflow)
    End Sub

    Public Sub DeleteAttribute(aAttributeDTO As AttributeDTO) Implements Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflowAttributes.DeleteAttribute
      RemoveAttribute(aAttributeDTO)
    End Sub

    Friend Sub UpdateAttributes(aNewWorkflow As WorkflowFullDTO, aOldWorkflow As WorkflowFullDTO) Implements Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflowAttributes.UpdateAttributes
      ' Work happens only when CheckAndSetNestedProperty returns True for the two attribute
      ' collections.
      If CheckAndSetNestedProperty(aNewWorkflow.Attributes, aOldWorkflow.Attributes) Then
        ' When both collections are Nothing there is nothing to compare, so the method returns.
        If aNewWorkflow.Attributes Is Nothing AndAlso aOldWorkflow.Attributes Is Nothing Then Exit Sub
        Dim operationalWorkflow As RndvWf = Session.Context.RndvWf.FindFast(Session.Context, aNewWorkflow.ID)
        Dim newAttributes = aNewWorkflow.Attributes.ToList
        Dim oldAttributes = aOldWorkflow.Attributes.ToList
        Update(newAttributes, oldAttributes, operationalWorkflow)
      End If
    End Sub

    Friend Function AddAttributes(aWorkflow As RndvWf, aFrame As RndvWfTp) As IEnumerable(Of AttributeDTO)
      ' Builds the workflow's attributes from the given frame, with the last two arguments left as
      ' Nothing.
      Return PopulateAttributesFor(aWorkflow, aFrame, Nothing, Nothing)
    End Function


    Friend Function CopyWorkflowAttributes(aWorkflowAttributes As List(Of RndvWfAu)) As List(Of AttributeDTO)
      Dim results As New List(Of AttributeDTO)

      For Each wfAu In aWorkflowAttributes
        ' Each passed entity is relabelled CREATED and added to the context as it is, so the
        ' caller's objects become the new rows.
        wfAu.WHAT = What.CREATED.GetDescription()
        Session.Context.RndvWfAu.AddFast(Session.Context, wfAu)

        Dim attributeDTO As New AttributeDTO
        ' The returned DTO is mapped from the entity just added, one per input row and in input
        ' order.
        CustomMapper.Map(wfAu, attributeDTO)
        results.Add(attributeDTO)
      Next

      Return results
    End Function

    Friend Function CopyAttributeValue(aWorkflow As RndvWf, aAttributes As List(Of AttributeDTO), aSpecAttributes As List(Of RndvWfAu)) As List(Of AttributeDTO)
      For Each attrDto In aAttributes
        If attrDto Is Nothing Then Continue For
        ' The source row must match both the attribute ID and its version; if none matches, that
        ' DTO keeps its value.
        Dim otherAttribute = aSpecAttributes.Where(Function(spau) spau.AU = attrDto.ID AndAlso spau.AU_VERSION = attrDto.ObjectVersion).FirstOrDefault()
        If otherAttribute Is Nothing Then Continue For

        attrDto.Value = otherAttribute.VALUE

        ' Only tracked (Local) rows of the target workflow are searched, by attribute ID alone. An
        ' untracked row is not updated, but the DTO still gets the value.
        Dim existingWfAu = Session.Context.RndvWfAu.Local.Where(Function(spau) spau.WF = aWorkflow.WF AndAlso spau.AU = attrDto.ID).FirstOrDefault()
        If existingWfAu IsNot Nothing Then
          existingWfAu.VALUE = otherAttribute.VALUE
        End If
      Next

      Return aAttributes
    End Function

    Friend Function DeleteAttributes(aWorkflow As WorkflowFullDTO, aAttributeForDelete As List(Of RndvWfTpAu)) As List(Of AttributeDTO)
      ' Two copies are made so one can be enumerated while the other shrinks. Example: attributes
      ' A, B and C, with B in the delete list, return A and C.
      Dim attributeLeft = aWorkflow.Attributes.ToList()
      Dim attributesForDelete = aWorkflow.Attributes.ToList()

      For Each attributeDTO In attributeLeft
        If aAttributeForDelete.Where(Function(frAu) frAu.AU = attributeDTO.ID).Any Then
          attributesForDelete.Remove(attributeDTO)
          ' The tracked row must match the workflow, attribute ID and version; a row not loaded in
          ' the context is left alone.
          Dim existingWfAu = Session.Context.RndvWfAu.Local.Where(Function(spau) spau.WF = aWorkflow.ID AndAlso spau.AU = attributeDTO.ID AndAlso spau.AU_VERSION = attributeDTO.ObjectVersion).FirstOrDefault()
          If existingWfAu IsNot Nothing Then Session.Context.RndvWfAu.RemoveFast(Session.Context, existingWfAu)
        End If
      Next

      Return attributesForDelete
    End Function

    Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvWfTp) As List(Of AttributeToBeAssigned)

    End Function

    Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvWfTp) As List(Of AttributeToBeAssigned)
      ' Every frame attribute becomes a candidate at configurational-object level, and their
      ' versions are normalised before they are returned.
      Dim results = aConfigurationalObject.RndvWfTpAu.Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
      NormalizeAttributeVersions(results)
      Return results
    End Function

    Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvWfTp) As List(Of AttributeToBeAssigned)

    End Function

    Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvWfTp) As List(Of AttributeToBeAssigned)
      ' Only frame attributes whose definition has INHERIT_AU = Yes are mandatory. Each is wrapped
      ' in NavigableRndvWfTpAu to reach its RndvAu.
      Dim results = aConfigurationalObject.RndvWfTpAu.Where(Function(x) New NavigableRndvWfTpAu(Session, x, False).RndvAu.INHERIT_AU = ThreeState.Yes).Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
      NormalizeAttributeVersions(results)
      Return results
    End Function

    Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RndvWf) As AttributeDTO
      ' The new row is tied to the operational workflow, marked CREATED and given the language
      ' update delegate.
      Dim newAttribute As New RndvWfAu() With {
         .WF = aOperationalObject.WF,
         .WHAT = What.CREATED.GetDescription(),
         .UpdateLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance
         }
      ' The attribute definition is fetched by the candidate's Id and Version, then the
      ' candidate's own fields are copied onto the row.
      Dim rndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
      newAttribute.RndvAu = rndvAu
      aAttributeToBeAssigned.MapTo(newAttribute)
      'Assign Value List Option Language to attribute language if configurated
      TrySetValueListTranslations(newAttribute.AU, newAttribute.AU_VERSION, newAttribute.VALUE, rndvAu.VALUE_LIST_TP, newAttribute)
      ' The row is added before the parent view is set.
      Session.Context.RndvWfAu.AddFast(Session.Context, newAttribute)
      newAttribute.OverridableParentView = DirectCast(aAttributeToBeAssigned.ConfigurationalParent, IHasLanguageEntity)

      Dim newAttributeDTO As New AttributeDTO()
      ' The returned DTO is mapped from the new entity by the assembler.
      Return AttributeAssembler.Map(newAttribute)
    End Function

    ''' <summary>
    ''' The audit label is fixed as UPDATED, whatever entity is passed.
    ''' </summary>
    Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
      Return New AttributeAuditDetails() With {
          .What = What.UPDATED.GetDescription()
        }
    End Function

    ''' <summary>
    ''' The audit label is fixed as CREATED for any entity.
    ''' </summary>
    Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
      Return New AttributeAuditDetails() With {
          .What = What.CREATED.GetDescription()
        }
    End Function

    ''' <summary>
    ''' The audit label is fixed as DELETED for any entity.
    ''' </summary>
    Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
      Return New AttributeAuditDetails() With {
          .What = What.DELETED.GetDescription()
        }
    End Function

    Protected Overrides Function GetSequenceNumber(aRndvWf As RndvWf) As Decimal
      ' Tracked and saved rows are combined, so a row that is both counts twice, which does not
      ' change the maximum. Example: AUSEQ values 1, 2 and 5 give 6.
      Dim workflowAttributes = Session.Context.RndvWfAu.Local.Where(Function(aX) aX.WF = aRndvWf.WF).ToList
      workflowAttributes.AddRange(Session.Context.RndvWfAu.Where(Function(aX) aX.WF = aRndvWf.WF).ToList)

      ' A workflow with no rows starts numbering at 1.
      If Not workflowAttributes.Any Then Return 1
      Return workflowAttributes.Select(Function(aX) aX.AUSEQ).Max() + 1
    End Function

    Private _mAttributeAssembler As WorkflowAttributeAssembler = Nothing
    Private ReadOnly Property AttributeAssembler As WorkflowAttributeAssembler
      Get
        ' The assembler is created on first use and reused by later calls on this instance.
        If _mAttributeAssembler Is Nothing Then
          _mAttributeAssembler = New WorkflowAttributeAssembler
        End If
        Return _mAttributeAssembler
      End Get
    End Property

  End Class


End Namespace
