' Holds the field-by-field copy routines for the plate-detail, nutritional, layout, workspace and
' method DTOs, grouped into one region per DTO type and resolved by VB overloading on the argument
' types. The one-argument Copy builds a new instance and moves every listed property onto it. The
' three-argument Copy writes the same properties onto a caller-supplied target. That overload
' first runs the counter through HandleCounter and ShouldBreak, and returns Nothing without
' touching the target when a break is signalled or either argument is Nothing. Properties are
' moved by plain assignment; only NutritionalContext and Sample are passed on to another Copy
' overload, and only in the one-argument forms.
Partial Public Class DeepCopy

#Region "DTO AUTO GENERATED CODE by tool DeepCopyGenerator - ACTUAL CODE WILL BE SAVED BY reusable TOOL GENERATOR"

#Region "Model.MethodCellHeaderDTO"

    ''' <summary>
    ''' Copies every listed MethodCellHeaderDTO property onto an existing target and hands back that
    ''' same target. Callers that pass no counter still get a valid, zero-length array, because
    ''' ParamArray substitutes an empty array when the argument is omitted.
    ''' </summary>
    Public Shared Function Copy(source As Model.MethodCellHeaderDTO, target As Model.MethodCellHeaderDTO, ParamArray counter() As Integer) As Model.MethodCellHeaderDTO
        ' The counter is replaced by whatever HandleCounter returns, so the later ShouldBreak test
        ' sees the normalised array and not the raw caller input. For a call such as Copy(a, b),
        ' HandleCounter receives an array of length 0.
        counter = HandleCounter(counter)

        ' This runs before the null test, so a signalled break returns Nothing even when source
        ' and target are both set. Callers cannot tell a break apart from a null argument by the
        ' return value alone.
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        ' Both arguments must be non-null. On either Nothing the method returns before any
        ' assignment, so the target keeps all of its prior values.
        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        ' Each assignment copies the property value as is. Where a property holds a reference
        ' type, target and source then point at the same object afterwards, so later edits through
        ' one are visible through the other.
        target.SampleId = source.SampleId
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.ParameterNode = source.ParameterNode
        target.Method = source.Method
        target.MethodNode = source.MethodNode
        target.Cell = source.Cell
        target.ColumnGroup = source.ColumnGroup
        target.RadioButtonGroup = source.RadioButtonGroup
        target.CellId = source.CellId
        target.CellNode = source.CellNode
        target.TabIndexNumber = source.TabIndexNumber
        target.Reanalysis = source.Reanalysis
        target.DisplayTitle = source.DisplayTitle
        ' ValueF, ValueS and Value_R are three separate properties copied independently. Nothing
        ' here keeps them consistent with each other.
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.Value_R = source.Value_R
        target.CellType = source.CellType
        target.PositionX = source.PositionX
        target.PositionY = source.PositionY
        target.Align = source.Align
        target.WinSizeX = source.WinSizeX
        target.WinSizeY = source.WinSizeY
        target.IsProtected = source.IsProtected
        target.IsMandatory = source.IsMandatory
        target.IsHidden = source.IsHidden
        target.InputType = source.InputType
        target.SaveType = source.SaveType
        target.Unit = source.Unit
        target.Format = source.Format
        target.Equipment = source.Equipment
        target.EquipmentVersion = source.EquipmentVersion
        target.Component = source.Component
        target.Dilution = source.Dilution
        target.CalculationType = source.CalculationType
        target.CalculationFormula = source.CalculationFormula
        target.MaxX = source.MaxX
        target.MaxY = source.MaxY
        target.MultiSelected = source.MultiSelected
        target.IsOutput = source.IsOutput
        target.IsInput = source.IsInput
        ' ValueList, DocumentHeaders and LayoutDetails go through plain assignment, with no nested
        ' Copy call, like every other member of this overload.
        target.ValueList = source.ValueList
        target.Version = source.Version
        target.Sequence = source.Sequence
        target.SpinInformation = source.SpinInformation
        target.InputIdentifier = source.InputIdentifier
        target.OutputIdentifier = source.OutputIdentifier
        target.SpreadSheet = source.SpreadSheet
        target.LookUpPtr = source.LookUpPtr
        target.SqlValue = source.SqlValue
        target.InputPP = source.InputPP
        target.InputPPVersion = source.InputPPVersion
        target.InputPR = source.InputPR
        target.InputPRVersion = source.InputPRVersion
        target.InputMT = source.InputMT
        target.InputMTVersion = source.InputMTVersion
        target.InputSource = source.InputSource
        target.SavePP = source.SavePP
        target.SavePPVersion = source.SavePPVersion
        target.SavePR = source.SavePR
        target.SavePRVersion = source.SavePRVersion
        target.SaveMT = source.SaveMT
        target.SaveMTVersion = source.SaveMTVersion
        target.SaveID = source.SaveID
        target.CreateNew = source.CreateNew
        target.ValidationFunction = source.ValidationFunction
        target.PostActionFunction = source.PostActionFunction
        target.CommentRequired = source.CommentRequired
        target.Comment = source.Comment
        target.ValidationIsOverruled = source.ValidationIsOverruled
        target.DocumentHeaders = source.DocumentHeaders
        target.LayoutId = source.LayoutId
        target.LayoutDetails = source.LayoutDetails
        ' The returned object is the same instance the caller passed as target. A non-Nothing
        ' result therefore only confirms that the copy ran past both guards.
        Return target
    End Function

#End Region

#Region "Model.WorkspaceFullDTO"

    ''' <summary>
    ''' Creates a fresh WorkspaceFullDTO and fills it from source. A Nothing source yields Nothing,
    ''' not an empty object, so callers must check the result before use.
    ''' </summary>
    Public Shared Function Copy(source As Model.WorkspaceFullDTO) As Model.WorkspaceFullDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        ' Relies on a public parameterless constructor. Any property of the DTO that is not
        ' assigned below keeps whatever default that constructor leaves.
        Dim result As New Model.WorkspaceFullDTO()

        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ShortDescription = source.ShortDescription
        result.Description = source.Description
        result.StatusStyle1 = source.StatusStyle1
        result.CreatedByUsername = source.CreatedByUsername
        result.CreatedBy = source.CreatedBy
        result.ContentNumber = source.ContentNumber
        result.ID = source.ID
        result.ObjectVersion = source.ObjectVersion
        result.LogHistory = source.LogHistory
        result.LifeCycle = source.LifeCycle
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.StatusDescription = source.StatusDescription
        result.LifecycleVersion = source.LifecycleVersion
        result.Status = source.Status
        ' Attributes, AccessRights and Objects are assigned directly rather than passed to a Copy
        ' overload, so the new workspace refers to the source's values for these members.
        result.Attributes = source.Attributes
        result.AccessRights = source.AccessRights
        result.Objects = source.Objects
        Return result
    End Function

    ''' <summary>
    ''' In-place variant for workspaces. The guards and the assignment list mirror the one-argument
    ''' overload, but the properties are written onto the caller's target.
    ''' </summary>
    Public Shared Function Copy(source As Model.WorkspaceFullDTO, target As Model.WorkspaceFullDTO, ParamArray counter() As Integer) As Model.WorkspaceFullDTO
        counter = HandleCounter(counter)

        ' When ShouldBreak is true, the method returns Nothing before any property is written,
        ' leaving the target exactly as it was.
        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.StatusStyle1 = source.StatusStyle1
        target.CreatedByUsername = source.CreatedByUsername
        target.CreatedBy = source.CreatedBy
        target.ContentNumber = source.ContentNumber
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.StatusDescription = source.StatusDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.Status = source.Status
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights
        target.Objects = source.Objects
        ' Returns the caller's own target instance, now holding the source's values.
        Return target
    End Function

#End Region

#Region "Model.PropertyMetadataDTO"

    ''' <summary>
    ''' Builds a new PropertyMetadataDTO from the nine listed properties: sequence, name, type, the
    ''' two column id and two column type fields, display type and mandatory flag.
    ''' </summary>
    Public Shared Function Copy(source As Model.PropertyMetadataDTO) As Model.PropertyMetadataDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.PropertyMetadataDTO()

        result.Sequence = source.Sequence
        result.Name = source.Name
        result.Type = source.Type
        result.ColumnId = source.ColumnId
        ' ColumnIdSelector and ColumnTypeSelector are copied alongside ColumnId and ColumnType.
        ' Nothing here derives one value from its partner.
        result.ColumnIdSelector = source.ColumnIdSelector
        result.ColumnType = source.ColumnType
        result.ColumnTypeSelector = source.ColumnTypeSelector
        result.DisplayType = source.DisplayType
        result.Mandatory = source.Mandatory
        Return result
    End Function

    ''' <summary>
    ''' In-place copy of the same nine PropertyMetadataDTO properties. A Nothing source or target
    ''' returns Nothing without any writes.
    ''' </summary>
    Public Shared Function Copy(source As Model.PropertyMetadataDTO, target As Model.PropertyMetadataDTO, ParamArray counter() As Integer) As Model.PropertyMetadataDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.Sequence = source.Sequence
        target.Name = source.Name
        target.Type = source.Type
        target.ColumnId = source.ColumnId
        target.ColumnIdSelector = source.ColumnIdSelector
        target.ColumnType = source.ColumnType
        target.ColumnTypeSelector = source.ColumnTypeSelector
        target.DisplayType = source.DisplayType
        target.Mandatory = source.Mandatory
        Return target
    End Function

#End Region

#Region "Model.InfoFieldMetadataDTO"

    ''' <summary>
    ''' Produces a new InfoFieldMetadataDTO carrying the same nine properties as the
    ''' PropertyMetadataDTO copy, plus HasPostAction and HasValidation, for eleven assignments in
    ''' total.
    ''' </summary>
    Public Shared Function Copy(source As Model.InfoFieldMetadataDTO) As Model.InfoFieldMetadataDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.InfoFieldMetadataDTO()

        result.Sequence = source.Sequence
        result.Name = source.Name
        result.Type = source.Type
        result.ColumnId = source.ColumnId
        result.ColumnIdSelector = source.ColumnIdSelector
        result.ColumnType = source.ColumnType
        result.ColumnTypeSelector = source.ColumnTypeSelector
        result.DisplayType = source.DisplayType
        result.Mandatory = source.Mandatory
        ' The two flags are copied as stored values. They are not recomputed from any other field.
        result.HasPostAction = source.HasPostAction
        result.HasValidation = source.HasValidation
        Return result
    End Function

    ''' <summary>
    ''' In-place copy of the eleven InfoFieldMetadataDTO properties. The counter and null guards
    ''' behave exactly as in the other three-argument overloads.
    ''' </summary>
    Public Shared Function Copy(source As Model.InfoFieldMetadataDTO, target As Model.InfoFieldMetadataDTO, ParamArray counter() As Integer) As Model.InfoFieldMetadataDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.Sequence = source.Sequence
        target.Name = source.Name
        target.Type = source.Type
        target.ColumnId = source.ColumnId
        target.ColumnIdSelector = source.ColumnIdSelector
        target.ColumnType = source.ColumnType
        target.ColumnTypeSelector = source.ColumnTypeSelector
        target.DisplayType = source.DisplayType
        target.Mandatory = source.Mandatory
        target.HasPostAction = source.HasPostAction
        target.HasValidation = source.HasValidation
        Return target
    End Function

