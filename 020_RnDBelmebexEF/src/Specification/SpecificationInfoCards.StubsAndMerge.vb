' Builds info card stubs from frame info profiles and merges info cards from a source
' specification into a target specification. GetInfoCardStubs fills each stub from the
' initializer's parent data and from one profile row. InitSpecificationInfoDetails resolves the
' frame's active version, loads its profiles when none are passed, and hands the stubs to
' InitInfoDetails. MergeSpecificationInfoCards first adds target cards for source cards backed by
' manual or once frame profiles, then pairs source and target cards by IC and merges properties,
' translations, attributes, info fields and access rights into the target DTOs. All database reads
' go through the shared Session context.
Imports System.Data.Entity
Imports System.Linq.Expressions

Imports KellermanSoftware.CompareNetObjects

Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Belmebex.EF.Specification.Utils
Imports RnD.Model.EF

Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Navigable

Namespace Specification


    Partial Public Class SpecificationInfoCards
        Inherits InfoCardBase
        Implements ISpecificationInfoCards
#Region "Init"

        ''' <summary>
        ''' Gets the info card stubs.
        ''' </summary>
        ''' <param name="aInitializer">The a initializer.</param>
        ''' <param name="lSpecificationInfoProfiles">The l specification info profiles.</param>
        ''' <returns></returns>
        Public Function GetInfoCardStubs(ByVal aInitializer As InitializerStub, ByVal lSpecificationInfoProfiles As List(Of RndvFrIp)) As List(Of KeyValuePair(Of InfoCardStub, IEntity))
            ' Each stub is paired with the profile row it was built from, so callers can trace a
            ' stub back to its source entity; an empty profile list gives an empty result.
            Dim lStubsWithSource As New List(Of KeyValuePair(Of InfoCardStub, IEntity))
            For Each lSpecificationInfoProfile As RndvFrIp In lSpecificationInfoProfiles
                ' Create a stub and retain relationship to SpecificationInfoKey
                Dim lStub = New InfoCardStub()
                lStub.ParentShortDescription = aInitializer.ShortDescription
                lStub.ParentId = aInitializer.SpecificationId
                lStub.ParentVersion = aInitializer.SpecificationVersion
                lStub.ID = lSpecificationInfoProfile.IP
                lStub.InfoProfileVersion = lSpecificationInfoProfile.IP_VERSION
                lStub.LastCount = lSpecificationInfoProfile.LAST_CNT
                lStub.LastScheduled = lSpecificationInfoProfile.LAST_SCHED
                lStub.LastValue = lSpecificationInfoProfile.LAST_VAL
                lStub.FrequencyType = lSpecificationInfoProfile.FREQ_TP
                lStub.FrequencyUnit = lSpecificationInfoProfile.FREQ_UNIT
                lStub.FrequencyValue = lSpecificationInfoProfile.FREQ_VAL
                lStub.InvertFrequency = lSpecificationInfoProfile.INVERT_FREQ
                lStub.Sequence = lSpecificationInfoProfile.SEQ
                lStub.ParentTemplate = aInitializer.Template
                lStub.ParentTemplateVersion = aInitializer.TemplateVersion
                lStub.DisplayTitle = lSpecificationInfoProfile.DSP_TITLE
                lStub.IsProtected = lSpecificationInfoProfile.IS_PROTECTED
                ' When the profile row has no image link of its own, the link of the info profile
                ' it references is used; if that profile is not found, ImageLink stays unset.
                If lSpecificationInfoProfile.IMG_LINK Is Nothing Then
                    Dim lRndvIp = (New NavigableRndvFrIp(Session, lSpecificationInfoProfile, True)).RndvIp()
                    If lRndvIp IsNot Nothing Then
                        lStub.ImageLink = lRndvIp.IMG_LINK
                    End If
                Else
                    lStub.ImageLink = lSpecificationInfoProfile.IMG_LINK
                End If
                lStub.ParentContext = aInitializer.Context
                lStubsWithSource.Add(New KeyValuePair(Of InfoCardStub, IEntity)(lStub, lSpecificationInfoProfile))
            Next
            Return lStubsWithSource
        End Function

#End Region

