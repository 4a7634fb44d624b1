' Part of the Specification business object: it lazily builds helper objects tied to the current
' Session, attaches child specifications to a parent specification, checks for an existing
' info-profile link and asks an optional custom function whether approvals may be edited.
' AssignSpecToSpec runs each requested child through the Is* predicates in a fixed order, so the
' first rule that matches decides the error message. Accepted children are added to the parent's
' ChildSpecs collection, and their display values are returned. All checks and lookups go through
' Session.Context, and the helper properties reuse the same Session for their whole lifetime.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.EF.Specification
Imports RnD.BusinessLayer.EF.SecurityGroup
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.ModelHandler
Imports RnD.BusinessLayer.EF.SessionCaching
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports System.Linq.Dynamic
Imports RnD.BusinessLayer.Interfaces.Enums
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Session
Imports RnD.BusinessLayer.EF.AttributeGroupMasters
Imports RnD.BusinessLayer.EF.PartSpecification
Imports PostSharp.Patterns.Model
Imports System.Net.Http
Imports System.Web.Http.Results
Imports DeepCloner.Helpers
Imports RnD.BusinessLayer.EF.ContextKeys
Imports RnD.BusinessLayer.EF.Utilities
Imports Attribute = RnD.BusinessLayer.Interfaces.Belmebex.Attribute
Imports RnD.BusinessLayer.Interfaces.Common.Attribute
Imports RnD.BusinessLayer.EF.Language

Imports System.Net.Http.Formatting
Imports RnD.BusinessLayer.Interfaces.Settings
Imports System.Data.SqlClient


Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.NotMapped
Imports RnD.BusinessLayer.Interfaces.Enums.MaterialCodeGenerationModes
Imports RnD.BusinessLayer.Interfaces.Enums.Head
Imports RnD.BusinessLayer.Interfaces.Enums.WorkflowHistoryState
Imports RnD.BusinessLayer.EF.Specification.Version
Imports RnD.BusinessLayer.EF.Workflow
Imports DeepCloner.Extensions
Imports RnD.BusinessLayer.EF.WorkflowStatusLang
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Material
Imports RnD.BusinessLayer.EF.Health
Imports RnD.BusinessLayer.Interfaces.Enums.AttributeBasedEnriched
Imports RnD.BusinessLayer.EF.AttributeBasedEnriched
Imports RnD.BusinessLayer.EF.Query
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Log
Imports RnD.BusinessLayer.Interfaces.Enums.ObjectCloning
Imports RnD.BusinessLayer.EF.SpecificationBatch
Imports RnD.BusinessLayer.EF.SpecificationApprovalMaterial
Imports RnD.BusinessLayer.EF.Relation
Imports RnD.BusinessLayer.EF.AttributeLists
Imports RnD.BusinessLayer.EF.Approvals
Imports RnD.BusinessLayer.EF.BOMItems
Imports RnD.BusinessLayer.EF.Picklist
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Settings.Settings
Imports RnD.BusinessLayer.EF.Guideword
Imports RnD.BusinessLayer.EF.Part
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model.ModelExtension
Imports RnD.Customizations.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications.SpecificationAttributeGroups
Imports RnD.BusinessLayer.EF.PartMaster

Imports MODELS = RnD.Model.EF
Imports BL = RnD.BusinessLayer.EF
Imports DL = RnD.BusinessLayer.Interfaces
Imports DTO = RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.CustomFunctionTypes
Imports DeepCloner.Core
Imports RnD.Model
Imports RnD.Common.Interfaces
Imports ValueType = RnD.BusinessLayer.Interfaces.Belmebex.ValueType

