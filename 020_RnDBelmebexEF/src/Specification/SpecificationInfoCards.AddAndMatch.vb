' Adds info cards to a specification, edits the info fields of one card, and pairs the info cards
' of two specifications. The two overrides plug into InfoCardBase: GetNextInfoProfiles reads the
' order of profiles in the specification's frame, and CreateAndAddInfoCards checks, filters and
' records history before base helpers build the stubs and details. UpdateInfoFields reconciles a
' submitted field list with the stored fields, numbering new ones, updating kept ones and deleting
' the rest. CreateMatchingInfoCards removes each original card from its list once it is paired, so
' no original card is paired twice.
Imports EntityFramework.Extensions
Imports RnD.BusinessLayer.EF.CustomEnums
Imports RnD.BusinessLayer.EF.Extensions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Model.EF

Namespace Specification
Partial Public Class SpecificationInfoCards
    Inherits InfoCardBase
    Implements ISpecificationInfoCards


    ''' <summary>
    ''' Takes the highest-SEQ row for the added profile in the specification's frame and returns the
    ''' IDs of all rows after it, in SEQ order. For SEQ 1 A, 2 B, 3 A, 4 C, adding A returns [C].
    ''' The result is empty if the specification is not found, the profile is not in the frame, or
    ''' its last row is the final one.
    ''' </summary>
    Protected Overrides Function GetNextInfoProfiles(aInfoCardToAdd As InfoCardStub) As List(Of Decimal)
        Dim lSpec As RndvSp = Me.Session.Context.RndvSp.FindFast(Session.Context, aInfoCardToAdd.ParentId, aInfoCardToAdd.ParentVersion)
        If lSpec IsNot Nothing Then
            Dim lLastInfoCard As RndvFrIp = (From x In Me.Session.Context.RndvFrIp
                            Where x.FR = lSpec.RndvFr.FR AndAlso x.FR_VERSION = lSpec.RndvFr.FR_VERSION AndAlso x.IP = aInfoCardToAdd.ID
                            Order By x.SEQ Descending).FirstOrDefault
            If lLastInfoCard IsNot Nothing Then
                Dim lInfoCardsOrderedAfter As List(Of RndvFrIp) = (From x In Me.Session.Context.RndvFrIp
                        Where x.FR = lSpec.RndvFr.FR AndAlso x.FR_VERSION = lSpec.RndvFr.FR_VERSION AndAlso x.SEQ > lLastInfoCard.SEQ
                        Order By x.SEQ).ToList
                If lInfoCardsOrderedAfter.Any Then
                    Return (From x In lInfoCardsOrderedAfter Order By x.SEQ Select x.IP).ToList
                End If
            End If
        End If

        Return New List(Of Decimal)
    End Function

    Protected Overrides Function CreateAndAddInfoCards(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, aInfoProfiles As List(Of GenericDTOKeys), ByRef aErrors As List(Of String)) As IEnumerable(Of InfoCardStub)
        ' The caller's reference date wins; the current client time-zone time is used only when
        ' none is given, and it becomes the modify date of every created detail.
        Dim lModifyDate As DateTimeOffset = If(aInitializer.ReferenceDate.HasValue, aInitializer.ReferenceDate.Value, TimeZone.ClientTimeZoneNow)
        Dim lSp As RndvSp = Me.Session.Context.RndvSp.FindFast(Session.Context, aInitializer.SpecificationId, aInitializer.SpecificationVersion)
        ' Only an explicit True skips the configuration check; any other value makes an
        ' unconfigured profile reject the whole request before history or cards are written.
        If lSp.ALLOW_ANY_IP <> NullableBool.True Then
            If Not areConfigured(lSp.FR, lSp.FR_VERSION, aInfoProfiles) Then
                Throw New BusinessException(GetTranslatedException("InfoProfileNotConfigured"))
            End If
        End If
        Dim lNewInfoProfiles As List(Of RndvIp) = GetInfoProfiles(aInfoProfiles)
        ' Only the profiles that pass this filter get history entries and stubs below; aErrors is
        ' passed through to it.
        Dim lFilteredInfoProfiles As List(Of RndvIp) = GetFilteredOoAssignedInfoProfiles(lSp.SP, lSp.SP_VERSION, lSp.FR, lSp.FR_VERSION, lNewInfoProfiles, aErrors)

        For Each lInformationProfile In lFilteredInfoProfiles
            ' One history entry is added per profile, before the stubs are built.
            History.AddHistoryToEntity(lSp, What.InfoCardManuallyAdded.GetDescription(), $"Info Card from Info Profile '{lInformationProfile.SHORT_DESC}' with version {lInformationProfile.VERSION} added manually on ", "InfoCard manually added.")
        Next

        Dim lInfoCardStubs As List(Of KeyValuePair(Of InfoCardStub, RnD.Common.IEntity)) = GetInfoProfileStubs(aInitializer.SpecificationId.Value, aInitializer.SpecificationVersion, aInitializer.ShortDescription, aInitializer.Context, lFilteredInfoProfiles)

        Dim lCreatedStubs As IEnumerable(Of InfoCardStub) = InitInfoDetails(lInfoCardStubs, True, lModifyDate, ObjectType.SpecificationInfoCard, aInitializer.SpecificationId.Value, aModifyFlag)

        Return lCreatedStubs.ToList
    End Function

    ''' <summary>
    ''' An omitted aParentVersion is Nothing, which is 0 for Decimal, so that lookup uses version 0.
    ''' </summary>
    Public Function UpdateInfoFields(aInfoFields As List(Of InfoFieldDTO), aInfoCardId As Decimal, aInfoCardNode As Decimal, aParentId As Decimal, Optional aParentVersion As Decimal = Nothing) As List(Of InfoFieldDTO) Implements ISpecificationInfoCards.UpdateInfoFields
        Dim lInfoCard As SpecificationInfoCardRecord = Me.Session.Context.RndvSpIc.FindFast(Session.Context, aParentId, aParentVersion, aInfoCardId, aInfoCardNode)
        ' A protected card is rejected before any field is created, updated or deleted.
        If lInfoCard.IS_PROTECTED = RnD.Common.Enums.ThreeState.Yes Then
            Throw New BusinessException(GetTranslatedException("InfoCardProtected"))
        End If

        Dim lEventCreated As Boolean = False

        Dim lExistingInfoFields As List(Of SpecificationInfoItemRecord) = lInfoCard.RndvSpIis.ToList
        ' With no stored fields, Nothing gives 0, so numbering starts from zero.
        Dim lExistingInfoFieldLastNumber As Decimal = If(lExistingInfoFields.Any, lExistingInfoFields.Max(Function(x) x.IINODE), Nothing)
        Dim lInfoFieldNumberOffset As Decimal = 1000000

        Dim lInfoFieldStubsForUpdate As New List(Of SpecificationInfoItemRecord)

        For Each lInfoField In aInfoFields
            If lInfoField.IsNewEntity Then
                ' Each new field gets the running maximum plus one million. With a stored maximum
                ' of 3000000, two new fields get 4000000 and 5000000; with no stored fields they
                ' get 1000000 and 2000000.
                lExistingInfoFieldLastNumber += lInfoFieldNumberOffset
                CreateNewInfoField(aParentId, aParentVersion, aInfoCardId, aInfoCardNode, lInfoField, lExistingInfoFieldLastNumber)
                ' The assigned node is written back to the DTO, so the returned list carries it.
                lInfoField.InfoFieldNodeNumber = lExistingInfoFieldLastNumber
            Else
                ' The call sits left of OrElse, so UpdateInfoField runs for every existing field;
                ' the flag only records whether any call reported an event.
                lEventCreated = Me.UpdateInfoField(lInfoField, aParentId, aParentVersion, aInfoCardId, aInfoCardNode, lInfoField.InfoFieldNodeNumber.Value) OrElse lEventCreated

                ' A stored field counts as kept only when node, ID and version all match; if any
                ' differs, the stored record falls into the delete set below.
                Dim lInfoFieldForUpdate As SpecificationInfoItemRecord = lExistingInfoFields.Where(Function(x) x.IINODE = lInfoField.InfoFieldNodeNumber AndAlso x.II = lInfoField.ID AndAlso x.IE_VERSION = lInfoField.ObjectVersion).FirstOrDefault
                If lInfoFieldForUpdate IsNot Nothing Then
                    lInfoFieldStubsForUpdate.Add(lInfoFieldForUpdate)
                End If
            End If
        Next

        '    UPDATE VALUE
        Me.InsertEvent(lInfoCard, EventType.InfoCardUpdated)
        ' InfoCardUpdated is always inserted; IC_II_UPDATED is added only when at least one field
        ' update reported an event.
        If lEventCreated Then
            Me.InsertEvent(lInfoCard, EventType.IC_II_UPDATED)
        End If

        '    DELETE INFO FIELDS
        Dim lInfoFieldStubsForDelete As IEnumerable(Of SpecificationInfoItemRecord) = lExistingInfoFields.Except(lInfoFieldStubsForUpdate)
        ' Stored fields that no submitted field kept are deleted, including fields the caller left
        ' out. Fields created in this call are not in lExistingInfoFields, so they are never
        ' deleted here.
        If lInfoFieldStubsForDelete.Any Then
            DeleteInfoFields(lInfoFieldStubsForDelete)
        End If

        ' Returns the caller's own list, now with node numbers filled in for new fields.
        Return aInfoFields
    End Function

    ''' <summary>
    ''' Builds stubs from the given frame-profile rows, with aFilterFrequency passed to the stub
    ''' builder, then creates their details.
    ''' </summary>
    Public Function CreateAdditionalInfoCards(aParams As InitializerStub, lRndvFrIps As List(Of RndvFrIp), aFilterFrequency As Boolean) As List(Of InfoCardFullDTO)
        Dim lInfoCardStubs As List(Of InfoCardStub) = GetSpecificationInfoCardStubs(aParams, lRndvFrIps, aFilterFrequency)

        Return Me.CreateDetails(lInfoCardStubs).ToList

    End Function

    ''' <summary>
    ''' Each compared card is tried in three steps: same ID and node, then the only original with
    ''' that ID, then the first original with the same TAG. Matched originals are removed from the
    ''' caller's aOriginalInfoCards, and Difference is always False.
    ''' </summary>
    Public Function CreateMatchingInfoCards(aOriginalInfoCards As List(Of InfoCardFullDTO), aComparedInfoCards As List(Of InfoCardFullDTO)) As List(Of SpecificationInfoCardCompare) Implements ISpecificationInfoCards.CreateMatchingInfoCards
        Dim lMatchedInfoCards As New List(Of SpecificationInfoCardCompare)

        For Each lComparedInfoCard As InfoCardFullDTO In aComparedInfoCards
            ' Once every original has been used, the remaining compared cards cannot match, so the
            ' loop stops.
            If aOriginalInfoCards.Count = 0 Then
                Exit For
            End If

            Dim lMatched As InfoCardFullDTO = aOriginalInfoCards.Where(Function(x) x.ID = lComparedInfoCard.ID AndAlso
                                                                               x.InfoCardNodeNumber = lComparedInfoCard.InfoCardNodeNumber).FirstOrDefault
            If lMatched IsNot Nothing Then
                lMatchedInfoCards.Add(New SpecificationInfoCardCompare() With {
                                      .ComparedInfoCard = New SpecificationInfoCardKeys(lComparedInfoCard.ID, lComparedInfoCard.InfoCardNodeNumber, lComparedInfoCard.ParentID, lComparedInfoCard.Version),
                                      .OriginalInfoCard = New SpecificationInfoCardKeys(lMatched.ID, lMatched.InfoCardNodeNumber, lMatched.ParentID, lMatched.Version),
                                      .Difference = False
                                  })
                aOriginalInfoCards.Remove(lMatched)
            Else
                Dim lMatchingInfoProfiles As List(Of InfoCardFullDTO) = aOriginalInfoCards.Where(Function(x) x.ID = lComparedInfoCard.ID).ToList
                ' The ID-only match is taken only when it is unique. If two originals share the ID
                ' but neither has the node, the card falls through to TAG matching.
                If lMatchingInfoProfiles IsNot Nothing AndAlso lMatchingInfoProfiles.Count = 1 Then
                    lMatchedInfoCards.Add(New SpecificationInfoCardCompare() With {
                                      .ComparedInfoCard = New SpecificationInfoCardKeys(lComparedInfoCard.ID, lComparedInfoCard.InfoCardNodeNumber, lComparedInfoCard.ParentID, lComparedInfoCard.Version),
                                      .OriginalInfoCard = New SpecificationInfoCardKeys(lMatchingInfoProfiles.First.ID, lMatchingInfoProfiles.First.InfoCardNodeNumber, lMatchingInfoProfiles.First.ParentID, lMatchingInfoProfiles.First.Version),
                                      .Difference = False
                                      })
                    aOriginalInfoCards.Remove(lMatchingInfoProfiles.First)
                Else
                    ' TAG matching ignores ID and takes the first original in list order.
                    Dim lMatchOnTag = aOriginalInfoCards.Where(Function(x) x.TAG = lComparedInfoCard.TAG).FirstOrDefault
                    If lMatchOnTag IsNot Nothing Then
                        lMatchedInfoCards.Add(New SpecificationInfoCardCompare() With {
                                   .ComparedInfoCard = New SpecificationInfoCardKeys(lComparedInfoCard.ID, lComparedInfoCard.InfoCardNodeNumber, lComparedInfoCard.ParentID, lComparedInfoCard.Version),
                                   .OriginalInfoCard = New SpecificationInfoCardKeys(lMatchOnTag.ID, lMatchOnTag.InfoCardNodeNumber, lMatchOnTag.ParentID, lMatchOnTag.Version),
                                   .Difference = False
                                   })
                        aOriginalInfoCards.Remove(lMatchOnTag)
                    Else
                        'No match 
                    End If
                End If
            End If
        Next

        ' Unmatched compared cards have no entry; unmatched originals stay in aOriginalInfoCards
        ' for the caller.
        Return lMatchedInfoCards
    End Function

End Class
End Namespace