#Region "Merge"

        ''' <summary>
        ''' Returns only the target card DTOs that found a source card with the same IC; source
        ''' cards without a counterpart are reported through the target's Information text instead.
        ''' </summary>
        Friend Function MergeSpecificationInfoCards(ByVal aSourceSpecification As SpecificationFullDTO, ByVal aTargetSpecificationProvider As ISpecificationDetailsProvider) As List(Of InfoCardFullDTO)
            Dim lResultInfoCards As New List(Of InfoCardFullDTO)
            ' Source cards are read for the exact ID and version, ordered by ICNODE, so the
            ' pairing and the result list follow node order; ID or Version being Nothing makes
            ' .Value throw.
            Dim lSourceSpecificationObjectInfoCards = Session.Context.RndvSpIc _
                .Where(Function(spic) spic.SP = aSourceSpecification.ID.Value AndAlso
                                      spic.SP_VERSION = aSourceSpecification.Version.Value) _
                .OrderBy(Function(x) x.ICNODE) _
                .ToList()

            Dim lTargetSpecificationObjectInfoCardStubs = aTargetSpecificationProvider.GetInfoCardEntities()
            ' Only profiles of the target's frame version with Manual or Once frequency can be
            ' added to the target.
            Dim lSourceSpecificationFrameInfoProfiles As List(Of RndvFrIp) = Session.Context.RndvFrIp.
                Where(Function(x) x.FR = aTargetSpecificationProvider.FrameId AndAlso
                                  x.FR_VERSION = aTargetSpecificationProvider.FrameVersion AndAlso (x.FREQ_TP = FrequencyType.Manual OrElse x.FREQ_TP = FrequencyType.Once)).ToList()
            Dim lNotAssignedFrameInfoProfiles As New List(Of RndvFrIp)
            ' A source card adds its profile when its IC matches a candidate profile's IP and no
            ' target card already has that IC.
            For Each lSpecificationObjectInfoCard In lSourceSpecificationObjectInfoCards
                Dim lInfoProfile = lSourceSpecificationFrameInfoProfiles.FirstOrDefault(Function(y) lSpecificationObjectInfoCard.IC = y.IP)
                If lInfoProfile IsNot Nothing AndAlso Not lTargetSpecificationObjectInfoCardStubs.Any(Function(lTargetStub) lSpecificationObjectInfoCard.IC = lTargetStub.IC) Then
                    lNotAssignedFrameInfoProfiles.Add(lInfoProfile)
                End If
            Next

            If lNotAssignedFrameInfoProfiles.Any Then
                ' The new cards are appended to a copy of the target DTO's InfoCards list, and the
                ' copy is assigned back in place of the old list.
                Dim lAdditonalInfoCards = CreateAdditionalInfoCards(aTargetSpecificationProvider.SpecificationId, aTargetSpecificationProvider.SpecificationVersion, aTargetSpecificationProvider.FrameId, aTargetSpecificationProvider.FrameVersion, aTargetSpecificationProvider.Context, aTargetSpecificationProvider.SpecificationValue, lNotAssignedFrameInfoProfiles, False)
                Dim lTemp As New List(Of InfoCardFullDTO)(aTargetSpecificationProvider.GetSpecificationDTO().InfoCards)
                lTemp.AddRange(lAdditonalInfoCards)
                aTargetSpecificationProvider.GetSpecificationDTO().InfoCards = lTemp
            End If

            ' The target cards are read again after the additions, so the pairing below works on
            ' the target's current set of cards.
            lTargetSpecificationObjectInfoCardStubs = aTargetSpecificationProvider.GetInfoCardEntities()
            Dim lMissingInTarget As New List(Of SpecificationInfoCardRecord)
            Dim lMatching As New List(Of KeyValuePair(Of SpecificationInfoCardRecord, SpecificationInfoCardRecord))
            For Each lSourceSpecificationObjectInfoCard In lSourceSpecificationObjectInfoCards
                ' Takes the first target card with the same IC and removes it from the working
                ' list. If two source cards share IC 7 and the target has one card with IC 7, the
                ' first source card is paired and the second is counted as missing.
                Dim lTarget = lTargetSpecificationObjectInfoCardStubs.FirstOrDefault(Function(lTargetStub) lSourceSpecificationObjectInfoCard.IC = lTargetStub.IC)
                If lTarget IsNot Nothing Then
                    lMatching.Add(New KeyValuePair(Of SpecificationInfoCardRecord, SpecificationInfoCardRecord)(lSourceSpecificationObjectInfoCard, lTarget))
                    lTargetSpecificationObjectInfoCardStubs.Remove(lTarget)
                Else
                    lMissingInTarget.Add(lSourceSpecificationObjectInfoCard)
                End If
            Next

            For Each lCurrentInfoCardStubPair In lMatching
                Dim lSourceInfoCardStub = lCurrentInfoCardStubPair.Key
                Dim lTargetInfoCardStub = lCurrentInfoCardStubPair.Value

                ' The DTO is looked up by the target card's IC and ICNODE, so every merge step
                ' below writes into the target specification's card.
                Dim lCurrentInfoCardDTO = aTargetSpecificationProvider.GetInfoCardDtoBy(lTargetInfoCardStub.IC, lTargetInfoCardStub.ICNODE)
                ' The standard properties and translations are merged before the attributes, info
                ' fields and access rights, which all work on the same target DTO.
                MergeInfoCardStandardProperties(lSourceInfoCardStub, lTargetInfoCardStub, lCurrentInfoCardDTO)

                CopyInfoCardTransaltions(lSourceInfoCardStub, lTargetInfoCardStub)

                ' Attributes and info fields are replaced by newly merged lists that are assigned
                ' back to the DTO.
                lCurrentInfoCardDTO.Attributes = MergeSpecificationInfoCardAttributes(lSourceInfoCardStub, lCurrentInfoCardDTO)
                lCurrentInfoCardDTO.InfoFields = MergeInfoFields(lSourceInfoCardStub, aTargetSpecificationProvider, lCurrentInfoCardDTO)

                MergeSpecificationInfoCardAccessRights(lSourceInfoCardStub, lCurrentInfoCardDTO)
                lResultInfoCards.Add(lCurrentInfoCardDTO)
            Next

            ' The text "InfoCards" is appended to whatever Information already holds when at least
            ' one source card had no target counterpart.
            If lMissingInTarget.Any Then aTargetSpecificationProvider.GetSpecificationDTO().Information &= "InfoCards"
            Return lResultInfoCards
        End Function