Namespace Specification
    Partial Public Class Specification
        Inherits BusinessObject : Implements DL.Belmebex.Specifications.ISpecification

        ''' <summary>
        ''' Argument holder with paging values Top and Skip, a filter string that starts empty, a
        ''' status-description search flag that starts off, and a DbPref value that stays zero
        ''' unless a caller sets it.
        ''' </summary>
        Private Class ProcedureArguments

            Public Sub New()

            End Sub

            Public Property Top As Long
            Public Property Skip As Long
            Public Property SearchInStatusDescription As Boolean = False
            Public Property Filter As String = ""
            Public Property DbPref As Decimal

        End Class

        ''' <summary>
        ''' Created on first access with the current Session and cached in mSpecificationAttributes,
        ''' so every later access returns the same instance.
        ''' </summary>
        Private ReadOnly Property SpecificationAttributes As SpecificationAttributes
            Get
                If mSpecificationAttributes Is Nothing Then mSpecificationAttributes = New SpecificationAttributes(Session)
                Return mSpecificationAttributes
            End Get
        End Property

        ''' <summary>
        ''' Lazily created and cached in the same way as SpecificationAttributes; one generator
        ''' serves this object's whole lifetime.
        ''' </summary>
        Private ReadOnly Property SpecificationMaterialCodeGenerator As SpecificationMaterialCodeGenerator
            Get
                If mSpecificationMaterialCodeGenerator Is Nothing Then mSpecificationMaterialCodeGenerator = New SpecificationMaterialCodeGenerator(Session)
                Return mSpecificationMaterialCodeGenerator
            End Get
        End Property

        ''' <summary>
        ''' Lazily created AttributeObject that shares this object's Session.
        ''' </summary>
        Private ReadOnly Property Attribute As AttributeObject
            Get
                If mAttribute Is Nothing Then mAttribute = New AttributeObject(Session)
                Return mAttribute
            End Get
        End Property

        ''' <summary>
        ''' Lazily created ContextKey helper, cached in mContextKey.
        ''' </summary>
        Private ReadOnly Property ContextKeys As BL.ContextKeys.ContextKey
            Get
                If mContextKey Is Nothing Then mContextKey = New BL.ContextKeys.ContextKey(Session)
                Return mContextKey
            End Get
        End Property

        ''' <summary>
        ''' Returns a response listing accepted display values and translated error messages. If the
        ''' parent spec/version is not found, the response comes back empty with no errors.
        ''' </summary>
        Private Function AssignSpecToSpec(ByVal aId As Decimal, ByVal aVersion As Decimal, aObjects As List(Of GenericDTOKeys)) As AssignObjectToSpecificationResponseDTO
            Dim lNewSpecAssignments As New AssignObjectToSpecificationResponseDTO
            Dim lSpec = Session.Context.RndvSp.FindFast(Session.Context, aId, aVersion)
            If lSpec Is Nothing Then Return lNewSpecAssignments


            For Each lObject In aObjects

                ' Looks up by ID only, ignoring the requested version; any matching row supplies
                ' the SP_VALUE shown in messages.
                Dim lChildSpec = Session.Context.RndvSp.Where(Function(x) x.SP = lObject.ID).FirstOrDefault

                ' Order matters here. An exact duplicate (same ID and version) is reported first.
                ' Next come the two mixing rules: an unversioned (-1) request when any version is
                ' already linked, then a specific version when a -1 link exists. Self-assignment
                ' is checked last.
                If IsAssignedTwice(lSpec, lObject) Then
                    lNewSpecAssignments.Errors.Add(String.Format(GetTranslatedException("ObjectCanNotBeAssignedTwice"), lChildSpec.SP_VALUE))
                ElseIf IsVersionAssignedAlready(lSpec, lObject) Then
                    lNewSpecAssignments.Errors.Add(String.Format(GetTranslatedException("ObjectCanNotBeAssignedAsPhantom"), lChildSpec.SP_VALUE))
                ElseIf IsPhantomAssignedAlready(lSpec, lObject) Then
                    lNewSpecAssignments.Errors.Add(String.Format(GetTranslatedException("ObjectCanNotBeAssignedWithSpecificVersion"), lChildSpec.SP_VALUE))
                ElseIf IsSameSpec(aId, aVersion, lObject, lChildSpec) Then
                    lNewSpecAssignments.Errors.Add(String.Format(GetTranslatedException("ObjectCanNotBeAssignedToIteself"), lChildSpec.SP_VALUE))
                Else
                    ' The new link is added straight to ChildSpecs. A repeated entry later in
                    ' aObjects then fails IsAssignedTwice within this same call.
                    lSpec.ChildSpecs.Add(New RndvSpSp() With {
                                        .SP = aId,
                                        .SP_VERSION = aVersion,
                                        .CHILD_SP = lObject.ID,
                                        .CHILD_SP_VERSION = lObject.Version
                                         })
                    lNewSpecAssignments.AssignedItems.Add(lChildSpec.SP_VALUE)
                End If

            Next
            Return lNewSpecAssignments
        End Function
        ''' <summary>
        ''' A self-link needs the same ID plus either the requested version matching the parent's
        ''' or an unversioned request. For example, with parent 10 version 2, a request for 10
        ''' version -1 is rejected.
        ''' </summary>
        Private Shared Function IsSameSpec(ByVal aId As Decimal, ByVal aVersion As Decimal, ByVal aObject As GenericDTOKeys, ByVal aChildSpec As MODELS.RndvSp) As Boolean
            Return aObject.ID = aId AndAlso (aObject.Version = aVersion OrElse aObject.Version = -1)
        End Function
        ''' <summary>
        ''' True only when a link with the same child ID and the same version, including -1, already
        ''' exists.
        ''' </summary>
        Private Shared Function IsAssignedTwice(ByVal aSpec As MODELS.RndvSp, ByVal aObject As GenericDTOKeys) As Boolean
            Return aSpec.ChildSpecs.Any(Function(x) x.CHILD_SP = aObject.ID AndAlso x.CHILD_SP_VERSION = aObject.Version)
        End Function
        ''' <summary>
        ''' True when the child is already linked without a version (-1), whatever version is being
        ''' requested now.
        ''' </summary>
        Private Shared Function IsPhantomAssignedAlready(ByVal aSpec As MODELS.RndvSp, ByVal aObject As GenericDTOKeys) As Boolean
            Return aSpec.ChildSpecs.Any(Function(x) x.CHILD_SP = aObject.ID AndAlso x.CHILD_SP_VERSION = -1)
        End Function
        ''' <summary>
        ''' True only for an unversioned (-1) request when the child is already linked under any
        ''' version.
        ''' </summary>
        Private Shared Function IsVersionAssignedAlready(ByVal aSpec As MODELS.RndvSp, ByVal aObject As GenericDTOKeys) As Boolean
            Return aObject.Version = -1 AndAlso aSpec.ChildSpecs.Any(Function(x) x.CHILD_SP = aObject.ID)
        End Function

        ''' <summary>
        ''' True when at least one RndvSpIc row links this spec/version to the given info profile;
        ''' the rows are loaded into a list and then counted.
        ''' </summary>
        Private Function AlreadyExist(ByVal aSpecId As Decimal, ByVal aSpecVersion As Decimal, ByVal aInfoProfileId As Decimal) As Boolean
            Dim lICs = Session.Context.RndvSpIc.Where(Function(x) x.SP = aSpecId AndAlso x.SP_VERSION = aSpecVersion AndAlso x.IC = aInfoProfileId).ToList
            Return lICs.Count > 0
        End Function