#End Region

#Region "Model.LayoutConfigurationDTO"

    ''' <summary>
    ''' Creates a new LayoutConfigurationDTO from source. The Has* flags are copied independently of
    ''' each other.
    ''' </summary>
    Public Shared Function Copy(source As Model.LayoutConfigurationDTO) As Model.LayoutConfigurationDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.LayoutConfigurationDTO()

        result.LayoutType = source.LayoutType
        ' SupportedColumnOptions, AttributeTypes, DynamicAttributeTypes and StandardProperties are
        ' assigned as is, without any nested Copy call.
        result.SupportedColumnOptions = source.SupportedColumnOptions
        result.Editable = source.Editable
        result.HasDefaultSort = source.HasDefaultSort
        result.AttributeTypes = source.AttributeTypes
        result.DynamicAttributeTypes = source.DynamicAttributeTypes
        result.HasSamples = source.HasSamples
        result.HasMethods = source.HasMethods
        result.HasMethodCells = source.HasMethodCells
        result.HasInfoFields = source.HasInfoFields
        result.HasButtons = source.HasButtons
        result.HasLocations = source.HasLocations
        result.HasPlants = source.HasPlants
        result.HasSpecSets = source.HasSpecSets
        result.StandardProperties = source.StandardProperties
        Return result
    End Function

    ''' <summary>
    ''' Writes the fifteen LayoutConfigurationDTO properties onto target. The target is left
    ''' untouched if a break is signalled or either argument is Nothing.
    ''' </summary>
    Public Shared Function Copy(source As Model.LayoutConfigurationDTO, target As Model.LayoutConfigurationDTO, ParamArray counter() As Integer) As Model.LayoutConfigurationDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.LayoutType = source.LayoutType
        target.SupportedColumnOptions = source.SupportedColumnOptions
        target.Editable = source.Editable
        target.HasDefaultSort = source.HasDefaultSort
        target.AttributeTypes = source.AttributeTypes
        target.DynamicAttributeTypes = source.DynamicAttributeTypes
        target.HasSamples = source.HasSamples
        target.HasMethods = source.HasMethods
        target.HasMethodCells = source.HasMethodCells
        target.HasInfoFields = source.HasInfoFields
        target.HasButtons = source.HasButtons
        target.HasLocations = source.HasLocations
        target.HasPlants = source.HasPlants
        target.HasSpecSets = source.HasSpecSets
        target.StandardProperties = source.StandardProperties
        Return target
    End Function

