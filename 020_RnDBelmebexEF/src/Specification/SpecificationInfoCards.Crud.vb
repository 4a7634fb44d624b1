' Reads, updates and records deletions of the info cards linked to a specification version,
' working from the specification-info-card view in the session context. Full reads map each row,
' attach its info fields and access rights, and fill value lists against the owning specification.
' Lazy reads return empty stubs. Updates sync attributes and access rights card by card before
' handing the whole batch to the base class, and deletions are written as events on the base class
' rather than removed here.
Imports RnD.BusinessLayer.EF.InfoField
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Extensions.ListExtensions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Extensions.IListExtensions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Utilities
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces

Namespace Specification
    Partial Public Class SpecificationInfoCards

        Inherits RnD.BusinessLayer.EF.Base.InfoCardBase

        Implements ISpecificationInfoCards

#Region "GET"

        ''' <summary>
        ''' Both arguments must have values. Each card gets its info fields and access rights first,
        ''' then additional properties are filled for the whole list, and value lists are filled
        ''' only after that.
        ''' </summary>
        Public Function GetAll(aSpecId As Decimal?, aVersion As Decimal?, Optional ByVal aFetchValueList As Boolean = True) As System.Linq.IQueryable(Of InfoCardFullDTO) _
                                                                                  Implements ISpecificationInfoCards.GetAll
            Dim lResult = New List(Of InfoCardFullDTO)
            ' ToList brings the rows into memory, so the per-card lookups below run over a
            ' finished list and not inside the open query.
            For Each lData In (From spic In Session.Context.RndvSpIc Where spic.SP = aSpecId.Value AndAlso spic.SP_VERSION = aVersion.Value).Distinct().ToList()
                Dim lInfoCardFullDTO = InfoCardAssembler.MapToFull(lData)
                ' A card with no class is treated as a specification card, "SP".
                If lInfoCardFullDTO.InfoCardClass Is Nothing Then lInfoCardFullDTO.InfoCardClass = "SP"
                lInfoCardFullDTO.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(lInfoCardFullDTO.IpEffectiveDateTime)

                lInfoCardFullDTO.InfoFields = SpecificationInfoFields.GetInfoFields(lData, aFetchValueList)
                lInfoCardFullDTO.AccessRights = AccessRights.GetHeaders(aSpecId, aVersion, lInfoCardFullDTO.ID, lInfoCardFullDTO.InfoCardNodeNumber)
                lResult.Add(lInfoCardFullDTO)
            Next
            PopulateAdditionalProperties(lResult)
            For Each lInfoCard In lResult
                ' ParentType and ParentObject are shared base-class state. They are reset for
                ' every card right before FillValueList so the value lists are filled against that
                ' card's own specification and version.
                MyBase.ParentType = HasInfoCardsAndAttributesImplementations.SPECIFICATION
                MyBase.ParentObject = GetSpecificationInfoCardParentObject(lInfoCard.ParentID, lInfoCard.Version)
                MyBase.FillValueList(lInfoCard.InfoFields)
            Next
            Return lResult.AsQueryable
        End Function

        ''' <summary>
        ''' Same query as GetAll, but ordered by ICNODE. Fields, access rights and attributes are
        ''' set to empty lists instead of loaded, and no value lists are filled, so callers get
        ''' cheap stubs to expand later.
        ''' </summary>
        Public Function GetLazy(aSpecId As Decimal?, aVersion As Decimal?) As System.Linq.IQueryable(Of RnD.BusinessLayer.Interfaces.Model.InfoCardFullDTO) _
                                                                              Implements ISpecificationInfoCards.GetLazy
            Dim lResult = New List(Of InfoCardFullDTO)
            For Each lData In (From spic In Session.Context.RndvSpIc Where spic.SP = aSpecId.Value AndAlso spic.SP_VERSION = aVersion.Value).Distinct().OrderBy(Function(x) x.ICNODE).ToList()
                Dim lInfoStub = InfoCardAssembler.MapToFull(lData)
                lInfoStub.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(lInfoStub.IpEffectiveDateTime)
                lInfoStub.InfoFields = New List(Of InfoFieldFullDTO)
                lInfoStub.AccessRights = New List(Of AccessRightDTO)
                lInfoStub.Attributes = New List(Of AttributeDTO)
                If lInfoStub.InfoCardClass Is Nothing Then lInfoStub.InfoCardClass = "SP"
                lResult.Add(lInfoStub)
            Next
            PopulateAdditionalProperties(lResult)

            Return lResult.AsQueryable
        End Function

        ''' <summary>
        ''' Finds the specification row by id and version, maps it to a header DTO, and then maps
        ''' that DTO again through a second overload to get the parent interface the base class
        ''' expects.
        ''' </summary>
        Public Function GetSpecificationInfoCardParentObject(aParentId As Decimal, aVersion As Decimal) As IHasInfocardsAndAttributes
            Dim lSpec As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aParentId, aVersion)
            Dim lSpecDTO As SpecificationHeaderDTO = SpecificationAssembler.Map(lSpec)
            Return SpecificationAssembler.Map(lSpecDTO)
        End Function

        ''' <summary>
        ''' Base-class hook; for specifications the parent is always resolved through
        ''' GetSpecificationInfoCardParentObject.
        ''' </summary>
        Protected Overrides Function GetInfoCardParentObject(aParentId As Decimal, aParentVersion As Decimal) As IHasInfocardsAndAttributes
            Return GetSpecificationInfoCardParentObject(aParentId, aParentVersion)
        End Function

#End Region

#Region "CREATE"

        ''' <summary>
        ''' Loads the link row by specification id, version, card id and node number, then the info
        ''' card it points to. A frame info card is looked up only when the stub has a Sequence,
        ''' keyed by the specification's frame and frame version, the parent context, the info card
        ''' and that sequence. Without a Sequence, Nothing is passed and attributes are built from
        ''' the link row and info card alone.
        ''' </summary>
        Protected Overrides Function InitAndSaveInfoCardAttributes(aInfoCardStub As BusinessLayer.EF.Stubs.InfoCardStub) As IEnumerable(Of AttributeDTO)
            Dim lSpecInfoCard As SpecificationInfoCardRecord = Session.Context.RndvSpIc.Find(aInfoCardStub.ParentId, aInfoCardStub.ParentVersion, aInfoCardStub.ID, aInfoCardStub.NodeNumber)
            Dim lInfoCard As RndvIp = Session.Context.RndvIp.Find(lSpecInfoCard.IC, lSpecInfoCard.IP_VERSION)
            Dim lFrameInfoCard As RndvFrIp = Nothing
            If aInfoCardStub.Sequence.HasValue Then
                Dim lSpec As RndvSp = Session.Context.RndvSp.Find(lSpecInfoCard.SP, lSpecInfoCard.SP_VERSION)
                lFrameInfoCard = Session.Context.RndvFrIp.Find(lSpec.FR, lSpec.FR_VERSION, aInfoCardStub.ParentContext, lInfoCard.IP, aInfoCardStub.Sequence.Value)
            End If
            Return Attributes.PopulateAttributesFor(lSpecInfoCard, lInfoCard, lFrameInfoCard, Nothing)
        End Function

