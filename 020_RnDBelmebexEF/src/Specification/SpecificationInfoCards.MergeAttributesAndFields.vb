' Merges the data of a source specification info card into a target card: attributes, info fields,
' access rights and translations. Attributes are reconciled against the target's attribute
' entities that the EF change tracker already holds, and source attributes with no counterpart are
' added with fresh sequence numbers. Info fields are matched to target field entities by IINODE
' and then handed, by display type, to a type-specific merge routine. Access rights are handled by
' recording a CopyAccessRights event on the target card, and the translation helpers clone
' language rows under the target's keys.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.DTO
Imports RnD.BusinessLayer.Interfaces.Belmebex.Info
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Belmebex.EF.Specification.Utils
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
    Partial Public Class SpecificationInfoCards
        Inherits InfoCardBase
        Implements ISpecificationInfoCards

#Region "Copy Methods"

        ''' <summary>
        ''' Returns the target DTO's attributes extended with every source attribute that has no
        ''' tracked counterpart; for matched ones the source value overwrites both the tracked
        ''' entity and the DTO entry.
        ''' </summary>
        Private Function MergeSpecificationInfoCardAttributes(ByVal aSourceRndvSpIc As SpecificationInfoCardRecord, ByVal aTargetInfoCardDto As InfoCardFullDTO) As List(Of AttributeDTO)

            Dim lExistingAttributes = aSourceRndvSpIc.RndvSpIcAus.ToList
            ' Reads from the ChangeTracker rather than querying, so rows added to this context but
            ' not yet saved are found; all four key parts SP, SP_VERSION, IC and ICNODE must match
            ' the target card.
            Dim lNewEntities = (From x In Session.Context.ChangeTracker.Entries(Of RndvSpIcAu)
                                Where x.Entity.SP = aTargetInfoCardDto.ParentID AndAlso
                                      x.Entity.SP_VERSION = aTargetInfoCardDto.Version AndAlso
                                      x.Entity.IC = aTargetInfoCardDto.ID AndAlso
                                      x.Entity.ICNODE = aTargetInfoCardDto.InfoCardNodeNumber
                                Select x.Entity).ToList

            ' ToList gives a new list, so the Add below changes the returned list and not the
            ' DTO's own Attributes collection.
            Dim lAttributes = aTargetInfoCardDto.Attributes.ToList

            'preventing AUSEQ collision with new entities 
            ' which are added in case of pending Delete/Insert relationships on IC and child table
            Dim lCurrentMaxSequence As Decimal = If(lNewEntities.Any(), CDec(lNewEntities.Select(Function(x) x.AUSEQ).Max()), 0)

            ' first check for update of existing attributes
            For Each lExisting In lExistingAttributes

                ' Only AU is compared, since every entity in lNewEntities already carries the
                ' target card's key.
                Dim lNew = lNewEntities.FirstOrDefault(Function(x) x.AU = lExisting.AU)
                If Not lNew Is Nothing Then

                    lNew.VALUE = lExisting.VALUE
                    ' Removing the matched entity means a second source row with the same AU finds
                    ' no match and falls to the Else branch, where it is added as a new attribute.
                    lNewEntities.Remove(lNew)

                    Dim lAttribute = lAttributes.FirstOrDefault(Function(x) x.ID = lNew.AU)
                    ' The tracked entity is updated even when the DTO list has no entry for that
                    ' AU.
                    If Not lAttribute Is Nothing Then lAttribute.Value = lExisting.VALUE
                Else
                    ' The unmatched source attribute is re-keyed to the target card before it is
                    ' added.
                    Dim lExistingDTO As AttributeDTO = AttributeAssembler.Map(lExisting)
                    lExistingDTO.ParentId = aTargetInfoCardDto.ParentID
                    lExistingDTO.ParentVersion = aTargetInfoCardDto.Version
                    lExistingDTO.SecondaryParentId = aTargetInfoCardDto.ID
                    ' Requires InfoCardNodeNumber to have a value; Value on an empty Nullable
                    ' throws InvalidOperationException.
                    lExistingDTO.ParentNode = aTargetInfoCardDto.InfoCardNodeNumber.Value

                    ' Example: tracked AUSEQ values 1, 2 and 5 give a start of 5, so two unmatched
                    ' source attributes get 6 and 7; with nothing tracked they get 1 and 2.
                    lCurrentMaxSequence += 1
                    lExistingDTO.Sequence = lCurrentMaxSequence

                    lAttributes.Add(lExistingDTO)

                    ' The DTO is mapped back to an entity, and that entity, not the DTO, is what
                    ' gets registered in the context.
                    Dim lNewEntity = AttributeAssembler.Map(lExistingDTO)
                    Session.Context.RndvSpIcAu.AddFast(Session.Context, lNewEntity)
                End If
            Next

            Return lAttributes
        End Function

        ''' <summary>
        ''' Copies nothing directly; it records an event on the target card whose parameters
        ''' identify the source card.
        ''' </summary>
        Private Sub MergeSpecificationInfoCardAccessRights(ByVal aOldSpecInfoCard As SpecificationInfoCardRecord, ByVal aNewSpecInfoCard As InfoCardFullDTO)

            ' Looks up the target card entity by its four-part key, converting ID and node number
            ' to Decimal for the lookup.
            Dim lNewSpecInfoCard = Session.Context.RndvSpIc.FindFast(Session.Context, aNewSpecInfoCard.ParentID, aNewSpecInfoCard.Version, _
                                                                                      CType(aNewSpecInfoCard.ID, Decimal), CType(aNewSpecInfoCard.InfoCardNodeNumber, Decimal))
            Dim lEventParam As CustomKeyValuePair(Of String, Object)() = {New CustomKeyValuePair(Of String, Object)("SourceSpecId", aOldSpecInfoCard.SP), _
                                                                          New CustomKeyValuePair(Of String, Object)("SourceSpecVersion", aOldSpecInfoCard.SP_VERSION), _
                                                                          New CustomKeyValuePair(Of String, Object)("SourceInfoCardId", aOldSpecInfoCard.IC), _
                                                                          New CustomKeyValuePair(Of String, Object)("SourceInfoCardNodeNumber", aOldSpecInfoCard.ICNODE)}
            ' The event type CopyAccessRights, together with the source key pairs, tells the
            ' event's consumer which card to copy rights from.
            Me.InsertEvent(lNewSpecInfoCard, EventType.CopyAccessRights, lEventParam)
        End Sub

        ''' <summary>
        ''' Merges each source info field into the target field with the same IINODE; the returned
        ''' list is built from the target DTO's InfoFields at the start and the loop adds and
        ''' removes nothing from it.
        ''' </summary>
        Private Function MergeInfoFields(ByVal aSourceInfoCardEntity As SpecificationInfoCardRecord, ByVal aTargetSpecificationProvider As ISpecificationDetailsProvider, _
                                         ByVal aTargetInfoCardDto As InfoCardFullDTO) As List(Of InfoFieldFullDTO)

            Dim lResult = aTargetInfoCardDto.InfoFields.ToList
            ' Requires InfoCardNodeNumber to have a value, for the same reason as in the attribute
            ' merge.
            Dim lExistingFields = aTargetSpecificationProvider.GetTargetInfoFieldEntities(aTargetInfoCardDto.InfoCardNodeNumber.Value)

            ' Sorting by IINODE makes the fields merge in node order.
            Dim lSourceInfoFields = aSourceInfoCardEntity.RndvSpIis.OrderBy(Function(x) x.IINODE).ToList()
            ' The target card entity is used only by the parameter profile grid merge.
            Dim lTargetInfoCardEntity = aTargetSpecificationProvider.GetInfoCardEntities.FirstOrDefault(Function(x) x.ICNODE = aTargetInfoCardDto.InfoCardNodeNumber)

            For Each lSourceInfoField In lSourceInfoFields

                Dim lInfoFieldEntity = lExistingFields.FirstOrDefault(Function(x) x.IINODE = lSourceInfoField.IINODE)

                ' A source field with no target counterpart is skipped, and the specification
                ' DTO's Information is set to "InfoFields" to flag it.
                If lInfoFieldEntity Is Nothing Then
                    aTargetSpecificationProvider.GetSpecificationDTO().Information = "InfoFields"
                    Continue For
                End If

                ' Removing the match ensures each target field entity is merged at most once.
                lExistingFields.Remove(lInfoFieldEntity)

                ' The DTO can be Nothing; it is passed on as is to the merge routines.
                Dim lInfoFieldDTO = aTargetInfoCardDto.InfoFields.FirstOrDefault(Function(x) x.InfoFieldNodeNumber = lInfoFieldEntity.IINODE)

                ' The display type is taken from the source field, not the target.
                Select Case lSourceInfoField.DSP_TP
                    Case DisplayType.SpreadSheet
                        MergeSpreadSheetData(aSourceInfoCardEntity.SP, aSourceInfoCardEntity.SP_VERSION, lSourceInfoField, lInfoFieldEntity,
                                             aTargetSpecificationProvider, lInfoFieldDTO)
                    Case DisplayType.BillOfMaterial
                        Dim lSpecInfo = aTargetSpecificationProvider.GetSpecificationDTO()
                        Dim lAttachedLOs = aTargetSpecificationProvider.GetMaterialLocations()
                        ' Looks up the LO of the source BOM header for this card node and field
                        ' node; FirstOrDefault yields Nothing when no header exists.
                        Dim lKeepOriginalParamValue = Session.Context.RndvBomHeader.Where(Function(x) x.SP = aSourceInfoCardEntity.SP AndAlso
                                                                                                          x.SP_VERSION = aSourceInfoCardEntity.SP_VERSION AndAlso
                                                                                                          x.ICNODE = lSourceInfoField.ICNODE AndAlso
                                                                                                          x.IINODE = lSourceInfoField.IINODE).
                                                                                                 Select(Function(x) x.LO).FirstOrDefault()
                        ' True when any material location attached to the target has that LO.
                        Dim lExistingBom = lAttachedLOs.Any(Function(x) x.LO = lKeepOriginalParamValue)
                        ' A BOM field is merged when the target material's source is "ELRIVEL". For
                        ' any other source, it is merged only when the target has the source
                        ' header's LO attached. With no specification DTO or material, nothing is
                        ' merged.
                        If (lSpecInfo IsNot Nothing AndAlso lSpecInfo.Material IsNot Nothing AndAlso lSpecInfo.Material.MaterialSource = "ELRIVEL") OrElse
                        ((lSpecInfo IsNot Nothing AndAlso lSpecInfo.Material IsNot Nothing AndAlso lSpecInfo.Material.MaterialSource <> "ELRIVEL") AndAlso lExistingBom) Then
                            ' Receives the target's SpecificationValue rather than its
                            ' specification and version IDs.
                            MergeBomInfofieldData(aSourceInfoCardEntity.SP, aSourceInfoCardEntity.SP_VERSION, lSourceInfoField, lInfoFieldEntity,
                            aTargetSpecificationProvider.SpecificationValue, lInfoFieldDTO)

                        End If
                    Case DisplayType.ParameterProfileGrid
                        ' Layout columns come from the target specification and the target field's
                        ' node numbers.
                        Dim lPpsgLayoutColumns = PPSG.GetPpsgLayoutFields(aTargetSpecificationProvider.SpecificationId,
                                                                      aTargetSpecificationProvider.SpecificationVersion, lInfoFieldEntity.ICNODE, lInfoFieldEntity.IINODE)
                        Dim lSourceParams = GetSourceParameters(aSourceInfoCardEntity.SP, aSourceInfoCardEntity.SP_VERSION, lSourceInfoField)
                        Dim lTargetParams = GetTargetParameters(aTargetSpecificationProvider, lInfoFieldEntity)
                        ' Source and target parameters are fetched separately and then merged
                        ' against the target layout and card entity.
                        MergePpsgInfoFieldData(lSourceParams, lTargetParams, lInfoFieldEntity, lTargetInfoCardEntity, lPpsgLayoutColumns)
                    Case DisplayType.ComponentList
                        MergeComponentListInfoFieldData(aSourceInfoCardEntity.SP, aSourceInfoCardEntity.SP_VERSION, lSourceInfoField, lInfoFieldEntity, lInfoFieldDTO)
                    Case Else
                        ' For every other display type the plain values are merged, translations
                        ' are cloned, and UseConfigurationalLanguageData is then set to False on
                        ' the target field.
                        MergeSimpleInfoFieldValues(lSourceInfoField, lInfoFieldEntity, lInfoFieldDTO)
                        CopyInfoFieldValueTransaltions(lSourceInfoField, lInfoFieldEntity)
                        lInfoFieldEntity.UseConfigurationalLanguageData = False
                End Select

            Next

            ' Returns the list snapshot taken at the start; the edits made in the loop are on
            ' entities and on DTOs found in the target's InfoFields.
            Return lResult
        End Function

        ''' <summary>
        ''' Each source translation becomes a new row. SP, SP_VERSION, IC and ICNODE come from the
        ''' target card.
        ''' </summary>
        Private Sub CopyInfoCardTransaltions(ByVal aSourceInfoCardEntity As SpecificationInfoCardRecord, ByVal aTargetInfoCardEntity As SpecificationInfoCardRecord)

            ' IC_SHORT_DESC, LANG_ID and the text columns come from the source row; the new rows
            ' are added to the target's collection without checking for existing languages.
            For Each lTranslation In aSourceInfoCardEntity.RndvSpIcLang
                Dim lTargetTranslation As New RndvSpIcLang()
                lTargetTranslation.SP = aTargetInfoCardEntity.SP
                lTargetTranslation.SP_VERSION = aTargetInfoCardEntity.SP_VERSION
                lTargetTranslation.IC_SHORT_DESC = lTranslation.IC_SHORT_DESC
                lTargetTranslation.IC = aTargetInfoCardEntity.IC
                lTargetTranslation.ICNODE = aTargetInfoCardEntity.ICNODE
                lTargetTranslation.LANG_ID = lTranslation.LANG_ID
                lTargetTranslation.DESCRIPTION = lTranslation.DESCRIPTION
                lTargetTranslation.LAST_COMMENT = lTranslation.LAST_COMMENT
                lTargetTranslation.DSP_TITLE = lTranslation.DSP_TITLE
                aTargetInfoCardEntity.RndvSpIcLang.Add(lTargetTranslation)
            Next

        End Sub

        ''' <summary>
        ''' Each source translation becomes a new row on the target field, with every key value
        ''' taken from the target field.
        ''' </summary>
        Private Sub CopyInfoFieldValueTransaltions(ByVal aSourceInfoFieldEntity As SpecificationInfoItemRecord, ByVal aTargetInfoFieldEntity As SpecificationInfoItemRecord)

            ' Used only for the Case Else display types in MergeInfoFields; II_SHORT_DESC and the
            ' value text come from the source row.
            For Each lTranslation In aSourceInfoFieldEntity.RndvSpIiLang
                Dim lTargetTranslation As New RndvSpIiLang()
                lTargetTranslation.SP = aTargetInfoFieldEntity.SP
                lTargetTranslation.SP_VERSION = aTargetInfoFieldEntity.SP_VERSION
                lTargetTranslation.II_SHORT_DESC = lTranslation.II_SHORT_DESC
                lTargetTranslation.IC = aTargetInfoFieldEntity.IC
                lTargetTranslation.ICNODE = aTargetInfoFieldEntity.ICNODE
                lTargetTranslation.IINODE = aTargetInfoFieldEntity.IINODE
                lTargetTranslation.LANG_ID = lTranslation.LANG_ID
                lTargetTranslation.IIVALUE = lTranslation.IIVALUE
                lTargetTranslation.DSP_TITLE = lTranslation.DSP_TITLE
                aTargetInfoFieldEntity.RndvSpIiLang.Add(lTargetTranslation)
            Next

        End Sub
#End Region

    End Class
End Namespace
