' Builds field-by-field copies of data transfer objects from the Model namespace, with two
' overloads of Copy per type. The single-argument form returns a new object filled from the
' source. The two-argument form writes the source's values into a caller-supplied target and
' returns that same target. In the two-argument form, the counter array always goes through
' HandleCounter and ShouldBreak before either argument is checked or any property is written. Most
' members are assigned by reference, so collection-typed members end up shared. Only a few nested
' members go back through a single-argument Copy.
Partial Public Class DeepCopy

    ''' <summary>
    ''' Returns a new MethodDefinitionMethodCellDTO built with an object initializer. Every listed
    ''' property is read once from source. Three of them, SpinInformation, InputIdentifier and
    ''' OutputIdentifier, are passed through Copy; all the others are assigned as they stand.
    ''' </summary>
    Public Shared Function Copy(source As Model.MethodDefinitionMethodCellDTO) As Model.MethodDefinitionMethodCellDTO
        ' A null source gives Nothing and no object is created, so a caller can hand over an
        ' optional cell without testing it first.
        If source Is Nothing Then Return Nothing
        ' The initializer sets properties in the order listed, after the parameterless constructor
        ' has run. Any property left out of this list keeps whatever default that constructor
        ' gives it.
        Return New Model.MethodDefinitionMethodCellDTO With {
             .EquipmentTypes = source.EquipmentTypes,
             .Method = source.Method,
             .Cell = source.Cell,
             .ColumnGroup = source.ColumnGroup,
             .RadioButtonGroup = source.RadioButtonGroup,
             .CellId = source.CellId,
             .CellNode = source.CellNode,
             .DisplayTitle = source.DisplayTitle,
             .ValueF = source.ValueF,
             .ValueS = source.ValueS,
             .CellType = source.CellType,
             .PositionX = source.PositionX,
             .PositionY = source.PositionY,
             .Align = source.Align,
             .WinSizeX = source.WinSizeX,
             .WinSizeY = source.WinSizeY,
             .IsProtected = source.IsProtected,
             .IsMandatory = source.IsMandatory,
             .IsHidden = source.IsHidden,
             .InputType = source.InputType,
             .SaveType = source.SaveType,
             .UseParentParameterAsComponent = source.UseParentParameterAsComponent,
             .Unit = source.Unit,
             .Format = source.Format,
             .Equipment = source.Equipment,
             .Equipment_Version = source.Equipment_Version,
             .EquipmentType = source.EquipmentType,
             .Component = source.Component,
             .Dilution = source.Dilution,
             .CalculationType = source.CalculationType,
             .CalculationFormula = source.CalculationFormula,
             .MaxX = source.MaxX,
             .MaxY = source.MaxY,
             .MultiSelected = source.MultiSelected,
             .IsOutput = source.IsOutput,
             .IsInput = source.IsInput,
             .ValueList = source.ValueList,
             .Version = source.Version,
             .Sequence = source.Sequence,
             .SpinInformation = Copy(source.SpinInformation),
             .InputIdentifier = Copy(source.InputIdentifier),
             .OutputIdentifier = Copy(source.OutputIdentifier),
             .LookUpPtr = source.LookUpPtr,
             .SqlValue = source.SqlValue,
             .InputPP = source.InputPP,
             .InputPPVersion = source.InputPPVersion,
             .InputPR = source.InputPR,
             .InputPRVersion = source.InputPRVersion,
             .InputMT = source.InputMT,
             .InputMTVersion = source.InputMTVersion,
             .InputSource = source.InputSource,
             .SavePP = source.SavePP,
             .SavePPVersion = source.SavePPVersion,
             .SavePR = source.SavePR,
             .SavePRVersion = source.SavePRVersion,
             .SaveMT = source.SaveMT,
             .SaveMTVersion = source.SaveMTVersion,
             .SaveID = source.SaveID,
             .SaveResultColumn = source.SaveResultColumn,
             .SaveUnitColumn = source.SaveUnitColumn,
             .SaveMethodColumn = source.SaveMethodColumn,
             .SaveParameterColumn = source.SaveParameterColumn,
             .SaveColumnHasHeader = source.SaveColumnHasHeader,
             .CreateNew = source.CreateNew,
             .ValidationFunction = source.ValidationFunction,
             .PostActionFunction = source.PostActionFunction,
             .SpreadSheet = source.SpreadSheet,
             .CommentRequired = source.CommentRequired,
             .Translations = source.Translations,
             .LocalizableProperties = source.LocalizableProperties,
             .LayoutId = source.LayoutId,
             .LayoutDetails = source.LayoutDetails,
             .DocumentHeaders = source.DocumentHeaders
    }
    End Function

    ''' <summary>
    ''' Overwrites the properties of an existing target with those of source and returns target, so
    ''' the caller keeps its own instance. Unlike the single-argument overload, this form assigns
    ''' every member directly, with no nested Copy calls.
    ''' </summary>
    Public Shared Function Copy(source As Model.MethodDefinitionMethodCellDTO, target As Model.MethodDefinitionMethodCellDTO, ParamArray counter() As Integer) As Model.MethodDefinitionMethodCellDTO
        ' With no counter argument, VB's ParamArray passes an empty array of length 0. A call such
        ' as Copy(src, dst, 3) passes the array {3}. In both cases the value passed on is whatever
        ' HandleCounter returns.
        counter = HandleCounter(counter)
        ' This check runs before the null test, so HandleCounter and ShouldBreak are reached even
        ' when source or target is Nothing. When ShouldBreak is true, target is left untouched and
        ' the result is Nothing.
        If ShouldBreak(counter) Then Return Nothing
        ' Both arguments must be non-null. For example, Copy(src, Nothing) returns Nothing and
        ' writes nothing, so the caller cannot tell this case from a ShouldBreak stop by the
        ' result alone.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        ' From here on each property of target is replaced one by one. Anything target held before
        ' is lost, including values the source leaves at their defaults.
        target.EquipmentTypes = source.EquipmentTypes
        target.Method = source.Method
        target.Cell = source.Cell
        target.ColumnGroup = source.ColumnGroup
        target.RadioButtonGroup = source.RadioButtonGroup
        target.CellId = source.CellId
        target.CellNode = source.CellNode
        target.DisplayTitle = source.DisplayTitle
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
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
        target.UseParentParameterAsComponent = source.UseParentParameterAsComponent
        target.Unit = source.Unit
        target.Format = source.Format
        target.Equipment = source.Equipment
        target.Equipment_Version = source.Equipment_Version
        target.EquipmentType = source.EquipmentType
        target.Component = source.Component
        target.Dilution = source.Dilution
        target.CalculationType = source.CalculationType
        target.CalculationFormula = source.CalculationFormula
        target.MaxX = source.MaxX
        target.MaxY = source.MaxY
        target.MultiSelected = source.MultiSelected
        target.IsOutput = source.IsOutput
        target.IsInput = source.IsInput
        target.ValueList = source.ValueList
        target.Version = source.Version
        target.Sequence = source.Sequence
        ' SpinInformation, InputIdentifier and OutputIdentifier are assigned here as they stand,
        ' whereas the single-argument overload runs them through Copy. Whatever these members
        ' refer to is therefore shared by source and target after this call.
        target.SpinInformation = source.SpinInformation
        target.InputIdentifier = source.InputIdentifier
        target.OutputIdentifier = source.OutputIdentifier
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
        target.SaveResultColumn = source.SaveResultColumn
        target.SaveUnitColumn = source.SaveUnitColumn
        target.SaveMethodColumn = source.SaveMethodColumn
        target.SaveParameterColumn = source.SaveParameterColumn
        target.SaveColumnHasHeader = source.SaveColumnHasHeader
        target.CreateNew = source.CreateNew
        target.ValidationFunction = source.ValidationFunction
        target.PostActionFunction = source.PostActionFunction
        target.SpreadSheet = source.SpreadSheet
        target.CommentRequired = source.CommentRequired
        ' Translations, LocalizableProperties, LayoutDetails and DocumentHeaders are assigned by
        ' reference in both overloads. If they are collections, adding to or removing from one
        ' side changes the other as well.
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.LayoutId = source.LayoutId
        target.LayoutDetails = source.LayoutDetails
        target.DocumentHeaders = source.DocumentHeaders
        ' The same instance that was passed in comes back, which lets the call be used inline. The
        ' only Nothing results are the early returns above.
        Return target
    End Function

    ''' <summary>
    ''' Copies a ParameterDocumentDTO into a new object. All its members are assigned directly
    ''' except Document, which is passed through Copy.
    ''' </summary>
    Public Shared Function Copy(source As Model.ParameterDocumentDTO) As Model.ParameterDocumentDTO
        ' A null source yields Nothing before any nested Copy is attempted.
        If source Is Nothing Then Return Nothing
        ' Document is the only member routed through Copy here. A null Document is passed into
        ' that call as it stands.
        Return New Model.ParameterDocumentDTO With {
             .SampleId = source.SampleId,
             .ParameterGroup = source.ParameterGroup,
             .ParameterGroupNode = source.ParameterGroupNode,
             .Parameter = source.Parameter,
             .ParameterNode = source.ParameterNode,
             .Version = source.Version,
             .DocumentId = source.DocumentId,
             .LastComment = source.LastComment,
             .AssignDate = source.AssignDate,
             .AssignedBy = source.AssignedBy,
             .AssignedByUsername = source.AssignedByUsername,
             .Document = Copy(source.Document)
    }
    End Function

    ''' <summary>
    ''' Writes source's values into target in place, with the same counter-then-null order as the
    ''' other two-argument overloads.
    ''' </summary>
    Public Shared Function Copy(source As Model.ParameterDocumentDTO, target As Model.ParameterDocumentDTO, ParamArray counter() As Integer) As Model.ParameterDocumentDTO
        ' The counter array returned by HandleCounter is the one ShouldBreak tests. The original
        ' ParamArray value is not used after this line.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.SampleId = source.SampleId
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.ParameterNode = source.ParameterNode
        target.Version = source.Version
        target.DocumentId = source.DocumentId
        target.LastComment = source.LastComment
        target.AssignDate = source.AssignDate
        target.AssignedBy = source.AssignedBy
        target.AssignedByUsername = source.AssignedByUsername
        ' Document is assigned directly here, unlike the single-argument overload, so target and
        ' source refer to the same Document value afterwards.
        target.Document = source.Document
        ' Returns the caller's own target object, now holding source's values.
        Return target
    End Function

    ''' <summary>
    ''' Creates a new FileTypeExtensionDTO. Its three scalar members are assigned, and FileType is
    ''' passed through Copy.
    ''' </summary>
    Public Shared Function Copy(source As Model.FileTypeExtensionDTO) As Model.FileTypeExtensionDTO
        If source Is Nothing Then Return Nothing
        ' FileType goes through the Copy overload that matches its declared type. The other three
        ' members are read straight from source.
        Return New Model.FileTypeExtensionDTO With {
             .FileTypeId = source.FileTypeId,
             .Extension = source.Extension,
             .MimeType = source.MimeType,
             .FileType = Copy(source.FileType)
    }
    End Function

    ''' <summary>
    ''' Updates target in place from source. FileType is assigned directly, not copied.
    ''' </summary>
    Public Shared Function Copy(source As Model.FileTypeExtensionDTO, target As Model.FileTypeExtensionDTO, ParamArray counter() As Integer) As Model.FileTypeExtensionDTO
        ' As in every two-argument overload, the counter is processed first, and a ShouldBreak
        ' result of true returns Nothing before any writes.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.FileTypeId = source.FileTypeId
        target.Extension = source.Extension
        target.MimeType = source.MimeType
        ' After this line source and target share the same FileType value. Changes made through
        ' one are visible through the other if it is a reference type.
        target.FileType = source.FileType
        Return target
    End Function

    ''' <summary>
    ''' Creates a new DocumentTypeDTO. Unlike FileTypeExtensionDTO.FileType, DocumentTypeFileType is
    ''' assigned as it stands here, so the new object shares it with source.
    ''' </summary>
    Public Shared Function Copy(source As Model.DocumentTypeDTO) As Model.DocumentTypeDTO
        ' A null source returns Nothing without allocating a DocumentTypeDTO.
        If source Is Nothing Then Return Nothing
        Return New Model.DocumentTypeDTO With {
             .ID = source.ID,
             .Description = source.Description,
             .CodeMask = source.CodeMask,
             .DocumentTypeFileType = source.DocumentTypeFileType
    }
    End Function

    ''' <summary>
    ''' Copies the four DocumentTypeDTO members into an existing target and returns it, or returns
    ''' Nothing on a ShouldBreak stop or a null argument.
    ''' </summary>
    Public Shared Function Copy(source As Model.DocumentTypeDTO, target As Model.DocumentTypeDTO, ParamArray counter() As Integer) As Model.DocumentTypeDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.ID = source.ID
        target.Description = source.Description
        target.CodeMask = source.CodeMask
        target.DocumentTypeFileType = source.DocumentTypeFileType
        Return target
    End Function

    ''' <summary>
    ''' Creates a new EquipmentConstantDTO. Every member is assigned directly and none goes through
    ''' a nested Copy. This includes both the numeric ValueF and the string-named ValueS, which are
    ''' copied independently.
    ''' </summary>
    Public Shared Function Copy(source As Model.EquipmentConstantDTO) As Model.EquipmentConstantDTO
        ' Nothing in, Nothing out; no defaults are filled in for a missing source.
        If source Is Nothing Then Return Nothing
        Return New Model.EquipmentConstantDTO With {
             .EquipmentId = source.EquipmentId,
             .EquipmentVersion = source.EquipmentVersion,
             .Sequence = source.Sequence,
             .Constant = source.Constant,
             .ManuallyEntered = source.ManuallyEntered,
             .ValueF = source.ValueF,
             .ValueS = source.ValueS,
             .Unit = source.Unit,
             .Format = source.Format,
             .Sample = source.Sample,
             .SampleShortDescription = source.SampleShortDescription,
             .ParameterGroup = source.ParameterGroup,
             .ParameterGroupNode = source.ParameterGroupNode,
             .Parameter = source.Parameter,
             .ParameterNode = source.ParameterNode,
             .Method = source.Method,
             .MethodNode = source.MethodNode,
             .MethodShortDescription = source.MethodShortDescription,
             .EquipmentDescription = source.EquipmentDescription
    }
    End Function

    ''' <summary>
    ''' Overwrites all EquipmentConstantDTO members on target with source's values. The descriptive
    ''' fields, such as SampleShortDescription and MethodShortDescription, are carried over along
    ''' with the key fields.
    ''' </summary>
    Public Shared Function Copy(source As Model.EquipmentConstantDTO, target As Model.EquipmentConstantDTO, ParamArray counter() As Integer) As Model.EquipmentConstantDTO
        ' The counter gate runs first here too, so a stop signalled by ShouldBreak leaves target
        ' exactly as it was.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.EquipmentId = source.EquipmentId
        target.EquipmentVersion = source.EquipmentVersion
        target.Sequence = source.Sequence
        target.Constant = source.Constant
        target.ManuallyEntered = source.ManuallyEntered
        target.ValueF = source.ValueF
        target.ValueS = source.ValueS
        target.Unit = source.Unit
        target.Format = source.Format
        target.Sample = source.Sample
        target.SampleShortDescription = source.SampleShortDescription
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.ParameterNode = source.ParameterNode
        target.Method = source.Method
        target.MethodNode = source.MethodNode
        target.MethodShortDescription = source.MethodShortDescription
        target.EquipmentDescription = source.EquipmentDescription
        Return target
    End Function

    ''' <summary>
    ''' Creates a new ContextKeysDTO. CONTEXT, the five CONTEXT_KEY members and the matching
    ''' description and type members are each assigned directly.
    ''' </summary>
    Public Shared Function Copy(source As Model.ContextKeysDTO) As Model.ContextKeysDTO
        ' A null source gives Nothing.
        If source Is Nothing Then Return Nothing
        Return New Model.ContextKeysDTO With {
             .CONTEXT = source.CONTEXT,
             .CONTEXT_KEY1 = source.CONTEXT_KEY1,
             .CONTEXT_KEY2 = source.CONTEXT_KEY2,
             .CONTEXT_KEY3 = source.CONTEXT_KEY3,
             .CONTEXT_KEY4 = source.CONTEXT_KEY4,
             .CONTEXT_KEY5 = source.CONTEXT_KEY5,
             .ContextDescription = source.ContextDescription,
             .ContextKey1Description = source.ContextKey1Description,
             .ContextKey2Description = source.ContextKey2Description,
             .ContextKey3Description = source.ContextKey3Description,
             .ContextKey4Description = source.ContextKey4Description,
             .ContextKey5Description = source.ContextKey5Description,
             .ContextKey1Type = source.ContextKey1Type,
             .ContextKey2Type = source.ContextKey2Type,
             .ContextKey3Type = source.ContextKey3Type,
             .ContextKey4Type = source.ContextKey4Type,
             .ContextKey5Type = source.ContextKey5Type
    }
    End Function

    ''' <summary>
    ''' Writes all seventeen ContextKeysDTO members into target and returns it. Each key is paired
    ''' with its own description and type member, and all of them are overwritten even if source
    ''' leaves some empty.
    ''' </summary>
    Public Shared Function Copy(source As Model.ContextKeysDTO, target As Model.ContextKeysDTO, ParamArray counter() As Integer) As Model.ContextKeysDTO
        ' The counter is handled before the null test, as in the other two-argument overloads.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.CONTEXT = source.CONTEXT
        target.CONTEXT_KEY1 = source.CONTEXT_KEY1
        target.CONTEXT_KEY2 = source.CONTEXT_KEY2
        target.CONTEXT_KEY3 = source.CONTEXT_KEY3
        target.CONTEXT_KEY4 = source.CONTEXT_KEY4
        target.CONTEXT_KEY5 = source.CONTEXT_KEY5
        target.ContextDescription = source.ContextDescription
        target.ContextKey1Description = source.ContextKey1Description
        target.ContextKey2Description = source.ContextKey2Description
        target.ContextKey3Description = source.ContextKey3Description
        target.ContextKey4Description = source.ContextKey4Description
        target.ContextKey5Description = source.ContextKey5Description
        target.ContextKey1Type = source.ContextKey1Type
        target.ContextKey2Type = source.ContextKey2Type
        target.ContextKey3Type = source.ContextKey3Type
        target.ContextKey4Type = source.ContextKey4Type
        target.ContextKey5Type = source.ContextKey5Type
        Return target
    End Function

    ''' <summary>
    ''' Builds the copy with separate property assignments on a new instance rather than an object
    ''' initializer. The effect is the same: each listed member is read from source and set on the
    ''' new object.
    ''' </summary>
    Public Shared Function Copy(source As Model.LifeCycleDTO) As Model.LifeCycleDTO
        If source Is Nothing Then Return Nothing
        ' The new LifeCycleDTO comes from its parameterless constructor. Members not assigned
        ' below keep the values that constructor gives them.
        Dim toReturn = New Model.LifeCycleDTO
        toReturn.AllowModify = source.AllowModify
        toReturn.AccessRight = source.AccessRight
        toReturn.ID = source.ID
        toReturn.Name = source.Name
        toReturn.Description = source.Description
        toReturn.ShortDescription = source.ShortDescription
        toReturn.AllowModify = source.AllowModify
        toReturn.Version = source.Version
        toReturn.InitialStatus = source.InitialStatus
        toReturn.StatusAfterReanalysis = source.StatusAfterReanalysis
        toReturn.IsCurentVersion = source.IsCurentVersion
        toReturn.EffectiveFrom = source.EffectiveFrom
        toReturn.EffectiveTill = source.EffectiveTill
        toReturn.UNIQUE_ID = source.UNIQUE_ID
        ' LifeCycle, LifecycleVersion and LifeCycleDescription are copied as plain values,
        ' alongside the top-level ID, Name and Version fields.
        toReturn.LifeCycle = source.LifeCycle
        toReturn.LifecycleVersion = source.LifecycleVersion
        toReturn.LifeCycleDescription = source.LifeCycleDescription
        toReturn.Status = source.Status
        toReturn.StatusDescription = source.StatusDescription
        toReturn.StatusStyle1 = source.StatusStyle1
        toReturn.IsTemplate = source.IsTemplate
        toReturn.LogHistory = source.LogHistory
        toReturn.Active = source.Active
        toReturn.ObjectType = source.ObjectType
        ' Returns the freshly built instance, which is never the same object as source.
        Return toReturn
    End Function

    ''' <summary>
    ''' Updates an existing LifeCycleDTO in place. The assignment list matches the single-argument
    ''' overload line for line.
    ''' </summary>
    Public Shared Function Copy(source As Model.LifeCycleDTO, target As Model.LifeCycleDTO, ParamArray counter() As Integer) As Model.LifeCycleDTO
        ' An empty counter array is what reaches HandleCounter when the caller passes only source
        ' and target.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.Name = source.Name
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.AllowModify = source.AllowModify
        target.Version = source.Version
        target.InitialStatus = source.InitialStatus
        target.StatusAfterReanalysis = source.StatusAfterReanalysis
        target.IsCurentVersion = source.IsCurentVersion
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.UNIQUE_ID = source.UNIQUE_ID
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.IsTemplate = source.IsTemplate
        target.LogHistory = source.LogHistory
        target.Active = source.Active
        target.ObjectType = source.ObjectType
        Return target
    End Function

    ''' <summary>
    ''' Has its own overload for LifeCycleFullDTO, chosen by the argument's static type. It repeats
    ''' the LifeCycleDTO assignments and then adds the collection-style members below.
    ''' </summary>
    Public Shared Function Copy(source As Model.LifeCycleFullDTO) As Model.LifeCycleFullDTO
        If source Is Nothing Then Return Nothing
        ' A new LifeCycleFullDTO is created, so the result has the full type even though most
        ' assignments match the LifeCycleDTO overload.
        Dim toReturn = New Model.LifeCycleFullDTO
        toReturn.AllowModify = source.AllowModify
        toReturn.AccessRight = source.AccessRight
        toReturn.ID = source.ID
        toReturn.Name = source.Name
        toReturn.Description = source.Description
        toReturn.ShortDescription = source.ShortDescription
        toReturn.AllowModify = source.AllowModify
        toReturn.Version = source.Version
        toReturn.InitialStatus = source.InitialStatus
        toReturn.StatusAfterReanalysis = source.StatusAfterReanalysis
        toReturn.IsCurentVersion = source.IsCurentVersion
        toReturn.EffectiveFrom = source.EffectiveFrom
        toReturn.EffectiveTill = source.EffectiveTill
        toReturn.UNIQUE_ID = source.UNIQUE_ID
        toReturn.LifeCycle = source.LifeCycle
        toReturn.LifecycleVersion = source.LifecycleVersion
        toReturn.LifeCycleDescription = source.LifeCycleDescription
        toReturn.Status = source.Status
        toReturn.StatusDescription = source.StatusDescription
        toReturn.StatusStyle1 = source.StatusStyle1
        toReturn.IsTemplate = source.IsTemplate
        toReturn.LogHistory = source.LogHistory
        toReturn.Active = source.Active
        toReturn.ObjectType = source.ObjectType
        ' Statuses, StatusTransitions, LifeCycleTypes, LocalizableProperties and Translations are
        ' assigned by reference. The copy and the source therefore share these members rather than
        ' holding separate lists.
        toReturn.Statuses = source.Statuses
        toReturn.StatusTransitions = source.StatusTransitions
        toReturn.LifeCycleTypes = source.LifeCycleTypes
        toReturn.LocalizableProperties = source.LocalizableProperties
        toReturn.Translations = source.Translations
        ' The returned object is new, but the members assigned above may still point at the same
        ' objects as source's.
        Return toReturn
    End Function

    ''' <summary>
    ''' Overwrites target's LifeCycleDTO fields and its five extra members with source's. It returns
    ''' target, or returns Nothing on a ShouldBreak stop or a null argument.
    ''' </summary>
    Public Shared Function Copy(source As Model.LifeCycleFullDTO, target As Model.LifeCycleFullDTO, ParamArray counter() As Integer) As Model.LifeCycleFullDTO
        ' The counter is normalised first, so a caller-supplied value such as Copy(a, b, 0)
        ' reaches ShouldBreak only through HandleCounter's result.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.Name = source.Name
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.AllowModify = source.AllowModify
        target.Version = source.Version
        target.InitialStatus = source.InitialStatus
        target.StatusAfterReanalysis = source.StatusAfterReanalysis
        target.IsCurentVersion = source.IsCurentVersion
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.UNIQUE_ID = source.UNIQUE_ID
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.IsTemplate = source.IsTemplate
        target.LogHistory = source.LogHistory
        target.Active = source.Active
        target.ObjectType = source.ObjectType
        ' These five members are shared with source after assignment, exactly as in the
        ' single-argument overload.
        target.Statuses = source.Statuses
        target.StatusTransitions = source.StatusTransitions
        target.LifeCycleTypes = source.LifeCycleTypes
        target.LocalizableProperties = source.LocalizableProperties
        target.Translations = source.Translations
        Return target
    End Function

    ''' <summary>
    ''' Creates a new SampleTypeInfoProfileHeaderDTO. Every member is assigned directly: the keys
    ''' ST, Version, IP and IP_Version, the frequency settings and the Last* scheduling state.
    ''' </summary>
    Public Shared Function Copy(source As Model.SampleTypeInfoProfileHeaderDTO) As Model.SampleTypeInfoProfileHeaderDTO
        ' A null source yields Nothing.
        If source Is Nothing Then Return Nothing
        Return New Model.SampleTypeInfoProfileHeaderDTO With {
             .ST = source.ST,
             .Version = source.Version,
             .IP = source.IP,
             .IP_Version = source.IP_Version,
             .Sequence = source.Sequence,
             .Position = source.Position,
             .IsProtected = source.IsProtected,
             .IsHidden = source.IsHidden,
             .FrequencyType = source.FrequencyType,
             .FrequencyValue = source.FrequencyValue,
             .FrequencyUnit = source.FrequencyUnit,
             .InvertFrequency = source.InvertFrequency,
             .LastScheduled = source.LastScheduled,
             .LastCount = source.LastCount,
             .LastValue = source.LastValue,
             .InheritAttributes = source.InheritAttributes,
             .Description = source.Description,
             .ShortDescription = source.ShortDescription,
             .UseCurrentVersion = source.UseCurrentVersion,
             .ImageLink = source.ImageLink,
             .DisplayTitle = source.DisplayTitle
    }
    End Function

    ''' <summary>
    ''' Copies the header members into target in place. LastScheduled, LastCount and LastValue on
    ''' target are replaced along with everything else, so any state target held in them is
    ''' overwritten.
    ''' </summary>
    Public Shared Function Copy(source As Model.SampleTypeInfoProfileHeaderDTO, target As Model.SampleTypeInfoProfileHeaderDTO, ParamArray counter() As Integer) As Model.SampleTypeInfoProfileHeaderDTO
        ' As elsewhere, counter handling comes first, and a ShouldBreak result of true leaves
        ' target untouched.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.ST = source.ST
        target.Version = source.Version
        target.IP = source.IP
        target.IP_Version = source.IP_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion
        target.ImageLink = source.ImageLink
        target.DisplayTitle = source.DisplayTitle
        Return target
    End Function

    ''' <summary>
    ''' Creates a new SampleTypeInfoProfileFullDTO with the same header members as the header
    ''' overload. It also copies Attributes, Translations and LocalizableProperties, all assigned as
    ''' they stand.
    ''' </summary>
    Public Shared Function Copy(source As Model.SampleTypeInfoProfileFullDTO) As Model.SampleTypeInfoProfileFullDTO
        ' A null source returns Nothing before any member is read.
        If source Is Nothing Then Return Nothing
        Return New Model.SampleTypeInfoProfileFullDTO With {
             .ST = source.ST,
             .Version = source.Version,
             .IP = source.IP,
             .IP_Version = source.IP_Version,
             .Sequence = source.Sequence,
             .Position = source.Position,
             .IsProtected = source.IsProtected,
             .IsHidden = source.IsHidden,
             .FrequencyType = source.FrequencyType,
             .FrequencyValue = source.FrequencyValue,
             .FrequencyUnit = source.FrequencyUnit,
             .InvertFrequency = source.InvertFrequency,
             .LastScheduled = source.LastScheduled,
             .LastCount = source.LastCount,
             .LastValue = source.LastValue,
             .InheritAttributes = source.InheritAttributes,
             .Description = source.Description,
             .ShortDescription = source.ShortDescription,
             .UseCurrentVersion = source.UseCurrentVersion,
             .ImageLink = source.ImageLink,
             .DisplayTitle = source.DisplayTitle,
             .Attributes = source.Attributes,
             .Translations = source.Translations,
             .LocalizableProperties = source.LocalizableProperties
    }
    End Function

    ''' <summary>
    ''' Updates an existing SampleTypeInfoProfileFullDTO from source. It assigns the header members
    ''' and then the three extra members, and returns target.
    ''' </summary>
    Public Shared Function Copy(source As Model.SampleTypeInfoProfileFullDTO, target As Model.SampleTypeInfoProfileFullDTO, ParamArray counter() As Integer) As Model.SampleTypeInfoProfileFullDTO
        ' The counter is passed through HandleCounter, and ShouldBreak is consulted before either
        ' argument is tested for Nothing.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.ST = source.ST
        target.Version = source.Version
        target.IP = source.IP
        target.IP_Version = source.IP_Version
        target.Sequence = source.Sequence
        target.Position = source.Position
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.FrequencyType = source.FrequencyType
        target.FrequencyValue = source.FrequencyValue
        target.FrequencyUnit = source.FrequencyUnit
        target.InvertFrequency = source.InvertFrequency
        target.LastScheduled = source.LastScheduled
        target.LastCount = source.LastCount
        target.LastValue = source.LastValue
        target.InheritAttributes = source.InheritAttributes
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.UseCurrentVersion = source.UseCurrentVersion
        target.ImageLink = source.ImageLink
        target.DisplayTitle = source.DisplayTitle
        ' Attributes, Translations and LocalizableProperties are shared by reference, so editing
        ' target's collections afterwards also changes source's.
        target.Attributes = source.Attributes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        ' Returns the caller's target instance. A Nothing result comes only from the early returns
        ' above.
        Return target
    End Function

End Class