#End Region

#Region "UPDATE"

        ''' <summary>
        ''' New and old lists are paired by index, so the old list needs at least as many entries as
        ''' the new one, in the same order. Attributes and access rights are updated here first, and
        ''' then the base update runs for the whole batch.
        ''' </summary>
        Public Shadows Sub UpdateInfoCards(aNewInfoCardDTOs As System.Collections.Generic.List(Of InfoCardFullDTO),
                                           aOldInfoCardDTOs As System.Collections.Generic.List(Of InfoCardFullDTO),
                                           aParentId As System.Nullable(Of Decimal),
                                           aParent As IHasInfoCards) Implements ISpecificationInfoCards.UpdateInfoCards

            Dim lNewInfoCardsDTOsCount As Integer = aNewInfoCardDTOs.Count
            ' When no parent id is given, it is taken from the first old DTO, so this path needs
            ' at least one old entry.
            If Not aParentId.HasValue Then
                With aOldInfoCardDTOs.FirstOrDefault()
                    aParentId = .ParentID
                End With
            End If

            For lIndex As Integer = 0 To lNewInfoCardsDTOsCount - 1
                Dim lSpecInfoCard As SpecificationInfoCardRecord = Session.Context.RndvSpIc.FindFast(Session.Context, aNewInfoCardDTOs(lIndex).ParentID, aNewInfoCardDTOs(lIndex).Version, aNewInfoCardDTOs(lIndex).ID, aNewInfoCardDTOs(lIndex).InfoCardNodeNumber)

                ' Attribute sync is skipped for a pair when either the new or the old attribute
                ' list is Nothing. Access rights at 116 follow the same rule.
                Dim lNewInfoCardsAttributesAreNothing As Boolean = aNewInfoCardDTOs(lIndex).Attributes Is Nothing Or aOldInfoCardDTOs(lIndex).Attributes Is Nothing
                'update infocard attributes
                If Not lNewInfoCardsAttributesAreNothing Then
                    Attributes.Update(aNewInfoCardDTOs(lIndex).Attributes.ToList, aOldInfoCardDTOs(lIndex).Attributes.ToList, lSpecInfoCard)
                End If

                Dim lNewInfoCardsAccessRightsAreNothing As Boolean = aNewInfoCardDTOs(lIndex).AccessRights Is Nothing Or aOldInfoCardDTOs(lIndex).AccessRights Is Nothing
                'update infocard access rights
                If Not lNewInfoCardsAccessRightsAreNothing Then
                    AccessRights.Update(aNewInfoCardDTOs(lIndex).AccessRights.ToList, aOldInfoCardDTOs(lIndex).AccessRights.ToList, lSpecInfoCard)
                End If
            Next

            ' Runs after every per-card attribute and access-right update, with the parent id
            ' possibly filled in from the old list above.
            MyBase.UpdateInfoCards(aNewInfoCardDTOs, aOldInfoCardDTOs, aParentId, aParent)
        End Sub

#End Region

#Region "DELETE"

        ''' <summary>
        ''' Finds the link row by parent id, parent version, card id and node number. If it is
        ''' missing, a BusinessException is thrown with the translated "NoInfoCard" message.
        ''' Otherwise a DeleteInfoCard event is inserted whose details carry the row's four key
        ''' values.
        ''' </summary>
        Protected Overrides Sub DeleteInfoCard(aInfoCardStub As BusinessLayer.EF.Stubs.InfoCardStub)
            Dim lParentId As Decimal = aInfoCardStub.ParentId
            Dim lParentVersion As Decimal = aInfoCardStub.ParentVersion
            Dim lSpecInfoCard As SpecificationInfoCardRecord = Session.Context.RndvSpIc.FindFast(Session.Context, lParentId, lParentVersion, aInfoCardStub.ID, aInfoCardStub.NodeNumber)
            If lSpecInfoCard Is Nothing Then Throw New BusinessException(Me.GetTranslatedException("NoInfoCard"))
            MyBase.InsertEvent(lSpecInfoCard, EventType.DeleteInfoCard, New CustomKeyValuePair(Of String, Object)() {
                                   New CustomKeyValuePair(Of String, Object)("SP", lSpecInfoCard.SP),
                                   New CustomKeyValuePair(Of String, Object)("SP_VERSION", lSpecInfoCard.SP_VERSION),
                                   New CustomKeyValuePair(Of String, Object)("IC", lSpecInfoCard.IC),
                                   New CustomKeyValuePair(Of String, Object)("ICNODE", lSpecInfoCard.ICNODE)})
        End Sub

        ''' <summary>
        ''' Writes one DeleteInfoCards event on the specification for the whole batch. Details are
        ''' keyed by position: two cards give IC-0, ICNODE-0, IC-1 and ICNODE-1. An empty list
        ''' writes no event.
        ''' </summary>
        Public Sub DeleteInfoCards(aSpec As RndvSp, aInfoCards As List(Of SpecificationInfoCardRecord))
            If aInfoCards.Any() Then
                Dim lIndex As Integer = 0
                Dim lIcNodePrefix As String = "ICNODE-"
                Dim lIcPrefix As String = "IC-"
                Dim lEventDetails As New List(Of CustomKeyValuePair(Of String, Object))
                For Each lInfoCard In aInfoCards
                    lEventDetails.Add(New CustomKeyValuePair(Of String, Object)(lIcPrefix & lIndex.ToString(), lInfoCard.IC))
                    lEventDetails.Add(New CustomKeyValuePair(Of String, Object)(lIcNodePrefix & lIndex.ToString(), lInfoCard.ICNODE))
                    lIndex += 1
                Next
                MyBase.InsertEvent(aSpec, EventType.DeleteInfoCards, lEventDetails.ToArray())
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Returns a query that has not been run yet over the given specification and version,
        ''' projected through CustomMapper.RndvSpIc_FullDTO. Unlike GetAll, it loads no info fields
        ''' or access rights and fills no value lists.
        ''' </summary>
        Public Overrides Function GetExistingInfoCards(aParams As BusinessLayer.EF.Stubs.InitializerStub) As IQueryable(Of InfoCardFullDTO)

            Return (From spic In Session.Context.RndvSpIc Where spic.SP = aParams.SpecificationId.Value AndAlso spic.SP_VERSION = aParams.SpecificationVersion.Value).Select(CustomMapper.RndvSpIc_FullDTO)
        End Function

    End Class
End Namespace