#End Region

#Region "Model.WellTypeDTO"

    ''' <summary>
    ''' Builds a new WellTypeDTO from five properties: ID, Description, Style, AssignmentObjectType
    ''' and LogHistory.
    ''' </summary>
    Public Shared Function Copy(source As Model.WellTypeDTO) As Model.WellTypeDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.WellTypeDTO()

        result.ID = source.ID
        result.Description = source.Description
        result.Style = source.Style
        result.AssignmentObjectType = source.AssignmentObjectType
        result.LogHistory = source.LogHistory
        Return result
    End Function

    ''' <summary>
    ''' In-place WellTypeDTO copy. It returns the target on success, and Nothing on a break or when
    ''' either argument is Nothing.
    ''' </summary>
    Public Shared Function Copy(source As Model.WellTypeDTO, target As Model.WellTypeDTO, ParamArray counter() As Integer) As Model.WellTypeDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.ID = source.ID
        target.Description = source.Description
        target.Style = source.Style
        target.AssignmentObjectType = source.AssignmentObjectType
        target.LogHistory = source.LogHistory
        Return target
    End Function

#End Region

#Region "Model.PlateDetailsDataDTO"

    ''' <summary>
    ''' Builds a new PlateDetailsDataDTO carrying Rows and Total.
    ''' </summary>
    Public Shared Function Copy(source As Model.PlateDetailsDataDTO) As Model.PlateDetailsDataDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.PlateDetailsDataDTO()

        result.Rows = source.Rows
        ' Total is copied as its own value and is not recounted from Rows. If source held three
        ' rows with Total 10, the copy also reports 10.
        result.Total = source.Total
        Return result
    End Function

    ''' <summary>
    ''' In-place copy of Rows and Total. As in the one-argument form, the two values are carried
    ''' over separately and are not reconciled with each other.
    ''' </summary>
    Public Shared Function Copy(source As Model.PlateDetailsDataDTO, target As Model.PlateDetailsDataDTO, ParamArray counter() As Integer) As Model.PlateDetailsDataDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.Rows = source.Rows
        target.Total = source.Total
        Return target
    End Function

#End Region

#Region "Model.PlateDetailsRowDTO"

    ''' <summary>
    ''' Creates a new PlateDetailsRowDTO with the row header, the sequence number and the Cells
    ''' value of source.
    ''' </summary>
    Public Shared Function Copy(source As Model.PlateDetailsRowDTO) As Model.PlateDetailsRowDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.PlateDetailsRowDTO()

        result.RowHeaderPlate = source.RowHeaderPlate
        result.RowSeqNumber = source.RowSeqNumber
        ' Cells is assigned directly, so the row copy refers to the same Cells value as the source
        ' row.
        result.Cells = source.Cells
        Return result
    End Function

    ''' <summary>
    ''' In-place copy of one plate-details row. It shares the same guard order as the other
    ''' three-argument overloads: counter check first, then the null check.
    ''' </summary>
    Public Shared Function Copy(source As Model.PlateDetailsRowDTO, target As Model.PlateDetailsRowDTO, ParamArray counter() As Integer) As Model.PlateDetailsRowDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.RowHeaderPlate = source.RowHeaderPlate
        target.RowSeqNumber = source.RowSeqNumber
        target.Cells = source.Cells
        Return target
    End Function

#End Region

#Region "Model.PlateWellDto"

    ''' <summary>
    ''' Builds a new PlateWellDto from source. ColumnNo and RowNo are copied unchanged, so the new
    ''' well reports the same grid position as the original.
    ''' </summary>
    Public Shared Function Copy(source As Model.PlateWellDto) As Model.PlateWellDto
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.PlateWellDto()

        result.Status = source.Status
        result.AssignedObjects = source.AssignedObjects
        result.ColumnNo = source.ColumnNo
        result.RowNo = source.RowNo
        result.FixedPosition = source.FixedPosition
        result.WellLayoutFields = source.WellLayoutFields
        result.Style = source.Style
        result.Icon = source.Icon
        result.ExtProps = source.ExtProps
        ' WellType is assigned directly rather than passed to the WellTypeDTO Copy overload in
        ' this file.
        result.WellType = source.WellType
        Return result
    End Function

    ''' <summary>
    ''' In-place copy of the ten PlateWellDto properties onto target. Nothing is written when the
    ''' call returns Nothing.
    ''' </summary>
    Public Shared Function Copy(source As Model.PlateWellDto, target As Model.PlateWellDto, ParamArray counter() As Integer) As Model.PlateWellDto
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.Status = source.Status
        target.AssignedObjects = source.AssignedObjects
        target.ColumnNo = source.ColumnNo
        target.RowNo = source.RowNo
        target.FixedPosition = source.FixedPosition
        target.WellLayoutFields = source.WellLayoutFields
        target.Style = source.Style
        target.Icon = source.Icon
        target.ExtProps = source.ExtProps
        target.WellType = source.WellType
        Return target
    End Function

#End Region

#Region "Model.NutritionalCalculationResultDTO"

    ''' <summary>
    ''' Builds a new NutritionalCalculationResultDTO. NutritionalContext is the only member routed
    ''' through another Copy call; every other property is assigned directly.
    ''' </summary>
    Public Shared Function Copy(source As Model.NutritionalCalculationResultDTO) As Model.NutritionalCalculationResultDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.NutritionalCalculationResultDTO()

        ' Overload resolution on the type of NutritionalContext selects the matching one-argument
        ' Copy. If source.NutritionalContext is Nothing, the result's NutritionalContext is
        ' Nothing. Otherwise it is a new object, built by that overload from the eight context
        ' properties.
        result.NutritionalContext = Copy(source.NutritionalContext)
        result.ExplosionRoot = source.ExplosionRoot
        result.ExplosionIsValid = source.ExplosionIsValid
        result.IsPartialRollUp = source.IsPartialRollUp
        ' NutritionalParameters is assigned directly, without applying the NutritionalParameterDTO
        ' Copy overload to its contents.
        result.NutritionalParameters = source.NutritionalParameters
        result.PPSGLevel = source.PPSGLevel
        Return result
    End Function

    ''' <summary>
    ''' In-place copy of the six result properties onto target. It is guarded by the counter check
    ''' and then the null check.
    ''' </summary>
    Public Shared Function Copy(source As Model.NutritionalCalculationResultDTO, target As Model.NutritionalCalculationResultDTO, ParamArray counter() As Integer) As Model.NutritionalCalculationResultDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        ' Unlike the one-argument overload, this line makes no Copy call, so the target receives
        ' the source's NutritionalContext value as is.
        target.NutritionalContext = source.NutritionalContext
        target.ExplosionRoot = source.ExplosionRoot
        target.ExplosionIsValid = source.ExplosionIsValid
        target.IsPartialRollUp = source.IsPartialRollUp
        target.NutritionalParameters = source.NutritionalParameters
        target.PPSGLevel = source.PPSGLevel
        Return target
    End Function

#End Region

#Region "Model.NutritionalParameterDTO"

    ''' <summary>
    ''' Creates a new NutritionalParameterDTO. Value and StringValue are copied separately; neither
    ''' is derived from the other or from Format.
    ''' </summary>
    Public Shared Function Copy(source As Model.NutritionalParameterDTO) As Model.NutritionalParameterDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.NutritionalParameterDTO()

        result.ParameterDefinition = source.ParameterDefinition
        result.ShortDescription = source.ShortDescription
        result.Format = source.Format
        result.Value = source.Value
        result.StringValue = source.StringValue
        result.Unit = source.Unit
        Return result
    End Function

    ''' <summary>
    ''' In-place copy of the six NutritionalParameterDTO properties. It returns Nothing and writes
    ''' nothing on a break or when either argument is Nothing.
    ''' </summary>
    Public Shared Function Copy(source As Model.NutritionalParameterDTO, target As Model.NutritionalParameterDTO, ParamArray counter() As Integer) As Model.NutritionalParameterDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.ParameterDefinition = source.ParameterDefinition
        target.ShortDescription = source.ShortDescription
        target.Format = source.Format
        target.Value = source.Value
        target.StringValue = source.StringValue
        target.Unit = source.Unit
        Return target
    End Function

#End Region

#Region "Model.NutritionalContextDTO"

    ''' <summary>
    ''' Builds a new NutritionalContextDTO from eight properties, and is also the path used for the
    ''' nested context copy inside the calculation-result copy.
    ''' </summary>
    Public Shared Function Copy(source As Model.NutritionalContextDTO) As Model.NutritionalContextDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.NutritionalContextDTO()

        result.SpecID = source.SpecID
        result.SpecValue = source.SpecValue
        result.SpecVersion = source.SpecVersion
        result.InfoCard = source.InfoCard
        ' Each node number is copied next to its InfoCard or InfoField value. The pairs are
        ' carried over unchanged and are not checked against each other.
        result.InfoCardNodeNumber = source.InfoCardNodeNumber
        result.InfoField = source.InfoField
        result.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        result.ValuePropertyName = source.ValuePropertyName
        Return result
    End Function

    ''' <summary>
    ''' In-place copy of the eight context properties onto target, using the same guard sequence as
    ''' the other three-argument overloads.
    ''' </summary>
    Public Shared Function Copy(source As Model.NutritionalContextDTO, target As Model.NutritionalContextDTO, ParamArray counter() As Integer) As Model.NutritionalContextDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.SpecID = source.SpecID
        target.SpecValue = source.SpecValue
        target.SpecVersion = source.SpecVersion
        target.InfoCard = source.InfoCard
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoField = source.InfoField
        target.InfoFieldNodeNumber = source.InfoFieldNodeNumber
        target.ValuePropertyName = source.ValuePropertyName
        Return target
    End Function

#End Region

#Region "Model.NutritionalCalculationParametersDTO"

    ''' <summary>
    ''' Builds a new NutritionalCalculationParametersDTO with SpecId, SpecVersion, CalculationDate
    ''' and PPSGLevel.
    ''' </summary>
    Public Shared Function Copy(source As Model.NutritionalCalculationParametersDTO) As Model.NutritionalCalculationParametersDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.NutritionalCalculationParametersDTO()

        result.SpecId = source.SpecId
        result.SpecVersion = source.SpecVersion
        ' CalculationDate is copied as stored. The copy does not stamp a new date.
        result.CalculationDate = source.CalculationDate
        result.PPSGLevel = source.PPSGLevel
        Return result
    End Function

    ''' <summary>
    ''' In-place variant for the calculation parameters. It returns the caller's target once all
    ''' four properties are written.
    ''' </summary>
    Public Shared Function Copy(source As Model.NutritionalCalculationParametersDTO, target As Model.NutritionalCalculationParametersDTO, ParamArray counter() As Integer) As Model.NutritionalCalculationParametersDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.SpecId = source.SpecId
        target.SpecVersion = source.SpecVersion
        target.CalculationDate = source.CalculationDate
        target.PPSGLevel = source.PPSGLevel
        Return target
    End Function

#End Region

#Region "Model.PivotTableDTO"

    ''' <summary>
    ''' Creates a new PivotTableDTO. NrSamples is copied as its own value and is not recomputed from
    ''' Samples, so any mismatch between the two in source carries over unchanged.
    ''' </summary>
    Public Shared Function Copy(source As Model.PivotTableDTO) As Model.PivotTableDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.PivotTableDTO()

        result.Request = source.Request
        result.Samples = source.Samples
        result.NrSamples = source.NrSamples
        ' The two association members are assigned directly, so the copy refers to the same
        ' association values as the source.
        result.SampleParameterAssociation = source.SampleParameterAssociation
        result.SampleParameterGroupAssociation = source.SampleParameterGroupAssociation
        Return result
    End Function

    ''' <summary>
    ''' In-place copy of the five PivotTableDTO properties. The counter check comes first, then the
    ''' null check, and either exit leaves target unchanged.
    ''' </summary>
    Public Shared Function Copy(source As Model.PivotTableDTO, target As Model.PivotTableDTO, ParamArray counter() As Integer) As Model.PivotTableDTO
        counter = HandleCounter(counter)

        If (ShouldBreak(counter)) Then
            Return Nothing
        End If

        If (source Is Nothing OrElse target Is Nothing) Then
            Return Nothing
        End If


        target.Request = source.Request
        target.Samples = source.Samples
        target.NrSamples = source.NrSamples
        target.SampleParameterAssociation = source.SampleParameterAssociation
        target.SampleParameterGroupAssociation = source.SampleParameterGroupAssociation
        Return target
    End Function

#End Region

#Region "Model.MethodHeaderDTO"

    ''' <summary>
    ''' Builds a new MethodHeaderDTO from source. Sample is the only member passed to another Copy
    ''' call; all others, including dates, usernames and lifecycle values, are assigned directly.
    ''' </summary>
    Public Shared Function Copy(source As Model.MethodHeaderDTO) As Model.MethodHeaderDTO
        If (source Is Nothing) Then
            Return Nothing
        End If

        Dim result As New Model.MethodHeaderDTO()

        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.SampleId = source.SampleId
        ' The Copy overload used is chosen by the type of Sample. When source.Sample is Nothing,
        ' the Sample on the new header depends on how that overload treats Nothing.
        result.Sample = Copy(source.Sample)
        result.ParameterGroup = source.ParameterGroup
        result.ParameterGroupNode = source.ParameterGroupNode
        result.Parameter = source.Parameter
        result.ParameterNode = source.ParameterNode
        result.MethodNode = source.MethodNode
        result.ID = source.ID
        result.ShortDescription = source.ShortDescription
        result.Reanalysis = source.Reanalysis
        result.ReanalysisAllowed = source.ReanalysisAllowed
        result.Description = source.Description
        ' ExecutionStartDate and ExecutionEndDate are copied independently. Their order is not
        ' checked here.
        result.ExecutionStartDate = source.ExecutionStartDate
        result.ExecutionEndDate = source.ExecutionEndDate
        result.StatusStyle1 = source.StatusStyle1
        result.Unit = source.Unit
        result.Format = source.Format
        result.ValueF = source.ValueF
        result.ValueS = source.ValueS
        result.Version = source.Version
        result.IsResultEditable = source.IsResultEditable
        result.Equipment = source.Equipment
        result.EquipmentVersion = source.EquipmentVersion
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.ConfirmComplete = source.ConfirmComplete
        result.AutoCreateMethodCells = source.AutoCreateMethodCells
        result.ManuallyEntered = source.ManuallyEntered
        result.IsMethodCellsGenerated = source.IsMethodCellsGenerated
        result.Completed = source.Completed
        result.SampleShortDescription = source.SampleShortDescription
        result.Comment = source.Comment
        result.ManuallyAdded = source.ManuallyAdded
        result.AllowAdd = source.AllowAdd
        result.Calibration = source.Calibration
        result.AutoRecalculate = source.AutoRecalculate
        result.LogHistory = source.LogHistory
        result.AssignDate = source.AssignDate
        result.AssignedBy = source.AssignedBy
        result.AssignedByUsername = source.AssignedByUsername
        result.Executor = source.Executor
        result.PlannedExecutor = source.PlannedExecutor
        result.ExecutorUsername = source.ExecutorUsername
        result.PlannedExecutorUsername = source.PlannedExecutorUsername
        result.TransactionId = source.TransactionId
        result.MtEffectiveDateTime = source.MtEffectiveDateTime
        result.LastComment = source.LastComment
        result.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        result.ObjectType = source.ObjectType
        result.AllowModify = source.AllowModify
        result.StatusDescription = source.StatusDescription
        result.Active = source.Active
        result.Status = source.Status
        ' Returns the newly built header. Any property of MethodHeaderDTO not listed above keeps
        ' its constructor default.
        Return result
    End Function

#End Region

#End Region

End Class
