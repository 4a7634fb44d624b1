' Builds component declarations for a specification by running a bill-of-material explosion and
' turning the result into merged or grouped component lists, and optionally into a list of
' cross-contaminant "may contain" parameters. Each declaration entry point first creates a
' ComponentDeclarationConfiguration from SP, version, component level, format and optional
' calculation date. It then copies that configuration's bill-of-material header into explosion
' parameters, runs Explode with a quantity calculation strategy, and reads the strategy's results
' only when HasErrors finds no error in the exploded tree. Other entry points edit a flat
' component list supplied by the caller: they rebuild it as a ComponentListTree, recalculate it to
' 100, explode one component, or reconstitute a selected component into its source component, then
' flatten and format it again. The lazily created Component, SpecificationPPSG and
' ParameterSpecSetAssembler helpers share this instance's Session.
Imports RnD.BusinessLayer.EF.BillOfMaterial
Imports RnD.BusinessLayer.EF.CalculationStrategy
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Customizations
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.InfoCard
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Util
Imports RnD.Belmebex.EF.ComponentList
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Belmebex.EF.Specification.BoMExplosionQuantityCalculation
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity

Namespace Specification

    ''' <summary>
    ''' Serves the component-declaration operations of IComponentDeclaration; every operation is
    ''' stateless apart from the three cached helpers, so one instance can serve repeated calls on
    ''' the same session.
    ''' </summary>
    Public Class ComponentDeclaration
        Inherits BillOfMaterialExplosion
        Implements IComponentDeclaration

        ''' <summary>
        ''' Name of the RndvPref row whose PREF_VALUE holds the AU value that GetGroupComponents
        ''' uses to select the group components.
        ''' </summary>
        Private Const GroupComponentPrefName As String = "compDecGroupAttr"

        ''' <summary>
        ''' Backing fields for the lazy properties below; each stays Nothing until its property is
        ''' first read and is then reused for the life of this instance.
        ''' </summary>
        Private mComponent As RnD.Belmebex.EF.Component.Component
        Private mParameterSpecSetAssembler As ParameterSpecSetAssembler
        Private mSpecificationPPSG As RnD.Belmebex.EF.Specification.SpecificationPPSG

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Component Instance
        ''' </summary>
        Private ReadOnly Property Component As RnD.Belmebex.EF.Component.Component
            Get
                ' Built with the same Session on first use; only GetComponentAndAddIfEmpty reads
                ' it, when reconstitution must add a missing component.
                If mComponent Is Nothing Then mComponent = New RnD.Belmebex.EF.Component.Component(Session)
                Return mComponent
            End Get
        End Property

        Private ReadOnly Property SpecificationPPSG As SpecificationPPSG
            Get
                ' Created on first use and read only by DeclareCrossContaminants, so declarations
                ' without cross-contaminant checks never construct it.
                If mSpecificationPPSG Is Nothing Then mSpecificationPPSG = New SpecificationPPSG(Session)
                Return mSpecificationPPSG
            End Get
        End Property

        Private ReadOnly Property ParameterSpecSetAssembler As ParameterSpecSetAssembler
            Get
                ' Needs no session, unlike the other two helpers; it maps the RndvSpIi row found
                ' in DeclareCrossContaminants into a parameter spec set grid.
                If mParameterSpecSetAssembler Is Nothing Then
                    mParameterSpecSetAssembler = New ParameterSpecSetAssembler()
                End If
                Return mParameterSpecSetAssembler
            End Get
        End Property

