' Manages the attribute rows attached to a specification version (RndvSpAu entities), mapping them
' to and from AttributeDTO objects through the Entity Framework context held by the session. Reads
' combine saved rows with rows that have been added but not yet saved, so unsaved edits are
' visible. Writes go through the shared AttributeInheriter base, which calls back into the
' overrides below to pick the frame attributes to inherit, create rows, pick the next sequence
' number and label audit entries. Copy, merge and delete helpers work on the tracked context
' directly, so their changes only persist when the caller saves the session.
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Belmebex.EF.Specification.Utils
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
    ''' <summary>
    ''' Specification attribute handler: the base class drives add, remove and update, and this
    ''' class supplies the specification-specific row creation, frame attribute selection and audit
    ''' labels.
    ''' </summary>
    Public Class SpecificationAttributes
        Inherits AttributeInheriter(Of RndvSpAu, RndvSp, RndvFr, RndvFr)
        Implements ISpecificationAttributes

        Private _mAttributeAssembler As SpecificationAttributeAssembler = Nothing 'Lazy init - use the property

#Region "Ctor"
        Friend Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

        ''' <summary>
        ''' The database query cannot see unsaved rows, so entities in the Added state are appended
        ''' to the list afterwards. aSpecificationId must have a value, because the change-tracker
        ''' filter reads .Value.
        ''' </summary>
        Public Function GetHeaders(aSpecificationId As Decimal?, aSpecificationVersion As Decimal?) As IQueryable(Of AttributeDTO) Implements ISpecificationAttributes.GetHeaders
            Dim lAttributeDtoList As New List(Of AttributeDTO)
            Dim lSpauQuery = From spau In Session.Context.RndvSpAu
                             Where spau.SP = aSpecificationId AndAlso spau.SP_VERSION = aSpecificationVersion
                             Order By spau.AUSEQ
                             Select spau
            Dim lSpauList = lSpauQuery.ToList()
            ' Added entries are appended after the ordered query result, so they follow the saved
            ' rows whatever their AUSEQ.
            Dim lNewAttributes = From attributes In Session.Context.ChangeTracker.Entries().Where(Function(x) x.State = Data.Entity.EntityState.Added).Select(Function(x) x.Entity).OfType(Of RndvSpAu)() Where attributes.SP = aSpecificationId.Value AndAlso attributes.SP_VERSION = aSpecificationVersion
            lSpauList.AddRange(lNewAttributes)


            For Each tmpRndvSpAu In lSpauList

                ' Rows whose attribute navigation is not loaded are left out of the result
                ' entirely.
                If tmpRndvSpAu.RndvAu IsNot Nothing Then
                    Dim tmpAttributeDTO = SpecificationAttributeAssembler.RndvSpAu_DtoCompiled.Invoke(tmpRndvSpAu)
                    ' Without the GMP licence every header reports CommentRequired as No, whatever
                    ' the attribute's setting.
                    tmpAttributeDTO.CommentRequired = If(Session.Licenses.RnDSuiteGMP, tmpAttributeDTO.CommentRequired, NullableBool.No)
                    lAttributeDtoList.Add(FormatAttributeValueIfPossible(tmpAttributeDTO))
                End If

            Next

            ' FillValueList runs over the DTO objects already in the list, so whatever it sets is
            ' visible in the returned query.
            FillValueList(lAttributeDtoList.AsQueryable)

            Return lAttributeDtoList.AsQueryable

        End Function

        Public Function AssignAttribute(aAttributeDTO As AttributeDTO) As AttributeDTO Implements ISpecificationAttributes.AssignAttribute
            ' The parent specification must exist, whether saved or only tracked, before the base
            ' class attaches the attribute to it.
            Dim lRndvSp = Session.Context.RndvSp.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.ParentVersion)

            If lRndvSp Is Nothing Then Throw New BusinessException(Me.GetTranslatedException("SpecificationNotFound"))

            'Add the attribute
            MyBase.AddAttribute(aAttributeDTO, lRndvSp)

            Return aAttributeDTO
        End Function

        Public Sub DeleteAttribute(aAttributeDTO As AttributeDTO) Implements ISpecificationAttributes.DeleteAttribute
            MyBase.RemoveAttribute(aAttributeDTO)
        End Sub
        Friend Overloads Sub UpdateAttributes(aNewSpecification As SpecificationFullDTO, aOldSpecification As SpecificationFullDTO) Implements ISpecificationAttributes.UpdateAttributes
            ' Both lists are handed to the base change check first; the diff runs only when it
            ' reports a change and at least one side is non-null.
            Dim lAttributesChanged = MyBase.CheckAndSetNestedProperty(aNewSpecification.Attributes, aOldSpecification.Attributes)
            Dim lBothAttributesNothing = aNewSpecification.Attributes Is Nothing AndAlso aOldSpecification.Attributes Is Nothing

            If Not lAttributesChanged OrElse lBothAttributesNothing Then Return

            Dim lRndvSp = Session.Context.RndvSp.FindFast(Session.Context, aNewSpecification.ID, aNewSpecification.Version)
            ' A missing list on either side becomes empty, so a null old list makes every new item
            ' an addition, and a null new list makes every old item a removal.
            Dim lNewAttributes As List(Of AttributeDTO) = If(aNewSpecification.Attributes, Enumerable.Empty(Of AttributeDTO)()).ToList
            Dim lOldAttributes = If(aOldSpecification.Attributes, Enumerable.Empty(Of AttributeDTO)()).ToList

            MyBase.Update(lNewAttributes, lOldAttributes, lRndvSp)

        End Sub
        Public Sub UpdateAttribute(aAttributeDTO As AttributeDTO) Implements ISpecificationAttributes.UpdateAttribute

            ' The row is found by specification id, version, attribute id and sequence; only VALUE
            ' is copied from the DTO.
            Dim lRndvSpAu = Session.Context.RndvSpAu.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.ParentVersion, aAttributeDTO.ID, aAttributeDTO.Sequence)

            If lRndvSpAu Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("AttributeNotFound"), aAttributeDTO.ShortDescription))

            lRndvSpAu.VALUE = aAttributeDTO.Value

        End Sub

        ''' <summary>
        ''' Passes no link object, so only object-level frame attributes (the overrides below) feed
        ''' the population.
        ''' </summary>
        Friend Function AddAttributes(aSpecification As RndvSp, aFrame As RndvFr, aContext As List(Of ContextKeyDTO)) As IEnumerable(Of AttributeDTO)

            Return MyBase.PopulateAttributesFor(aSpecification, aFrame, Nothing, aContext)

        End Function

        ''' <summary>
        ''' The passed entities are changed in place: each gets its SP_VERSION raised by one and is
        ''' marked Added, so rows read from version 3 are re-added as version 4 rows.
        ''' </summary>
        Friend Function CopySpecificationAttributes(aSpecificationAttributes As List(Of RndvSpAu)) As List(Of AttributeDTO)
            Dim lSavedAttributes As New List(Of AttributeDTO)

            For Each lSpecAttribute In aSpecificationAttributes

                lSpecAttribute.SP_VERSION += 1
                lSpecAttribute.WHAT = What.Added.GetDescription

                'create attribute DTO for indexing
                Session.Context.RndvSpAu.AddFast(Session.Context, lSpecAttribute)
                Dim lAttributeDto = New AttributeDTO()
                ' The DTO is mapped after the version bump, so it carries the new specification
                ' version.
                CustomMapper.Map(lSpecAttribute, lAttributeDto)

                lSavedAttributes.Add(lAttributeDto)

            Next
            Return lSavedAttributes
        End Function

        ''' <summary>
        ''' Copies values from the given source rows into the DTOs, matching on attribute id and
        ''' attribute version; DTOs without a match keep their value.
        ''' </summary>
        Friend Function CopyAttributeValue(aSpecification As RndvSp, aAttributes As List(Of AttributeDTO), aSpecAttributes As List(Of RndvSpAu)) As List(Of AttributeDTO)

            For Each attribute As AttributeDTO In aAttributes
                If attribute Is Nothing Then Continue For

                Dim lSpAu = aSpecAttributes.FirstOrDefault(Function(spau) spau.AU = attribute.ID.Value AndAlso spau.AU_VERSION = attribute.ObjectVersion.Value)
                If lSpAu Is Nothing Then Continue For

                attribute.Value = lSpAu.VALUE

                'If new data row was modified in current specification, then update its VALUE as well
                Dim lSpAuDR = Session.Context.RndvSpAu.Local.FirstOrDefault(Function(spau) spau.SP = aSpecification.SP AndAlso spau.SP_VERSION = aSpecification.SP_VERSION AndAlso spau.AU = attribute.ID.Value AndAlso spau.AU_VERSION = attribute.ObjectVersion.Value)
                If lSpAuDR Is Nothing Then Continue For

                lSpAuDR.VALUE = lSpAu.VALUE
            Next

            Return aAttributes
        End Function

        Friend Function DeleteAttributes(aSpecification As SpecificationFullDTO, aAttributeForDelete As List(Of RndvFrAu)) As List(Of AttributeDTO)
            ' Two copies are taken so the loop can walk one while removing from the other.
            Dim lNewSpecAttributes = aSpecification.Attributes.ToList
            Dim lRemSpecAttributes As List(Of AttributeDTO) = aSpecification.Attributes.ToList
            For Each specAttribute In lNewSpecAttributes
                ' The match against the frame attributes uses the attribute id only, so every
                ' version of that attribute is removed.
                If aAttributeForDelete.Any(Function(frAu) frAu.AU = specAttribute.ID.Value) Then
                    lRemSpecAttributes.Remove(specAttribute)

                    ' Tracked rows for the specification version are removed from the context as
                    ' well; returned DTOs no longer contain the deleted attributes.
                    Dim lSpecAttribute = Session.Context.RndvSpAu.Local.FirstOrDefault(Function(spau) spau.SP = aSpecification.ID.Value AndAlso spau.SP_VERSION = aSpecification.Version.Value AndAlso spau.AU = specAttribute.ID.Value AndAlso spau.AU_VERSION = specAttribute.ObjectVersion.Value)
                    If lSpecAttribute IsNot Nothing Then Session.Context.RndvSpAu.RemoveFast(Session.Context, lSpecAttribute)
                End If
            Next

            Return lRemSpecAttributes
        End Function

        ''' <summary>
        ''' Source rows are read from the database only, so unsaved source rows are not merged.
        ''' </summary>
        Friend Function MergeSpecificationAttributes(aSourceSpec As SpecificationFullDTO, aTargetSpecProvider As ISpecificationDetailsProvider) As List(Of AttributeDTO)
            'Getting all attributes that are configured to the source specification
            Dim lSourceSpecAttributes = (From spau In Session.Context.RndvSpAu
                                         Where spau.SP = aSourceSpec.ID.Value AndAlso spau.SP_VERSION = aSourceSpec.Version.Value
                                         Select spau).ToList
            'Getting the attributes that already exist in target specification
            Dim lTargetSpecAttributeEntities = aTargetSpecProvider.GetSpecificationAttributeEntities
            Dim lTargetSpecAttributeDTOs = aTargetSpecProvider.GetSpecificationAttributeDTOs
            'Taking the last SPAU.AUSEQ to keep the relation of the attributes in specification
            Dim lLastSpecAttrSequence = If(lTargetSpecAttributeEntities.Any, lTargetSpecAttributeEntities.Max(Function(x) x.AUSEQ), 0)

            For Each lSourceSpecAttr In lSourceSpecAttributes
                'Collecting all attributes that already exist in target specification as well in the source specification
                Dim lExistingSpAuEntity = lTargetSpecAttributeEntities.FirstOrDefault(Function(spau) spau.AU = lSourceSpecAttr.AU)
                ' A source attribute already present in the target overwrites the target value
                ' only when the source value is non-empty; otherwise the target keeps its value.
                If lExistingSpAuEntity IsNot Nothing Then
                    'Merging the Attribute VALUE
                    If Not String.IsNullOrEmpty(lSourceSpecAttr.VALUE) Then
                        lExistingSpAuEntity.VALUE = lSourceSpecAttr.VALUE
                        ' Taking the matched entity out of the list means a later source row with
                        ' the same attribute id no longer matches it and goes to the add branch.
                        lTargetSpecAttributeEntities.Remove(lExistingSpAuEntity)

                        ' The DTO is matched on attribute id and sequence so that the returned
                        ' list reflects the merged value too.
                        Dim lExistingSpAuDto = lTargetSpecAttributeDTOs.FirstOrDefault(Function(x) x.ID.Value = lExistingSpAuEntity.AU AndAlso x.Sequence.Value = lExistingSpAuEntity.AUSEQ)
                        If lExistingSpAuDto IsNot Nothing Then
                            lExistingSpAuDto.Value = lSourceSpecAttr.VALUE
                        End If
                    End If
                Else
                    'Adding new if required
                    Dim lExistingAttributeDto As AttributeDTO = AttributeAssembler.Map(lSourceSpecAttr)
                    ' The mapped source row is re-parented to the target specification before
                    ' being turned back into an entity and added to the context.
                    lExistingAttributeDto.ParentId = aTargetSpecProvider.SpecificationId
                    lExistingAttributeDto.ParentVersion = aTargetSpecProvider.SpecificationVersion
                    lLastSpecAttrSequence += 1
                    lExistingAttributeDto.Sequence = lLastSpecAttrSequence
                    lTargetSpecAttributeDTOs.Add(lExistingAttributeDto)
                    'The Query will save the attributes as well but this will avoid the empty attributes (without value) to be considered as existing
                    Dim lSpAuEntity = AttributeAssembler.Map(lExistingAttributeDto)
                    Session.Context.RndvSpAu.AddFast(Session.Context, lSpAuEntity)
                End If
            Next

            Return lTargetSpecAttributeDTOs
        End Function

#Region "State methods"
        Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvFr) As List(Of AttributeToBeAssigned)

        End Function

        ''' <summary>
        ''' Every attribute on the frame becomes a candidate, whether or not it is marked as
        ''' inherited.
        ''' </summary>
        Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvFr) As List(Of AttributeToBeAssigned)

            Dim lAllInheritableAttributes = aConfigurationalObject.RndvFrAu.Select(Function(x) New AttributeToBeAssigned(x, 1)).ToList()

            NormalizeAttributeVersions(lAllInheritableAttributes)

            Return lAllInheritableAttributes

        End Function

        Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvFr) As List(Of AttributeToBeAssigned)

        End Function

        ''' <summary>
        ''' Only frame attributes whose attribute definition has INHERIT_AU set to No count as
        ''' mandatory.
        ''' </summary>
        Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvFr) As List(Of AttributeToBeAssigned)

            Dim lAllInheritableAttributes = (From frAu In aConfigurationalObject.RndvFrAu
                                             Where New NavigableRndvFrAu(Session, frAu, False).RndvAu.INHERIT_AU = ThreeState.No
                                             Select New AttributeToBeAssigned(frAu, 1)).ToList

            NormalizeAttributeVersions(lAllInheritableAttributes)

            Return lAllInheritableAttributes

        End Function

        ''' <summary>
        ''' Builds a new row for the specification version, links the attribute definition found by
        ''' id and version, then lets the candidate copy its own fields onto the row.
        ''' </summary>
        Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RndvSp) As AttributeDTO
            Dim lNewSpAu As New RndvSpAu
            lNewSpAu.SP = aOperationalObject.SP
            lNewSpAu.SP_VERSION = aOperationalObject.SP_VERSION
            lNewSpAu.WHAT = What.Added.GetDescription
            lNewSpAu.AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance
            Dim lAttribute = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
            lNewSpAu.RndvAu = lAttribute
            aAttributeToBeAssigned.MapTo(lNewSpAu)

            ' Set mandatory value list translations
            TrySetValueListTranslations(lNewSpAu.AU, lNewSpAu.AU_VERSION, lNewSpAu.VALUE, lAttribute.VALUE_LIST_TP, lNewSpAu)
            Session.Context.RndvSpAu.AddFast(Session.Context, lNewSpAu)

            ' The configurational parent is set after the row is added to the context and is not
            ' passed to the mapper call below.
            lNewSpAu.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent

            Dim lSpAuDto = New AttributeDTO
            lSpAuDto = AttributeAssembler.Map(lNewSpAu)

            Return lSpAuDto

        End Function

        ''' <summary>
        ''' Audit labels depend only on the kind of change; the entity argument is not read in any
        ''' of these three methods.
        ''' </summary>
        Protected Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lSpauAuditDetail As New AttributeAuditDetails
            lSpauAuditDetail.What = What.SpecificationUpdated.GetDescription()

            Return lSpauAuditDetail
        End Function

        Protected Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lSpauAuditDetail As New AttributeAuditDetails
            lSpauAuditDetail.What = What.Added.GetDescription()

            Return lSpauAuditDetail
        End Function

        Protected Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lSpauAuditDetail As New AttributeAuditDetails
            lSpauAuditDetail.What = What.FrameUpdated.GetDescription()

            Return lSpauAuditDetail
        End Function

        ''' <summary>
        ''' Local rows cover unsaved additions and the query covers saved rows; overlapping rows do
        ''' not affect the maximum. With local sequences 2 and 3 and saved 1 and 2 the result is 4;
        ''' with no rows it is 1.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(aRndvSp As RndvSp) As Decimal
            Dim lRowsAddedAfterLastSave = Session.Context.RndvSpAu.Local.Where(Function(aX) aX.SP = aRndvSp.SP AndAlso aX.SP_VERSION = aRndvSp.SP_VERSION).ToList
            lRowsAddedAfterLastSave.AddRange(Session.Context.RndvSpAu.Where(Function(aX) aX.SP = aRndvSp.SP AndAlso aX.SP_VERSION = aRndvSp.SP_VERSION).ToList)

            Dim lNewSequenceNumber = If(lRowsAddedAfterLastSave.Any, lRowsAddedAfterLastSave.Max(Function(aX) aX.AUSEQ) + 1, 1)

            Return lNewSequenceNumber
        End Function

#End Region

#Region "Custom Methods"

        ''' <summary>
        ''' Created on first use and reused for the life of this instance.
        ''' </summary>
        Private ReadOnly Property AttributeAssembler As SpecificationAttributeAssembler
            Get
                If _mAttributeAssembler Is Nothing Then
                    _mAttributeAssembler = New SpecificationAttributeAssembler
                End If

                Return _mAttributeAssembler
            End Get
        End Property

#End Region

    End Class
End Namespace