#Region "Custom functions"

        ''' <summary>
        ''' Resolves the custom function named in
        ''' mGetSpecificationApprovalAuthorizationCustomFunction. If none is configured, the result
        ''' is False.
        ''' </summary>
        Private Function GetCustomCanEditApproval(ByVal aSpecId As Decimal, ByVal aSpecVersion As Decimal) As Boolean
            Dim lCustomFunction = CustomFunctionResolver.GetCustomFunction(Of ISpecificationApprovalAuthorization)(mGetSpecificationApprovalAuthorizationCustomFunction)
            If lCustomFunction IsNot Nothing Then
                ' The spec and user models are loaded before the Try, so errors raised while
                ' loading them are not caught by the handler below.
                Dim lModelSpec = Session.CustomizationObjectFactory.API.Specification.GetSpecification(aSpecId, aSpecVersion)
                Dim lModelUser = Session.CustomizationObjectFactory.API.User.GetUser(Session.User.UserId)

                Try
                    ' Wraps the custom call in a CustomCodeStopwatchScope tied to the session and
                    ' this function; the scope is disposed even when the call returns or throws.
                    Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                        Return lCustomFunction.CanEditApproval(lModelSpec, lModelUser)
                    End Using
                Catch ex As Exception
                    ' Any exception from the custom code is logged with the spec, version and user
                    ' name. Execution then falls through to return False, so a failing
                    ' customization denies editing.
                    Dim errorMessage = String.Format("Custom function invocation '{0}' of type '{1}' for Specification '{2}' with Version '{3}' and User '{4}' failed! CanEditApproval will be set to false.",
                                                     mGetSpecificationApprovalAuthorizationCustomFunction,
                                                     GetType(ISpecificationApprovalAuthorization).Name,
                                                     aSpecId, aSpecVersion, lModelUser.UserName)

                    Log.Error(errorMessage, ex)
                End Try
            End If

            ' Reached when no custom function exists or when the call failed.
            Return False
        End Function

#End Region

    End Class

End Namespace
