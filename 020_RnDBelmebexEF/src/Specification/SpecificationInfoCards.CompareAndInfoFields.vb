' Compares the info fields of two specification info cards and maintains the info field records of
' a specification. It marks fields as deleted, creates new fields on an existing card and updates
' their layout. Private helpers check which info profiles a template links with Manual or Once
' frequency, and drop Once profiles that a specification already holds. They also pack
' specification and template keys into an InitializerStub to build additional info cards. Rows are
' read from Session.Context entity sets. Creations and deletions also go through InfoFields,
' InsertEvent and History, so the change is recorded next to the data.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.History
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.DTOs.GridModel
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Global.Constants
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model
Imports RnD.Model.Datatypes
Imports RnD.Model.EF
Imports RnD.Model.EF.Base
Imports RnD.Model.EF.ExtensionMethods
Imports System.Globalization
Imports PostSharp.Patterns.Diagnostics
Imports RnD.Model.Classes

Namespace Specification
    Partial Public Class SpecificationInfoCards
        Inherits InfoCardBase
        Implements ISpecificationInfoCards

#Region "Public Functions"
        ''' <summary>
        ''' Pairs each field of the compared card with a field of the original card in three passes,
        ''' from strictest to loosest. It returns True as soon as
        ''' SpecificationInfoFields.CompareInfoFieldsLazy returns True for any pair, and False
        ''' otherwise.
        ''' </summary>
        Public Function CompareInfoCardPair(aInfoCardsToCompare As SpecificationInfoCardCompare) As Boolean Implements ISpecificationInfoCards.CompareInfoCardPair
            Dim lOriginalInfoCardKeys As SpecificationInfoCardKeys = aInfoCardsToCompare.OriginalInfoCard
            ' Convert.ToDecimal with the invariant culture reads any key held as text the same way
            ' under every thread culture. A key of Nothing becomes 0.
            Dim lOriginalInfoFields As List(Of InfoFieldDTO) = GetInfoFieldsOfInfoCard(Convert.ToDecimal(lOriginalInfoCardKeys.ID, CultureInfo.InvariantCulture), Convert.ToDecimal(lOriginalInfoCardKeys.InfoCardNodeNumber, CultureInfo.InvariantCulture), Convert.ToDecimal(lOriginalInfoCardKeys.SpecificationId, CultureInfo.InvariantCulture), Convert.ToDecimal(lOriginalInfoCardKeys.SpecificationVersion, CultureInfo.InvariantCulture)).ToList

            Dim lComparedInfoCardKeys As SpecificationInfoCardKeys = aInfoCardsToCompare.ComparedInfoCard
            Dim lComparedInfoFields As List(Of InfoFieldDTO) = GetInfoFieldsOfInfoCard(Convert.ToDecimal(lComparedInfoCardKeys.ID, CultureInfo.InvariantCulture), Convert.ToDecimal(lComparedInfoCardKeys.InfoCardNodeNumber, CultureInfo.InvariantCulture), Convert.ToDecimal(lComparedInfoCardKeys.SpecificationId, CultureInfo.InvariantCulture), Convert.ToDecimal(lComparedInfoCardKeys.SpecificationVersion, CultureInfo.InvariantCulture)).ToList

            ' Compared fields are visited in the order GetInfoFieldsOfInfoCard returns them. That
            ' order decides which original field a compared field takes when several would match.
            For Each lComparedInfoField As InfoFieldDTO In lComparedInfoFields
                If lOriginalInfoFields.Count = 0 Then
                    'all infofields of original are checked, all changed infofields are deleted from originalInfofields-list
                    Exit For
                End If
                ' First pass: every layout and identity attribute must match, Context included.
                Dim lFoundInfoField As InfoFieldDTO = lOriginalInfoFields.Where(Function(aInfoField As InfoFieldDTO) aInfoField.ID = lComparedInfoField.ID AndAlso aInfoField.ObjectVersion = lComparedInfoField.ObjectVersion AndAlso aInfoField.PositionX = lComparedInfoField.PositionX AndAlso aInfoField.PositionY = lComparedInfoField.PositionY AndAlso aInfoField.BlockIdentifier = lComparedInfoField.BlockIdentifier AndAlso aInfoField.Identifier = lComparedInfoField.Identifier AndAlso aInfoField.InfoFieldNodeNumber = lComparedInfoField.InfoFieldNodeNumber AndAlso aInfoField.InfoCardNodeNumber = lComparedInfoField.InfoCardNodeNumber AndAlso aInfoField.DisplayLength = lComparedInfoField.DisplayLength AndAlso aInfoField.DisplayRows = lComparedInfoField.DisplayRows AndAlso aInfoField.DisplayTitle = lComparedInfoField.DisplayTitle AndAlso aInfoField.ListOfValues = lComparedInfoField.ListOfValues AndAlso aInfoField.IsProtected = lComparedInfoField.IsProtected AndAlso aInfoField.Context = lComparedInfoField.Context AndAlso aInfoField.IdentifierClassification = lComparedInfoField.IdentifierClassification).FirstOrDefault
                If lFoundInfoField IsNot Nothing Then
                    ' A pair for which CompareInfoFieldsLazy returns False is removed from the
                    ' original list. Each original field can then pair with at most one compared
                    ' field.
                    If SpecificationInfoFields.CompareInfoFieldsLazy(lFoundInfoField, lComparedInfoField) Then
                        Return True
                    Else
                        lOriginalInfoFields.Remove(lFoundInfoField)
                    End If
                Else
                    ' Second pass, used only when the strict match failed: the same attributes
                    ' except Context. Only the first candidate is used, even if several match.
                    Dim lFoundInfoFieldsMinusContext As List(Of InfoFieldDTO) = lOriginalInfoFields.Where(Function(aInfoField As InfoFieldDTO) aInfoField.ID = lComparedInfoField.ID AndAlso aInfoField.ObjectVersion = lComparedInfoField.ObjectVersion AndAlso aInfoField.PositionX = lComparedInfoField.PositionX AndAlso aInfoField.PositionY = lComparedInfoField.PositionY AndAlso aInfoField.BlockIdentifier = lComparedInfoField.BlockIdentifier AndAlso aInfoField.Identifier = lComparedInfoField.Identifier AndAlso aInfoField.InfoFieldNodeNumber = lComparedInfoField.InfoFieldNodeNumber AndAlso aInfoField.InfoCardNodeNumber = lComparedInfoField.InfoCardNodeNumber AndAlso aInfoField.DisplayLength = lComparedInfoField.DisplayLength AndAlso aInfoField.DisplayRows = lComparedInfoField.DisplayRows AndAlso aInfoField.DisplayTitle = lComparedInfoField.DisplayTitle AndAlso aInfoField.ListOfValues = lComparedInfoField.ListOfValues AndAlso aInfoField.IsProtected = lComparedInfoField.IsProtected AndAlso aInfoField.IdentifierClassification = lComparedInfoField.IdentifierClassification).ToList
                    If lFoundInfoFieldsMinusContext IsNot Nothing AndAlso lFoundInfoFieldsMinusContext.Count > 0 Then
                        If SpecificationInfoFields.CompareInfoFieldsLazy(lFoundInfoFieldsMinusContext.First, lComparedInfoField) Then
                            Return True
                        Else
                            lOriginalInfoFields.Remove(lFoundInfoFieldsMinusContext.First)
                        End If
                    Else
                        ' Last pass: only ID, ObjectVersion, BlockIdentifier and Identifier must
                        ' match, so moved or resized fields still pair up.
                        lFoundInfoField = lOriginalInfoFields.Where(Function(aInfoField As InfoFieldDTO) aInfoField.ID = lComparedInfoField.ID AndAlso aInfoField.ObjectVersion = lComparedInfoField.ObjectVersion AndAlso aInfoField.BlockIdentifier = lComparedInfoField.BlockIdentifier AndAlso aInfoField.Identifier = lComparedInfoField.Identifier).FirstOrDefault
                        ' A compared field with no match in any pass is skipped and does not
                        ' affect the result.
                        If lFoundInfoField IsNot Nothing Then
                            If SpecificationInfoFields.CompareInfoFieldsLazy(lFoundInfoField, lComparedInfoField) Then
                                Return True
                            Else
                                lOriginalInfoFields.Remove(lFoundInfoField)
                            End If
                        Else
                        End If
                    End If
                End If
            Next
            ' Reached only when no pair gave True. Original fields that never paired do not change
            ' this result either.
            Return False
        End Function

        ''' <summary>
        ''' Shadows hides the base member rather than overriding it, so a call through an
        ''' InfoCardBase reference runs the base version directly. The Log aspect adds logging
        ''' around this call.
        ''' </summary>
        <Log>
        Public Shadows Sub EvaluateCalculations(lNewInfoCard As InfoCardFullDTO, lInfoCardParent As IHasInfoCards)

            MyBase.EvaluateCalculations(lNewInfoCard, lInfoCardParent)

        End Sub

        ''' <summary>
        ''' Does not remove records. Each record gets the value 1000007D in SS, and a
        ''' DeleteInfoField event is inserted carrying the record's IE_VERSION under the key
        ''' "IE_VERSION".
        ''' </summary>
        Public Sub DeleteInfoFields(lInfoFieldsToDelete As IEnumerable(Of SpecificationInfoItemRecord))
            For Each lInfoFieldToDelete As SpecificationInfoItemRecord In lInfoFieldsToDelete
                lInfoFieldToDelete.SS = 1000007D
                InsertEvent(lInfoFieldToDelete, EventType.DeleteInfoField, New CustomKeyValuePair(Of String, Object) With {.Key = "IE_VERSION", .Value = lInfoFieldToDelete.IE_VERSION})
            Next
        End Sub

        ''' <summary>
        ''' Adds one info field to an existing specification info card. It builds the card stub and
        ''' the field layout from the DTO, hands both to InfoFields.CreateInfoField, and then writes
        ''' a history entry on the card record.
        ''' </summary>
        Private Sub CreateNewInfoField(aParentId As Decimal, aParentVersion As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal, aInfoField As InfoFieldDTO, aInfoFieldNode As Decimal)
            ' The card record is fetched up front only so the history entry at the end can be
            ' attached to it.
            Dim lRndvSpIc As SpecificationInfoCardRecord = Session.Context.RndvSpIc.FindFast(Session.Context, aParentId, aParentVersion, aInfoCardId, aInfoCardNode)

            Dim lInfoCardStub As New InfoCardStub
            lInfoCardStub.ParentId = aParentId
            lInfoCardStub.ParentVersion = aParentVersion
            lInfoCardStub.ID = aInfoCardId
            lInfoCardStub.NodeNumber = aInfoCardNode
            lInfoCardStub.SpreadSheet = aInfoField.SpreadSheet

            ' The info field definition is looked up by the DTO's ID and ObjectVersion. Its
            ' SHORT_DESC and VERSION appear in the history text.
            Dim lRndvIe As RndvIe = Session.Context.RndvIe.FindFast(Session.Context, aInfoField.ID, aInfoField.ObjectVersion)

            'create object to store infofield data
            Dim lRndvIpIe As New RndvIpIe

            ' ID.Value and ObjectVersion.Value throw InvalidOperationException when the DTO leaves
            ' them empty, so both must be set.
            lRndvIpIe.IE = aInfoField.ID.Value
            lRndvIpIe.POS_X = aInfoField.PositionX
            lRndvIpIe.POS_Y = aInfoField.PositionY
            lRndvIpIe.IS_PROTECTED = aInfoField.IsProtected
            lRndvIpIe.MANDATORY = aInfoField.IsMandatory
            lRndvIpIe.HIDDEN = aInfoField.IsHidden
            lRndvIpIe.DSP_TITLE = aInfoField.DisplayTitle
            lRndvIpIe.DSP_ROWS = aInfoField.DisplayRows
            lRndvIpIe.DSP_LEN = aInfoField.DisplayLength
            lRndvIpIe.IDENTIFIER = aInfoField.Identifier
            ' The object set for ObjectType.TS comes from the session cache, not from a fresh
            ' query.
            Dim lRndvObj As RndvObjects = Session.Cache.GetRndvObjects(ObjectType.TS, Session.Context)

            InfoFields.CreateInfoField(lInfoCardStub, lRndvIe, lRndvIpIe, aInfoFieldNode, lRndvObj, aInfoField.ObjectVersion.Value)

            History.AddHistoryToEntity(lRndvSpIc, What.InfoFieldAdded.GetDescription, $"Info Field of Info Field Definition '{lRndvIe.SHORT_DESC}' with version {lRndvIe.VERSION} added manually on ", "InfoField manually added.")
        End Sub

        ''' <summary>
        ''' Returns True only when position, title, rows or length differ from the stored record.
        ''' All mapped values are applied either way.
        ''' </summary>
        Private Function UpdateInfoField(aInfoField As InfoFieldDTO, aParentId As Decimal, aParentVersion As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal, aInfoFieldNodeNumber As Decimal) As Boolean
            Dim lRndvSpIi As SpecificationInfoItemRecord = Session.Context.RndvSpIi.FindFast(Session.Context, aParentId, aParentVersion, aInfoCardId, aInfoCardNode, aInfoFieldNodeNumber)

            ' The flag must be computed before Map runs. Afterwards the record already holds the
            ' DTO's values and every comparison would be equal. Other mapped attributes, such as
            ' IsProtected, do not set the flag.
            Dim lHasChanged As Boolean = aInfoField.PositionX <> lRndvSpIi.POS_X OrElse aInfoField.PositionY <> lRndvSpIi.POS_Y OrElse aInfoField.DisplayTitle <> lRndvSpIi.DSP_TITLE OrElse aInfoField.DisplayRows <> lRndvSpIi.DSP_ROWS OrElse aInfoField.DisplayLength <> lRndvSpIi.DSP_LEN

            SpecificationInfoFieldAssembler.Map(aInfoField, lRndvSpIi)
            Return lHasChanged
        End Function

#End Region

#Region "Private Functions"
        <Log>
        Private Function areConfigured(aFr As Decimal, aFrVersion As Decimal, aInfoProfilesToAdd As List(Of GenericDTOKeys)) As Boolean
            ' Only links of this template version with Manual or Once frequency count. ToList runs
            ' the query once, and the check below is done in memory.
            Dim lRndvFrIps As List(Of RndvFrIp) = Session.Context.RndvFrIp.Where(Function(x) x.FR = aFr AndAlso x.FR_VERSION = aFrVersion AndAlso (x.FREQ_TP = FrequencyType.Manual OrElse x.FREQ_TP = FrequencyType.Once)).ToList
            ' True when every requested profile ID appears among those links. An empty request
            ' list gives True.
            Return aInfoProfilesToAdd.All(Function(aInfoProfileToAdd) lRndvFrIps.Any(Function(x) x.IP = aInfoProfileToAdd.ID))
        End Function

        ''' <summary>
        ''' Packs the specification and template keys into an InitializerStub and delegates to the
        ''' overload that takes the stub.
        ''' </summary>
        Private Function CreateAdditionalInfoCards(aSpId As Decimal, aSpVersion As Decimal, aFrId As Decimal, aFrVersion As Decimal, aFrContext As Decimal, aSpValue As String, aFrIpList As List(Of RndvFrIp), aFilterFrequency As Boolean) As List(Of InfoCardFullDTO)
            Dim lInitializerStub As InitializerStub = New InitializerStub
            lInitializerStub.SpecificationId = New Decimal?(aSpId)
            lInitializerStub.SpecificationVersion = New Decimal?(aSpVersion)
            lInitializerStub.Template = New Decimal?(aFrId)
            lInitializerStub.TemplateVersion = New Decimal?(aFrVersion)
            lInitializerStub.Context = aFrContext
            lInitializerStub.ShortDescription = aSpValue
            Return CreateAdditionalInfoCards(lInitializerStub, aFrIpList, aFilterFrequency)
        End Function

        ''' <summary>
        ''' Keeps every profile except those the template links with Once frequency that the
        ''' specification already holds. Each rejected profile adds a translated message, formatted
        ''' with its SHORT_DESC, to aErrors, which must not be Nothing.
        ''' </summary>
        Private Function GetFilteredOoAssignedInfoProfiles(aSpecId As Decimal, aSpecVersion As Decimal, aFrameId As Decimal, aFrameVersion As Decimal, aInfoProfiles As List(Of RndvIp), ByRef aErrors As List(Of String)) As List(Of RndvIp)
            Dim lNewInfoProfileList As New List(Of RndvIp)
            For Each lRndvIP In aInfoProfiles
                ' Each profile needs its own database query here, plus another in
                ' AlreadyAssignedInfoProfile. A profile with no template link is kept.
                Dim lFrIp As RndvFrIp = Session.Context.RndvFrIp.FirstOrDefault(Function(x) x.FR = aFrameId AndAlso x.FR_VERSION = aFrameVersion AndAlso x.IP = lRndvIP.IP)
                If lFrIp IsNot Nothing AndAlso lFrIp.FREQ_TP = FrequencyType.Once AndAlso AlreadyAssignedInfoProfile(aSpecId, aSpecVersion, lRndvIP.IP) Then
                    aErrors.Add(String.Format(GetTranslatedException("InfoCardCanNotBeAssignedTwice"), lRndvIP.SHORT_DESC))
                Else
                    lNewInfoProfileList.Add(lRndvIP)
                End If
            Next
            Return lNewInfoProfileList
        End Function

        ''' <summary>
        ''' Looks for specification info card rows whose IC equals the info profile ID. Any such row
        ''' counts as already assigned.
        ''' </summary>
        Private Function AlreadyAssignedInfoProfile(aSpecId As Decimal, aSpecVersion As Decimal, aInfoProfile As Decimal) As Boolean
            Dim lSpic As List(Of SpecificationInfoCardRecord)
            lSpic = Session.Context.RndvSpIc.Where(Function(x) x.SP = aSpecId AndAlso x.SP_VERSION = aSpecVersion AndAlso x.IC = aInfoProfile).ToList
            Return lSpic.Count > 0
        End Function

        Private Function GetSpecificationInfoCardStubs(aParams As InitializerStub, aRndvFrIps As List(Of RndvFrIp), aFilterFrequency As Boolean) As List(Of InfoCardStub)
            ' Not binds tighter than And, so the mask is (Not IpName) And (Not IpDescription). It
            ' keeps every ModifyFlag bit except those two, so the initializer is not asked to
            ' modify profile name or description.
            Return InitSpecificationInfoDetails(aParams, Not ModifyFlag.IpName And Not ModifyFlag.IpDescription, aRndvFrIps, aFilterFrequency)
        End Function
#End Region

    End Class
End Namespace
