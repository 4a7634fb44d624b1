' Moves a specification onto another frame by reconciling its attributes, info cards and info
' fields with what that frame defines. ChangeSpecificationStructure validates the pair, optionally
' merges spec attributes, then sorts the spec's existing cards into matched, removed and
' still-missing profiles. Matched cards go through UpdateInfoCardsBasedOnFrame, which refreshes
' each card, its inherited attributes and its info fields. Fields are split into create, delete
' and update sets; updated fields then get type-specific handling for parameter grids, component
' lists and bills of material. Every helper is created lazily on the shared Session, and the
' changes are added to Session.Context without being saved here.
Imports RnD.BusinessLayer.EF
Imports RnD.Model.EF
Imports RnD.Common.Utilities
Imports RnD.Common.Enums
Imports System.ComponentModel
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.MessageLogging
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.Common.Exceptions
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces.View
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
    ''' <summary>
    ''' Business object that reshapes one specification to a target frame; its helper objects below
    ''' are created on first use and share this object's Session.
    ''' </summary>
    Public Class SpecificationFrameChange
        Inherits BusinessObject

        ''' <summary>
        ''' Backing field for BillOfMaterial, filled on first access and reused afterwards.
        ''' </summary>
        Private _mBom As BillOfMaterial

        ''' <inheritdoc />
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public ReadOnly Property BillOfMaterial As BillOfMaterial
            Get
                If _mBom Is Nothing Then
                    _mBom = New BillOfMaterial(Session)
                End If
                Return _mBom
            End Get
        End Property

        ''' <summary>
        ''' Backing field for SpecificationInfoCards; UpdateInfoCardAttributes reads this field
        ''' directly, so the property must have been used before that method runs.
        ''' </summary>
        Private mSpecificationInfoCards As SpecificationInfoCards

        Private ReadOnly Property SpecificationInfoCards As SpecificationInfoCards
            Get
                If mSpecificationInfoCards Is Nothing Then
                    mSpecificationInfoCards = New SpecificationInfoCards(Session)
                End If
                Return mSpecificationInfoCards
            End Get
        End Property

        ''' <summary>
        ''' Assembler that copies card properties between a stub and a record; it needs no session,
        ''' so it is built with no arguments.
        ''' </summary>
        Private _mInfoCardAssembler As ModelAssemblers.SpecificationInfoCardAssembler = Nothing

        Private ReadOnly Property InfoCardAssembler() As ModelAssemblers.SpecificationInfoCardAssembler
            Get
                If _mInfoCardAssembler Is Nothing Then
                    _mInfoCardAssembler = New ModelAssemblers.SpecificationInfoCardAssembler()
                End If
                Return _mInfoCardAssembler
            End Get
        End Property

        ''' <summary>
        ''' Backing field for the info field helper used to look up definitions and create or
        ''' rebuild field entities.
        ''' </summary>
        Private mSpecificationInfoFields As SpecificationInfoField = Nothing

        Private ReadOnly Property SpecificationInfoFields As SpecificationInfoField
            Get
                If mSpecificationInfoFields Is Nothing Then
                    mSpecificationInfoFields = New SpecificationInfoField(Session)
                End If
                Return mSpecificationInfoFields
            End Get
        End Property

        ''' <summary>
        ''' Backing field for the parameter grid helper that supplies layout columns in UpdatePPSG.
        ''' </summary>
        Private mSpecificationPPSG As SpecificationPPSG = Nothing

        Private ReadOnly Property SpecificationPPSG As SpecificationPPSG
            Get
                If mSpecificationPPSG Is Nothing Then
                    mSpecificationPPSG = New SpecificationPPSG(Session)
                End If
                Return mSpecificationPPSG
            End Get
        End Property

        Private mSpecificationAttributes As SpecificationAttributes = Nothing

        ''' <summary>
        ''' Friend and Overridable, so a subclass in the same assembly can supply its own attribute
        ''' helper.
        ''' </summary>
        Friend Overridable ReadOnly Property Attributes As SpecificationAttributes
            Get
                If mSpecificationAttributes Is Nothing Then
                    mSpecificationAttributes = New SpecificationAttributes(Session)
                End If
                Return mSpecificationAttributes
            End Get
        End Property
        ''' <summary>
        ''' Change the structure of a target specification (template) to match a target framework.
        ''' 
        ''' 1. Verify the spec already has a frame or is an empty spec.
        ''' 2. Getting info profiles and info cards of the new frame.
        ''' 3. Adding non existing info fields - info cards.
        ''' 4. Remove unused info cards.
        ''' 5. Remove unused info fields.
        ''' Update the frame attributes and values of the attributes on the new frame.
        ''' Updating the info field's values acording to the info field type (starting with PPSG).
        ''' 4. Layout **not yet handled**
        ''' </summary>
        ''' <param name="aTargetSpec">
        ''' Specification that its structure will be changed.
        ''' </param>
        ''' <param name="aTargetFrame">
        ''' Target frame (new frame).
        ''' </param>
        Public Sub ChangeSpecificationStructure(ByVal aTargetSpec As RndvSp, ByVal aTargetFrame As RndvFr)
            'Validation 
            '       FR | CONTEXT VALIDATION
            VerifyInputParameters(aTargetSpec, aTargetFrame)

            'Update Attributes (of the current Specification)
            If aTargetFrame.INHERIT_AU = ThreeState.Yes Then
                ' Attributes are merged only when the frame asks for inheritance; otherwise the
                ' spec's attributes are left as they are.
                UpdateAttributesOnSpecCheckingTheValues(aTargetSpec, aTargetFrame)
            End If

            ' Single-frequency profiles can each match only one existing card; whatever is left
            ' after matching becomes a new card.
            Dim lFlatSpecInfoProfiles = GetFrameInfoProfilesWithFrequency(aTargetFrame, FrequencyType.Single)
            ' Multiple-frequency profiles are never removed from this list, so several existing
            ' cards can attach to the same profile.
            Dim lMultipleInfoProfiles = GetFrameInfoProfilesWithFrequency(aTargetFrame, FrequencyType.Multiple)
            ' Custom-frequency profiles are consumed like single ones once matched, but any left
            ' over are not created as new cards.
            Dim lOldSpecInfoProfiles = GetFrameInfoProfilesWithFrequency(aTargetFrame, FrequencyType.Custom)
            ' The spec's current cards, taken in node order so matching and later updates follow
            ' the card layout.
            Dim lIcs = (From x In Session.Context.RndvSpIc
                        Where
                           x.SP = aTargetSpec.SP AndAlso
                           x.SP_VERSION = aTargetSpec.SP_VERSION
                        Order By x.ICNODE
                        ).ToList()

            'Where 1 - IC.NODE of the current specification and the frame are the same, 
            'check every IC actually update the relation;
            'Where 2 - If the NODE and IC.ICNODE are different, create the relation between the info card and info profile 
            'and create the info fields
            Dim lRemovedInfoCards As New List(Of SpecificationInfoCardRecord)
            ' Pairs of existing card and the frame profile it will be refreshed from.
            Dim lMatchingIcIpList As New List(Of KeyValuePair(Of SpecificationInfoCardRecord, RndvFrIp))

            ' Example: frame singles A and B, multiple C; spec cards A, C, C and D give pairs
            ' (A,A), (C,C), (C,C), D is removed, and B is created.
            For Each lIc As SpecificationInfoCardRecord In lIcs
                'Case 1: Adding a new info card AND a new info profile
                Dim lInfoProfile As RndvFrIp = lFlatSpecInfoProfiles.FirstOrDefault(Function(x) x.IP = lIc.IC)
                If lInfoProfile IsNot Nothing Then
                    lMatchingIcIpList.Add(New KeyValuePair(Of SpecificationInfoCardRecord, RndvFrIp)(lIc, lInfoProfile))
                    ' Removing the matched profile stops a second card with the same code from
                    ' claiming it and keeps it out of the creation list.
                    lFlatSpecInfoProfiles.Remove(lInfoProfile)
                    'Case 2:  Info card already exist - similar in template and current spec
                Else
                    'Check if the remaining info profile are set as active set
                    If lMultipleInfoProfiles.Any(Function(x) x.IP = lIc.IC) Then
                        Dim lRndvFrIp As RndvFrIp = lMultipleInfoProfiles.FirstOrDefault(Function(x) x.IP = lIc.IC)
                        lMatchingIcIpList.Add(New KeyValuePair(Of SpecificationInfoCardRecord, RndvFrIp)(lIc, lRndvFrIp))

                        'Check if the remaining info profile are set as add selected
                    ElseIf (lOldSpecInfoProfiles.Any(Function(x) x.IP = lIc.IC)) Then
                        Dim lInfoProfileToAttachTo As RndvFrIp = lOldSpecInfoProfiles.FirstOrDefault(Function(x) x.IP = lIc.IC)
                        lMatchingIcIpList.Add(New KeyValuePair(Of SpecificationInfoCardRecord, RndvFrIp)(lIc, lInfoProfileToAttachTo))
                        lOldSpecInfoProfiles.Remove(lInfoProfileToAttachTo)
                    Else
                        ' The card's code appears in no frame profile, so it is deleted after the
                        ' new and matched cards are handled.
                        lRemovedInfoCards.Add(lIc)
                    End If
                End If
            Next

            ' The stub carries the spec keys and the target frame keys, so new cards are built
            ' against the new frame before the spec's own frame fields change.
            Dim lInitParams As InitializerStub = CreateInitializerStub(aTargetSpec, aTargetFrame)
            ' Only the single-frequency profiles that no existing card claimed are created here.
            SpecificationInfoCards.CreateAdditionalInfoCards(lInitParams, lFlatSpecInfoProfiles, True)

            If lMatchingIcIpList.Any Then
                UpdateInfoCardsBasedOnFrame(lInitParams, lMatchingIcIpList)
            End If

            'Deleting the 'reminded' info cards
            SpecificationInfoCards.DeleteInfoCards(aTargetSpec, lRemovedInfoCards)

            'Changing the specification FR|Revision|Context
            aTargetSpec.FR = aTargetFrame.FR
            ' The spec is pointed at the new frame only after its card structure has been rebuilt.
            aTargetSpec.FR_VERSION = aTargetFrame.FR_VERSION
            aTargetSpec.CONTEXT = aTargetFrame.CONTEXT
            aTargetSpec.ALLOW_ANY_IP = aTargetFrame.ALLOW_ANY_IP

            'Update the WHAT attribute - 'ChangeHistoryXX'
            aTargetSpec.WHAT = What.ChangeHistory.ToString()
            ' Records a frame-change event for the spec after all changes are applied.
            InsertEvent(aTargetSpec, EventType.SpecificationFrameChange)
        End Sub
        ''' <summary>
        ''' Update only the attributes of a specification based on a frame by comparing the attribute values 
        ''' </summary>
        ''' <param name="aTargetSpec">The specification that the attributes will be updated</param>
        ''' <param name="aTargetFrame">The frame from which the attributes will be used. </param>
        Private Sub UpdateAttributesOnSpecCheckingTheValues(ByVal aTargetSpec As RndvSp, ByVal aTargetFrame As RndvFr)
            ' Refers to the same object as the parameter.
            Dim lTargetSpec = aTargetSpec ' Specification that its structure will be changed.
            ' A spec with no attributes simply receives the frame's full attribute set.
            If lTargetSpec.RndvSpAu.Count = 0 Then
                Attributes.PopulateAttributesFor(lTargetSpec, aTargetFrame, Nothing, Nothing)
            Else
                Dim lFrameAttribute As RndvFrAu
                Dim lSpecAttribute As RndvSpAu
                Dim lDbAttributeList As List(Of RndvSpAu) = New List(Of RndvSpAu)
                Dim lSequence As Decimal ' AUSEQ: As a critirea in a specification where the rule <ELSE territory A, territory B territory N/>.
                Dim lVersion As Decimal
                'First adding AUSEQ value for the specific specification
                lSequence = (From x In Session.Context.RndvSpAu Where x.SP = lTargetSpec.SP And
                    x.SP_VERSION = lTargetSpec.SP_VERSION).Max(Function(x) x.AUSEQ)
                ' Loop on attributes in the frame's attributes and check if attribute exist on the specification and if true, update the value, otherwise create with the relevant values.
                For Each lFrameAttribute In aTargetFrame.RndvFrAu
                    ' Matches by attribute code within the spec's own version.
                    lSpecAttribute = lTargetSpec.RndvSpAu.FirstOrDefault(Function(a) a.AU = lFrameAttribute.AU And a.SP_VERSION = lTargetSpec.SP_VERSION)
                    If lSpecAttribute IsNot Nothing Then
                        'UPDATE VALUE (Only when value in specification not exist).
                        If String.IsNullOrEmpty(lSpecAttribute.VALUE) Then
                            ' Existing non-empty values win; the frame only fills blanks.
                            lSpecAttribute.VALUE = lFrameAttribute.VALUE
                        End If
                    Else
                        'GET ACTIVE VERSION....
                        lVersion = VersionValidator.GetActiveVersion(Of RndvAu)(lFrameAttribute.AU, -1)
                        lDbAttributeList.Add(New RndvSpAu With {.AU = lFrameAttribute.AU,
                                                                .AU_VERSION = lVersion,
                                                                .AUSEQ = lSequence + 1, ' Continue with the recent sequence. 
                                                                .VALUE = lFrameAttribute.VALUE,
                                                                .SP = lTargetSpec.SP,
                                                                .SP_VERSION = lTargetSpec.SP_VERSION})
                        ' Advancing the counter keeps AUSEQ unique across the rows added in this
                        ' loop.
                        lSequence = lSequence + 1
                    End If
                Next
                'Bulk insert.
                If lDbAttributeList.Count > 0 Then
                    ' Rows are only added to the context here; saving happens elsewhere.
                    Session.Context.RndvSpAu.AddRange(lDbAttributeList)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns the frame's profiles of one frequency type for the frame's exact version and
        ''' context, ordered by SEQ so new cards follow the frame order.
        ''' </summary>
        Private Function GetFrameInfoProfilesWithFrequency(aTargetFrame As RndvFr, aFrequencyType As FrequencyType) As List(Of RndvFrIp)
            Return (From lFrIp In Session.Context.RndvFrIp
                    Where
                        lFrIp.FR = aTargetFrame.FR AndAlso
                        lFrIp.FR_VERSION = aTargetFrame.FR_VERSION AndAlso
                        lFrIp.CONTEXT = aTargetFrame.CONTEXT AndAlso
                        lFrIp.FREQ_TP = aFrequencyType
                    Order By lFrIp.SEQ
                    ).ToList()
        End Function

        ''' <summary>
        ''' Throws a translated BusinessException on the first failed rule; aTargetSpec is read
        ''' before any null test, so it must not be Nothing.
        ''' </summary>
        Private Sub VerifyInputParameters(ByVal aTargetSpec As RndvSp, ByVal aTargetFrame As RndvFr)
            If (aTargetSpec.ALLOW_MODIFY = AllowModify.No) Then
                Throw New BusinessException(GetTranslatedException("SpecNotEditable"))
            End If
            If aTargetFrame Is Nothing Then
                Throw New BusinessException(GetTranslatedException("TargetFrameNotFound"))
            End If
            ' A frame of another context is refused; the spec's CONTEXT is later overwritten with
            ' the frame's, which this check keeps unchanged.
            If (aTargetFrame.CONTEXT <> aTargetSpec.CONTEXT) Then
                Throw New BusinessException(GetTranslatedException("TargetFrameHasDifferentContext"))
            End If
        End Sub

        ''' <summary>
        ''' Packs the keys needed to build cards: spec id and version, frame id and version,
        ''' context, and the spec's short description.
        ''' </summary>
        Private Function CreateInitializerStub(ByVal aTargetSpec As RndvSp, ByVal aTargetFrame As RndvFr) As InitializerStub
            Dim lInitParams As InitializerStub = New InitializerStub()
            lInitParams.SpecificationId = aTargetSpec.SP
            lInitParams.SpecificationVersion = aTargetSpec.SP_VERSION
            lInitParams.Template = aTargetFrame.FR
            lInitParams.TemplateVersion = aTargetFrame.FR_VERSION
            lInitParams.Context = aTargetFrame.CONTEXT
            lInitParams.ShortDescription = aTargetSpec.SP_VALUE
            Return lInitParams
        End Function

        ''' <summary>
        ''' Refreshes each matched card from its frame profile: card properties, info fields and
        ''' inherited card attributes.
        ''' </summary>
        Friend Sub UpdateInfoCardsBasedOnFrame(aParams As InitializerStub, aIcList As List(Of KeyValuePair(Of SpecificationInfoCardRecord, RndvFrIp)))
            'Update the info cards with the info values from the frame
            Dim lLFrIpList As List(Of RndvFrIp) = aIcList.Select(Function(x) x.Value).ToList()
            ' Builds stubs for every aspect except info fields and layout; info fields are
            ' reconciled separately below and layout is left as is.
            Dim lInfoCards = SpecificationInfoCards.InitSpecificationInfoDetails(aParams, ModifyFlag.All And Not (ModifyFlag.InfoFields Or ModifyFlag.Layout), lLFrIpList, False)
            Dim lSortedInfoCards As List(Of InfoCardStub) =
                (From x In lInfoCards
                 Order By x.NodeNumber
                 Select x).ToList()

            For Each lKvp As KeyValuePair(Of SpecificationInfoCardRecord, RndvFrIp) In aIcList

                'Update InfoCard
                Dim lRndvIc As SpecificationInfoCardRecord = lKvp.Key
                Dim lRndvIp As RndvFrIp = lKvp.Value
                ' Stubs are looked up by profile id; each used stub is removed, so a later card on
                ' the same multiple profile takes a different stub.
                Dim lICStub As InfoCardStub = lSortedInfoCards.FirstOrDefault(Function(x) (x.Id = lRndvIp.IP))
                ' The stub keeps the existing card's node number so the card stays where it is in
                ' the spec.
                lICStub.NodeNumber = lRndvIc.ICNODE


                lSortedInfoCards.Remove(lICStub)

                InfoCardAssembler.MapInfoCardProperties(lICStub, lRndvIc)

                ' Loads the profile definition in the version chosen for the stub.
                Dim lInfoProfile As RndvIp = Session.Context.RndvIp.FindFast(Session.Context, lRndvIp.IP, lICStub.InfoProfileVersion)

                ' The frame's info fields in sequence order; this new list is consumed by
                ' UpdateInfoFields.
                Dim lFrameInfoFields As List(Of RndvIpIe) = lInfoProfile.RndvIpIe.OrderBy(Function(x) x.SEQ).ToList()

                'Init the info fields details
                UpdateInfoFields(lRndvIc, lICStub, lFrameInfoFields)

                'Make sure the IP Attributes are copied on create.
                'NOTE: BeforeInsert, base class's logic checks whether new attributes have to be added.
                UpdateInfoCardAttributes(lRndvIc, lRndvIp, lInfoProfile)

            Next
        End Sub

        ''' <summary>
        ''' NOTE: New IC Attributes will be created (inheritance of the Ip attributes), but existing data in the IC will be kept. Inherited IC_Au for a given IP_Au will be updated if the frame has an IP_Au with the same Au_No.
        ''' </summary>
        Private Sub UpdateInfoCardAttributes(ByVal aRndvSpIc As SpecificationInfoCardRecord, aRndvFrIp As RndvFrIp, aRndvIp As RndvIp)
            ' Local copy of the card's attributes; entries are removed as they are matched, so
            ' each existing attribute is matched at most once.
            Dim lRndvSpIcAus As List(Of RndvSpIcAu) = aRndvSpIc.RndvSpIcAus.OrderBy(Function(x) x.AUSEQ).ToList()
            ' Assigning Nothing to a Decimal gives zero, so a card without attributes numbers its
            ' first new one as 1.
            Dim lMaxAuSeqNumber As Decimal = Nothing
            If lRndvSpIcAus.Any() Then
                lMaxAuSeqNumber = lRndvSpIcAus.Max(Function(x) x.AUSEQ)
            End If

            ' Uses the field directly; it is already set because UpdateInfoCardsBasedOnFrame used
            ' the SpecificationInfoCards property first.
            Dim lInheritedAttributes As List(Of RndvSpIcAu) =
                    mSpecificationInfoCards.Attributes.GetInheritedAttributes(aRndvSpIc, aRndvFrIp, aRndvIp)
            For Each lInheritedAttribute As RndvSpIcAu In lInheritedAttributes.OrderBy(Function(x) x.AUSEQ).ToList()
                ' Inherited rows are re-keyed to this card's spec, version, card and node before
                ' they are compared or added.
                lInheritedAttribute.SP = aRndvSpIc.SP
                lInheritedAttribute.SP_VERSION = aRndvSpIc.SP_VERSION
                lInheritedAttribute.IC = aRndvSpIc.IC
                lInheritedAttribute.ICNODE = aRndvSpIc.ICNODE

                Dim lExistingAttribute As RndvSpIcAu = lRndvSpIcAus.FirstOrDefault(Function(x) x.AU = lInheritedAttribute.AU)
                If lExistingAttribute Is Nothing Then
                    'Make sure to use up a new AuSeq number, less code in BeforeInsert
                    lMaxAuSeqNumber += 1
                    lInheritedAttribute.AUSEQ = lMaxAuSeqNumber
                    Session.Context.RndvSpIcAu.Add(lInheritedAttribute)
                Else
                    'copy in Inherited data, then delete the Au_No from the list.
                    If String.IsNullOrEmpty(lExistingAttribute.VALUE) Then
                        ' As with spec attributes, an existing value is kept and only a blank is
                        ' filled.
                        lExistingAttribute.VALUE = lInheritedAttribute.VALUE
                    End If
                    ' The attribute version always follows the inherited one, even when the value
                    ' is kept.
                    lExistingAttribute.AU_VERSION = lInheritedAttribute.AU_VERSION
                    lRndvSpIcAus.Remove(lExistingAttribute)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Splits the card's fields against the frame fields by code: matched ones are updated,
        ''' spec-only ones deleted, frame-only ones created.
        ''' </summary>
        Friend Sub UpdateInfoFields(
         ByVal lRndvSpIc As SpecificationInfoCardRecord,
         ByVal lIcStub As InfoCardStub,
         ByVal lFrameInfoFields As List(Of RndvIpIe))

            Dim lListOfInfoFieldsToCreate As List(Of RndvIpIe) = New List(Of RndvIpIe)
            Dim lListOfInfoFieldsToDelete As List(Of SpecificationInfoItemRecord) = New List(Of SpecificationInfoItemRecord)
            Dim lListOfInfoFieldsToUpdate As List(Of KeyValuePair(Of SpecificationInfoItemRecord, RndvIpIe)) = New List(Of KeyValuePair(Of SpecificationInfoItemRecord, RndvIpIe))

            Dim lSortedInfoFields As List(Of SpecificationInfoItemRecord) =
                (From x In lRndvSpIc.RndvSpIis
                    Order By x.IINODE
                    Select x).ToList()

            ' Highest existing field node, or zero for a card with no fields, used as the base for
            ' new node numbers.
            Dim lMaxIiNodeNumber As Decimal = If(lSortedInfoFields.Any(), lSortedInfoFields.Max(Function(x) x.IINODE), Decimal.Zero)
            For Each lRndvSpIi As SpecificationInfoItemRecord In lSortedInfoFields
                Dim lExistingInfoField As RndvIpIe = lFrameInfoFields.FirstOrDefault(Function(x) x.IE = lRndvSpIi.II)

                If lExistingInfoField IsNot Nothing Then
                    'Record exists, update it
                    lFrameInfoFields.Remove(lExistingInfoField)
                    lListOfInfoFieldsToUpdate.Add(New KeyValuePair(Of SpecificationInfoItemRecord, RndvIpIe)(lRndvSpIi, lExistingInfoField))
                Else
                    'Record will be removed
                    lListOfInfoFieldsToDelete.Add(lRndvSpIi)
                End If
            Next

            ' Fields are created first, then unmatched ones deleted, then matched ones updated.
            lListOfInfoFieldsToCreate.AddRange(lFrameInfoFields)
            CreateInfoFields(lListOfInfoFieldsToCreate, lIcStub, lMaxIiNodeNumber)

            SpecificationInfoCards.DeleteInfoFields(lListOfInfoFieldsToDelete)
            UpdateInfoFields(lRndvSpIc, lIcStub, lListOfInfoFieldsToUpdate)
        End Sub

        ''' <summary>
        ''' Looks up the info-field object entry once and passes it to each creation.
        ''' </summary>
        Friend Sub CreateInfoFields(ByVal lInfoFieldsToCreate As List(Of RndvIpIe), ByVal lIcStub As InfoCardStub,
                                   aMaxIiNodeNumber As Decimal)
            Dim lObject As RndvObjects = Session.Cache.GetRndvObjects(ObjectType.SpecificationInfoField, Session.Context)
            For Each lInfoFieldToCreate As RndvIpIe In lInfoFieldsToCreate
                CreateInfoField(lInfoFieldToCreate, aMaxIiNodeNumber, lObject, lIcStub)
            Next
        End Sub

        Private Function CreateInfoField(ByVal aInfoFieldToCreate As RndvIpIe, ByRef aMaxIiNodeNumber As Decimal, aObject As RndvObjects, aIcStub As InfoCardStub) As SpecificationInfoItemRecord
            ' Each new field goes 1,000,000 above the running maximum; being ByRef, the next call
            ' builds on it, e.g. max 0 gives 1,000,000 then 2,000,000.
            aMaxIiNodeNumber += 1000000
            Dim lInfoFieldDefinition As RndvIe = SpecificationInfoFields.GetInfoFieldDefinition(aInfoFieldToCreate)
            ' Without a definition, no entity is built and an empty record is returned, though the
            ' node number has already been advanced.
            If lInfoFieldDefinition IsNot Nothing Then
                ' The field is built from the overruled definition for the version of the base
                ' definition.
                Dim lInfoFieldOverrule As RndvIe = SpecificationInfoFields.GetOverruledInfoFieldDefinition(aInfoFieldToCreate, lInfoFieldDefinition.VERSION)
                Return SpecificationInfoFields.CreateInfoFieldEntity(aIcStub, lInfoFieldOverrule, aInfoFieldToCreate, aMaxIiNodeNumber, aObject, lInfoFieldDefinition.VERSION)
            End If

            Return New SpecificationInfoItemRecord
        End Function


        ''' <summary>
        ''' Rebuilds each matched field from its frame definition while keeping values that the
        ''' protection rules say must survive.
        ''' </summary>
        Friend Sub UpdateInfoFields(
         ByVal lRndvSpIc As SpecificationInfoCardRecord,
         ByVal lIcStub As InfoCardStub,
         ByVal lInfoFieldsToUpdate As List(Of KeyValuePair(Of SpecificationInfoItemRecord, RndvIpIe)))

            For Each lKvp As KeyValuePair(Of SpecificationInfoItemRecord, RndvIpIe) In lInfoFieldsToUpdate

                Dim lRndvSpIi As SpecificationInfoItemRecord = lKvp.Key
                Dim lRndvFrieFrameInfoField As RndvIpIe = lKvp.Value
                Dim lInfoFieldDef = SpecificationInfoFields.GetInfoFieldDefinition(lRndvFrieFrameInfoField)

                If (lInfoFieldDef Is Nothing) Then
                    ' Fields whose definition cannot be found are left untouched.
                    Continue For
                End If

                ' Old text and numeric values are saved before the rebuild overwrites them.
                Dim lOldValue As String = lRndvSpIi.IIVALUE
                Dim lOldFValue As Double? = lRndvSpIi.IIVALUEF

                SpecificationInfoFields.DetermineInfoFieldEntity(lRndvSpIi, lIcStub, lInfoFieldDef, lRndvFrieFrameInfoField, lRndvSpIi.IINODE, lInfoFieldDef.VERSION, False)

                ' Example: an unprotected field with value 12 keeps 12; a protected field takes
                ' the frame value unless that value is empty, in which case the old one is
                ' restored.
                If (lRndvSpIi.IS_PROTECTED = ThreeState.Yes AndAlso String.IsNullOrEmpty(lRndvSpIi.IIVALUE)) OrElse
                   (lRndvSpIi.IS_PROTECTED = ThreeState.No AndAlso String.IsNullOrEmpty(lOldValue) = False) Then
                    lRndvSpIi.IIVALUE = lOldValue
                    lRndvSpIi.IIVALUEF = lOldFValue
                End If

                ' After the generic rebuild, grids, component lists and bills of material need
                ' their own follow-up.
                If (lRndvSpIi.DSP_TP = DisplayType.ParameterProfileGrid) Then
                    UpdatePPSG(lRndvSpIc, lIcStub, lRndvSpIi, lRndvFrieFrameInfoField)
                ElseIf (lRndvSpIi.DSP_TP = DisplayType.ComponentList) Then
                    UpdateComponent(lRndvSpIi)
                ElseIf (lRndvSpIi.DSP_TP = DisplayType.BillOfMaterial) Then
                    UpdateBillOfMaterial(lRndvSpIi)
                End If
            Next
        End Sub
        Private Sub UpdateBillOfMaterial(aRndvSpIi As SpecificationInfoItemRecord)
            ' The BOM header is found by spec, version and the field's card and field nodes; if
            ' there is none, nothing is updated.
            Dim lBomHeader = (From x In Session.Context.RndvBomHeader Where
                     x.SP = aRndvSpIi.SP AndAlso
                     x.SP_VERSION = aRndvSpIi.SP_VERSION AndAlso
                     x.IINODE = aRndvSpIi.IINODE AndAlso
                     x.ICNODE = aRndvSpIi.ICNODE
                 ).FirstOrDefault()

            If (lBomHeader Is Nothing) Then
                Return
            End If

            ' Header layout, item grid layout and item attributes are each brought to the current
            ' version, in that order.
            BillOfMaterial.UpdateBomHeaderLayoutToCurrentVersion(aRndvSpIi, lBomHeader)
            BillOfMaterial.UpdateBomItemGridLayoutToCurrentVersion(lBomHeader)
            BillOfMaterial.UpdateBomItemAttributes(lBomHeader)
        End Sub

        Private Sub UpdateComponent(aRndvSpIi As SpecificationInfoItemRecord)
            Dim lRndvSpIiComp As List(Of RndvSpIiComp) = New List(Of RndvSpIiComp)()

            ' Components already tracked by the context are used first, so unsaved changes are
            ' included.
            lRndvSpIiComp = Session.Context.RndvSpIiComp.Local.Where(Function(x) x.SP = aRndvSpIi.SP AndAlso
                                                                                 x.SP_VERSION = aRndvSpIi.SP_VERSION AndAlso
                                                                                 x.ICNODE = aRndvSpIi.ICNODE AndAlso
                                                                                 x.IINODE = aRndvSpIi.IINODE).ToList()

            If (Not lRndvSpIiComp.Any()) Then
                ' The database is queried only when the context tracks none for this field.
                lRndvSpIiComp = (From x In Session.Context.RndvSpIiComp Where
                                                                           x.SP = aRndvSpIi.SP AndAlso
                                                                           x.SP_VERSION = aRndvSpIi.SP_VERSION AndAlso
                                                                           x.ICNODE = aRndvSpIi.ICNODE AndAlso
                                                                           x.IINODE = aRndvSpIi.IINODE).ToList()
            End If

            For Each lSpIiComp As RndvSpIiComp In lRndvSpIiComp
                ' The component version is only ever raised to the active or default one, never
                ' lowered.
                Dim lVersion As Decimal = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvComp)(lSpIiComp.CP, -1, True).Version
                If lSpIiComp.CP_VERSION < lVersion Then lSpIiComp.CP_VERSION = lVersion


                Dim lRndvSpIiCompAus As List(Of RndvSpIiCompAu) = New List(Of RndvSpIiCompAu)()

                ' Component attributes use the same tracked-first, then database lookup, keyed by
                ' the component's UNIQUE_ID.
                lRndvSpIiCompAus = Session.Context.RndvSpIiCompAu.Local.Where(Function(x) x.UNIQUE_ID = lSpIiComp.UNIQUE_ID).ToList()

                If (Not lRndvSpIiCompAus.Any()) Then
                    lRndvSpIiCompAus = (From x In Session.Context.RndvSpIiCompAu Where x.UNIQUE_ID = lSpIiComp.UNIQUE_ID).ToList()
                End If


                For Each lSpIiCompAu As RndvSpIiCompAu In lRndvSpIiCompAus

                    Dim lVersion1 As Decimal = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvAu)(lSpIiCompAu.AU, -1, True).Version
                    ' As with components, attribute versions only move upward.
                    If lSpIiCompAu.AU_VERSION < lVersion1 Then lSpIiCompAu.AU_VERSION = lVersion1
                Next
            Next
        End Sub

        ''' <summary>
        ''' A grid field is rebuilt by deleting it and creating a fresh one from the frame, then
        ''' merging the old row and cell data into the new field.
        ''' </summary>
        Private Sub UpdatePPSG(ByVal aRndvSpIc As SpecificationInfoCardRecord, aIcStub As InfoCardStub, aRndvSpIi As SpecificationInfoItemRecord, aRndvIpIe As RndvIpIe)
            ' Rows and cells are captured before deletion so their data can be merged back.
            Dim lOldPpsgParams As List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell))) = GetParams(aRndvSpIi)
            SpecificationInfoCards.DeleteInfoFields(New List(Of SpecificationInfoItemRecord) From {aRndvSpIi})
            ' The new field is numbered from the card's current highest field node.
            Dim lMaxIiNodeNumber As Decimal = If(aRndvSpIc.RndvSpIis.Any(), aRndvSpIc.RndvSpIis.Max(Function(x) x.IINODE), Decimal.Zero)
            Dim lRndvSpIi As SpecificationInfoItemRecord = CreateInfoField(aRndvIpIe, lMaxIiNodeNumber, Session.Cache.GetRndvObjects(ObjectType.SpecificationInfoField, Session.Context), aIcStub)
            Dim lNewPpsgParams As List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell))) = GetParams(lRndvSpIi)
            ' Grid columns come from the new field's layout in its active or default version,
            ' passing the stored layout version to the validator.
            Dim lPpsgColumns As List(Of PPSGLayoutColumnDTO) = SpecificationPPSG.GetLayoutFields(lRndvSpIi.RndvIe.RndvIePp.LY.Value, VersionValidator.TryGetActiveOrDefaultVersion(Of RndvLy)(lRndvSpIi.RndvIe.RndvIePp.LY.Value, lRndvSpIi.RndvIe.RndvIePp.LY_VERSION.Value, True).Version)
            SpecificationInfoCards.MergePpsgInfoFieldData(lOldPpsgParams, lNewPpsgParams, lRndvSpIi, aRndvSpIc, lPpsgColumns)
        End Sub

        ''' <summary>
        ''' Collects a field's grid rows in ORDER_NUMBER order, each paired with a list of its
        ''' cells.
        ''' </summary>
        Private Function GetParams(ByVal aRndvSpIi As SpecificationInfoItemRecord) As List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell)))
            ' Rows are reached through the spec and filtered to this field by spec, version, card
            ' code, card node and field node.
            Dim lPpsgRows As IEnumerable(Of RndvSpIiPpsgRow) = aRndvSpIi.RndvSp.RndvSpIiPpsgRow.Where(Function(x) x.SP = aRndvSpIi.SP AndAlso
                                                                                                                   x.SP_VERSION = aRndvSpIi.SP_VERSION AndAlso
                                                                                                                   x.IC = aRndvSpIi.IC AndAlso
                                                                                                                   x.ICNODE = aRndvSpIi.ICNODE AndAlso
                                                                                                                   x.IINODE = aRndvSpIi.IINODE)
            Dim lSortedRows As List(Of RndvSpIiPpsgRow) =
                (From lInfoField In lPpsgRows
                 Order By lInfoField.ORDER_NUMBER
                 Select lInfoField).ToList()

            Dim lRows As New List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell)))
            For Each lSortedRow As RndvSpIiPpsgRow In lSortedRows
                ' The cells are copied into a list here, so each pair holds the cells as they were
                ' when this method ran.
                Dim lCells As List(Of RndvSpIiPpsgCell) = lSortedRow.RndvSpIiPpsgCell.ToList()
                lRows.Add(New KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell))(lSortedRow, lCells))
            Next
            Return lRows
        End Function
    End Class
End Namespace