#Region "Public"

        ''' <summary>
        ''' Public entry point that forwards to the protected overload with resequencing fixed to
        ''' True, so interface callers always get a resequenced merged component list.
        ''' </summary>
        Public Function GetComponents(ByVal aSP As Decimal,
                                      ByVal aVersion As Decimal,
                                      ByVal aComponentLevel As ComponentLevel,
                                      ByVal aFormat As String,
                                      Optional ByVal aCalculationDate As Nullable(Of DateTimeOffset) = Nothing,
                                      Optional ByVal aCheckForCrossContaminants As Boolean = False) As ComponentDeclarationDTO Implements IComponentDeclaration.GetComponents
            Return GetComponents(aSP, aVersion, aComponentLevel, aFormat, aCalculationDate, aCheckForCrossContaminants, True)
        End Function

        ''' <summary>
        ''' GetComponentDeclarationBillOfMaterialExplosion
        ''' </summary>
        ''' <param name="aSP">SP</param>
        ''' <param name="aVersion">Version</param>
        ''' <param name="aComponentLevel">Enum of component level</param>
        ''' <returns>ComponentDeclarationBillOfMaterialDTO</returns>
        Public Function GetComponentDeclarationBillOfMaterialExplosion(ByVal aSP As Decimal, ByVal aVersion As Decimal, ByVal aComponentLevel As ComponentLevel, ByVal aFormat As String, Optional ByVal aCalculationDate As Nullable(Of DateTimeOffset) = Nothing) As ComponentDeclarationBillOfMaterialDTO Implements IComponentDeclaration.GetComponentDeclarationBillOfMaterialExplosion
            ' ExplosionIsValid starts True and turns False only when the explosion reports errors;
            ' in that case Explosion and GroupComponents are left unset.
            Dim lComponentDeclarationBillOfMaterial = New ComponentDeclarationBillOfMaterialDTO With {.ExplosionIsValid = True}
            ' The configuration resolves the bill-of-material header for SP and version; SP,
            ' version, location, alternative and BOM usage are copied from it. The explosion date
            ' is the date part of the calculation date when one is given, otherwise the current
            ' local time.
            Dim lComponentDeclarationConfiguration = _
                     New ComponentDeclarationConfiguration(Session, aSP, aVersion, aComponentLevel, aFormat, aCalculationDate)

            'Get BillOfMaterialExplosionParametersDTO
            Dim lBillOfMaterialExplosionParameters As New BillOfMaterialExplosionParametersDTO With {
                .SP = lComponentDeclarationConfiguration.BillOfMaterialHeader.SP,
                .SP_Version = lComponentDeclarationConfiguration.BillOfMaterialHeader.SP_Version,
                .Location = lComponentDeclarationConfiguration.BillOfMaterialHeader.Location,
                .Alternative = lComponentDeclarationConfiguration.BillOfMaterialHeader.Alternative,
                .BomUsage = lComponentDeclarationConfiguration.BillOfMaterialHeader.BomUsage,
                .ExplosionDate = CType(If(aCalculationDate.HasValue AndAlso aCalculationDate.HasValue, aCalculationDate.Value.Date, DateTime.Now), DateTimeOffset)}

            'Set main unit and quantity
            SetMainUnitAndQuantity(lBillOfMaterialExplosionParameters, lComponentDeclarationConfiguration.BillOfMaterialHeader)

            ' One strategy instance is passed to Explode and is then used again for
            ' LoadComponents, and LoadComponents takes the exploded tree as input, so the two
            ' calls must stay in this order.
            Dim lComponentGroupQuantityCalculationStrategy As New ComponentGroupQuantityCalculationStrategy(Session, lComponentDeclarationConfiguration)

            ' The third argument is True only when a calculation date was supplied.
            Dim lInputExplosion = Explode(lBillOfMaterialExplosionParameters, lComponentGroupQuantityCalculationStrategy, aCalculationDate.HasValue AndAlso aCalculationDate.HasValue)

            ' Load components
            lComponentGroupQuantityCalculationStrategy.LoadComponents(lInputExplosion, aComponentLevel, aFormat)

            ' Any error anywhere in the exploded tree withholds the whole explosion instead of
            ' returning a partial result.
            If BaseQuantityCalculationStrategy.HasErrors(lInputExplosion) Then
                lComponentDeclarationBillOfMaterial.ExplosionIsValid = False
            Else
                lComponentDeclarationBillOfMaterial.Explosion = lInputExplosion
                ' The group components come from a global preference, not from the SP, so every
                ' valid declaration gets the same list.
                lComponentDeclarationBillOfMaterial.GroupComponents = GetGroupComponents()
            End If

            Return lComponentDeclarationBillOfMaterial
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty list, when the preference row is missing, its value is
        ''' empty or it does not parse as a Decimal. Otherwise it returns every active component
        ''' that has an AU row equal to the parsed value. For example, a PREF_VALUE of "12" selects
        ''' the components that have an RndvCompAu row with AU = 12 and ACTIVE = True. The parse
        ''' uses the current culture.
        ''' </summary>
        Private Function GetGroupComponents() As List(Of ComponentFullDTO)

            Dim lAttributeValue = Session.Context.RndvPref.FirstOrDefault(Function(p) p.PREF_NAME = GroupComponentPrefName)
            If lAttributeValue Is Nothing Then Return Nothing
            Dim lGuidString As String = lAttributeValue.PREF_VALUE
            If String.IsNullOrEmpty(lGuidString) Then
                Return Nothing
            End If
            Dim lGuid As Decimal
            If Not Decimal.TryParse(lGuidString, lGuid) Then
                Return Nothing
            End If

            ' Materialised with ToList so that the method-group mapping on the next line runs in
            ' memory over the loaded rows.
            Dim lComponents = (From lComp As RndvComp In Session.Context.RndvComp
                               Where lComp.RndvCompAu.Any(Function(x) x.AU = lGuid) AndAlso lComp.ACTIVE = NullableBool.True).ToList()
            Return lComponents.Select(AddressOf RnD.BusinessLayer.EF.Common.CustomMapper.RndvComp_HeaderInfoToFullDto).ToList()
        End Function

        ''' <summary>
        ''' Rebuilds the caller's flat list as a tree, rescales it with RecalculateTo100, and
        ''' flattens it again before formatting. Format works on the flat list, so it has to come
        ''' after ToComponentFlatList.
        ''' </summary>
        Public Function RecalculateComponents(ByVal aComponents As List(Of RnD.BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO), ByVal aFormat As String) As List(Of ComponentFullDTO) Implements IComponentDeclaration.RecalculateComponents
            Dim lComponentListTree As New ComponentList.ComponentListTree(Session, True)
            Dim lRootNode = lComponentListTree.FromComponentFlatList(aComponents)

            lComponentListTree.RecalculateTo100(lRootNode)

            ' This call and the one in Reconstitute pass True as the second argument;
            ' ExplodeComponentAndFormatResult passes False.
            Dim lNewComponents = lComponentListTree.ToComponentFlatList(lRootNode, True)

            lComponentListTree.Format(lNewComponents, aFormat)

            Return lNewComponents
        End Function

        ''' <summary>
        ''' Works on an explosion tree the caller already has instead of running a new explosion;
        ''' the merged components come from the group strategy's GetGroupedComponents.
        ''' ComponentLevel and ExplosionRoot are filled even when the tree has errors.
        ''' </summary>
        Public Function GetComponentDeclarationFromBillOfMaterialExplosion(ByVal aBillOfMaterialExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aSP As Decimal, ByVal aVersion As Decimal, ByVal aComponentLevel As ComponentLevel, ByVal aFormat As String,
                                                                           Optional ByVal aCalculationDate As Nullable(Of DateTimeOffset) = Nothing,
                                                                           Optional ByVal aCheckForCrossContaminants As Boolean = False,
                                                                           Optional aInfoCard As InfoCardFullDTO = Nothing) As ComponentDeclarationDTO Implements IComponentDeclaration.GetComponentDeclarationFromBillOfMaterialExplosion

            Dim lComponentDeclarationConfiguration As New ComponentDeclarationConfiguration(Session, aSP, aVersion, aComponentLevel, aFormat, aCalculationDate)
            ' ExplosionRoot copies ID, Version, SpecificationValue, Context and ContextDescription
            ' from the configuration's specification header. The protected GetComponents builds it
            ' the same way.
            Dim lComponentDeclaration As New ComponentDeclarationDTO With {.ExplosionRoot = New RegulatorySpecificationHeaderDTO With {.ID = lComponentDeclarationConfiguration.SpecificationHeader.ID, .Version = lComponentDeclarationConfiguration.SpecificationHeader.Version, .SpecificationValue = lComponentDeclarationConfiguration.SpecificationHeader.SpecificationValue, .Context = lComponentDeclarationConfiguration.SpecificationHeader.Context, .ContextDescription = lComponentDeclarationConfiguration.SpecificationHeader.ContextDescription}}
            lComponentDeclaration.ExplosionIsValid = True
            lComponentDeclaration.ComponentLevel = lComponentDeclarationConfiguration.ComponentLevel
            Dim lComponentGroupQuantityCalculationStrategy As New ComponentGroupQuantityCalculationStrategy(Session, lComponentDeclarationConfiguration)

            ' Errors are checked on the supplied tree; if there are any, neither merged components
            ' nor cross contaminants are produced.
            If BaseQuantityCalculationStrategy.HasErrors(aBillOfMaterialExplosionItem) Then
                lComponentDeclaration.ExplosionIsValid = False
            Else
                'Get BillOfMaterialExplosionParametersDTO
                Dim lBillOfMaterialExplosionParameters As New BillOfMaterialExplosionParametersDTO
                'Set main unit and quantity
                SetMainUnitAndQuantity(lBillOfMaterialExplosionParameters, lComponentDeclarationConfiguration.BillOfMaterialHeader)

                ' Chooses the unit handed to GetGroupedComponents. The header's base quantity and
                ' unit win only when both are present; for example, BaseQuantity 1000 with Unit
                ' "kg" gives "kg", while a missing BaseQuantity or an empty Unit falls back to the
                ' root item's unit.
                Dim lQuantity As New QuantityDTO
                If lBillOfMaterialExplosionParameters.BaseQuantity IsNot Nothing AndAlso Not String.IsNullOrEmpty(lBillOfMaterialExplosionParameters.Unit) Then
                    lQuantity.Value = lBillOfMaterialExplosionParameters.BaseQuantity
                    lQuantity.Unit = lBillOfMaterialExplosionParameters.Unit
                Else
                    lQuantity.Value = aBillOfMaterialExplosionItem.Quantity
                    lQuantity.Unit = aBillOfMaterialExplosionItem.Unit
                End If

                ' Only the unit of lQuantity is passed on; the optional info card is passed
                ' through unchanged.
                lComponentDeclaration.MergedComponents = lComponentGroupQuantityCalculationStrategy.GetGroupedComponents(aBillOfMaterialExplosionItem, lQuantity.Unit, True, aInfoCard)

                ' Cross contaminants are collected only on request, from the same supplied tree.
                If aCheckForCrossContaminants Then
                    lComponentDeclaration.CrossContaminants = GetCrossContaminants(aBillOfMaterialExplosionItem, lComponentDeclarationConfiguration)
                End If
            End If

            Return lComponentDeclaration
        End Function

        ''' <summary>
        ''' This method can be used to explode the quantities of pure materials and merge them into a component declaration
        ''' </summary>
        ''' <param name="aSP">SP</param>
        ''' <param name="aVersion">Version</param>
        ''' <param name="aComponentLevel">Enum of component level</param>
        ''' <param name="aFormat">format</param>
        ''' <returns>ComponentDeclarationDTO</returns>
        Protected Function GetComponents(ByVal aSP As Decimal, ByVal aVersion As Decimal, ByVal aComponentLevel As ComponentLevel, ByVal aFormat As String, Optional ByVal aCalculationDate As Nullable(Of DateTimeOffset) = Nothing, Optional ByVal aCheckForCrossContaminants As Boolean = False, Optional ByVal aResequenceComponentList As Boolean = True) As ComponentDeclarationDTO

            ' Shared body of the public GetComponents. It uses
            ' ComponentQuantityCalculationStrategy rather than the group strategy and returns
            ' merged components instead of the raw explosion.
            Dim lComponentDeclarationConfiguration As New ComponentDeclarationConfiguration(Session, aSP, aVersion, aComponentLevel, aFormat, aCalculationDate)
            Dim lComponentDeclaration = New ComponentDeclarationDTO With {.ExplosionRoot = New RegulatorySpecificationHeaderDTO With {.ID = lComponentDeclarationConfiguration.SpecificationHeader.ID, .Version = lComponentDeclarationConfiguration.SpecificationHeader.Version, .SpecificationValue = lComponentDeclarationConfiguration.SpecificationHeader.SpecificationValue, .Context = lComponentDeclarationConfiguration.SpecificationHeader.Context, .ContextDescription = lComponentDeclarationConfiguration.SpecificationHeader.ContextDescription}}
            lComponentDeclaration.ExplosionIsValid = True
            lComponentDeclaration.ComponentLevel = lComponentDeclarationConfiguration.ComponentLevel

            'Get BillOfMaterialExplosionParametersDTO
            Dim lBillOfMaterialExplosionParameters As New BillOfMaterialExplosionParametersDTO With {
                .SP = lComponentDeclarationConfiguration.BillOfMaterialHeader.SP,
                .SP_Version = lComponentDeclarationConfiguration.BillOfMaterialHeader.SP_Version,
                .Location = lComponentDeclarationConfiguration.BillOfMaterialHeader.Location,
                .Alternative = lComponentDeclarationConfiguration.BillOfMaterialHeader.Alternative,
                .BomUsage = lComponentDeclarationConfiguration.BillOfMaterialHeader.BomUsage,
                .ExplosionDate = CType(If(aCalculationDate.HasValue, aCalculationDate.Value.Date, DateTime.Now), DateTimeOffset)}

            'Set main unit and quantity
            SetMainUnitAndQuantity(lBillOfMaterialExplosionParameters, lComponentDeclarationConfiguration.BillOfMaterialHeader)

            ' The strategy collects quantities during Explode, and GetMergedComponents is read
            ' from the same instance afterwards, so one instance must be used for both calls.
            Dim lComponentQuantityCalculationStrategy As New ComponentQuantityCalculationStrategy(Session, lComponentDeclarationConfiguration)
            Dim lInputExplosion = Explode(lBillOfMaterialExplosionParameters, lComponentQuantityCalculationStrategy, aCalculationDate.HasValue AndAlso aCalculationDate.HasValue)

            If BaseQuantityCalculationStrategy.HasErrors(lInputExplosion) Then
                lComponentDeclaration.ExplosionIsValid = False
            Else
                ' aResequenceComponentList is passed straight through; the public overload always
                ' supplies True.
                lComponentDeclaration.MergedComponents = lComponentQuantityCalculationStrategy.GetMergedComponents(aResequenceComponentList)
                If aCheckForCrossContaminants Then
                    lComponentDeclaration.CrossContaminants = GetCrossContaminants(lInputExplosion, lComponentDeclarationConfiguration)
                End If
            End If

            ' Warnings are checked separately from errors, so IsPartialRollUp can be True whether
            ' or not ExplosionIsValid is True.
            If BaseQuantityCalculationStrategy.HasWarnings(lInputExplosion) Then
                lComponentDeclaration.IsPartialRollUp = True
            End If

            Return lComponentDeclaration
        End Function

