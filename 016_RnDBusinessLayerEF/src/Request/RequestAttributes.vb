' Manages the attributes attached to request records. It updates, assigns, deletes and lists them,
' and it inherits them from request templates and template relations. Public members look up the
' request entity by id through FindFast on the shared Session context. They then hand the work to
' base-class routines such as Update, AddAttribute, RemoveAttribute and PopulateAttributesFor. The
' overrides feed that base class the template- and relation-level attribute lists, build new
' attribute entities with audit details, and number attributes. Listing and numbering both read
' added-but-unsaved entities from the context, so they see attributes added earlier in the same
' session.
Imports System.Data.Entity
Imports AutoMapper
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request
	Friend Class RequestAttributes
		Inherits BusinessLayer.EF.Attribute.AttributeInheriter(Of RndvRqAu, RequestRecord, RequestTemplateRelation, RequestTemplateRecord)
		Implements BusinessLayer.Interfaces.Request.IRequestAttributes

#Region "Constructors"

		Friend Sub New(aSession As ISession(Of RnDConnection))

			MyBase.New(aSession)

		End Sub

#End Region

#Region "Public members"

		Public Sub UpdateAttributes(aNewRequest As RequestFullDTO, aOldRequest As RequestFullDTO) Implements BusinessLayer.Interfaces.Request.IRequestAttributes.UpdateAttributes

			If CheckAndSetNestedProperty(aNewRequest.Attributes, aOldRequest.Attributes) Then

				' Nothing is reloaded when neither request carries an attribute collection.
				If Not (aNewRequest.Attributes Is Nothing AndAlso aOldRequest.Attributes Is Nothing) Then

					' Reload attributes

					Dim lOperationalObject = Session.Context.RndvRq.FindFast(Session.Context, aNewRequest.ID)
					Dim lNewAttributes = aNewRequest.Attributes.ToList
					' A request that had no attributes before is compared against an empty list,
					' so every new attribute counts as added.
					Dim lOldAttributes = If(aOldRequest.Attributes Is Nothing, New List(Of AttributeDTO), aOldRequest.Attributes.ToList)

					Update(lNewAttributes, lOldAttributes, lOperationalObject)

				End If

			End If

		End Sub

		Public Sub AssignAttribute(aAttributeDTO As AttributeDTO) Implements BusinessLayer.Interfaces.Request.IRequestAttributes.AssignAttribute

			' Find operational object

			Dim lOperationalObject = Session.Context.RndvRq.FindFast(Session.Context, aAttributeDTO.ParentId)
			' ParentId must name an existing request; otherwise a translated BusinessException
			' stops the assignment before anything is added.
			If lOperationalObject Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("AssignAttributeFailed")))

			' New attribute

			AddAttribute(aAttributeDTO, lOperationalObject)

		End Sub

		Public Sub DeleteAttribute(aAttributeDTO As AttributeDTO) Implements BusinessLayer.Interfaces.Request.IRequestAttributes.DeleteAttribute

			' Remove the attribute

			RemoveAttribute(aAttributeDTO)

		End Sub

		Public Function GetHeaders(aRequestId As Decimal?) As IQueryable(Of AttributeDTO) Implements BusinessLayer.Interfaces.Request.IRequestAttributes.GetHeaders

			Dim lAttributes = New List(Of AttributeDTO)

			' The database query returns only persisted rows, ordered by AUSEQ.
			Dim lOperationalObjectAttributes = Session.Context.RndvRqAu.Where(Function(lAu) lAu.RQ = aRequestId).OrderBy(Function(lAu) lAu.AUSEQ).ToList()
			' Attributes added to the context but not yet saved are appended after the persisted
			' ones, so unsaved assignments also appear in the headers.
			lOperationalObjectAttributes.AddRange(Session.Context.ChangeTracker.Entries(Of RndvRqAu).Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.RQ = aRequestId.Value).Select(Function(x) x.Entity).ToList())

			' Get all the attributes for this request

			For Each lAttribute In lOperationalObjectAttributes

				' Rows whose RndvAu navigation is Nothing are left out of the result.
				If lAttribute.RndvAu IsNot Nothing Then

					Dim lNewAttributeDto = CustomMapper.RndvRqAu_DtoCompiled.Invoke(lAttribute)

					' Format the attribute value

					lNewAttributeDto = FormatAttributeValueIfPossible(lNewAttributeDto)

					' Set comment required flag

					lNewAttributeDto.CommentRequired = If(Session.Licenses.RnDSuiteGMP, lNewAttributeDto.CommentRequired, NullableBool.[False])

					' An empty value list is set here; FillValueList then fills the lists for all
					' collected DTOs in one pass.
					lNewAttributeDto.ValueList = New ValueList(Of ValueListBaseDTO)

					' Add the the attribute

					lAttributes.Add(lNewAttributeDto)

				End If

			Next

			' Fill value lists

			FillValueList(lAttributes)

			' Return the collection

			Return lAttributes.AsQueryable

		End Function


		''' <summary>
		''' Used internally when a request is created from a template; the optional relation and
		''' context keys are passed unchanged to PopulateAttributesFor.
		''' </summary>
		Friend Function InheritAttributes(aRequestId As Decimal, aConfigurationalObject As RequestTemplateRecord, Optional aConfigurationalLinkObject As RequestTemplateRelation = Nothing, Optional aContext As List(Of ContextKeyDTO) = Nothing) As IEnumerable(Of AttributeDTO)
			' Find operational object
			Dim lOperationalObject = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)
			' Assign attributes
			Return PopulateAttributesFor(lOperationalObject, aConfigurationalObject, aConfigurationalLinkObject, aContext)
		End Function

