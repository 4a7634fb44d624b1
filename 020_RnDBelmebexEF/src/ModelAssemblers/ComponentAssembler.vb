' Copies component data between the Entity Framework view entities (RndvComp, RndvSpIiComp) and
' the business-layer DTOs, in both directions. A shared expression projects RndvComp into
' ComponentHeaderDTO in a form usable inside LINQ queries, while the Map overloads do the same
' copy in memory, write a header DTO back onto an entity, or duplicate a specification component
' row. The remaining methods apply only the specification-level settings of a ComponentFullDTO to
' a row, merge configuration data between two full DTOs, or build a new specification component
' row from an info field and a component. Apart from the shared expression field, the class keeps
' no state; every method works only on its arguments.
Imports System.Linq.Expressions

Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' The RndvComp-to-DTO Map is an instance method and needs a ComponentAssembler instance, while
    ''' every other member is Shared.
    ''' </summary>
    Public Class ComponentAssembler

#Region "Expressions"

        ''' <summary>
        ''' Kept as an expression tree rather than a compiled delegate, so a query provider can
        ''' translate it as well as run it. The If checks let a missing RndvSs or RndvLc yield
        ''' Nothing instead of failing. Unlike the instance Map, it fills EffectiveFrom,
        ''' EffectiveTill and UNIQUE_ID but not Declared, so headers built the two ways differ in
        ''' those fields.
        ''' </summary>
        Public Shared RndvComp_HeaderDto As Expression(Of Func(Of RndvComp, ComponentHeaderDTO)) =
            Function(aSource) New ComponentHeaderDTO With {.ID = aSource.CP,
                                                           .ObjectVersion = aSource.VERSION,
                                                           .Description = aSource.DESCRIPTION,
                                                           .ShortDescription = aSource.SHORT_DESC,
                                                           .LifeCycle = aSource.LC,
                                                           .LifeCycleVersion = aSource.LC_VERSION,
                                                           .Status = aSource.SS,
                                                           .StatusStyle1 = If(aSource.RndvSs Is Nothing, Nothing, aSource.RndvSs.SS_STYLE1),
                                                           .Active = aSource.ACTIVE,
                                                           .AllowModify = aSource.ALLOW_MODIFY,
                                                           .StatusDescription = If(aSource.RndvSs Is Nothing, Nothing, aSource.RndvSs.DESCRIPTION),
                                                           .LifeCycleDescription = If(aSource.RndvLc Is Nothing, Nothing, aSource.RndvLc.DESCRIPTION),
                                                           .EffectiveFrom = aSource.EFFECTIVE_FROM,
                                                           .EffectiveTill = aSource.EFFECTIVE_TILL,
                                                           .LogHistory = aSource.LOG_HS,
                                                           .SourceComponentID = aSource.SOURCE_CP,
                                                           .SourceComponentVersion = aSource.SOURCE_VERSION,
                                                           .ReconstitutionComponentID = aSource.REC_CP,
                                                           .ReconstitutionComponentVersion = aSource.REC_VERSION,
                                                           .ReconstitutionFactor = aSource.REC_FACTOR,
                                                           .UNIQUE_ID = aSource.UNIQUE_ID}

#End Region

        ''' <summary>
        ''' Parameters are passed ByVal, so when aDestination is Nothing the new DTO created here
        ''' reaches the caller only through the return value; the caller's own variable stays
        ''' Nothing.
        ''' </summary>
        Public Function Map(aSource As RndvComp, aDestination As ComponentHeaderDTO)

            ' A missing source throws before any destination is allocated, so no half-filled DTO
            ' is produced.
            If aSource Is Nothing Then Throw New ArgumentNullException("aSource")

            If aDestination Is Nothing Then
                aDestination = New ComponentHeaderDTO
            End If

            'Map from Rndv_Comp entity

            aDestination.ID = aSource.CP
            aDestination.ObjectVersion = aSource.VERSION
            aDestination.Description = aSource.DESCRIPTION
            aDestination.ShortDescription = aSource.SHORT_DESC
            aDestination.LifeCycle = aSource.LC
            aDestination.LifeCycleVersion = aSource.LC_VERSION
            aDestination.Status = aSource.SS
            aDestination.Active = aSource.ACTIVE
            aDestination.AllowModify = aSource.ALLOW_MODIFY
            ' Status description and style both come from the RndvSs navigation and the lifecycle
            ' description from RndvLc; when a navigation is Nothing, the matching fields stay
            ' Nothing.
            aDestination.StatusDescription = If(aSource.RndvSs Is Nothing, Nothing, aSource.RndvSs.DESCRIPTION)
            aDestination.StatusStyle1 = If(aSource.RndvSs Is Nothing, Nothing, aSource.RndvSs.SS_STYLE1)
            aDestination.LifeCycleDescription = If(aSource.RndvLc Is Nothing, Nothing, aSource.RndvLc.DESCRIPTION)
            aDestination.LogHistory = aSource.LOG_HS

            ' Source and reconstitution references are copied as plain IDs and versions; no
            ' descriptions are looked up for them here.
            aDestination.SourceComponentID = aSource.SOURCE_CP
            aDestination.SourceComponentVersion = aSource.SOURCE_VERSION
            aDestination.ReconstitutionComponentID = aSource.REC_CP
            aDestination.ReconstitutionComponentVersion = aSource.REC_VERSION
            aDestination.ReconstitutionFactor = aSource.REC_FACTOR
            aDestination.Declared = aSource.DECLARED

            Return aDestination

        End Function

        ''' <summary>
        ''' Reverse direction: only scalar columns are written. Descriptions from navigations,
        ''' EFFECTIVE_TILL and UNIQUE_ID are not set, so an existing entity keeps its current values
        ''' for those.
        ''' </summary>
        Public Shared Function Map(aSource As ComponentHeaderDTO, aDestination As RndvComp)

            If aSource Is Nothing Then Throw New ArgumentNullException("aSource")

            ' Passing an existing entity overwrites its columns in place; passing Nothing produces
            ' a fresh entity, reachable only through the return value.
            If aDestination Is Nothing Then
                aDestination = New RndvComp
            End If

            'Map from ComponentHeaderDTO object

            aDestination.CP = aSource.ID
            aDestination.VERSION = aSource.ObjectVersion
            aDestination.SHORT_DESC = aSource.ShortDescription
            aDestination.DESCRIPTION = aSource.Description
            aDestination.LC = aSource.LifeCycle
            aDestination.LC_VERSION = aSource.LifeCycleVersion
            aDestination.SS = aSource.Status
            aDestination.ACTIVE = aSource.Active
            aDestination.ALLOW_MODIFY = aSource.AllowModify
            aDestination.EFFECTIVE_FROM = aSource.EffectiveFrom
            aDestination.LOG_HS = aSource.LogHistory

            aDestination.SOURCE_CP = aSource.SourceComponentID
            aDestination.SOURCE_VERSION = aSource.SourceComponentVersion
            aDestination.REC_CP = aSource.ReconstitutionComponentID
            aDestination.REC_VERSION = aSource.ReconstitutionComponentVersion
            aDestination.REC_FACTOR = aSource.ReconstitutionFactor
            aDestination.DECLARED = aSource.Declared

            Return aDestination

        End Function

        ''' <summary>
        ''' Copies every listed column, including the key parts SP, SP_VERSION, IC, ICNODE, IINODE,
        ''' CP, CP_VERSION and UNIQUE_ID, so the destination ends up describing the same row; the
        ''' RndvSpIi navigation is not copied.
        ''' </summary>
        Public Shared Function Map(aSource As RndvSpIiComp, aDestination As RndvSpIiComp)

            If aSource Is Nothing Then Throw New ArgumentNullException("aSource")

            If aDestination Is Nothing Then
                aDestination = New RndvSpIiComp
            End If

            aDestination.SP = aSource.SP
            aDestination.SP_VERSION = aSource.SP_VERSION
            aDestination.IC = aSource.IC
            aDestination.ICNODE = aSource.ICNODE
            aDestination.IINODE = aSource.IINODE
            aDestination.CP = aSource.CP
            aDestination.CP_VERSION = aSource.CP_VERSION
            aDestination.SHORT_DESC = aSource.SHORT_DESC
            aDestination.DESCRIPTION = aSource.DESCRIPTION
            aDestination.QUANTITY = aSource.QUANTITY
            aDestination.UNIQUE_ID = aSource.UNIQUE_ID
            aDestination.PARENT_IDENTIFIER = If(aSource.PARENT_IDENTIFIER Is Nothing, Nothing, aSource.PARENT_IDENTIFIER)
            aDestination.ORDER_NUMBER = aSource.ORDER_NUMBER
            aDestination.LOG_HS = aSource.LOG_HS
            aDestination.SHOW_PERCENT = aSource.SHOW_PERCENT
            aDestination.CHILD_QTY_RELATIVE = aSource.CHILD_QTY_RELATIVE
            aDestination.GR = aSource.GR
            aDestination.GROUP_NAME = aSource.GROUP_NAME
            aDestination.FN = aSource.FN
            aDestination.FUNCTION_NAME = aSource.FUNCTION_NAME
            aDestination.SHOW_PERCENT_GROUP = aSource.SHOW_PERCENT_GROUP
            aDestination.QTY_RELATIVE_TO_GROUP = aSource.QTY_RELATIVE_TO_GROUP
            aDestination.SHOW_PERCENT_FUNC = aSource.SHOW_PERCENT_FUNC
            aDestination.QTY_RELATIVE_TO_FUNC = aSource.QTY_RELATIVE_TO_FUNC
            aDestination.REC_FACTOR = aSource.REC_FACTOR
            aDestination.SY = aSource.SY
            aDestination.DECLARED = aSource.DECLARED

            Return aDestination

        End Function

        ''' <summary>
        ''' Overwrites only the quantity, ordering, grouping, function, percent-display and
        ''' reconstitution settings. Key columns and descriptions are left alone, so the row keeps
        ''' its identity. Both arguments are required here because no destination is created.
        ''' </summary>
        Public Shared Function MapSpecificationComponentProperties(aSource As ComponentFullDTO, aDestination As RndvSpIiComp)

            If aSource Is Nothing Then Throw New ArgumentNullException("aSource")
            If aDestination Is Nothing Then Throw New ArgumentNullException("aDestination")

            aDestination.QUANTITY = aSource.Quantity
            aDestination.PARENT_IDENTIFIER = aSource.ParentIdentifier
            aDestination.ORDER_NUMBER = aSource.OrderNumber
            aDestination.SHOW_PERCENT = aSource.ShowPercent
            aDestination.CHILD_QTY_RELATIVE = aSource.RelativeChildQuantities
            aDestination.GR = aSource.GroupID
            aDestination.FN = aSource.FunctionID
            aDestination.GROUP_NAME = aSource.GroupName
            aDestination.FUNCTION_NAME = aSource.FunctionName
            aDestination.SHOW_PERCENT_GROUP = aSource.ShowGroupPercent
            aDestination.QTY_RELATIVE_TO_GROUP = aSource.QuantitiesRelativeToGroup
            aDestination.SHOW_PERCENT_FUNC = aSource.ShowFunctionPercent
            aDestination.QTY_RELATIVE_TO_FUNC = aSource.QuantitiesRelativeToFunction
            ' REC_FACTOR is replaced unconditionally, even with Nothing. This differs from
            ' MapConfigurationPropertiesOnly, which keeps an existing factor.
            aDestination.REC_FACTOR = aSource.ReconstitutionFactor
            aDestination.SY = aSource.SynonymID
            aDestination.DECLARED = aSource.Declared

            Return aDestination

        End Function

        ''' <summary>
        ''' Copies configuration data (header, attributes, allergens, synonyms, groups, functions,
        ''' translations, lifecycle and status) from one full DTO onto another. Specification-level
        ''' fields such as Quantity, OrderNumber or GroupID on the destination are left untouched.
        ''' Collection properties are assigned directly rather than having their items copied.
        ''' </summary>
        Public Shared Function MapConfigurationPropertiesOnly(aSource As ComponentFullDTO, aDestination As ComponentFullDTO)

            If aSource Is Nothing Then Throw New ArgumentNullException("aSource")
            If aDestination Is Nothing Then Throw New ArgumentNullException("aDestination")

            'Header Properties
            aDestination.ID = aSource.ID
            aDestination.ObjectVersion = aSource.ObjectVersion
            aDestination.ShortDescription = aSource.ShortDescription
            aDestination.Description = aSource.Description

            aDestination.Attributes = aSource.Attributes
            aDestination.DirectAllergens = aSource.DirectAllergens

            aDestination.Synonyms = aSource.Synonyms
            aDestination.Groups = aSource.Groups
            aDestination.Functions = aSource.Functions

            'Translation collection
            aDestination.LocalizableProperties = aSource.LocalizableProperties
            aDestination.Translations = aSource.Translations

            'Other Configurable info
            aDestination.LifeCycle = aSource.LifeCycle
            aDestination.LifeCycleVersion = aSource.LifeCycleVersion
            aDestination.LifeCycleDescription = aSource.LifeCycleDescription
            aDestination.Status = aSource.Status
            aDestination.Active = aSource.Active
            aDestination.AllowModify = aSource.AllowModify
            aDestination.StatusDescription = aSource.StatusDescription
            aDestination.StatusStyle1 = aSource.StatusStyle1
            aDestination.EffectiveFrom = aSource.EffectiveFrom
            aDestination.EffectiveTill = aSource.EffectiveTill
            aDestination.LogHistory = aSource.LogHistory
            aDestination.SourceComponentID = aSource.SourceComponentID
            aDestination.SourceComponentVersion = aSource.SourceComponentVersion
            aDestination.SourceComponentShortDescription = aSource.SourceComponentShortDescription
            aDestination.ReconstitutionComponentID = aSource.ReconstitutionComponentID
            aDestination.ReconstitutionComponentShortDescription = aSource.ReconstitutionComponentShortDescription
            aDestination.ReconstitutionComponentVersion = aSource.ReconstitutionComponentVersion
            ' The destination's own factor wins when it has one. Example: destination 2.5 and
            ' source 3 leaves 2.5; destination Nothing and source 3 gives 3.
            aDestination.ReconstitutionFactor = If(aDestination.ReconstitutionFactor Is Nothing,
                                                   aSource.ReconstitutionFactor,
                                                   aDestination.ReconstitutionFactor)

            Return aDestination

        End Function

        ''' <summary>
        ''' Builds a new row whose key parts (SP, SP_VERSION, IC, ICNODE, IINODE) come from the info
        ''' field and whose component identity and specification settings come from aComponent.
        ''' There are no null checks, so a missing aInfoField or aComponent fails at its first
        ''' property access. A Nothing aParentEntity simply leaves the navigation unset.
        ''' </summary>
        Public Shared Function CreateSpecificationComponent(aInfoField As RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO,
                                                            aComponent As ComponentFullDTO,
                                                            aParentEntity As SpecificationInfoItemRecord) As RndvSpIiComp
            Dim lRet As New RndvSpIiComp
            lRet.SP = aInfoField.ParentId
            lRet.SP_VERSION = aInfoField.ParentVersion
            lRet.IC = aInfoField.InfoCard
            lRet.ICNODE = aInfoField.InfoCardNodeNumber
            lRet.IINODE = aInfoField.InfoFieldNodeNumber
            lRet.CP = aComponent.ID
            lRet.CP_VERSION = aComponent.ObjectVersion
            lRet.SHORT_DESC = aComponent.ShortDescription
            lRet.DESCRIPTION = aComponent.Description
            lRet.QUANTITY = aComponent.Quantity
            ' The row's UNIQUE_ID is taken from the component's Identifier, not generated here.
            lRet.UNIQUE_ID = aComponent.Identifier
            lRet.PARENT_IDENTIFIER = aComponent.ParentIdentifier
            lRet.ORDER_NUMBER = aComponent.OrderNumber
            lRet.SHOW_PERCENT = aComponent.ShowPercent
            lRet.CHILD_QTY_RELATIVE = aComponent.RelativeChildQuantities
            lRet.GR = aComponent.GroupID
            lRet.GROUP_NAME = aComponent.GroupName
            lRet.FN = aComponent.FunctionID
            lRet.FUNCTION_NAME = aComponent.FunctionName
            lRet.SHOW_PERCENT_GROUP = aComponent.ShowGroupPercent
            lRet.QTY_RELATIVE_TO_GROUP = aComponent.QuantitiesRelativeToGroup
            lRet.SHOW_PERCENT_FUNC = aComponent.ShowFunctionPercent
            lRet.QTY_RELATIVE_TO_FUNC = aComponent.QuantitiesRelativeToFunction
            lRet.REC_FACTOR = aComponent.ReconstitutionFactor
            lRet.SY = aComponent.SynonymID
            lRet.DECLARED = aComponent.Declared
            ' LOG_HS comes from the info field rather than from the component, unlike Map, which
            ' copies the source row's own LOG_HS.
            lRet.LOG_HS = aInfoField.LogHistory

            ' Sets the parent through the navigation property in addition to the key columns
            ' filled above.
            lRet.RndvSpIi = aParentEntity

            Return lRet

        End Function

    End Class

End Namespace