#Region "Cross Contaminants"

        ''' <summary>
        ''' Fills one shared list through the recursive walk, then orders entries with MayContain =
        ''' True first and sorts by ShortDescription inside each group. For example, A(False),
        ''' C(True), B(True) comes out as B, C, A.
        ''' </summary>
        Private Function GetCrossContaminants(ByVal aExplosionTree As BillOfMaterialExplosionItemDTO, ByVal aConfiguration As ComponentDeclarationConfiguration) As List(Of CrossContaminantParameterDTO)
            Dim lResult As New List(Of CrossContaminantParameterDTO)
            GetCrossContaminantsReq(aExplosionTree, aConfiguration, lResult)

            Return lResult.OrderByDescending(Function(x) x.MayContain).ThenBy(Function(x) x.ShortDescription).ToList()
        End Function

        ''' <summary>
        ''' Depth-first walk of the explosion tree. At Tmc level only leaves pass
        ''' IsRelevantToRegulatoryRollUp. At Finished level, leaves use that same test, and inner
        ''' nodes count when their ComponentSp differs from the specification header ID. At any
        ''' other level no node counts, but the walk still visits every node.
        ''' </summary>
        Private Sub GetCrossContaminantsReq(ByVal aExplosionItem As BillOfMaterialExplosionItemDTO, ByVal aConfiguration As ComponentDeclarationConfiguration, ByVal aCrossContaminants As List(Of CrossContaminantParameterDTO))
            ' Items must not be Nothing on any visited node, because leaves are detected by Items
            ' being empty.
            Dim lIsLeaf = Not aExplosionItem.Items.Any()

            ' ComponentSpVersion.Value is read only for leaves, and ID.Value only for inner nodes
            ' at Finished level. Those values must be present, because .Value on an empty Nullable
            ' throws.
            Dim lIsRelevantBySpAndLevel = If(aConfiguration.ComponentLevel = ComponentLevel.Tmc,
                                             If(lIsLeaf, aConfiguration.IsRelevantToRegulatoryRollUp(aExplosionItem.ComponentSp, aExplosionItem.ComponentSpVersion.Value), False),
                                             (If(aConfiguration.ComponentLevel = ComponentLevel.Finished,
                                                 If(lIsLeaf, aConfiguration.IsRelevantToRegulatoryRollUp(aExplosionItem.ComponentSp, aExplosionItem.ComponentSpVersion.Value),
                                                    aConfiguration.SpecificationHeader.ID.Value <> aExplosionItem.ComponentSp),
                                                 False)))

            If lIsRelevantBySpAndLevel Then
                ' True when the node carries at least one spec set marked with the
                ' cross-contamination role, even if none of those sets yielded parameters.
                Dim lCheckForMaterialsCrossContaminantsOnly = DeclareCrossContaminants(aExplosionItem.ComponentSp, aExplosionItem.ComponentSpVersion.Value, aConfiguration, aCrossContaminants)
                ' At Finished level, a node that declares its own cross-contamination data stands
                ' in for its subtree, so its children are skipped. At Tmc level only leaves are
                ' relevant, so the walk continues normally.
                If lCheckForMaterialsCrossContaminantsOnly AndAlso aConfiguration.ComponentLevel = ComponentLevel.Finished Then
                    Return
                End If
            End If

            ' All children write into the same aCrossContaminants list, which is how duplicates
            ' across the tree are merged by DeclareCrossContaminants.
            For Each lChildItem In aExplosionItem.Items
                GetCrossContaminantsReq(lChildItem, aConfiguration, aCrossContaminants)
            Next
        End Sub

        ''' <summary>
        ''' Finds the parameter-profile-grid info fields whose ComponentDeclarationRole attribute
        ''' equals CrossContaminationData. The MayContainColumn attribute of each such field names
        ''' the AU column holding the may-contain flag. Every parameter that has that column becomes
        ''' a CrossContaminantParameterDTO, and entries are merged by ParameterDefinition.
        ''' </summary>
        Private Function DeclareCrossContaminants(ByVal aSP As Decimal, ByVal aSpVersion As Decimal, ByVal aConfiguration As ComponentDeclarationConfiguration, ByVal aCrossContaminants As List(Of CrossContaminantParameterDTO)) As Boolean
            Dim lMayContainSpecSets = aConfiguration.GetInfoFieldsWithAttributes(aSP, aSpVersion, DisplayType.ParameterProfileGrid).Where(Function(x) x.Attributes.Any(Function(y) y.Description = ComponentDeclarationAttribute.ComponentDeclarationRole.GetDescription() AndAlso y.Value = ComponentDeclarationRole.CrossContaminationData.GetDescription())).ToList()
            For Each lMayContainSpecSet In lMayContainSpecSets
                ' A spec set without a non-empty MayContainColumn attribute is skipped, but it
                ' still counts toward the returned Any() result.
                Dim lAuName = lMayContainSpecSet.Attributes.FirstOrDefault(Function(x) x.Description = ComponentDeclarationAttribute.MayContainColumn.GetDescription() AndAlso Not String.IsNullOrEmpty(x.Value))
                If lAuName Is Nothing Then
                    Continue For
                End If

                'SpInfoField
                Dim lRndvSpIi = Session.Context.RndvSpIi.FindFast(Session.Context, aSP, aSpVersion, lMayContainSpecSet.InfoCard, lMayContainSpecSet.InfoCardNodeNumber, lMayContainSpecSet.InfoFieldNodeNumber)
                ' The mapped grid is stored on the spec set before GetAll reads it. ParentId and
                ' ParentVersion must have values.
                lMayContainSpecSet.ParameterSpecSetGrid = ParameterSpecSetAssembler.Map(lRndvSpIi)
                Dim lSpInfoFields = SpecificationPPSG.GetAll(lMayContainSpecSet.ParameterSpecSetGrid, lMayContainSpecSet.ParentId.Value, lMayContainSpecSet.ParentVersion.Value, True).Where(Function(x) x.Attributes.Any(Function(y) y.ShortDescription = lAuName.Value)).ToList()
                For Each lSpInfoField In lSpInfoFields
                    ' ParameterDefinition.Value is the merge key, so the same parameter declared
                    ' by several specifications yields one entry.
                    Dim lCrossContaminant = aCrossContaminants.FirstOrDefault(Function(x) x.ParameterDefinition.Value = lSpInfoField.ParameterDefinition.Value)
                    Dim lMayContainChecked = MayContainChecked(lSpInfoField, lAuName.Value)
                    If lCrossContaminant IsNot Nothing Then
                        'Only set if is set. Just in case. Normally it should be set to True always
                        If lMayContainChecked Then
                            lCrossContaminant.MayContain = True
                        End If
                    Else
                        aCrossContaminants.Add(New CrossContaminantParameterDTO With {
                            .ParameterDefinition = lSpInfoField.ParameterDefinition,
                            .ShortDescription = lSpInfoField.ShortDescription,
                            .MayContain = lMayContainChecked})
                    End If
                Next
            Next

            ' Returns whether any role-marked spec sets exist, not whether any parameters were
            ' added.
            Return lMayContainSpecSets.Any()
        End Function

        ''' <summary>
        ''' Compares case-insensitively against "true", so "True" and "TRUE" count, while "yes",
        ''' "1", a missing attribute or an empty value give False.
        ''' </summary>
        Private Function MayContainChecked(ByVal aSpecSet As ParameterPPSGFullDTO, ByVal aMayContainAuName As String) As Boolean
            Dim lAttribute = aSpecSet.Attributes.FirstOrDefault(Function(x) x.ShortDescription = aMayContainAuName)
            If lAttribute Is Nothing OrElse String.IsNullOrEmpty(lAttribute.Value) Then
                Return False
            End If
            Return lAttribute.Value.ToLower() = "true"
        End Function

#End Region

#End Region

#Region "Private"

        ''' <summary>
        ''' Create a new component and add it inside the given node list if does not already exists. A node will be created and will be added to the list
        ''' </summary>
        ''' <param name="aComponentId">Component Id</param>
        ''' <param name="aComponentShortDescription">Component short description</param>
        ''' <param name="aParentIdentifier">Parent component identifier</param>
        ''' <param name="aComponentNodes">List of node that already contains components</param>
        ''' <returns>A tree note for the requested component</returns>
        Private Function GetComponentAndAddIfEmpty(ByVal aComponentId As Decimal, ByVal aComponentShortDescription As String, ByVal aParentIdentifier As Nullable(Of Decimal), ByRef aComponentNodes As List(Of ComponentTreeNode)) As ComponentTreeNode
            ' Matches existing nodes by Data.ID.Value among the given siblings only. A new node
            ' gets the active component version, a fresh identifier from the RndvSpIiComp
            ' sequence, the given parent identifier and a quantity of 0, so Reconstitute can add
            ' to or subtract from it directly. Because the node is added to the list passed in, it
            ' joins the tree only when that list is a node's live Childs list.
            Dim lComponent = aComponentNodes.FirstOrDefault(Function(x) x.Data.ID.Value = aComponentId)
            If lComponent Is Nothing Then
                Dim lComponentInstance = Component.GetActive(aComponentId)
                If lComponentInstance Is Nothing Then
                    ' Raised when the component has no active version; the message is filled with
                    ' the short description, not the ID.
                    Throw New BusinessException(String.Format(GetTranslatedException("NoActiveVersionFromComponent"), aComponentShortDescription))
                End If
                lComponentInstance.Identifier = SequenceGenerator.GetSequence(Of RndvSpIiComp)()
                lComponentInstance.ParentIdentifier = aParentIdentifier
                lComponentInstance.Quantity = 0

                lComponent = New ComponentTreeNode With {.Data = lComponentInstance}
                aComponentNodes.Add(lComponent)
            End If

            Return lComponent
        End Function
#End Region

#Region "Reconstitution"

        ''' <summary>
        ''' Computes the reconstitution without changing anything. The reconstituted quantity is the
        ''' selected quantity times the factor, and the reconstitution component needed is that
        ''' amount minus the selected quantity. For example, quantity 10 and factor 4 give 40
        ''' reconstituted and 30 needed; a missing quantity or factor counts as 0. A Nothing context
        ''' returns Nothing, and a missing selected component, list, source ID or reconstitution ID
        ''' throws.
        ''' </summary>
        Public Function CanReconstitute(ByVal aContext As ComponentListDataContextDTO) As ReconstitutionValidationResultDTO Implements IComponentDeclaration.CanReconstitute

            If aContext Is Nothing Then Return Nothing

            Dim lResult = New ReconstitutionValidationResultDTO()

            If aContext.SelectedComponent Is Nothing Then
                Throw New BusinessException(GetTranslatedException("InvalidComponentToReconstitute"))
            End If
            If aContext.ComponentList Is Nothing Then
                Throw New BusinessException(GetTranslatedException("InvalidComponentListData"))
            End If

            If aContext.SelectedComponent.SourceComponentID Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SourceComponentIsInvalid"))
            End If

            If aContext.SelectedComponent.ReconstitutionComponentID Is Nothing Then
                Throw New BusinessException(GetTranslatedException("ReconstitutionComponentIsInvalid"))
            End If

            Dim lReconstituedQuantity As Decimal = aContext.SelectedComponent.Quantity.GetValueOrDefault() * aContext.SelectedComponent.ReconstitutionFactor.GetValueOrDefault()
            Dim lReconstituedReconstitutionComponentQuantity As Decimal = lReconstituedQuantity - aContext.SelectedComponent.Quantity.GetValueOrDefault()

            lResult.Type = ReconstitutionType.CanReconstitute
            lResult.SourceComponent.ShortDescription = aContext.SelectedComponent.SourceComponentShortDescription
            lResult.SourceComponent.ReconstitutedQuantity = lReconstituedQuantity
            lResult.ReconstitutionComponent.ShortDescription = aContext.SelectedComponent.ReconstitutionComponentShortDescription
            lResult.ReconstitutionComponent.QuantityNeeded = lReconstituedReconstitutionComponentQuantity

            'Check whether the reconstitution component is listed
            Dim lReconstitutionComponent = aContext.ComponentList.FirstOrDefault(Function(x) x.ID.GetValueOrDefault() = aContext.SelectedComponent.ReconstitutionComponentID.GetValueOrDefault())
            ' Looks up the reconstitution component by ID in the whole flat list, not only among
            ' the selected component's siblings. A listed entry with quantity 0 is treated as
            ' absent.
            If lReconstitutionComponent Is Nothing OrElse lReconstitutionComponent.Quantity.GetValueOrDefault() = 0 Then
                'Not listed
                lResult.Type = ReconstitutionType.NoReconstitutionComponentPresent
                Return lResult
            End If

            ' An equal amount counts as enough. With 30 needed, an available 30 stays
            ' CanReconstitute, while 20 gives NotEnoughReconstitutionComponent with
            ' QuantityAvailable 20.
            If lReconstituedReconstitutionComponentQuantity > lReconstitutionComponent.Quantity.GetValueOrDefault() Then
                lResult.Type = ReconstitutionType.NotEnoughReconstitutionComponent
                lResult.ReconstitutionComponent.QuantityAvailable = lReconstitutionComponent.Quantity.GetValueOrDefault()
            End If

            Return lResult
        End Function

        Public Function ExplodeComponent(ByVal aContext As ExplodeComponentDataContextDTO) As ComponentListComponentsDTO Implements IComponentDeclaration.ExplodeComponent
            Return ExplodeComponentAndFormatResult(aContext)
        End Function

        ''' <summary>
        ''' Rebuilds the tree from the caller's flat list, lets ComponentExploder expand the node
        ''' with the selected Identifier, then flattens with False and formats with the context's
        ''' format.
        ''' </summary>
        Private Function ExplodeComponentAndFormatResult(ByVal aContext As ExplodeComponentDataContextDTO) As ComponentListComponentsDTO
            Dim lComponentListTree As New ComponentList.ComponentListTree(Session, True)
            Dim lRoot = lComponentListTree.FromComponentFlatList(aContext.ComponentList)

            Dim lSelectedComponent = aContext.SelectedComponent
            'Explode selected component 
            Dim lExploder As New ComponentList.ComponentExploder(lComponentListTree)
            lExploder.ExplodeComponent(lRoot, lSelectedComponent.Identifier)

            Dim lResult As New ComponentListComponentsDTO()
            lResult.ComponentList = lComponentListTree.ToComponentFlatList(lRoot, False)
            lComponentListTree.Format(lResult.ComponentList, aContext.Format)
            Return lResult
        End Function

        ''' <summary>
        ''' Searches depth-first for the node whose Data.Identifier equals the target and returns
        ''' that node's own Childs list, not a copy, so callers that add to or remove from it change
        ''' the tree. A target with no value matches the root node, which has no Data. A match with
        ''' no children returns an empty list, the search then goes on, and a fresh empty list comes
        ''' back when nothing is found.
        ''' </summary>
        Public Function GetChildrenOf(ByVal aNode As ComponentTreeNode, ByVal aIdentifierToFind As Nullable(Of Decimal)) As List(Of ComponentTreeNode)
            If Not aIdentifierToFind.HasValue And aNode.Data Is Nothing Then Return aNode.Childs

            ' If either side of this comparison is Nothing the result is Nothing, which If treats
            ' as False, so a Nothing target can only match through the previous line.
            If aNode.Data?.Identifier = aIdentifierToFind Then Return aNode.Childs
            For Each lChild In aNode.Childs
                Dim lTmp = GetChildrenOf(lChild, aIdentifierToFind)
                If lTmp.Any Then Return lTmp
            Next
            Return New List(Of ComponentTreeNode)
        End Function

        ''' <summary>
        ''' Moves quantity from the selected component into its source component and consumes
        ''' reconstitution component quantity. All three nodes are handled within the selected
        ''' component's sibling list, which is edited in place. Source and reconstitution nodes are
        ''' created with quantity 0 when missing, and the selected node is removed when its
        ''' remaining quantity is not positive.
        ''' </summary>
        Public Function Reconstitute(ByVal aContext As ReconstitutionContextDTO) As ComponentListComponentsDTO Implements IComponentDeclaration.Reconstitute
            Dim lFormat = aContext.SelectedComponent.Format

            Dim lResult = New ComponentListComponentsDTO()
            Dim lComponentListTree = New ComponentList.ComponentListTree(Session, True)
            Dim lRoot = lComponentListTree.FromComponentFlatList(aContext.ComponentList)

            ' Sibling list of the selected component, taken live from its parent, so the later Add
            ' and Remove calls act on the tree that is flattened at the end.
            Dim lNodeDirectParent = GetChildrenOf(lRoot, aContext.SelectedComponent.ParentIdentifier)

            ' Validation runs before any node is created, so a context missing required data
            ' throws before the tree is changed.
            Dim lReconstitutionValidation = CanReconstitute(aContext)

            ' The selected node is looked up by Identifier within the siblings.
            Dim lSelectedComponentNode = lNodeDirectParent.FirstOrDefault(Function(x) x.Data.Identifier = aContext.SelectedComponent.Identifier)

            'Check if source component Is present. If Not add it
            Dim lSourceComponentNode = GetComponentAndAddIfEmpty(aContext.SelectedComponent.SourceComponentID.Value, aContext.SelectedComponent.SourceComponentShortDescription, aContext.SelectedComponent.ParentIdentifier, lNodeDirectParent)
            'Check if reconstitution is present. If Not add it
            Dim lReconstitutionComponent = GetComponentAndAddIfEmpty(aContext.SelectedComponent.ReconstitutionComponentID.Value, aContext.SelectedComponent.ReconstitutionComponentShortDescription, aContext.SelectedComponent.ParentIdentifier, lNodeDirectParent)

            'Main logic
            Dim lResultValidation = lReconstitutionValidation
            ' CanReconstitute example: selected 10 with factor 4, source 5 and reconstitution 50
            ' give source 45, reconstitution 20 and selected 0, and the selected node is then
            ' removed.
            Select Case lResultValidation.Type
                Case ReconstitutionType.CanReconstitute
                    lSourceComponentNode.Data.Quantity = lSourceComponentNode.Data.Quantity.GetValueOrDefault() + lResultValidation.SourceComponent.ReconstitutedQuantity.GetValueOrDefault()
                    lReconstitutionComponent.Data.Quantity = lReconstitutionComponent.Data.Quantity.GetValueOrDefault() - lResultValidation.ReconstitutionComponent.QuantityNeeded.GetValueOrDefault()
                    lSelectedComponentNode.Data.Quantity = 0
                ' Allowed only with the Add option. The source gains the full reconstituted
                ' quantity without any deduction, so a reconstitution node created just above
                ' keeps its quantity of 0.
                Case ReconstitutionType.NoReconstitutionComponentPresent
                    If aContext.Option <> ReconstitutionOption.Add Then Throw New BusinessException(String.Format(GetTranslatedException("NotPresentToReconstitute"), aContext.SelectedComponent.ReconstitutionComponentShortDescription))
                    lSourceComponentNode.Data.Quantity = lSourceComponentNode.Data.Quantity.GetValueOrDefault() + lResultValidation.SourceComponent.ReconstitutedQuantity.GetValueOrDefault()
                    lSelectedComponentNode.Data.Quantity = 0
                ' Undefined throws; Add gives the full amount and zeroes the reconstitution
                ' component; UseAvailable consumes only what is available. Any other option value
                ' leaves the quantities unchanged.
                Case ReconstitutionType.NotEnoughReconstitutionComponent
                    Select Case aContext.Option
                        Case ReconstitutionOption.Undefined
                            Throw New BusinessException(String.Format(GetTranslatedException("NotEnoughIsPresentToReconstitute"), aContext.SelectedComponent.ReconstitutionComponentShortDescription))
                        Case ReconstitutionOption.Add
                            lSourceComponentNode.Data.Quantity = lSourceComponentNode.Data.Quantity.GetValueOrDefault() + lResultValidation.SourceComponent.ReconstitutedQuantity.GetValueOrDefault()
                            lReconstitutionComponent.Data.Quantity = 0
                            lSelectedComponentNode.Data.Quantity = 0
                        Case ReconstitutionOption.UseAvailable
                            ' UseAvailable keeps the total of the three quantities. With selected
                            ' 10, factor 4 (40 reconstituted, 30 needed), source 0 and
                            ' reconstitution 15, the total is 25 and the source becomes 15 × 40 /
                            ' 30 = 20. The selected component keeps 25 − 20 = 5 and the
                            ' reconstitution component becomes 0.
                            Dim lQuantityLeft = lSourceComponentNode.Data.Quantity.GetValueOrDefault() + lSelectedComponentNode.Data.Quantity.GetValueOrDefault() + lReconstitutionComponent.Data.Quantity.GetValueOrDefault()
                            lSourceComponentNode.Data.Quantity = lSourceComponentNode.Data.Quantity.GetValueOrDefault() + lReconstitutionComponent.Data.Quantity.GetValueOrDefault() * lResultValidation.SourceComponent.ReconstitutedQuantity.GetValueOrDefault() / lResultValidation.ReconstitutionComponent.QuantityNeeded.GetValueOrDefault()
                            lSelectedComponentNode.Data.Quantity = lQuantityLeft - lSourceComponentNode.Data.Quantity.GetValueOrDefault()
                            lReconstitutionComponent.Data.Quantity = 0
                    End Select
            End Select

            lResultValidation = Nothing

            ' Every quantity is formatted with the format carried by the selected component, not
            ' with a format from the context.
            lSourceComponentNode.Data.StringQuantity = ValueFormatter.FormatResult(lSourceComponentNode.Data.Quantity, Nothing, lFormat).StringValue
            lReconstitutionComponent.Data.StringQuantity = ValueFormatter.FormatResult(lReconstitutionComponent.Data.Quantity, Nothing, lFormat).StringValue
            ' A selected component that keeps a positive remainder, as in the UseAvailable case,
            ' stays in the list with its quantity reformatted; otherwise it is dropped from its
            ' parent's children.
            If lSelectedComponentNode.Data.Quantity > 0 Then
                lSelectedComponentNode.Data.StringQuantity = ValueFormatter.FormatResult(lSelectedComponentNode.Data.Quantity, Nothing, lFormat).StringValue

            Else
                lNodeDirectParent.Remove(lSelectedComponentNode)
            End If

            lResult.ComponentList = lComponentListTree.ToComponentFlatList(lRoot, True)
            Return lResult
        End Function

#End Region


#Region "Formulation rolledup components"

        ''' <summary>
        ''' Creates a new FormulationRolledupComponentsCalculationStrategy on each call, with the
        ''' fixed argument "F.3", and returns what BuildForLevel produces for the given material.
        ''' </summary>
        Public Function BuildFormulationRolledupComponentsForLevel(ByVal aMaterial As FormulationMaterialDTO) As List(Of ComponentFullDTO) Implements IComponentDeclaration.BuildFormulationRolledupComponentsForLevel
            Dim lCalculationStrategy = New FormulationRolledupComponentsCalculationStrategy(Session, "F.3")
            Return lCalculationStrategy.BuildForLevel(aMaterial)
        End Function

#End Region

    End Class

End Namespace
