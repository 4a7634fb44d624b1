' Reads and saves the parameter rows attached to one info field of an enquiry, stored in the
' RndvEnIiPs set of the session context. GetAll filters these rows by parent, info card node and
' info field node, maps each to a DTO with formatted values and attributes, and returns them
' sorted by OrderNumber. Save takes the edited grid and the grid as first loaded. It numbers rows
' whose Sequence is below 1, then adds or updates each row not flagged as new, and finally removes
' stored rows still left in the old grid. The attributes helper and the assembler are built lazily
' on first use and reused for the life of the instance.
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Belmebex.EF
Imports RnD.Belmebex.EF.Specification
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.SCC.EF.ModelAssemblers

Public Class EnquiryParameterSpecSet
    Inherits SpecificationParameterSpecSet

    ''' <summary>
    ''' Cached attributes helper. Code reaches it only through the property below, which creates it
    ''' once with this instance's session.
    ''' </summary>
    Private _mEnquiryParameterSpecSetAttributes As EnquiryParameterSpecSetAttributes = Nothing

    Public Sub New(ByVal aSession As ISession(Of RndConnection))
        MyBase.New(aSession)
    End Sub

    Private ReadOnly Property EnquiryParameterSpecSetAttributes As EnquiryParameterSpecSetAttributes
        Get
            If _mEnquiryParameterSpecSetAttributes Is Nothing Then
                _mEnquiryParameterSpecSetAttributes = New EnquiryParameterSpecSetAttributes(Session)
            End If
            Return _mEnquiryParameterSpecSetAttributes
        End Get
    End Property

    Private _mEnquiryParameterSpecSetAssembler As EnquiryParameterSpecSetAssembler = Nothing

    Private ReadOnly Property EnquiryParameterSpecSetAssembler As EnquiryParameterSpecSetAssembler
        Get
            If _mEnquiryParameterSpecSetAssembler Is Nothing Then
                _mEnquiryParameterSpecSetAssembler = New EnquiryParameterSpecSetAssembler()
            End If
            Return _mEnquiryParameterSpecSetAssembler
        End Get
    End Property

    Public Sub CreateInfoFieldParameterSpecSet(ByVal aInfoPofileInfoField As RndvIpIe, ByVal aInfoField As RndvEnIi, ByVal aExistingIi As RndvSpIi)
    End Sub

    ''' <summary>
    ''' The loop enumerates the query, so rows are loaded and mapped in memory, with one attribute
    ''' lookup per row keyed by its Sequence. The returned IQueryable wraps an in-memory list, so
    ''' further operators on it do not reach the database.
    ''' </summary>
    Public Overrides Function GetAll(ByVal aParameterSpecSetKeys As PPSGGridFullDTO, Optional aSpecificaton As Decimal? = Nothing, Optional aSpecificationVersion As Decimal? = Nothing) As IQueryable(Of ParameterPPSGFullDTO)
        Dim lDtos As IQueryable(Of ParameterPPSGFullDTO)
        Dim lEnIiIps As IQueryable(Of RndvEnIiPs) = Session.Context.RndvEnIiPs.Where(Function(x) x.EN = aParameterSpecSetKeys.Parent AndAlso x.ICNODE = aParameterSpecSetKeys.InfoCardNodeNumber AndAlso
                                                                                                x.IINODE = aParameterSpecSetKeys.InfoFieldNodeNumber)
        Dim lResult As New List(Of ParameterPPSGSpecificationDTO)
        For Each lEnIiIp In lEnIiIps
            Dim lDto As ParameterPPSGSpecificationDTO = ParameterSpecSetAssembler.Map(lEnIiIp)
            FillFormattedProperties(lDto, lEnIiIp.FORMAT)
            lDto.Attributes = EnquiryParameterSpecSetAttributes.GetFull(aParameterSpecSetKeys, lDto.Sequence)
            lResult.Add(lDto)
        Next
        ' Sorting is by the DTO's OrderNumber after mapping, not by the stored sequence.
        lDtos = lResult.OrderBy(Function(x) x.OrderNumber).AsQueryable
        Return lDtos
    End Function

    ''' <summary>
    ''' ParentId, InfoCard, InfoCardNodeNumber and InfoFieldNodeNumber of aParent are read through
    ''' .Value, so they must hold values. The old grid's SpecSet list is changed in place. Each
    ''' matched entry is removed, so after the first loop it holds only the rows missing from the
    ''' new grid.
    ''' </summary>
    Friend Sub Save(ByVal aNewEnquiryParameterSpecSetGrid As PPSGGridSpecificationDTO, ByVal aOldEnquiryParameterSpecSetGrid As PPSGGridSpecificationDTO, ByVal aParent As InfoFieldDTO)
        ' Must run first, because the lookups below key on Sequence. A row with Sequence 0 would
        ' otherwise match nothing.
        VerifyAndUpdateSequences(aParent, aNewEnquiryParameterSpecSetGrid.SpecSet)
        For Each lEnquiryParameterSpecSetDTO In aNewEnquiryParameterSpecSetGrid.SpecSet
            If lEnquiryParameterSpecSetDTO.IsNewEntity Then
                'Nothing to do, since EnquiryParameterSpecSets are added automatically 
            Else
                Dim lEnquiryParameterSpecSetDtoFromDb As ParameterPPSGFullDTO = aOldEnquiryParameterSpecSetGrid.SpecSet.FirstOrDefault(Function(aX) aX.Sequence = lEnquiryParameterSpecSetDTO.Sequence)
                ' Nothing here means no row with this sequence is stored yet, and AddOrUpdate will
                ' insert it instead of updating.
                Dim lEnquiryParameterSpecSetItemFromDb = Session.Context.RndvEnIiPs.FindFast(Session.Context, aParent.ParentId.Value, aParent.InfoCard.Value, aParent.InfoCardNodeNumber.Value, aParent.InfoFieldNodeNumber.Value, lEnquiryParameterSpecSetDTO.Sequence)
                If lEnquiryParameterSpecSetDtoFromDb IsNot Nothing Then aOldEnquiryParameterSpecSetGrid.SpecSet.Remove(lEnquiryParameterSpecSetDtoFromDb)
                AddOrUpdate(lEnquiryParameterSpecSetDTO, lEnquiryParameterSpecSetDtoFromDb, lEnquiryParameterSpecSetItemFromDb, aParent)
            End If
        Next
        'Deleting which is not in list in session
        For Each lOldEnquiryParameterSpecDTO In aOldEnquiryParameterSpecSetGrid.SpecSet.Select(Function(lOldInfoField) New With {.lItemFromDatabase = Session.Context.RndvEnIiPs.FindFast(Session.Context, aParent.ParentId.Value, aParent.InfoCard.Value, aParent.InfoCardNodeNumber.Value, aParent.InfoFieldNodeNumber.Value, lOldInfoField.Sequence), .lAttributes = lOldInfoField.Attributes})
            ' Old entries with no stored row are skipped.
            If lOldEnquiryParameterSpecDTO.lItemFromDatabase IsNot Nothing Then
                ' Attributes are passed to Update only on the old side, with an empty new list,
                ' before the row itself is removed.
                If lOldEnquiryParameterSpecDTO.lAttributes IsNot Nothing AndAlso lOldEnquiryParameterSpecDTO.lAttributes.Any Then
                    EnquiryParameterSpecSetAttributes.Update(New List(Of AttributeDTO), lOldEnquiryParameterSpecDTO.lAttributes.ToList, lOldEnquiryParameterSpecDTO.lItemFromDatabase)
                End If
                Session.Context.RndvEnIiPs.RemoveFast(Session.Context, lOldEnquiryParameterSpecDTO.lItemFromDatabase)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only sequences below 1 are renumbered, continuing from the highest PR_SEQ stored for this
    ''' info field. Example: stored max 4, items with sequences 2, 0 and -1 end up as 2, 5 and 6.
    ''' With no stored rows, numbering starts at 1.
    ''' </summary>
    Private Sub VerifyAndUpdateSequences(aParent As InfoFieldDTO, aItems As List(Of ParameterPPSGSpecificationDTO))
        'Update all sequences < 1
        Dim lMax As Decimal = 0 'We will search for maxnew parametercode
        'We are only interested in Max Sequence 
        If Session.Context.RndvEnIiPs.Where(Function(x) x.EN = aParent.ParentId.Value AndAlso x.IC = aParent.InfoCard.Value AndAlso x.ICNODE = aParent.InfoCardNodeNumber.Value AndAlso x.IINODE = aParent.InfoFieldNodeNumber.Value).Any Then
            lMax = Session.Context.RndvEnIiPs.Where(Function(x) x.EN = aParent.ParentId.Value AndAlso x.IC = aParent.InfoCard.Value AndAlso x.ICNODE = aParent.InfoCardNodeNumber.Value AndAlso x.IINODE = aParent.InfoFieldNodeNumber.Value).Max(Function(x) x.PR_SEQ)
        End If
        For lIndex = 0 To aItems.Count - 1
            Dim lEnquiryParameterSpec As ParameterPPSGSpecificationDTO = aItems(lIndex)
            If lEnquiryParameterSpec.Sequence < 1 Then 'Only Sequence <1 needs to be handled here (Sequences >= 1 should be unique and will be handled in validation stage
                lMax += 1
                lEnquiryParameterSpec.Sequence = lMax
            End If
        Next
    End Sub

    ''' <summary>
    ''' Chooses between insert and update only by whether a stored row was found for the full key,
    ''' including sequence.
    ''' </summary>
    Private Sub AddOrUpdate(ByVal aNewSpec As ParameterPPSGFullDTO, ByVal aOldSpec As ParameterPPSGFullDTO, ByVal aItemFromDb As RndvEnIiPs, ByVal aParent As InfoFieldDTO)
        If aItemFromDb Is Nothing Then
            AddParameter(aNewSpec, aParent)
        Else
            UpdateParam(aNewSpec, aOldSpec, aItemFromDb, aParent)
        End If
    End Sub

    ''' <summary>
    ''' Stores the active version of the referenced parameter definition on the new entity before
    ''' adding it.
    ''' </summary>
    Private Sub AddParameter(aNewSpec As ParameterPPSGFullDTO, aParent As InfoFieldDTO)
        Dim lNewVersionNumber As Decimal = VersionValidator.GetActiveVersion(Of RndvPr)(aNewSpec.ParameterDefinition.Value, -1)
        Dim lEnquiryParameterDefinitionSpecificationEntity = ParameterSpecSetAssembler.MapEn(aNewSpec, aParent, lNewVersionNumber)
        Session.Context.RndvEnIiPs.AddFast(Session.Context, lEnquiryParameterDefinitionSpecificationEntity)
        If aNewSpec.Attributes IsNot Nothing AndAlso aNewSpec.Attributes.Any Then
            'Careful EnquiryParameterSpecsAttributes.Update(aNewSpec,new,item) doesn't work here !!!
            Dim lAttributes = aNewSpec.Attributes.ToList
            ' The key fields of each attribute are overwritten from the new entity so that they
            ' point at it. ParentNode takes ICNODE and SecondaryParentSequence takes IINODE.
            For Each lAttribute In lAttributes     'Update force keys for inserting
                lAttribute.ParentId = lEnquiryParameterDefinitionSpecificationEntity.EN
                lAttribute.ParentNode = lEnquiryParameterDefinitionSpecificationEntity.ICNODE
                lAttribute.SecondaryParentId = lEnquiryParameterDefinitionSpecificationEntity.IC
                lAttribute.SecondaryParentSequence = lEnquiryParameterDefinitionSpecificationEntity.IINODE
                lAttribute.ParameterNode = lEnquiryParameterDefinitionSpecificationEntity.PR_SEQ
            Next
            ' The old-attributes list is empty, so every attribute is passed only as new.
            EnquiryParameterSpecSetAttributes.Update(lAttributes, New List(Of AttributeDTO), lEnquiryParameterDefinitionSpecificationEntity)
        End If
    End Sub

    ''' <summary>
    ''' The comparison base is the loaded old DTO when one matched by sequence, otherwise the stored
    ''' row mapped back to a DTO.
    ''' </summary>
    Private Sub UpdateParam(aNewSpec As ParameterPPSGFullDTO, aOldSpec As ParameterPPSGFullDTO, aItemFromDb As RndvEnIiPs, aParent As InfoFieldDTO)
        Dim lObjectsComparer = CompareObjectsUtils.GetObjectComparer(GetType(ParameterPPSGFullDTO))
        Dim lOld As ParameterPPSGFullDTO
        If aOldSpec IsNot Nothing Then
            lOld = aOldSpec
        Else
            lOld = ParameterSpecSetAssembler.Map(aItemFromDb)
        End If
        Dim lItem As RndvEnIiPs = aItemFromDb
        Dim lComparisonResult = lObjectsComparer.Compare(aNewSpec, lOld)
        If lComparisonResult.Differences.Any Then
            ' Only the differing values from aNewSpec are copied onto this DTO built from the
            ' stored row, so unchanged fields keep their stored values.
            Dim lNewSpec As ParameterPPSGSpecificationDTO = ParameterSpecSetAssembler.Map(aItemFromDb)   'Destination will have the mapped fields also, but we will not use them cause only the changed values from source will be copied to destination object.
            lComparisonResult.SetObjectDifferenceOnly(lNewSpec)
            ' Sequence is part of the key used by FindFast, so a changed sequence is saved by
            ' removing the stored row and adding a copy carrying the new values.
            If lNewSpec.Sequence <> aItemFromDb.PR_SEQ Then
                'When sequence is changed, then we need to delete old record from database and add a new record to database, with the new value for sequence
                Dim lItemCopy As RndvEnIiPs = ParameterSpecSetAssembler.Copy(aItemFromDb)
                Session.Context.RndvEnIiPs.RemoveFast(Session.Context, aItemFromDb)
                ParameterSpecSetAssembler.Map(lNewSpec, aParent, lItemCopy)      'Destination has the values from source which can be mapped
                Session.Context.RndvEnIiPs.AddFast(Session.Context, lItemCopy)
                ' lItem now refers to the added copy, so the attribute update below is tied to the
                ' row under its new sequence.
                lItem = lItemCopy
            Else
                ParameterSpecSetAssembler.Map(lNewSpec, aParent, aItemFromDb)
            End If
        End If
        ' Runs even when no field differed, so attribute-only edits are still saved. A missing
        ' attribute collection on either side is passed as an empty list.
        EnquiryParameterSpecSetAttributes.Update(If(aNewSpec.Attributes IsNot Nothing, aNewSpec.Attributes.ToList, New List(Of AttributeDTO)), If(lOld.Attributes IsNot Nothing, lOld.Attributes.ToList, New List(Of AttributeDTO)), lItem)
    End Sub


End Class