#End Region

#Region "Overriding from base"

		Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RequestTemplateRelation) As List(Of AttributeToBeAssigned)
			' The relation's attributes are read through NavigableRndvRtRt and tagged as
			' link-level, so the base class can tell them apart from template-level ones.
			Dim lResult As List(Of AttributeToBeAssigned) = (From lRndvRtRtAu In New Navigable.NavigableRndvRtRt(Session, aConfigurationalLinkObject, False).RndvRtRtAu
															 Select New AttributeToBeAssigned(lRndvRtRtAu, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)
															 ).ToList
			' Every attribute list returned by these overrides goes through
			' NormalizeAttributeVersions before the base class uses it.
			NormalizeAttributeVersions(lResult)

			Return lResult
		End Function

		Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RequestTemplateRecord) As List(Of AttributeToBeAssigned)
			Dim lResult As List(Of AttributeToBeAssigned) = (From lRndvRtAu In aConfigurationalObject.RndvRtAu
															 Select New AttributeToBeAssigned(lRndvRtAu, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)
															 ).ToList
			NormalizeAttributeVersions(lResult)

			Return lResult
		End Function

		Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RequestTemplateRelation) As List(Of AttributeToBeAssigned)
			' Only attributes whose definition has INHERIT_AU = ThreeState.No are kept. A missing
			' definition makes the comparison Nothing, and If(..., False) turns that into
			' exclusion.
			Dim lResult As List(Of AttributeToBeAssigned) = (From lRndvRtRtAu In New Navigable.NavigableRndvRtRt(Session, aConfigurationalLinkObject, False).RndvRtRtAu
																 Where If(New Navigable.NavigableRndvRtRtAu(Session, lRndvRtRtAu, False).RndvAu?.INHERIT_AU = ThreeState.No, False)
																 Select New AttributeToBeAssigned(lRndvRtRtAu, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)
																 ).ToList
			NormalizeAttributeVersions(lResult)

			Return lResult
		End Function

		Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RequestTemplateRecord) As List(Of AttributeToBeAssigned)
			' This is the same filter as the link-level version, applied to the template's own
			' RndvRtAu rows and tagged as object-level.
			Dim lResult As List(Of AttributeToBeAssigned) = (From lRndvRtAu In aConfigurationalObject.RndvRtAu
																 Where If(New Navigable.NavigableRndvRtAu(Session, lRndvRtAu, False).RndvAu?.INHERIT_AU = ThreeState.No, False)
																 Select New AttributeToBeAssigned(lRndvRtAu, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)
																 ).ToList
			NormalizeAttributeVersions(lResult)

			Return lResult
		End Function

		''' <summary>
		''' Builds a new request attribute marked as Added and records an audit entry. It attaches
		''' the attribute definition for the given id and version, copies the values, adds the
		''' entity to the context, and returns a mapped DTO.
		''' </summary>
		Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RequestRecord) As AttributeDTO
			' Instantiate a new attribute entity
			Dim lNewAttributeEntity = New RndvRqAu With {.RQ = aOperationalObject.RQ, .WHAT = EnumExtensions.GetDescription(What.Added), .AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance}
			' The audit details get AU_SHORT_DESC only when a definition with this id is found;
			' otherwise the audit entry is written without it.
			Dim lNewAttributeAuditDetails = New Dictionary(Of String, Object)
			' Get rndvAu
			Dim lAu = Session.Context.RndvAu.FirstOrDefault(Function(x) x.AU = aAttributeToBeAssigned.Id)
			' Set au_short_desc
			If lAu IsNot Nothing Then lNewAttributeAuditDetails.Add("AU_SHORT_DESC", lAu.SHORT_DESC)
			' Add the audit trail
			lNewAttributeEntity.SetAuditWhatDescription(lNewAttributeEntity.WHAT, Session, Nothing, lNewAttributeAuditDetails)
			' Find associated attribute
			Dim lRndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
			' Set the rndvAu
			lNewAttributeEntity.RndvAu = lRndvAu
			' Map values
			aAttributeToBeAssigned.MapTo(lNewAttributeEntity)
			' Update value lists that are translations to non-translated values
			TrySetValueListTranslations(lNewAttributeEntity.AU, lNewAttributeEntity.AU_VERSION, lNewAttributeEntity.VALUE, lRndvAu.VALUE_LIST_TP, lNewAttributeEntity)
			' Add the attribute
			Session.Context.RndvRqAu.AddFast(Session.Context, lNewAttributeEntity)
			' Set the overridable parent view data
			lNewAttributeEntity.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent
			' Instantiate return object
			Dim lNewAttribute = New AttributeDTO
			' Map
			CustomMapper.Map(lNewAttributeEntity, lNewAttribute)
			' Return the new attribute
			Return lNewAttribute
		End Function

		''' <summary>
		''' Each of these three audit-state builders ignores the entity and fills What with only the
		''' description of its What value.
		''' </summary>
		Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
			Return New AttributeAuditDetails With {.What = EnumExtensions.GetDescription(What.Updated)}
		End Function

		Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
			Return New AttributeAuditDetails With {.What = EnumExtensions.GetDescription(What.Added)}
		End Function

		Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
			Return New AttributeAuditDetails With {.What = EnumExtensions.GetDescription(What.Deleted)}
		End Function

		''' <summary>
		''' The next AUSEQ is one past the highest among tracked and stored attributes of the
		''' request, and 1 when there are none. For example, stored 1, 2, 3 plus an unsaved 4 gives
		''' 5.
		''' </summary>
		Protected Overrides Function GetSequenceNumber(aParentInstance As RequestRecord) As Decimal
			Dim lOperationalObjectAttributes = Session.Context.RndvRqAu.Local.Where(Function(lAu) lAu.RQ = aParentInstance.RQ).ToList()
			' A row that is both tracked and stored is counted twice here; Max is unaffected, so
			' the result stays correct.
			lOperationalObjectAttributes.AddRange(Session.Context.RndvRqAu.Where(Function(x) x.RQ = aParentInstance.RQ).ToList())
			Return If(Not lOperationalObjectAttributes.Any, 1, lOperationalObjectAttributes.Select(Function(aX) aX.AUSEQ).Max + 1)
		End Function

#End Region

	End Class
End Namespace
