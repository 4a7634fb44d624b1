' Saves and reads the parameter groups attached to a sample by overriding the hooks of the
' inherited SavableBusinessObject. The overrides cover version checks, authorization, validation,
' add and update, read back, attribute saving and child parameter creation. Group entities are
' located in the session context by sample id, parameter group and node number. Child parameters
' are handled by a lazily created SampleParameters object that shares this object's session.
' Comment-required checks gather attributes and parameters from every group so that each kind is
' checked in a single call.
Imports System.Reflection
Imports Ninject
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Logging
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums

Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports AutoMapper

Namespace Sample
   Public Class SampleParameterGroups
      Inherits SavableBusinessObject(Of InitializerStub, ParameterGroupStub, ParameterGroupFullDTO)
      Implements ISampleParameterGroups

      Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(SampleParameterGroups))

      ''' <summary>
      ''' The session goes to the base class and is also handed to the child SampleParameters
      ''' object, so both work against the same context.
      ''' </summary>
      Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
         MyBase.New(aSession)
      End Sub

#Region "BL child objects"
      Private mSampleParameters As SampleParameters
      ''' <summary>
      ''' Created on first use and then reused, so every parameter operation for this object runs in
      ''' the same session.
      ''' </summary>
      Private ReadOnly Property SampleParameters As SampleParameters
         Get
            If mSampleParameters Is Nothing Then
               mSampleParameters = New SampleParameters(Me.Session)
            End If
            Return mSampleParameters
         End Get
      End Property
#End Region

#Region "Overrides"

#Region "UpdateRelatedEntities"
      ''' <summary>
      ''' When a group entity gets a new node number, its attributes already tracked in the local
      ''' context follow it. Matching uses the entity's current SC, PG and PGNODE, so this has to
      ''' run while PGNODE still holds the old number. Attributes that are not loaded, and entities
      ''' that are not RndvScPg, are left untouched.
      ''' </summary>
      Protected Overrides Sub UpdateRelatedEntities(ByVal aEntity As IHasNodeNumber, ByVal lNewNodeNr As Decimal)
         'update rdv_sc_pg_au
         Dim lSampleProfile = TryCast(aEntity, RndvScPg)
         If lSampleProfile IsNot Nothing Then
            Dim lAttributes = Session.Context.RndvScPgAu.Local.Where(Function(pgAu) pgAu.SC.Equals(lSampleProfile.SC) AndAlso
                                          pgAu.PG.Equals(lSampleProfile.PG) AndAlso
                                          pgAu.PGNODE.Equals(lSampleProfile.PGNODE)).ToList
            For Each lAttribute In lAttributes
               lAttribute.PGNODE = lNewNodeNr
            Next
         End If
      End Sub

#End Region

#Region "CheckCommentRequired"
      ''' <summary>
      ''' all attributes are collected and the authorization is done in one service call
      ''' when the comment required role is missing certain 
      ''' </summary>
      Friend Sub CheckCommentRequired(ByVal aParameterGroups As List(Of ParameterGroupFullDTO), ByVal aParentId As Decimal?)
         'get all attributes from db if necessary
         Dim lAttributesList = aParameterGroups.Where(Function(lPg) lPg.Attributes IsNot Nothing).SelectMany(Function(lPg) lPg.Attributes, Function(lPg, lPgAu) New AttributeHelper With {
                                                                                                               .AttributeId = lPgAu.ID.Value,
                                                                                                               .Comment = lPgAu.Comment,
                                                                                                               .AttributeVersion = lPgAu.ObjectVersion.Value,
                                                                                                               .Value = lPgAu.Value,
                                                                                                               .PathIds = New Decimal() {lPg.ParameterGroup.Value, lPg.ParameterGroupNode.Value, lPgAu.ID.Value, If(lPgAu.Sequence.HasValue, lPgAu.Sequence.Value, Decimal.Zero), lPgAu.ObjectVersion.Value}}).ToList
         ' Attributes from all groups are flattened into one list so authorization needs one call.
         ' PathIds holds group, node, attribute id, sequence (0 when absent) and version; for
         ' example group 5, node 2, attribute 10 with no sequence and version 3 gives {5, 2, 10,
         ' 0, 3]. The group, node, ID and version values must be present, since .Value is read on
         ' them.
         Attributes.CheckCommentRequired(Of RndvScPgAu)(lAttributesList, aParentId)
         Dim lParameters = aParameterGroups.Where(Function(x) x.Parameters IsNot Nothing).SelectMany(Function(x) x.Parameters).ToList
         ' Parameters of all groups are checked together, and groups whose parameter list is
         ' Nothing are skipped.
         SampleParameters.CheckCommentRequired(lParameters, aParentId)
      End Sub
#End Region

