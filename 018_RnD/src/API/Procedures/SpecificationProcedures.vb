' Exposes specification operations to API callers by translating between the API model wrappers
' and the business-layer DTOs. It covers lookups, creation, copying and versioning, status
' changes, bills of material and their explosions, component lists and labels, cross contaminants,
' component declarations and nutritional calculations. Each public method builds a DTO from its
' arguments, calls a business-layer object reached through the inherited BusinessObjectFactory,
' and wraps the returned DTO in a model object that carries the inherited API reference. Id and
' version reads share GetSpecificationInternal, and the create and copy paths share the
' context-key helpers. Component lists go out through GetComponentLists, which records each info
' field's id and version, and come back through SaveComponentList, which needs those same keys to
' find the field again.
Imports System.Globalization
Imports RnD.BusinessLayer.EF.CalculationStrategy
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Factory.Base
Imports RnD.BusinessLayer.EF.Generic
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.CustomFunctionTypes

Namespace API.Procedures
    ''' <summary>
    ''' Declares no fields of its own. Every method works through the inherited
    ''' BusinessObjectFactory and hands the inherited API reference to each model wrapper it builds.
    ''' </summary>
    Friend Class SpecificationProcedures
        Inherits Procedure
        Implements ISpecificationProcedures

        ''' <summary>
        ''' The factory is handed to the Procedure base constructor, and nothing else is stored
        ''' here.
        ''' </summary>
        Public Sub New(ByVal aBusinessFactorySession As RnD.BusinessLayer.EF.Factory.BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        ''' <summary>
        ''' Requires the concrete Model.Specification, so any other ISpecification implementation
        ''' fails the CType with InvalidCastException. A non-empty comment reaches both calls: it is
        ''' written as a history comment first, then passed with the status change. A comment that
        ''' is Nothing or empty skips the history entry.
        ''' </summary>
        Public Sub ChangeStatus(aSpecification As Model.ISpecification, aStatusId As Decimal, Optional ByVal aComment As String = Nothing) Implements ISpecificationProcedures.ChangeStatus
            Dim lTypedSpecification As Model.Specification = CType(aSpecification, Model.Specification)

            If Not String.IsNullOrEmpty(aComment) Then
                ' The history comment is attached to the RndvSp entity that GetEntity resolves
                ' from the wrapper's InternalDTO through the generic session, not to the DTO
                ' itself.
                BusinessObjectFactory.Comment.AddHistoryComment(lTypedSpecification.InternalDTO.GetEntity(Of RnD.Model.EF.RndvSp)(BusinessObjectFactory.GenericFactorySession), aComment, True)
            End If
            ' The status change works on the wrapper's InternalDTO. The two Boolean flags are the
            ' same for every call made from here.
            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lTypedSpecification.InternalDTO, False, True, aComment)
        End Sub

        ''' <summary>
        ''' Looks up the specification keys by short description through the Belmebex specification
        ''' object, passing Nothing as the second argument. When nothing comes back, it throws a
        ''' BusinessException naming the value. The keys' id and version then go through
        ''' GetSpecificationInternal, so the wrapper is built from the same header call as the id
        ''' and version overload.
        ''' </summary>
        Public Function GetLatestSpecification(ByVal aSpecificationValue As String) As Model.ISpecification Implements ISpecificationProcedures.GetLatestSpecification
            Dim lSpKeys As SpecificationKeysDTO = BusinessObjectFactory.Belmebex.Specification.GetSpecification(aSpecificationValue, Nothing)
            If lSpKeys Is Nothing Then
                Throw New BusinessException(String.Format("No active specification with short description '{0}' was found!", aSpecificationValue))
            End If
            Dim lSpecification As New SpecificationFullDTO()
            If lSpKeys IsNot Nothing Then
                ' ID and Version are nullable, and .Value throws InvalidOperationException if the
                ' returned keys lack either one.
                lSpecification = GetSpecificationInternal(lSpKeys.ID.Value, lSpKeys.Version.Value)
            End If

            Return New RnD.Model.Specification(lSpecification, API)
        End Function


        ''' <summary>
        ''' Both arguments are nullable in the signature but are read with .Value, so Nothing for
        ''' either throws InvalidOperationException before any lookup.
        ''' </summary>
        Public Function GetSpecification(aSpecificationId As Decimal?, aSpecificationVersion As Decimal?) As Model.ISpecification Implements ISpecificationProcedures.GetSpecification
            Return New RnD.Model.Specification(GetSpecificationInternal(aSpecificationId.Value, aSpecificationVersion.Value), API)
        End Function

        ''' <summary>
        ''' Queries the RndvSp view directly by SP_VALUE, restricted to ACTIVE rows, then reloads
        ''' the full header by the row's SP and SP_VERSION. SingleOrDefault throws
        ''' InvalidOperationException if more than one active row shares the short description. Zero
        ''' rows lead to the BusinessException below.
        ''' </summary>
        Public Function GetSpecification(ByVal aSpecificationShortDesc As String) As Model.ISpecification Implements ISpecificationProcedures.GetSpecification
            Dim lSpecification As RnD.Model.EF.RndvSp = BusinessObjectFactory.GenericFactorySession.Context.RndvSp.SingleOrDefault(Function(x) x.SP_VALUE = aSpecificationShortDesc AndAlso x.ACTIVE = NullableBool.True)
            If lSpecification Is Nothing Then
                Throw New BusinessException(String.Format("No active specification with short description '{0}' was found!", aSpecificationShortDesc))
            End If
            Dim lDto As New SpecificationFullDTO()
            If lSpecification IsNot Nothing Then
                lDto = GetSpecificationInternal(lSpecification.SP, lSpecification.SP_VERSION)
            End If

            Return New RnD.Model.Specification(lDto, API)
        End Function

        ''' <summary>
        ''' Follows the same flow as the short-description overload, but matches on value and exact
        ''' version with no ACTIVE filter, so an inactive version can be loaded. More than one row
        ''' for the pair makes SingleOrDefault throw.
        ''' </summary>
        Public Function GetSpecification(aSpecificationShortDesc As String, ByVal aSpecificationVersion As Decimal) As Model.ISpecification Implements ISpecificationProcedures.GetSpecification
            Dim lSpecification As RnD.Model.EF.RndvSp = BusinessObjectFactory.GenericFactorySession.Context.RndvSp.SingleOrDefault(Function(x) x.SP_VALUE = aSpecificationShortDesc AndAlso x.SP_VERSION = aSpecificationVersion)
            If lSpecification Is Nothing Then
                Throw New BusinessException(String.Format("Specification with short description '{0}' and version '{1}'  was not found!", aSpecificationShortDesc, aSpecificationVersion))
            End If
            Dim lDto As New SpecificationFullDTO()
            If lSpecification IsNot Nothing Then
                lDto = GetSpecificationInternal(lSpecification.SP, lSpecification.SP_VERSION)
            End If
            Return New RnD.Model.Specification(lDto, API)
        End Function

        ''' <summary>
        ''' Builds a CreateSpecificationDTO from the arguments and lets the Belmebex specification
        ''' object create the specification. The returned full DTO is wrapped directly, without
        ''' going through GetSpecificationInternal. aLifeCycleId is read with .Value, so Nothing
        ''' throws InvalidOperationException. aContext defaults to 0 and is applied to the DTO and
        ''' to every context key.
        ''' </summary>
        Public Function CreateSpecification(aSpecificationId As String, aSpecificationDescription As String, aFrameNumber As String,
                                           aSpecificationType As Decimal, aLifeCycleId As Decimal?, aPpContextKeys As List (Of Tuple(Of decimal, String)), Optional aContext As Decimal = 0D) As Model.ISpecification Implements ISpecificationProcedures.CreateSpecification
            Dim lFrameDto As New CreateSpecificationDTO()

            lFrameDto.MaterialValue = aSpecificationId
            lFrameDto.MaterialDescription = aSpecificationDescription
            lFrameDto.SpecificationType = aSpecificationType
            lFrameDto.FrameNumber = aFrameNumber
            ' ContextKeys must exist before SetContextKeys runs, because that method only appends
            ' to it. A Nothing key list makes its For Each throw NullReferenceException.
            lFrameDto.ContextKeys = New List(Of BusinessLayer.Interfaces.Model.ContextKeyDTO)()
            lFrameDto.LifeCycle = aLifeCycleId.Value
            SetContextKeys(lFrameDto, aPpContextKeys, aContext)

            Dim lDto As RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO = BusinessObjectFactory.Belmebex.Specification.Create(lFrameDto)
            Return New RnD.Model.Specification(lDto, API)
        End Function


        ''' <summary>
        ''' Each tuple becomes one ContextKeyDTO whose Sequence is the tuple's first item, so
        ''' sequences come from the caller, not from list position. The flat CONTEXT_KEY1 to
        ''' CONTEXT_KEY5 fields, by contrast, are filled by position from the first five tuples'
        ''' strings. Example: keys [(3, "A"), (1, "B")] give ContextKeys with sequences 3 and 1,
        ''' while CONTEXT_KEY1 is "A" and CONTEXT_KEY2 is "B". A sixth tuple onward appears only in
        ''' ContextKeys, and an empty list sets Context but no flat key.
        ''' </summary>
        Private Sub SetContextKeys(aFrameObject As RnD.BusinessLayer.Interfaces.Belmebex.Model.CreateSpecificationDTO, aPpContextKeys As List(Of Tuple(Of Decimal, String)), aContext As Decimal)
            For Each lTuple As Tuple(Of Decimal, String) In aPpContextKeys
                Dim lGenericContextKey As New BusinessLayer.Interfaces.Model.ContextKeyDTO()
                lGenericContextKey.Sequence = lTuple.Item1
                lGenericContextKey.Value = lTuple.Item2
                lGenericContextKey.Context = aContext
                aFrameObject.ContextKeys.Add(lGenericContextKey)
            Next
            aFrameObject.Context = aContext
            If aPpContextKeys.Count > 0 Then
                aFrameObject.CONTEXT_KEY1 = aPpContextKeys(0).Item2
            End If
            If aPpContextKeys.Count > 1 Then
                aFrameObject.CONTEXT_KEY2 = aPpContextKeys(1).Item2
            End If
            If aPpContextKeys.Count > 2 Then
                aFrameObject.CONTEXT_KEY3 = aPpContextKeys(2).Item2
            End If
            If aPpContextKeys.Count > 3 Then
                aFrameObject.CONTEXT_KEY4 = aPpContextKeys(3).Item2
            End If
            If aPpContextKeys.Count > 4 Then
                aFrameObject.CONTEXT_KEY5 = aPpContextKeys(4).Item2
            End If
        End Sub

        ''' <summary>
        ''' Leaves new-version creation to the Belmebex specification object, passing the source id
        ''' and version as given, and wraps the returned DTO.
        ''' </summary>
        Public Function CreateNewVersion(ByVal aSpecificationId As Decimal, ByVal aSpecificationVersion As Decimal) As Model.ISpecification Implements ISpecificationProcedures.CreateNewVersion
            Dim lSpKeysNewVersion As BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO = BusinessObjectFactory.Belmebex.Specification.CreateNewVersion(aSpecificationId, aSpecificationVersion)

            Return New RnD.Model.Specification(lSpKeysNewVersion, API)
        End Function

        ''' <summary>
        ''' Sends the wrapper's current InternalDTO together with its InitialInternalDTO to Update,
        ''' so the business layer receives the edited state alongside the initial state the wrapper
        ''' holds. Any ISpecification that is not the concrete Model.Specification makes CType throw
        ''' InvalidCastException.
        ''' </summary>
        Public Sub UpdateSpecification(ByVal aSpecification As Model.ISpecification)
            Dim lSpecification As Model.Specification = CType(aSpecification, Model.Specification)
            BusinessObjectFactory.Belmebex.Specification.Update(lSpecification.InternalDTO, lSpecification.InitialInternalDTO)
        End Sub

        ''' <summary>
        ''' Flattens each business-layer bill of material into the API shape. Each one gets a
        ''' BomInfoField with the info card and field keys, a BomHeader with quantities and units,
        ''' and one BomItem per item DTO in source order. The lazy query runs only when the For Each
        ''' starts enumerating it, and an empty result yields an empty list.
        ''' </summary>
        Public Function GetBillOfMaterial(aSpecificationValue As String, aSpecificationVersion As Decimal) As List(Of Model.Belmebex.IBillOfMaterial) Implements ISpecificationProcedures.GetBillOfMaterial
            Dim lBomList As IQueryable(Of BillOfMaterialFullDTO) = BusinessObjectFactory.Belmebex.Specification.GetSpecificationInfoFieldsOfTypeBoMLazy(aSpecificationValue, aSpecificationVersion)

            Dim lApiBomList As New List(Of Model.Belmebex.IBillOfMaterial)
            For Each lBomInternal As BillOfMaterialFullDTO In lBomList

                Dim lBomToAdd As New Model.Belmebex.BillOfMaterial()
                ' The info card and field keys go into both BomInfoField and the header, so each
                ' BomHeader also carries its own position in the specification.
                Dim lInfoFieldToAdd As New Model.Belmebex.BomInfoField(lBomInternal.InfoCard, lBomInternal.InfoCardNodeNumber, lBomInternal.InfoField, lBomInternal.InfoFieldNodeNumber)
                Dim lBomHeaderToAdd As New Model.Belmebex.BomHeader(lBomInternal.SP, lBomInternal.MaterialValue, lBomInternal.SP_Version,
                                                                     lBomInternal.Alternative, lBomInternal.BomUsage, lBomInternal.InfoCard,
                                                                     lBomInternal.InfoCardNodeNumber, lBomInternal.InfoField, lBomInternal.InfoFieldNodeNumber,
                                                                     lBomInternal.MinQuantity, lBomInternal.MaxQuantity, lBomInternal.Unit,
                                                                     lBomInternal.ConversionFactor, lBomInternal.ToUnit, lBomInternal.CalculationFlag,
                                                                     lBomInternal.Location, lBomInternal.Description, lBomInternal.BaseQuantity)
                lBomToAdd.BomInfoField = lInfoFieldToAdd
                lBomToAdd.BomHeader = lBomHeaderToAdd
                lBomToAdd.BomItems = New List(Of Model.Belmebex.BomItem)
                For Each lBomItemInternal As RnD.BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO In lBomInternal.BomItems
                    ' CalculationFlag is a NullableBool, and comparing it with NullableBool.True
                    ' turns it into a plain Boolean. Any other NullableBool value becomes False.
                    Dim lBomItemToAdd As New Model.Belmebex.BomItem(lBomItemInternal.SP, lBomItemInternal.MaterialValue, lBomItemInternal.SP_Version,
                                                                    lBomItemInternal.Alternative, lBomItemInternal.BomUsage, lBomItemInternal.ComponentSp,
                                                                    lBomItemInternal.ComponentMaterialValue, lBomItemInternal.ComponentSpVersion,
                                                                    lBomItemInternal.ComponentLocation, lBomItemInternal.ComponentLocationShortDescription,
                                                                    lBomItemInternal.ComponentUniqueId, lBomItemInternal.EnableUnitEditing, lBomItemInternal.AssemblyScrap,
                                                                    lBomItemInternal.ComponentScrap, lBomItemInternal.LeadTimeOffset, lBomItemInternal.ItemCategory, lBomItemInternal.IssueLocation,
                                                                    lBomItemInternal.BomItemType, lBomItemInternal.OperationalStep, lBomItemInternal.Code, lBomItemInternal.AlternativeGroup, lBomItemInternal.AlternativePriority,
                                                                    lBomItemInternal.RelevencyToCosting, lBomItemInternal.BulkMaterial, lBomItemInternal.FixedQuantity, lBomItemInternal.MakeUp,
                                                                    lBomItemInternal.ItemNumber, lBomItemInternal.Quantity, lBomItemInternal.MinimumQuantity, lBomItemInternal.MaximumQuantity,
                                                                    lBomItemInternal.Unit, lBomItemInternal.ConversionQuantity, lBomItemInternal.ToUnit, lBomItemInternal.CalculationFlag = NullableBool.True, lBomItemInternal.Yield)
                    lBomToAdd.BomItems.Add(lBomItemToAdd)
                Next
                lApiBomList.Add(lBomToAdd)
            Next

            Return lApiBomList
        End Function

        ''' <summary>
        ''' Produces one API component list per component-list info field of the specification. Each
        ''' field's components are loaded by specification id, version and the field's info card
        ''' node number, then mapped through ComponentProcedures.ComponentMapper. The field's ID and
        ''' ObjectVersion are stored on the result because SaveComponentList needs them to locate
        ''' the field again.
        ''' </summary>
        Public Function GetComponentLists(aSpecificationId As Decimal, aSpecificationVersion As Decimal) As List(Of Model.Belmebex.IComponentList) Implements ISpecificationProcedures.GetComponentLists
            Dim lApiComponentLists As New List(Of Model.Belmebex.IComponentList)()
            Dim lComponentLists = BusinessObjectFactory.Belmebex.Specification.GetSpecificationInfoFieldsOfTypeComponentListLazy(aSpecificationId, aSpecificationVersion)
            Dim lComponentFactory As New ComponentProcedures(BusinessObjectFactory)
            For Each lInfoField In lComponentLists
                ' The node number is converted with the invariant culture, so if it is held as
                ' text it must use '.' as the decimal separator whatever the server culture.
                Dim lComponents = BusinessObjectFactory.Belmebex.InfoFieldComponentList.GetComponentList(aSpecificationId, aSpecificationVersion, Convert.ToDecimal(lInfoField.InfoCardNodeNumber, CultureInfo.InvariantCulture), lInfoField)
                Dim lApiComponentList = New Model.Belmebex.ComponentList()
                lApiComponentList.Components = lComponentFactory.ComponentMapper(lComponents)
                lApiComponentList.InfofieldId = lInfoField.ID
                lApiComponentList.InfofieldVersion = lInfoField.ObjectVersion
                lApiComponentLists.Add(lApiComponentList)
            Next

            Return lApiComponentLists
        End Function

        ''' <summary>
        ''' Returns an empty list, without error, in five cases: the info field is Nothing, it is
        ''' not a component-list field, the options are Nothing, or the field has no component list
        ''' or no components. Otherwise it produces one label per requested language, in the order
        ''' given, by running the configured custom label generator over the declared components.
        ''' </summary>
        Public Function GetComponentLabel(aComponentListInfoField As RnD.Model.IInfoField, aLabelOptions As Model.Belmebex.IComponentLabelOptions, Optional aCrossContaminants As List(Of Model.ICrossContaminant) = Nothing) As List(Of Model.Belmebex.IComponentLabel) Implements ISpecificationProcedures.GetComponentLabel

            Dim lApiComponentLabels As New List(Of Model.Belmebex.IComponentLabel)
            If aComponentListInfoField IsNot Nothing AndAlso aComponentListInfoField.DisplayType = Common.Enums.DisplayType.ComponentList AndAlso aLabelOptions IsNot Nothing Then

                ' Only the concrete InfoField(Of RndvSpIi) exposes the InternalDTO holding the
                ' component list. Any other IInfoField with the component-list display type throws
                ' InvalidCastException here.
                Dim lSpecificationComponentListField As Model.InfoField(Of RnD.Model.EF.RndvSpIi) = CType(aComponentListInfoField, Model.InfoField(Of RnD.Model.EF.RndvSpIi))

                Dim lComponentList As BusinessLayer.Interfaces.Model.ComponentListFullDTO = lSpecificationComponentListField.InternalDTO.ComponentList

                If lComponentList IsNot Nothing AndAlso lComponentList.Components IsNot Nothing Then
                    ' Components whose Declared is False are removed from the list read off the
                    ' info field's InternalDTO before any label is generated, so they never reach
                    ' the generator.
                    lComponentList.Components.RemoveAll(Function(x) x.Declared = False)
                    Dim lComponentLabelProcedure As New ComponentLabelProcedures(BusinessObjectFactory)
                    Dim lResultingLanguages As New List(Of BusinessLayer.Interfaces.Model.DataLanguageDTO)
                    Dim lAllLanguages As List(Of BusinessLayer.Interfaces.Model.DataLanguageDTO) = BusinessObjectFactory.DataLanguages.GetHeaders().ToList()
                    ' Every requested language is resolved before any label is built, so one
                    ' unknown short description aborts the whole call with a BusinessException and
                    ' no partial result. The requested value is trimmed for matching, but the
                    ' error message shows it untrimmed. Example: " EN " matches a language whose
                    ' ShortDescription is "EN".
                    For Each langShortDesc As String In aLabelOptions.Languages
                        Dim lCurrentLanguage As BusinessLayer.Interfaces.Model.DataLanguageDTO = lAllLanguages.FirstOrDefault(Function(x) x.ShortDescription = langShortDesc.Trim())
                        If lCurrentLanguage Is Nothing Then
                            Throw New BusinessException(String.Format("Language '{0}' is invalid!", langShortDesc))
                        End If
                        lResultingLanguages.Add(lCurrentLanguage)
                    Next

                    Dim lCrossContaminants As New List(Of BusinessLayer.Interfaces.Model.CrossContaminantFullDTO)
                    If aCrossContaminants IsNot Nothing Then
                        ' Each cross contaminant must implement IHasInternalDTO(Of
                        ' CrossContaminantFullDTO), or the cast throws InvalidCastException.
                        ' Without cross contaminants, an empty list is passed to the generator.
                        lCrossContaminants = aCrossContaminants.[Select](Of BusinessLayer.Interfaces.Model.CrossContaminantFullDTO)(Function(x) CType(x, Model.IHasInternalDTO(Of CrossContaminantFullDTO)).InternalDTO).ToList()
                    End If

                    ' Options are remapped from aLabelOptions on every pass, so each language gets
                    ' its own ComponentLabelOptionsDTO with only its Language set afterwards.
                    For Each lLanguage As BusinessLayer.Interfaces.Model.DataLanguageDTO In lResultingLanguages
                        Dim lOptionsForBl As BusinessLayer.Interfaces.Belmebex.Model.ComponentLabelOptionsDTO = lComponentLabelProcedure.MapWithoutLanguage(aLabelOptions)
                        lOptionsForBl.Language = lLanguage

                        ' Attributes are reloaded for each component by short description and
                        ' matched on ObjectVersion, and this repeats for every language. If no
                        ' returned component has that version, FirstOrDefault yields Nothing and
                        ' reading Attributes throws NullReferenceException.
                        For Each lComponent As RnD.BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO In lComponentList.Components
                            lComponent.Attributes = BusinessObjectFactory.Belmebex.Component.GetComponentFullDto(lComponent.Shortdescription).FirstOrDefault(Function(x) x.ObjectVersion = lComponent.ObjectVersion).Attributes.ToList()
                        Next

                        Dim lSpecificationComponentList As New Model.Belmebex.SpecificationComponentList(lComponentList, aComponentListInfoField, API)
                        ' The generator is looked up in the session's custom function resolver by
                        ' the enum member's name. The label therefore comes from whatever
                        ' generator the resolver returns for CustomComponentLabelGenerator.
                        Dim lCustomFunctions As BusinessLayer.Interfaces.CustomFunctions.ICustomFunctionResolver = BusinessObjectFactory.mFactorySession.CustomFunctionResolver
                        Dim lComponentLabelFactory As ICustomComponentLabelGenerator = lCustomFunctions.GetCustomFunction(Of ICustomComponentLabelGenerator)(Common.Enums.CustomFunctionType.CustomComponentLabelGenerator.ToString())
                        Dim lLabel As Model.Belmebex.IComponentLabel = lComponentLabelFactory.GenerateLabel(lSpecificationComponentList, RnD.Utilities.WrapperConverter.GetComponentLabelOptions(lOptionsForBl, API), RnD.Utilities.WrapperConverter.GetCrossContaminants(lCrossContaminants, API))

                        ' Each stored label keeps the mapped tokens, the plain-text and HTML
                        ' renderings and the language short description, so callers can tell the
                        ' per-language results apart.
                        lApiComponentLabels.Add(New Model.Belmebex.ComponentLabel(lComponentLabelProcedure.Map(lLabel.Tokens), lLabel.ToString(), lLabel.ToHtml(), lLanguage.ShortDescription))
                    Next
                End If
            End If
            Return lApiComponentLabels
        End Function

        ''' <summary>
        ''' Builds cross contaminants from the rows of a parameter profile grid info field. An empty
        ''' list results from a Nothing field, another display type, an empty column name or a grid
        ''' without a spec set. Rows lacking a parameter definition id or version are skipped. Each
        ''' kept row supplies the short description and description, while localizable properties
        ''' and translations come from the parameter definition keys.
        ''' </summary>
        Public Function GetCrossContaminants(aCrossConatminantDataPPSG As Model.IInfoField, aMayContainColumnName As String) As List(Of Model.ICrossContaminant) Implements ISpecificationProcedures.GetCrossContaminants
            Dim lApiCrossContaminants As New List(Of Model.ICrossContaminant)
            If aCrossConatminantDataPPSG IsNot Nothing AndAlso aCrossConatminantDataPPSG.DisplayType = Common.Enums.DisplayType.ParameterProfileGrid AndAlso Not String.IsNullOrEmpty(aMayContainColumnName) Then


                ' Requires the concrete InfoField(Of RndvSpIi), and other implementations throw
                ' InvalidCastException.
                Dim lParameterSpecSetGrid As BusinessLayer.Interfaces.Model.PPSGGridFullDTO = CType(aCrossConatminantDataPPSG, Model.InfoField(Of RnD.Model.EF.RndvSpIi)).InternalDTO.ParameterSpecSetGrid
                If lParameterSpecSetGrid IsNot Nothing AndAlso lParameterSpecSetGrid.SpecSet IsNot Nothing Then
                    For Each lParameterSpecSet As RnD.BusinessLayer.Interfaces.Model.ParameterPPSGFullDTO In lParameterSpecSetGrid.SpecSet
                        If lParameterSpecSet.ParameterDefinition.HasValue AndAlso lParameterSpecSet.ParameterDefinitionVersion.HasValue Then
                            ' This DTO carries only ID and ObjectVersion and serves solely as the
                            ' key for the MultiLanguage lookups below.
                            Dim lParameterDefinition As New BusinessLayer.Interfaces.Model.ParameterDefinitionFullDTO()
                            lParameterDefinition.ID = lParameterSpecSet.ParameterDefinition
                            lParameterDefinition.ObjectVersion = lParameterSpecSet.ParameterDefinitionVersion
                            ' The may-contain flag comes from the row attribute whose
                            ' ShortDescription equals aMayContainColumnName. A missing attribute
                            ' or an empty value gives False; otherwise only a value that
                            ' lowercases to "true" gives True. Example: "True" and "TRUE" give
                            ' True, while "1" or "yes" give False.
                            Dim lMayContainAttribute As BusinessLayer.Interfaces.Model.AttributeDTO = lParameterSpecSet.Attributes.FirstOrDefault(Function(x) x.ShortDescription = aMayContainColumnName)
                            Dim lMayContain As Boolean = False
                            If lMayContainAttribute IsNot Nothing AndAlso Not String.IsNullOrEmpty(lMayContainAttribute.Value) Then
                                lMayContain = (lMayContainAttribute.Value.ToLower() = "true")
                            End If

                            lApiCrossContaminants.Add(New Model.Belmebex.CrossContaminant(New BusinessLayer.Interfaces.Model.CrossContaminantFullDTO() With {
                                                                                                .ShortDescription = lParameterSpecSet.ShortDescription,
                                                                                                .Description = lParameterSpecSet.Description,
                                                                                                .MayContain = lMayContain,
                                                                                                .LocalizableProperties = BusinessObjectFactory.MultiLanguage.GetProperties(lParameterDefinition),
                                                                                                .Translations = BusinessObjectFactory.MultiLanguage.GetTranslations(lParameterDefinition)
                                                                                      }, API))
                        End If
                    Next
                End If
            End If
            Return lApiCrossContaminants
        End Function

        ''' <summary>
        ''' Collects the allergens of each named plant as cross contaminants, with MayContain always
        ''' True. A Nothing list gives an empty result, and Nothing or empty names are skipped.
        ''' Allergens are not merged across plants, so one present at two plants appears twice. A
        ''' plant whose location or allergen list is Nothing contributes nothing.
        ''' </summary>
        Public Function GetCrossContaminants(aPlantShortDescriptions As List(Of String)) As List(Of Model.ICrossContaminant) Implements ISpecificationProcedures.GetCrossContaminants
            Dim lCrossContaminants As New List(Of Model.ICrossContaminant)
            If aPlantShortDescriptions IsNot Nothing Then
                For Each lPlantShortDesc As String In aPlantShortDescriptions.Where(Function(x) Not String.IsNullOrEmpty(x))
                    Dim lLocation As BusinessLayer.Interfaces.Model.LocationFullDTO = BusinessObjectFactory.Location.GetFull(lPlantShortDesc)
                    If lLocation IsNot Nothing AndAlso lLocation.Allergens IsNot Nothing Then
                        lCrossContaminants.AddRange(lLocation.Allergens.Select(Of Model.Belmebex.CrossContaminant)(Function(a As BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO) New Model.Belmebex.CrossContaminant(New CrossContaminantFullDTO With {
                                                                                                                                                                                                                       .ShortDescription = a.ShortDescription,
                                                                                                                                                                                                                       .Description = a.Description,
                                                                                                                                                                                                                       .MayContain = True,
                                                                                                                                                                                                                       .LocalizableProperties = a.LocalizableProperties,
                                                                                                                                                                                                                       .Translations = a.Translations
                                                                                                                                                                                              }, API)))

                    End If
                Next
            End If
            Return lCrossContaminants
        End Function

        ''' <summary>
        ''' Writes each API component list back to its info field on the specification. For every
        ''' list, the id and version recorded by GetComponentLists must be present, and one
        ''' component-list info field must match them; otherwise a BusinessException or
        ''' InvalidOperationException is thrown. Lists are handled one after another, so when a
        ''' later list fails, UpdateComponents has already run for the earlier ones.
        ''' </summary>
        Public Sub SaveComponentList(aSpecificationId As Decimal, aSpecificationVersion As Decimal, aComponentLists As List(Of Model.Belmebex.IComponentList)) Implements ISpecificationProcedures.SaveComponentList
            For Each lComponentListDto As Model.Belmebex.IComponentList In aComponentLists
                Dim lInfoFieldId As Decimal? = lComponentListDto.InfofieldId
                Dim lInfoFieldVersion As Decimal? = lComponentListDto.InfofieldVersion


                If lInfoFieldId.HasValue AndAlso lInfoFieldVersion.HasValue Then
                    ' The component-list info field query is rebuilt for every list rather than
                    ' shared across iterations.
                    Dim lComponentListInfoFields As IQueryable(Of BusinessLayer.Interfaces.Model.InfoFieldFullDTO) = BusinessObjectFactory.Belmebex.Specification.GetSpecificationInfoFieldsOfTypeComponentListLazy(aSpecificationId, aSpecificationVersion)
                    If lComponentListInfoFields.Any() Then

                        ' First throws InvalidOperationException when no info field has both the
                        ' given ID and ObjectVersion.
                        Dim lInfoFieldToSave As BusinessLayer.Interfaces.Model.InfoFieldFullDTO = lComponentListInfoFields.Where(Function(lInfoField) lInfoField.ID = lInfoFieldId And lInfoField.ObjectVersion = lInfoFieldVersion).Select(Function(lInfoField) lInfoField).First()

                        If lInfoFieldToSave IsNot Nothing Then
                            ' lNewComponentListDto gets the header plus the components currently
                            ' stored for the field. lOldComponentListDto gets the same header with
                            ' an emptied component list.
                            Dim lNewComponentListDto As BusinessLayer.Interfaces.Model.ComponentListFullDTO = BusinessObjectFactory.Belmebex.InfoFieldComponentList.GetHeader(Convert.ToDecimal(lInfoFieldToSave.ID, CultureInfo.InvariantCulture), Convert.ToDecimal(lInfoFieldToSave.ObjectVersion, CultureInfo.InvariantCulture))

                            lNewComponentListDto.Components = BusinessObjectFactory.Belmebex.InfoFieldComponentList.GetComponentList(aSpecificationId, aSpecificationVersion, Convert.ToDecimal(lInfoFieldToSave.InfoCardNodeNumber, CultureInfo.InvariantCulture), lInfoFieldToSave)
                            Dim lOldComponentListDto As BusinessLayer.Interfaces.Model.ComponentListFullDTO = BusinessObjectFactory.Belmebex.InfoFieldComponentList.GetHeader(Convert.ToDecimal(lInfoFieldToSave.ID, CultureInfo.InvariantCulture), Convert.ToDecimal(lInfoFieldToSave.ObjectVersion, CultureInfo.InvariantCulture))
                            lOldComponentListDto.Components = New List(Of BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO)()

                            ' UpdateComponentListDto takes the old DTO second and the new one
                            ' third. Here, lNewComponentListDto (with the stored components) is
                            ' therefore the lookup source, and lOldComponentListDto (emptied
                            ' above) is filled with components rebuilt from the API list.
                            UpdateComponentListDto(lComponentListDto, lNewComponentListDto, lOldComponentListDto)

                            ' UpdateComponents receives lOldComponentListDto, now holding the
                            ' rebuilt components, as its second argument, and
                            ' lNewComponentListDto, holding the stored components, as its third.
                            BusinessObjectFactory.Belmebex.InfoFieldComponentList.UpdateComponents(lInfoFieldToSave, lOldComponentListDto, lNewComponentListDto)
                        Else
                            Throw New BusinessException(String.Format("Componentlist not found on specification {0} version {1}!", aSpecificationId, aSpecificationVersion))
                        End If
                    Else
                        Throw New BusinessException(String.Format("No Componentlist found on specification {0} version {1}!", aSpecificationId, aSpecificationVersion))
                    End If
                Else
                    Throw New BusinessException("InfoField Details not available!")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns each configured info profile as a pair of ID and ObjectVersion, in the order the
        ''' business layer supplies them. Both are read with .Value, so a profile missing either
        ''' throws InvalidOperationException.
        ''' </summary>
        Public Function GetConfiguredInfoProfiles(ByVal aSpecificationId As Decimal, ByVal aSpecificationVersion As Decimal) As List(Of KeyValuePair(Of Decimal, Decimal)) Implements ISpecificationProcedures.GetConfiguredInfoProfiles
            Dim lInfoProfileKeysList As New List(Of KeyValuePair(Of Decimal, Decimal))

            BusinessObjectFactory.Belmebex.Specification.GetConfiguredInfoProfiles(aSpecificationId, aSpecificationVersion).
                ForEach(Sub(x) lInfoProfileKeysList.Add(New KeyValuePair(Of Decimal, Decimal)(x.ID.Value, x.ObjectVersion.Value)))

            Return lInfoProfileKeysList
        End Function

        ''' <summary>
        ''' Copies the source specification under the identity described by aNewSpecificationInfo.
        ''' IsCopyOrNewVersion is set before mapping and MapCreateObject never touches it, so the
        ''' copy flag always reaches Copy.
        ''' </summary>
        Public Function CopySpecification(ByVal aSourceSpecificationId As Decimal, ByVal aSourceSpecificationVersion As Decimal, aNewSpecificationInfo As ICreateSpecificationObject) As Model.ISpecification Implements ISpecificationProcedures.CopySpecification
            Dim lNewSpecDto As New BusinessLayer.Interfaces.Belmebex.Model.CreateSpecificationDTO()
            lNewSpecDto.IsCopyOrNewVersion = True
            MapCreateObject(aNewSpecificationInfo, lNewSpecDto)
            Dim lSpKeysDto As BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO = BusinessObjectFactory.Belmebex.Specification.Copy(aSourceSpecificationId, aSourceSpecificationVersion, lNewSpecDto)
            Return New RnD.Model.Specification(lSpKeysDto, API)
        End Function

        ''' <summary>
        ''' Copies the source specification under a new material value. It reuses the source's
        ''' frame, life cycle, description, type, context and five flat context keys, read through
        ''' GetSourceSpecificationData. Unlike the other overload and CreateSpecification, it
        ''' assigns only the flat CONTEXT_KEY fields and never assigns ContextKeys.
        ''' </summary>
        Public Function CopySpecification(ByVal aSourceSpecificationId As Decimal, ByVal aSourceSpecificationVersion As Decimal, ByVal aNewMaterialValue As String) As Model.ISpecification Implements ISpecificationProcedures.CopySpecification
            Dim lSourceSpecValueDTO As BusinessLayer.Interfaces.Belmebex.Model.SourceSpecificationDTO = BusinessObjectFactory.Belmebex.Specification.GetSourceSpecificationData(aSourceSpecificationId, aSourceSpecificationVersion)

            Dim lNewSpecDto As New BusinessLayer.Interfaces.Belmebex.Model.CreateSpecificationDTO()
            lNewSpecDto.FrameNumber = lSourceSpecValueDTO.FrameShortDescription
            lNewSpecDto.LifeCycle = lSourceSpecValueDTO.SpecificationLifeCycleId
            lNewSpecDto.MaterialDescription = lSourceSpecValueDTO.SpecificationDescription
            lNewSpecDto.MaterialValue = aNewMaterialValue
            lNewSpecDto.SpecificationType = lSourceSpecValueDTO.SpecificationType

            lNewSpecDto.Context = lSourceSpecValueDTO.Context
            lNewSpecDto.CONTEXT_KEY1 = lSourceSpecValueDTO.ContextKey1
            lNewSpecDto.CONTEXT_KEY2 = lSourceSpecValueDTO.ContextKey2
            lNewSpecDto.CONTEXT_KEY3 = lSourceSpecValueDTO.ContextKey3
            lNewSpecDto.CONTEXT_KEY4 = lSourceSpecValueDTO.ContextKey4
            lNewSpecDto.CONTEXT_KEY5 = lSourceSpecValueDTO.ContextKey5
            lNewSpecDto.IsCopyOrNewVersion = True
            Dim lSpKeysDto As BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO = BusinessObjectFactory.Belmebex.Specification.Copy(aSourceSpecificationId, aSourceSpecificationVersion, lNewSpecDto)
            Return New RnD.Model.Specification(lSpKeysDto, API)
        End Function


        ''' <summary>
        ''' Pairs every profile id with Version -1D, the same value AddInfoCard uses, and sends all
        ''' keys in one AddInfoCards call. A Nothing list throws NullReferenceException at ForEach,
        ''' while an empty list still calls AddInfoCards with no keys.
        ''' </summary>
        Public Sub AddInfoCards(aSpecId As Decimal, aSpecVersion As Decimal, aInfoProfiles As List(Of Decimal)) Implements ISpecificationProcedures.AddInfoCards
            Dim lInfoprofileHeaderKeyList As New List(Of RnD.Common.Interfaces.GenericDTOKeys)
            aInfoProfiles.ForEach(Sub(x) lInfoprofileHeaderKeyList.Add(New RnD.Common.Interfaces.GenericDTOKeys() With {.ID = x, .Version = -1D}))

            BusinessObjectFactory.Belmebex.Specification.AddInfoCards(lInfoprofileHeaderKeyList, aSpecId, aSpecVersion)
        End Sub

        ''' <summary>
        ''' Single-profile form of AddInfoCards that builds a one-element key list with the same -1D
        ''' version.
        ''' </summary>
        Public Sub AddInfoCard(aSpecId As Decimal, aSpecVersion As Decimal, aInfoProfileId As Decimal) Implements ISpecificationProcedures.AddInfoCard
            Dim lInfoprofileHeaderKeyList As New List(Of RnD.Common.Interfaces.GenericDTOKeys)
            lInfoprofileHeaderKeyList.Add(New RnD.Common.Interfaces.GenericDTOKeys() With {.ID = aInfoProfileId, .Version = -1D})

            BusinessObjectFactory.Belmebex.Specification.AddInfoCards(lInfoprofileHeaderKeyList, aSpecId, aSpecVersion)
        End Sub


        ''' <summary>
        ''' Copies the explosion keys into a BillOfMaterialExplosionParametersDTO, explodes it with
        ''' no quantity calculation strategy, and maps the result with Mappers.Map. The explosion
        ''' date is always the current local time, converted to a DateTimeOffset carrying the local
        ''' offset, so callers cannot choose it.
        ''' </summary>
        Public Function GetExplosion(aBomKey As Model.Belmebex.IBillOfMaterialExplosionParameter) As Model.Belmebex.BomExplosionItem Implements ISpecificationProcedures.GetExplosion
            Dim lBomKey As BusinessLayer.Interfaces.Model.BillOfMaterialExplosionParametersDTO = New BusinessLayer.Interfaces.Model.BillOfMaterialExplosionParametersDTO() With
        {
            .SP = aBomKey.SP,
            .SP_Version = aBomKey.SpVersion,
            .Alternative = aBomKey.Alternative,
            .Location = aBomKey.Location,
            .BomUsage = aBomKey.BomUsage,
            .ExplosionDate = CType(Now, DateTimeOffset),
            .BaseQuantity = aBomKey.BaseQuantity,
            .Unit = aBomKey.Unit
        }
            Return Mappers.Map(BusinessObjectFactory.Belmebex.BillOfMaterialExplosion.Explode(lBomKey, Nothing, False))
        End Function


        ''' <summary>
        ''' Builds the same parameters as GetExplosion, also dated now. It explodes with a
        ''' RegulatoryBomExplosionQuantityCalculationStrategy bound to the generic session and the
        ''' fixed string "F.3", so only the calculation strategy differs between the two methods.
        ''' </summary>
        Public Function GetRegulatoryExplosion(aBomKey As Model.Belmebex.IBillOfMaterialExplosionParameter) As Model.Belmebex.BomExplosionItem Implements ISpecificationProcedures.GetRegulatoryExplosion

            Dim lBomKey As BusinessLayer.Interfaces.Model.BillOfMaterialExplosionParametersDTO = New BusinessLayer.Interfaces.Model.BillOfMaterialExplosionParametersDTO() With
        {
            .SP = aBomKey.SP,
            .SP_Version = aBomKey.SpVersion,
            .Alternative = aBomKey.Alternative,
            .Location = aBomKey.Location,
            .BomUsage = aBomKey.BomUsage,
            .ExplosionDate = CType(Now, DateTimeOffset),
            .BaseQuantity = aBomKey.BaseQuantity,
            .Unit = aBomKey.Unit
        }
            Return Mappers.Map(BusinessObjectFactory.Belmebex.BillOfMaterialExplosion.Explode(lBomKey, New RegulatoryBomExplosionQuantityCalculationStrategy(BusinessObjectFactory.GenericFactorySession, "F.3"), False))
        End Function

        ''' <summary>
        ''' Fetches the declaration for the requested component level and format, passing Nothing
        ''' and False for the remaining business-layer arguments. It exposes only ExplosionIsValid,
        ''' ComponentLevel and the merged components. The merged components go through the same
        ''' ComponentProcedures.ComponentMapper that GetComponentLists uses.
        ''' </summary>
        Public Function GetComponentDeclaration(aSpecId As Decimal, aVersion As Decimal, aComponentLevel As Common.Enums.ComponentLevel, aFormat As String) As Model.Belmebex.IComponentDeclaration Implements ISpecificationProcedures.GetComponentDeclaration
            Dim lComponentDeclarationDto As BusinessLayer.Interfaces.Model.ComponentDeclarationDTO = BusinessObjectFactory.Belmebex.ComponentDeclaration.GetComponents(aSpecId, aVersion, aComponentLevel, aFormat, Nothing, False)
            Dim lProductFactory As New ComponentProcedures(BusinessObjectFactory)

            Dim lComponentDeclaration As Model.Belmebex.IComponentDeclaration = New Model.Belmebex.ComponentDeclaration() With {
                .ExplosionIsValid = lComponentDeclarationDto.ExplosionIsValid,
                .ComponentLevel = lComponentDeclarationDto.ComponentLevel,
                .MergedComponents = lProductFactory.ComponentMapper(lComponentDeclarationDto.MergedComponents)
            }

            Return lComponentDeclaration
        End Function

        ''' <summary>
        ''' Runs the nutritional calculation at the given PPSG level with Nothing as the last
        ''' argument and copies the result into the API model. The context fields identify the
        ''' specification, info card, info field and value property. Each NutritionalParameterDTO
        ''' becomes one NutritionalParameter in the same order. A Nothing NutritionalContext throws
        ''' NullReferenceException when its fields are read.
        ''' </summary>
        Public Function GetNutritionalCalculation(aSpecId As Decimal, aVersion As Decimal, aPPSGLevel As Common.Enums.PPSGLevel) As Model.Belmebex.INutritionalCalculationResult Implements ISpecificationProcedures.GetNutritionalCalculation
            Dim lNutritionalCalculationDto As NutritionalCalculationResultDTO = BusinessObjectFactory.Belmebex.NutritionalCalculation.CalculateNutritionalValues(aSpecId, aVersion, aPPSGLevel, Nothing)

            Dim lNutritionalCalculation As Model.Belmebex.INutritionalCalculationResult = New Model.Belmebex.NutritionalCalculationResult() With {
                .ExplosionIsValid = lNutritionalCalculationDto.ExplosionIsValid,
                .SP = lNutritionalCalculationDto.NutritionalContext.SpecID,
                .SpValue = lNutritionalCalculationDto.NutritionalContext.SpecValue,
                .SpVersion = lNutritionalCalculationDto.NutritionalContext.SpecVersion,
                .InfoCard = lNutritionalCalculationDto.NutritionalContext.InfoCard,
                .InfoCardNodeNumber = lNutritionalCalculationDto.NutritionalContext.InfoCardNodeNumber,
                .InfoField = lNutritionalCalculationDto.NutritionalContext.InfoField,
                .InfoFieldNodeNumber = lNutritionalCalculationDto.NutritionalContext.InfoFieldNodeNumber,
                .ValuePropertyName = lNutritionalCalculationDto.NutritionalContext.ValuePropertyName,
                .Parameters = New List(Of Model.Belmebex.INutritionalParameter)
            }

            For Each lCalculationResultparameterDTO As NutritionalParameterDTO In lNutritionalCalculationDto.NutritionalParameters
                Dim lNutritionalParameter As Model.Belmebex.INutritionalParameter = New Model.Belmebex.NutritionalParameter() With {
                    .ParameterDefinition = lCalculationResultparameterDTO.ParameterDefinition,
                    .ShortDescription = lCalculationResultparameterDTO.ShortDescription,
                    .Format = lCalculationResultparameterDTO.Format,
                    .Value = lCalculationResultparameterDTO.Value,
                    .StringValue = lCalculationResultparameterDTO.StringValue,
                    .Unit = lCalculationResultparameterDTO.Unit
                }
                lNutritionalCalculation.Parameters.Add(lNutritionalParameter)
            Next

            Return lNutritionalCalculation
        End Function


        ''' <summary>
        ''' Copies the create object's fields onto the DTO and rebuilds ContextKeys from the five
        ''' flat keys. The flat CONTEXT_KEY values are copied as they are, but only non-empty ones
        ''' become ContextKeyDTO entries, each using its fixed slot number as Sequence. Example:
        ''' ContextKey1 "A", ContextKey2 empty and ContextKey3 "C" give entries with sequences 1 and
        ''' 3, while CONTEXT_KEY2 still receives the empty value. Any ContextKeys list already on
        ''' the target is replaced.
        ''' </summary>
        Private Sub MapCreateObject(aSource As RnD.ICreateSpecificationObject, aTarget As RnD.BusinessLayer.Interfaces.Belmebex.Model.CreateSpecificationDTO)
            aTarget.FrameNumber = aSource.FrameNumber
            aTarget.LifeCycle = aSource.LifeCycle
            aTarget.MaterialDescription = aSource.MaterialDescription
            aTarget.MaterialValue = aSource.MaterialValue
            aTarget.Context = aSource.Context
            aTarget.CONTEXT_KEY1 = aSource.ContextKey1
            aTarget.CONTEXT_KEY2 = aSource.ContextKey2
            aTarget.CONTEXT_KEY3 = aSource.ContextKey3
            aTarget.CONTEXT_KEY4 = aSource.ContextKey4
            aTarget.CONTEXT_KEY5 = aSource.ContextKey5
            aTarget.SpecificationType = aSource.SpecificationType

            aTarget.ContextKeys = New List(Of BusinessLayer.Interfaces.Model.ContextKeyDTO)()
            CreatePpContextKey(1D, aSource.ContextKey1, aSource.Context, aTarget.ContextKeys)
            CreatePpContextKey(2D, aSource.ContextKey2, aSource.Context, aTarget.ContextKeys)
            CreatePpContextKey(3D, aSource.ContextKey3, aSource.Context, aTarget.ContextKeys)
            CreatePpContextKey(4D, aSource.ContextKey4, aSource.Context, aTarget.ContextKeys)
            CreatePpContextKey(5D, aSource.ContextKey5, aSource.Context, aTarget.ContextKeys)
        End Sub

        ''' <summary>
        ''' Nothing and empty values add no entry, and because the slot number is passed in, later
        ''' keys keep their own Sequence rather than closing the gap.
        ''' </summary>
        Private Sub CreatePpContextKey(ByVal keyNumber As Decimal, value As String, context As Decimal, aTarget As List(Of BusinessLayer.Interfaces.Model.ContextKeyDTO))
            If Not String.IsNullOrEmpty(value) Then
                aTarget.Add(New RnD.BusinessLayer.Interfaces.Model.ContextKeyDTO() With {.Sequence = keyNumber, .Context = context, .Value = value})
            End If
        End Sub

        ''' <summary>
        ''' The id and version lookups obtain the full header only here. It asks the session's Cache
        ''' through GetOrAddSpecHeaderDTO and passes the Belmebex factory along with the keys.
        ''' </summary>
        Private Function GetSpecificationInternal(ByVal aSpecificationId As Decimal, ByVal aSpecificationVersion As Decimal) As SpecificationFullDTO
            Return BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddSpecHeaderDTO(aSpecificationId, aSpecificationVersion, BusinessObjectFactory.Belmebex)
        End Function

        ''' <summary>
        ''' Skips Nothing entries. The For Each casts each entry to the concrete
        ''' Model.Belmebex.Component, so other IComponentList component types throw
        ''' InvalidCastException.
        ''' </summary>
        Private Sub UpdateComponentListDto(aComponentList As RnD.Model.Belmebex.IComponentList, aOldComponentListFullDto As BusinessLayer.Interfaces.Model.ComponentListFullDTO, aNewComponentListFullDto As BusinessLayer.Interfaces.Model.ComponentListFullDTO)
            ' For each API component, a DTO is chosen and appended to aNewComponentListFullDto in
            ' the API list's order. Its quantity, order and parent link are then taken from the
            ' API component, and its attributes are reloaded and overwritten from the API
            ' attributes.
            For Each lComponent As RnD.Model.Belmebex.Component In aComponentList.Components

                If lComponent IsNot Nothing Then

                    ' The Identifier lookup in aOldComponentListFullDto picks the source. An
                    ' unknown identifier loads the component by Id and Version through GetFull. A
                    ' known identifier gets a fresh DTO with only ID, Identifier, ObjectVersion
                    ' and an empty allergen list, not the matched entry itself.
                    Dim lNewDtoComponent = aOldComponentListFullDto.Components.FirstOrDefault(Function(x) x.Identifier = lComponent.Identifier)
                    If lNewDtoComponent Is Nothing Then
                        lNewDtoComponent = BusinessObjectFactory.Belmebex.Component.GetFull(Convert.ToDecimal(lComponent.Id, CultureInfo.InvariantCulture), Convert.ToDecimal(lComponent.Version, CultureInfo.InvariantCulture))
                    Else
                        lNewDtoComponent = New BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO
                        lNewDtoComponent.ID = lComponent.Id
                        lNewDtoComponent.Identifier = Convert.ToDecimal(lComponent.Identifier, CultureInfo.InvariantCulture)
                        lNewDtoComponent.ObjectVersion = lComponent.Version
                        lNewDtoComponent.Allergens = New List(Of BusinessLayer.Interfaces.Belmebex.Model.AllergenDTO)()
                    End If

                    ' The DTO is added before its fields are set, and the list holds the
                    ' reference, so the assignments below still appear in
                    ' aNewComponentListFullDto.
                    aNewComponentListFullDto.Components.Add(lNewDtoComponent)
                    lNewDtoComponent.Quantity = lComponent.Quantity
                    lNewDtoComponent.StringQuantity = lComponent.Quantity.ToString()
                    lNewDtoComponent.Sequence = lComponent.OrderNumber
                    lNewDtoComponent.ParentIdentifier = lComponent.ParentComponentId

                    ' Attributes come from the component found by short description with the API
                    ' version, replacing whatever the GetFull result carried. If no version
                    ' matches, FirstOrDefault yields Nothing and reading Attributes throws
                    ' NullReferenceException.
                    lNewDtoComponent.Attributes = BusinessObjectFactory.Belmebex.Component.GetComponentFullDto(lComponent.ShortDescription).FirstOrDefault(Function(x) x.ObjectVersion = lComponent.Version).Attributes

                    ' An API attribute updates a DTO attribute only when both ID and version
                    ' match; it copies Value, and RawValue goes into OriginalValue. Unmatched API
                    ' attributes are ignored, and DTO attributes without an API counterpart keep
                    ' their reloaded values.
                    For Each lApiAttribute As RnD.Model.IAttribute In lComponent.Attributes

                        Dim lAttributeFromDto = lNewDtoComponent.Attributes.Where(Function(lAttributeFromList) lAttributeFromList.ID = lApiAttribute.ID And lAttributeFromList.ObjectVersion = lApiAttribute.AttributeVersion).Select(Of BusinessLayer.Interfaces.Model.AttributeDTO)(Function(lAttributeFromList) lAttributeFromList).FirstOrDefault()

                        If lAttributeFromDto IsNot Nothing Then
                            lAttributeFromDto.Value = lApiAttribute.Value
                            lAttributeFromDto.OriginalValue = lApiAttribute.RawValue
                        End If
                    Next
                End If
            Next
        End Sub

    End Class
End Namespace