#End Region

#Region "Functions"

#Region "General"


#End Region

        ''' <summary>
        ''' When aInfoProfiles is Nothing, the profiles are loaded from the frame; otherwise the
        ''' given list is used as is, without filtering or sorting.
        ''' </summary>
        Friend Function InitSpecificationInfoDetails(ByVal aInitializer As InitializerStub, ByVal aModifyFlag As ModifyFlag, ByVal aInfoProfiles As List(Of RndvFrIp), ByVal aFilterFrequency As Boolean) As List(Of InfoCardStub)

            ' The reference date is the initializer's own date if set; otherwise it is the current
            ' time in the client time zone.
            Dim lReferenceDate As DateTimeOffset = If(aInitializer.ReferenceDate.HasValue, aInitializer.ReferenceDate.Value, TimeZone.ClientTimeZoneNow())

            ' Profiles are queried with the active version returned here, not with TemplateVersion
            ' itself; Template or TemplateVersion being Nothing makes .Value throw.
            Dim lVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvFr)(aInitializer.Template.Value, aInitializer.TemplateVersion.Value, aInitializer.Context)

            Dim lFrameInfoProfiles As List(Of RndvFrIp)
            If aInfoProfiles Is Nothing Then
                ' Loaded profiles are ordered by POSITION, so the stubs and the resulting cards
                ' follow the frame's layout order.
                lFrameInfoProfiles = (From lFrIp In Session.Context.RndvFrIp) _
                    .Where(Function(lFrIp) lFrIp.FR = aInitializer.Template _
                                           AndAlso lFrIp.FR_VERSION = lVersion _
                                           AndAlso lFrIp.CONTEXT = aInitializer.Context) _
                                           .OrderBy(Function(lFrIp) lFrIp.POSITION) _
                                           .ToList()
            Else
                lFrameInfoProfiles = aInfoProfiles
            End If

            Dim lSpecificationObjectInfoCardStubs As List(Of KeyValuePair(Of InfoCardStub, IEntity)) = GetInfoCardStubs(aInitializer, lFrameInfoProfiles)
            ' The stubs are passed with the specification-info-card object type and the
            ' specification ID; SpecificationId must have a value here.
            Return InitInfoDetails(lSpecificationObjectInfoCardStubs, aFilterFrequency, lReferenceDate, ObjectType.SpecificationInfoCard, aInitializer.SpecificationId.Value, aModifyFlag).ToList
        End Function

#End Region

    End Class
End Namespace