#Region "GetNewlyAddedInstances"
      ''' <summary>
      ''' A stub with node number 0 is new and gets a fresh RndvScPg. A nonzero stub counts as new
      ''' only when its entity is found by key and tracked as Added, meaning it was added earlier in
      ''' this session but not yet saved. All other stubs are left out of the result.
      ''' </summary>
      Protected Overrides Function GetNewlyAddedInstances(ByVal aStubs As IEnumerable(Of ParameterGroupStub)) As List(Of StubEntityPair(Of IHasNodeNumber))
         Dim lResult As New List(Of StubEntityPair(Of IHasNodeNumber))
         For Each lStub In aStubs
            If lStub.NodeNumber = 0 Then
               lResult.Add(New StubEntityPair(Of IHasNodeNumber) With {.Stub = lStub, .Entity = New RndvScPg})
            Else
               Dim lSampleProfile = Session.Context.RndvScPg.Find(lStub.SampleId, lStub.ParameterGroup, lStub.ParameterGroupNode)
               If lSampleProfile IsNot Nothing AndAlso Session.Context.Entry(lSampleProfile).State = Entity.EntityState.Added Then
                  lResult.Add(New StubEntityPair(Of IHasNodeNumber) With {.Stub = lStub, .Entity = lSampleProfile})
               End If
            End If
         Next
         Return lResult
      End Function

#End Region

#Region "CheckVersion"
      Protected Overrides Sub CheckVersion(ByVal aStubToCheck As ParameterGroupStub)
         ' Delegates to the shared parameter group version check.
         CheckParameterGroupVersion(aStubToCheck)
      End Sub
#End Region

#Region "GetAuthorization"

      Protected Overrides Function GetAuthorization(ByVal aStubToAuthorize As ParameterGroupStub, Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization
         ' The authorizer decides, optionally taking the rights from the parent object.
         Return Me.Session.Authorizer.GetParameterGroupAuthorization(aStubToAuthorize, aGetFromParent)
      End Function

#End Region

#Region "ValidateValues"
      Protected Overrides Sub ValidateValues(ByVal aStubToValidate As ParameterGroupStub)
         ValidateParameterGroupValues(aStubToValidate)
      End Sub
#End Region

#Region "UpdateEntity"
      Protected Overrides Function UpdateEntity(ByVal aStubToUpdate As ParameterGroupStub) As ParameterGroupFullDTO
         ' Updates are recorded under the UpdateSpecificationGroup event type.
         Return UpdateParameterGroup(aStubToUpdate, EventType.UpdateSpecificationGroup)
      End Function
#End Region

#Region "AddEntity"
      Protected Overrides Function AddEntity(ByVal aStubToAdd As ParameterGroupStub) As ParameterGroupFullDTO
         ' Additions are recorded under the AddSpecificationGroup event type.
         Return AddParameterGroup(aStubToAdd, EventType.AddSpecificationGroup)
      End Function
#End Region

#Region "GetEntity"
      Protected Overrides Function GetEntity(ByVal aStubToGet As ParameterGroupStub) As ParameterGroupFullDTO
         ' The entity is mapped to a header DTO and then converted to the full DTO. Position is
         ' taken from the stub rather than from the entity.
         Dim lSampleProfile = Session.Context.RndvScPg.FindFast(Session.Context, aStubToGet.SampleId, aStubToGet.ParameterGroup, aStubToGet.ParameterGroupNode)
         Dim lResult As New ParameterGroupHeaderDTO
         CustomMapper.Map(lSampleProfile, lResult)
         lResult.Position = aStubToGet.Position

         Return Mapper.Map(Of ParameterGroupHeaderDTO, ParameterGroupFullDTO)(lResult)
      End Function

#End Region

#Region "InitAndSaveAttributes"
      Protected Overrides Sub InitAndSaveAttributes(ByVal aStubToSave As ParameterGroupStub, ByVal aResult As ParameterGroupFullDTO)
         Dim lAttributes = Attributes.InitAndSaveParameterGroupAttributes(aStubToSave)
         aResult.Attributes = lAttributes
      End Sub
#End Region

#Region "CreateChildDetails"
      Protected Overrides Sub CreateChildDetails(ByVal aStub As ParameterGroupStub, ByVal aResult As ParameterGroupFullDTO)
         If aStub.Parameters IsNot Nothing AndAlso aStub.Parameters.Any Then
            'get observation log state of the parent object
            Dim lLogHs = (From lPdObject In Session.Context.RndvObjects Where lPdObject.DESCRIPTION = "Parameter" Select lPdObject.LOG_HS).FirstOrDefault
            For Each lParameter In aStub.Parameters
               ' Only parameters with no explicit choice inherit the parent's setting, and
               ' explicit true or false values are kept.
               If lParameter.LogHistory = NullableBool.Null Then
                  'ignore parameter profile value need to override with the log state of the parent
                  lParameter.LogHistory = lLogHs
               End If
            Next
            ' Runs only when the stub has parameters, so otherwise aResult.Parameters stays as it
            ' was.
            Dim lParameters = SampleParameters.CreateDetails(aStub.Parameters)
            aResult.Parameters = lParameters
         End If
      End Sub
#End Region

#Region "GetEventDetails"
      Protected Overrides Function GetEventDetails(ByVal aStub As ParameterGroupStub) As String
         ' Formats with the fixed culture, so for example sample S1, node 2 and version 1 give
         ' "sc=S1#pgnode=2#pp_version=1". ParameterGroupNode must have a value.
         Return String.Format(CustomConstants.Culture, "sc={0}#pgnode={1}#pp_version={2}", aStub.SampleId, aStub.ParameterGroupNode.Value, aStub.ParameterProfileVersion)
      End Function
#End Region

#Region "PreProcess"
      Protected Overrides Sub PreProcess(ByVal aStubToProcess As ParameterGroupStub)

      End Sub
#End Region

#Region "InitializeDetails"
      Friend Overrides Function InitializeDetails(ByVal aInitializer As InitializerStub, ByVal aModifyFlag As ModifyFlag, Optional ByVal aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of ParameterGroupStub)
         ' Initialization is delegated to the shared sample analyses routine, passing the modify
         ' flag and context through unchanged.
         Return InitSampleAnalysesDetails(aInitializer, aModifyFlag, aContext)
      End Function
#End Region


#End Region

   End Class
End Namespace
