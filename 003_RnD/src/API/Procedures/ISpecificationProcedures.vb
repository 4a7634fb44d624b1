' Defines the specification API. It covers lookup by id and version, by short description with or
' without a version, or the latest by a value. It also covers creation, new versions, copies and
' status changes. Further calls give access to bills of material, component lists, labels,
' cross-contaminants, info cards, BOM explosions, component declarations and nutritional
' calculations. Many calls take a decimal id and version together, so both are needed to address
' one specification.
Namespace API.Procedures
  Public Interface ISpecificationProcedures
    ''' <summary>
    ''' Both id and version are nullable here. The two string overloads below address a
    ''' specification by short description instead.
    ''' </summary>
    Function GetSpecification(ByVal aSpecificationId As Nullable(Of Decimal), ByVal aSpecificationVersion As Nullable(Of Decimal)) As Model.ISpecification
    Function GetSpecification(ByVal aSpecificationShortDesc As String) As Model.ISpecification
    Function GetSpecification(ByVal aSpecificationShortDesc As String, ByVal aSpecificationVersion As Decimal) As Model.ISpecification
    ''' <summary>
    ''' Takes only a string value and no version, and resolves to a single specification.
    ''' </summary>
    Function GetLatestSpecification(ByVal aSpecificationValue As String) As Model.ISpecification
    ''' <summary>
    ''' aComment defaults to Nothing, so a status change can be made without comment text.
    ''' </summary>
    Sub ChangeStatus(ByVal aSpecification As Model.ISpecification, ByVal aStatusId As Decimal, Optional aComment As String = Nothing)

    ''' <summary>
    ''' aPpContextKeys holds a decimal and a string for each context key. aLifeCycleId may be
    ''' Nothing, and aParameterProfileContext is 0D when omitted.
    ''' </summary>
    Function CreateSpecification(ByVal aSpecificationId As String,
                                 ByVal aSpecificationDescription As String,
                                 ByVal aFrameNumber As String,
                                 ByVal aSpecificationType As Decimal,
                                 ByVal aLifeCycleId As Nullable(Of Decimal),
                                 ByVal aPpContextKeys As List(Of Tuple(Of Decimal, String)),
                                 Optional aParameterProfileContext As Decimal = 0D) As Model.ISpecification

    ''' <summary>
    ''' Takes the id and version of an existing specification and returns the new specification
    ''' object.
    ''' </summary>
    Function CreateNewVersion(ByVal aSpecificationId As Decimal, ByVal aSpecificationVersion As Decimal) As Model.ISpecification
    ''' <summary>
    ''' Addressed by a string value and a version rather than by id, and returns a list of bills of
    ''' material.
    ''' </summary>
    Function GetBillOfMaterial(ByVal aSpecificationValue As String, ByVal aVersion As Decimal) As List(Of Model.Belmebex.IBillOfMaterial)
    Function GetComponentLists(ByVal aSpecificationId As Decimal, ByVal aSpecificationVersion As Decimal) As List(Of Model.Belmebex.IComponentList)

    ''' <summary>
    ''' aCrossContaminants is optional and defaults to Nothing. It takes the same list type that
    ''' GetCrossContaminants returns.
    ''' </summary>
    Function GetComponentLabel(ByVal aComponentListInfoField As Model.IInfoField,
                               ByVal aLabelOptions As Model.Belmebex.IComponentLabelOptions,
                               Optional ByVal aCrossContaminants As List(Of Model.ICrossContaminant) = Nothing) As List(Of Model.Belmebex.IComponentLabel)

    ''' <summary>
    ''' Cross-contaminants come from one of two sources: an info field plus the name of its
    ''' may-contain column, or a list of plant short descriptions.
    ''' </summary>
    Function GetCrossContaminants(ByVal aCrossConatminantDataPPSG As Model.IInfoField, ByVal aMayContainColumnName As String) As List(Of Model.ICrossContaminant)
    Function GetCrossContaminants(ByVal aPlantShortDescriptions As List(Of String)) As List(Of Model.ICrossContaminant)
    ''' <summary>
    ''' Takes the same id, version and list type that GetComponentLists returns, so a loaded list
    ''' can be written back.
    ''' </summary>
    Sub SaveComponentList(ByVal aSpecificationId As Decimal, ByVal aSpecificationVersion As Decimal, ByVal aComponentLists As List(Of Model.Belmebex.IComponentList))
    ''' <summary>
    ''' AddInfoCards takes a list of info profile ids; AddInfoCard takes a single one.
    ''' </summary>
    Sub AddInfoCards(ByVal aSpecId As Decimal, ByVal aSpecVersion As Decimal, ByVal aInfoProfiles As List(Of Decimal))
    Sub AddInfoCard(ByVal aSpecId As Decimal, ByVal aSpecVersion As Decimal, ByVal aInfoProfileId As Decimal)
    ''' <summary>
    ''' The source specification is fixed by id and version. The target is given either as an
    ''' ICreateSpecificationObject or, in the next overload, as a new material value string.
    ''' </summary>
    Function CopySpecification(ByVal aSourceSpecificationId As Decimal, ByVal aSourceSpecificationVersion As Decimal, ByVal aNewSpecificationInfo As ICreateSpecificationObject) As Model.ISpecification
    Function CopySpecification(ByVal aSourceSpecificationId As Decimal, ByVal aSourceSpecificationVersion As Decimal, ByVal aNewMaterialValue As String) As Model.ISpecification
    ''' <summary>
    ''' Returns key/value pairs of decimals for the configured info profiles.
    ''' </summary>
    Function GetConfiguredInfoProfiles(ByVal aSpecificationId As Decimal, ByVal aSpecificationVersion As Decimal) As List(Of KeyValuePair(Of Decimal, Decimal))
    ''' <summary>
    ''' GetExplosion and GetRegulatoryExplosion share the same parameter and return types, so a
    ''' caller can switch between them without other changes.
    ''' </summary>
    Function GetExplosion(ByVal aBomKey As Model.Belmebex.IBillOfMaterialExplosionParameter) As Model.Belmebex.BomExplosionItem
    Function GetRegulatoryExplosion(ByVal aBomKey As Model.Belmebex.IBillOfMaterialExplosionParameter) As Model.Belmebex.BomExplosionItem
    ''' <summary>
    ''' aComponentLevel and aFormat choose the level and format of the declaration; aPPSGLevel plays
    ''' the same role for the nutritional calculation.
    ''' </summary>
    Function GetComponentDeclaration(ByVal aSpecId As Decimal, ByVal aVersion As Decimal, ByVal aComponentLevel As Common.Enums.ComponentLevel, ByVal aFormat As String) As Model.Belmebex.IComponentDeclaration
    Function GetNutritionalCalculation(ByVal aSpecId As Decimal, ByVal aVersion As Decimal, ByVal aPPSGLevel As Common.Enums.PPSGLevel) As Model.Belmebex.INutritionalCalculationResult
  End Interface
End Namespace
