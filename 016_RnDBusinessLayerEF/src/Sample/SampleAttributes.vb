' Reads, assigns, removes and reconciles the attribute rows attached to a sample through the
' session's Entity Framework context. Public members work on AttributeDTOs, and the inherited
' AttributeInheriter logic drives the overridden hooks below. Those hooks gather template and link
' attributes, create rows and supply audit descriptors. Every step goes through the shared
' Session, which supplies the context, licenses and mapping helpers.
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces

Namespace Sample
Public Class SampleAttributes
	Inherits AttributeInheriter(Of RndvScAu, SampleSequenceRecord, RndvRtSt, SampleTypeRecord)
	Implements ISampleAttributes


	Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
		MyBase.New(aSession)
	End Sub

	Public Function GetHeaders(ByVal aSampleId As Decimal?) As IQueryable(Of AttributeDTO) Implements ISampleAttributes.GetHeaders

		Dim attributes = New List(Of AttributeDTO)
		' Rows are read from the database in AUSEQ order. Rows added in this session but not yet
		' saved are then appended from the change tracker, because the database query cannot see
		' them.
		Dim rndvScAus = Session.Context.RndvScAu.Where(Function(scau) scau.SC = aSampleId).OrderBy(Function(scau) scau.AUSEQ).ToList()
		rndvScAus.AddRange(Session.Context.ChangeTracker.Entries(Of RndvScAu).Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.SC = aSampleId.Value).[Select](Function(x) x.Entity))

		For Each attr In rndvScAus
			' Rows whose attribute definition does not resolve are skipped entirely, so they never
			' reach the caller.
			If (attr.RndvAu Is Nothing) Then Continue For
			Dim dto = CustomMapper.RndvScAu_DtoCompiled(attr)
			' Without the GMP license, CommentRequired is forced to False whatever the mapped
			' value was.
			dto.CommentRequired = If(Session.Licenses.RnDSuiteGMP, dto.CommentRequired, NullableBool.False)
			dto = FormatAttributeValueIfPossible(dto)
			' Each DTO starts with an empty value list so that FillValueList can populate all
			' collected attributes in one pass afterwards.
			dto.ValueList = New ValueList(Of ValueListBaseDTO)
			attributes.Add(dto)
		Next

		FillValueList(attributes)

		Return attributes.AsQueryable()
	End Function


	Public Sub AssignAttribute(ByVal aAttributeDTO As AttributeDTO) Implements ISampleAttributes.AssignAttribute
		' The sample is located by the DTO's ParentId. If it is missing, the translated message is
		' formatted with the attribute's short description and thrown.
		Dim sample = Session.Context.RndvSc.FindFast(Session.Context, aAttributeDTO.ParentId)
		If sample Is Nothing Then
			Throw New BusinessException(String.Format(GetTranslatedException("NoSampleAPIFailed"), aAttributeDTO.ShortDescription))
		End If

		AddAttribute(aAttributeDTO, sample)
	End Sub


	Public Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO) Implements ISampleAttributes.DeleteAttribute
		RemoveAttribute(aAttributeDTO)
	End Sub


	Friend Sub UpdateAttributes(ByVal aNewSample As SampleFullDTO, ByVal aOldSample As SampleFullDTO) Implements ISampleAttributes.UpdateAttributes

		' When both sides have no attributes, there is nothing to reconcile. Otherwise Update
		' compares the new and old lists against the sample found by the new DTO's ID.
		If CheckAndSetNestedProperty(aNewSample.Attributes, aOldSample.Attributes) = True Then
			If aNewSample.Attributes Is Nothing AndAlso aOldSample.Attributes Is Nothing Then Return

			Dim sample = Session.Context.RndvSc.FindFast(Session.Context, aNewSample.ID)
			Dim newAttributes = aNewSample.Attributes.ToList()
			Dim oldAttributes = aOldSample.Attributes.ToList()

			Update(newAttributes, oldAttributes, sample)
		End If
	End Sub

	Friend Function AddAttributes(ByVal aSample As SampleSequenceRecord, ByVal aSampleTemplate As SampleTypeRecord, ByVal aSampleLinkTemplate As RndvRtSt, ByVal aContext As List(Of ContextKeyDTO)) As IEnumerable(Of AttributeDTO)
		Return PopulateAttributesFor(aSample, aSampleTemplate, aSampleLinkTemplate, aContext)
	End Function

	Protected Overrides Function GetLinkLevelAttributes(ByVal aConfigurationalLinkObject As RndvRtSt) As List(Of AttributeToBeAssigned)
		' Link-level candidates come from the attributes configured on the sample-type link. They
		' are tagged ConfigurationalLink, and then their versions are normalized.
		Dim attributes = New NavigableRndvRtSt(Session, aConfigurationalLinkObject, False).RndvRtStAu.Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList()
		NormalizeAttributeVersions(attributes)
		Return attributes
	End Function

	Protected Overrides Function GetObjectLevelAttributes(ByVal aConfigurationalObject As SampleTypeRecord) As List(Of AttributeToBeAssigned)
		Dim attributes = aConfigurationalObject.RndvStAu.[Select](Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
		NormalizeAttributeVersions(attributes)
		Return attributes
	End Function

	Protected Overrides Function GetMandatoryLinkLevelAttributes(ByVal aConfigurationalLinkObject As RndvRtSt) As List(Of AttributeToBeAssigned)
		' Only attributes whose definition has INHERIT_AU = Yes count as mandatory. If the
		' definition is missing, the ?. comparison is not True, so that row is dropped.
		Dim attributes = New NavigableRndvRtSt(Session, aConfigurationalLinkObject, False).RndvRtStAu.Where(Function(x) New NavigableRndvRtStAu(Session, x, False).RndvAu?.INHERIT_AU = ThreeState.Yes).[Select](Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList()
		NormalizeAttributeVersions(attributes)
		Return attributes
	End Function

	Protected Overrides Function GetMandatoryObjectLevelAttributes(ByVal aConfigurationalObject As SampleTypeRecord) As List(Of AttributeToBeAssigned)
		Dim attributes = aConfigurationalObject.RndvStAu.Where(Function(x) New NavigableRndvStAu(Session, x, False).RndvAu?.INHERIT_AU = ThreeState.Yes).[Select](Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
		NormalizeAttributeVersions(attributes)
		Return attributes
	End Function

	Protected Overrides Function AddAttributeToDbSet(ByVal aAttributeToBeAssigned As AttributeToBeAssigned, ByVal aOperationalObject As SampleSequenceRecord) As AttributeDTO
		' A new row is created for the sample with WHAT marked as instance-created. The row also
		' carries the language-instance delegate.
		Dim rndvScAu As New RndvScAu() With {
			.SC = aOperationalObject.SC,
			.WHAT = What.InstanceCreated.GetDescription(),
			.AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance
		}

		' The definition is fetched by id and version. MapTo copies the remaining values, and the
		' definition's value list type then drives the translation lookup for the row's value.
		Dim rndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
		rndvScAu.RndvAu = rndvAu
		aAttributeToBeAssigned.MapTo(rndvScAu)

		TrySetValueListTranslations(rndvScAu.AU, rndvScAu.AU_VERSION, rndvScAu.VALUE, rndvAu.VALUE_LIST_TP, rndvScAu)

		Session.Context.RndvScAu.AddFast(Session.Context, rndvScAu)
		' The configurational parent view is attached after the row has been added to the set.
		rndvScAu.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent

		Dim dto As New AttributeDTO()
		CustomMapper.Map(rndvScAu, dto)
		Return dto
	End Function

	''' <summary>
	''' Audit details carry only the updated What descriptor, whatever entity is passed. The added
	''' and deleted variants below follow the same pattern.
	''' </summary>
	Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As AttributeAuditDetails
		Return New AttributeAuditDetails() With {
			.What = What.InstanceUpdated.GetDescription()
		}
	End Function

	Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As AttributeAuditDetails
		Return New AttributeAuditDetails() With {
			.What = What.InstanceCreated.GetDescription()
		}
	End Function

	Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As AttributeAuditDetails
		Return New AttributeAuditDetails() With {
			.What = What.InstanceDeleted.GetDescription()
		}
	End Function

	Protected Overrides Function GetSequenceNumber(ByVal aRndvSc As SampleSequenceRecord) As Decimal
		' The next sequence number takes the maximum over both tracked local rows and stored rows,
		' so a row counted in both lists does no harm. For example, existing AUSEQ values 1, 2 and
		' 5 give 6, and a sample with no rows gives 1.
		Dim existingAttributes = Session.Context.RndvScAu.Local.Where(Function(aX) aX.SC = aRndvSc.SC).ToList()
		existingAttributes.AddRange(Session.Context.RndvScAu.Where(Function(aX) aX.SC = aRndvSc.SC).ToList())
		If Not existingAttributes.Any Then
			Return 1
		End If
		Return existingAttributes.Max(Function(aX) aX.AUSEQ) + 1
	End Function

End Class
End Namespace
